/*
 * Appends one line with the current date, time and message to ifsql.log in the working directory.
 * The file is opened and closed on each call, and any failure to open or write is swallowed.
 */
using System;
using System.IO;

namespace DorraVo
{
    class clsWriteLog
    {
        public static void WriteLogFile(string Message)
        {
            StreamWriter sw = null;
            try
            {
                sw = new StreamWriter("ifsql.log", true);
                sw.WriteLine("Datum: " + DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToLongTimeString() + " " + Message);
            }
            catch (System.Exception)
            {
                if (sw != null)
                    sw.Close();
            }
            finally
            {
                if (sw != null)
                    sw.Close();
            }
        }
    }
}
