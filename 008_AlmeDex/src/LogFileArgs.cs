/*
 * Holds one log entry (class name, function, message and an optional exception) and renders it as
 * a timestamped text line. The constructors store function and message already prefixed with
 * German labels, so the properties return the labelled text. WriteLog uses
 * GetLogFileStringWithoutException when LogException is null and GetLogFileString otherwise.
 */
using System;

namespace AlmeDex
{
    public class LogFileArgs : System.EventArgs
    {
        private string sourceFunktion;
        private string exceptionMessage;
        private string sourceKlasse;
        private Exception ex;

        public LogFileArgs(string funktion, string message, string klasse)
        {
            sourceFunktion = "Auslöserfunktion: " + funktion;
            exceptionMessage = "Event-Message:" + message;
            sourceKlasse = klasse;
            ex = null;
        }

        /// <summary>
        /// Chains to the three-argument constructor first, which sets ex to null, and only then
        /// stores the exception.
        /// </summary>
        public LogFileArgs(Exception ex, string funktion, string message, string klasse)
            : this(funktion, message, klasse)
        {
            this.ex = ex;
        }

        public string SourceFunktion
        {
            get
            {
                return sourceFunktion;
            }
        }
        public string ExceptionMessage
        {
            get
            {
                return exceptionMessage;
            }
        }
        public string SourceKlasse
        {
            get
            {
                return sourceKlasse;
            }
        }
        public Exception LogException
        {
            get
            {
                return ex;
            }
        }
        public string GetLogFileString
        {
            get
            {
                string str = string.Empty;
                try
                {
                    // The timestamp runs straight into "Fehlermeldung:" with no space between
                    // them. If ex is null, or its TargetSite is null, the member access throws,
                    // and the catch builds the line without exception details.
                    str = DateTime.Now.ToString() + "Fehlermeldung: " + sourceKlasse + "  " + sourceFunktion + "  " + exceptionMessage +
                        "Exception Original: " + ex.Message + " " + ex.Source + " " + ex.StackTrace + " " + ex.TargetSite.Name;
                }
                catch
                {
                    str = DateTime.Now.ToString() + "Fehlermeldung: " + sourceKlasse + "  " + sourceFunktion + "  " + exceptionMessage;
                }
                return str;
            }
        }
        public string GetLogFileStringWithoutException
        {
            get
            {
                string str = string.Empty;
                try
                {
                    str = DateTime.Now.ToString() + "Fehlermeldung: " + sourceKlasse + "  " + sourceFunktion + "  " + exceptionMessage;
                }
                catch
                {
                    str = DateTime.Now.ToString() + "Fehlermeldung: " + sourceKlasse + "  " + sourceFunktion + "  " + exceptionMessage;
                }
                return str;
            }
        }
    }
}
