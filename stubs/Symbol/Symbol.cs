// Stands in for the Symbol scanner SDK's result codes and exceptions (namespaces Symbol and
// Symbol.Exceptions), with only the members the stock count program uses.
using System;

namespace Symbol
{
    public enum Results { SUCCESS, E_SCN_READINCOMPATIBLE }
}

namespace Symbol.Exceptions
{
    public class OperationFailureException : Exception
    {
        public OperationFailureException(string message, int result) : base(message) { Result = result; }
        public int Result { get; private set; }
    }

    public class InvalidRequestException : Exception
    {
        public InvalidRequestException(string message) : base(message) { }
    }

    public class InvalidIndexerException : Exception
    {
        public InvalidIndexerException(string message) : base(message) { }
    }
}
