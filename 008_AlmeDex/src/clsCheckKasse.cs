using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

namespace AlmeDex
{
    class clsCheckKasse
    {
        /// <summary>
        /// Starten der KassenExe mit übergabe der Workstation
        /// Testen ob Exe bereits gestart ist wenn ja abbruch sonst exe Starten
        /// </summary>
        /// <param name="ws"></param>
        public static void StartKasseIfNotRunning(string ws)
        {
            string tempPath = string.Empty;
            // prstart.bew in the workstation folder serves as a running marker. If opening it for
            // read/write throws an IOException (for example, the file is missing or in use), the
            // back end is not started.
            tempPath = clsVariablen.GetPathOfWS(ws) + "prstart.bew";
            string path = clsVariablen.GetPathOfKasse(false) + "kassa.exe";
            try
            {
                // Mono shares no open mode between processes: a back end there holds a lock on the
                // marker, which Lock then refuses (IOException) as Windows refuses the open file.
                using (FileStream fs = File.Open(tempPath, FileMode.Open, FileAccess.ReadWrite))
                    fs.Lock(0, 1);
                // When c:\wkckasse exists, that installation is used and its folder is passed as a
                // second argument.
                if (Directory.Exists(@"c:\wkckasse"))
                {
                    // kassa.exe is started with the register folder as the working directory, and
                    // the directory is set back to clsVariablen.Path afterwards. If Process.Start
                    // throws, the directory is not restored.
                    System.Environment.CurrentDirectory = clsVariablen.GetPathOfKasse(true);
                    path = @"c:\wkckasse\kassa.exe";
                    System.Diagnostics.Process.Start(path, ws + " c:\\wkckasse");
                    System.Environment.CurrentDirectory = clsVariablen.Path;
                }
                else
                {
                    System.Environment.CurrentDirectory = clsVariablen.GetPathOfKasse(true);
                    System.Diagnostics.Process.Start(path, ws);
                    System.Environment.CurrentDirectory = clsVariablen.Path;
                }


            }
            catch (IOException)
            {
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "StartKasseIfNotRunning", ex.Message, "clsCheckKasse"));                                
            }


        }


        /// <summary>
        /// Mpr.exe starten mit ws übergabe
        /// </summary>
        /// <param name="ws">die in der bew.dat steht</param>
        public static void StartMprExe(string ws)
        {
            string tempPath = string.Empty;
            string path = clsVariablen.GetPath + "mpr.exe";
            

            try
            {
                System.Diagnostics.Process.Start(path, ws);
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "StartMprExe", ex.Message, "clsCheckKasse"));                
            }


        }

        /// <summary>
        /// Beenden der Anwendung wenn Kasse nicht lauft
        /// </summary>
        /// <param name="ws">Nummer der Kasse</param>
        public static bool EndMaskeIfKasseNotRunning(string ws, frmMaskenMain frmMaske, bool usePath)
        {
            string tempPath = string.Empty;
            // In debug mode the fixed c:\mfserver path is always used.
            if (clsVariablen.isDebug) usePath = true;

            if (usePath)
            {
                tempPath = @"c:\mfserver\ws" + ws + "\\prstart.bew";
            }
            else
                tempPath = clsVariablen.GetPathOfWS(ws) + "prstart.bew";


            try
            {
                // Returns true when the marker could be deleted. File.Delete does not throw for a
                // missing file, so a missing marker also returns true. An IOException, such as a
                // file still held (under Mono: locked) by the back end, returns false.
                using (FileStream fs = File.Open(tempPath, FileMode.OpenOrCreate, FileAccess.ReadWrite))
                    fs.Lock(0, 1);
                File.Delete(tempPath);
                return true;
            }
            catch (IOException)
            {
                return false;
            }            
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "EndMaskeIfNotRunning", ex.Message, "clsCheckKasse"));                                                
                return false;
            }
        }
    }
}
