// Stand-in for BtLib.Exception and BtLib.Operation of the managed Btrieve wrapper BtLib: a failed
// Btrieve call with its status code, and the Btrieve operation codes that the callers use.
namespace BtLib
{
    public class Exception : System.Exception
    {
        public Exception(string message, int status) : base(message)
        {
            BtrieveStatus = status;
            ErrorCode = status;
        }

        /// <summary>Btrieve's status: 2 I/O error, 12 file not found, 20 engine not reachable.</summary>
        public int BtrieveStatus { get; private set; }
        public int ErrorCode { get; private set; }
    }

    public enum Operation
    {
        Insert = 2,
        Update = 3,
        GetEqual = 5,
        ReadEqual = 5,
        Equal = 5,
        GetNext = 6,
        GetGreaterOrEqual = 9,
        GetFirst = 12
    }
}
