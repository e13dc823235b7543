/*
 * Appends text lines to log files under clsVariablen.GetPath, named with the Workstation suffix,
 * plus a fixed chip error log. Every writer opens its file in append mode, writes, and closes it
 * in finally, so no handle stays open between calls. Write errors are swallowed, while a failure
 * to open the file reaches the caller; WriteSchlossLogFile instead catches it and reports through
 * WriteLogFile. OnLogFileEvent only forwards a LogFileArgs to LogFileHandler subscribers and
 * writes nothing itself.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace AlmeDex
{
    internal class WriteLog
    {
        #region Events
        public static event KassePelrivexLogFileHandler LogFileHandler = null;

        /// <summary>
        /// Raises the static event synchronously on the caller's thread; with no subscriber the
        /// entry is dropped.
        /// </summary>
        public static void OnLogFileEvent(object o, LogFileArgs e)
        {
            if (LogFileHandler != null)
            {
                LogFileHandler(o, e);
            }
        }
        #endregion
        
        /// <summary>
        /// Uses a fixed path that depends on neither GetPath nor Workstation.
        /// </summary>
        public static void WriteLogChip(string message)
        {
            StreamWriter w = new StreamWriter(@"c:\mfserver\ChipError.Log", true);
            try
            {
                w.WriteLine(DateTime.Now.ToString() + " " + message);
            }
            catch (Exception)
            {
            }
            finally
            {
                w.Close();
            }
        }

        public static void WriteLogFile(string message, IKassePelrivexState state)
        {
            StreamWriter w = new StreamWriter(clsVariablen.GetPath + "MaskeDisplay" + Workstation + ".Log", true);
            try
            {
                // The state text runs directly into the message with no separator. If state is
                // null, the exception is swallowed and nothing is written.
                w.WriteLine(DateTime.Now.ToString() + " " + state.ReturnState().ToString() + message);
            }
            catch (Exception)
            {
            }
            finally
            {
                w.Close();
            }
        
        }

        public static void WriteLogFile(LogFileArgs e)
        {
            StreamWriter w = new StreamWriter(clsVariablen.GetPath + "MaskeDisplay" + Workstation + ".Log", true);
            try
            {
                // Entries without an exception use the short form. Each entry ends with a line of
                // 30 asterisks.
                if (e.LogException == null)
                    w.WriteLine(e.GetLogFileStringWithoutException);
                else
                    w.WriteLine(e.GetLogFileString);
                w.WriteLine(new string('*', 30));
            }
            catch (Exception)
            {
            }
            finally
            {
                w.Close();
            }
        }
        public static void WriteLogFile(PelrivexKasseDevice OD, LogFileArgs e)
        {
            StreamWriter w = new StreamWriter(clsVariablen.GetPath + "MaskeDisplay" + Workstation + ".Log", true);
            try
            {
                // Same as the single-argument overload, but the device's WS value prefixes the
                // line.
                if (e.LogException == null)
                    w.WriteLine(OD.WS + " " + e.GetLogFileStringWithoutException);
                else
                    w.WriteLine(OD.WS + " " + e.GetLogFileString);
                w.WriteLine(new string('*', 30));
            }
            catch (Exception)
            {
            }
            finally
            {
                w.Close();
            }
        }

        public static void WriteLogFile(string message)
        {
            StreamWriter w = new StreamWriter(clsVariablen.GetPath + "MaskeDisplay" + Workstation + ".Log", true);
            try
            {
                // Layout: long date, " Time: ", long time, then the millisecond count as a bare
                // number, so 7 ms prints as 7, not 007.
                w.WriteLine(DateTime.Now.ToLongDateString() + " Time: " + DateTime.Now.ToLongTimeString() + " " + DateTime.Now.Millisecond.ToString() + " " + message);
                w.WriteLine(new string('*', 30));
            }
            catch (Exception)
            {
            }
            finally
            {
                w.Close();
            }
        }

        /// <summary>
        /// Read on every call, so changing it sends later entries to files with a different suffix.
        /// </summary>
        public static string Workstation = "000";

        public static void WriteSchlossLogFile(string message)
        {
            try
            {
                string source = clsVariablen.GetPath + "WaiterKey" + Workstation + ".Log";
                
                try
                {
                    if (System.IO.File.Exists(source))
                    {
                        System.IO.FileInfo f = new System.IO.FileInfo(source);
                        // Rotates at 50,000,000 bytes by renaming the file with a
                        // DateTime.ToFileTime suffix, so the write below starts a new file.
                        if (f.Length > 50000000)// File > 50mb
                        {
                            System.IO.File.Move(source, clsVariablen.GetPath + "WaiterKey" + Workstation + "-" + DateTime.Now.ToFileTime().ToString() + ".log");
                        }
                    }
                }
                catch (Exception ex)
                {
                    // If the size check or rename fails, the file is deleted so logging can
                    // continue. If Delete itself throws, the outer catch handles it.
                    System.IO.File.Delete(source);
                }

                StreamWriter w = new StreamWriter(source, true);
                try
                {
                    w.WriteLine(DateTime.Now.ToLongDateString() + " Time: " + DateTime.Now.ToLongTimeString() + " " + DateTime.Now.Millisecond.ToString() + " " + message);
                    w.WriteLine(new string('*', 30));
                }
                catch (Exception)
                {
                }
                finally
                {
                    w.Close();
                }
            }
            catch (Exception lex)
            {
                // Failures, including opening the file, are reported to the MaskeDisplay log
                // instead.
                WriteLogFile("WriteLogFileWaiterKey: " + lex.Message);
            }
        }
    }
}
