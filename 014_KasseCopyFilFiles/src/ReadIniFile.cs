/*
 * Loads copy settings from a param.ini file in the working directory and exposes them as
 * properties. The constructor reads the file line by line and hands each line to readParamValues,
 * which takes key=value pairs only after the [FILIALVERWALTUNG-EXE] header. A missing file or any
 * exception while reading, including a malformed PROGENDE time, sets Fehler instead of stopping
 * the program. havePrevInstance is a separate static check for another running copy.
 */
namespace KasseCopyFilFiles {
    using System;
    using System.IO;
    using System.Windows.Forms;
    using System.Diagnostics;

    class ReadIniFile {
        private string rpath;
        private string lpath;
        private string connfile;   
        private string sharename;
        private string drivename;
        private string user;
        private string pw;
		/// <summary>
		/// Today's date with the hour and minute from PROGENDE; it only means something when
		/// progEndeAktiv is true.
		/// </summary>
		private DateTime progEndeZeit;
		private string  progEndeString;
		private bool progEndeAktiv;

		public DateTime ProgEndeZeit
		{
			get { return progEndeZeit; }
			set { progEndeZeit = value; }
		}

		public bool ProgEndeAktiv
		{
			get { return progEndeAktiv; }
			set { progEndeAktiv = value; }
		}

		
        public static bool havePrevInstance() {
            try {
                // The count includes the current process, so more than one means another copy
                // shares this process name.
                if (Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName).Length > 1)
                    return true;
                // Mono lists the other copies under its runtime's name, with the program among
                // their modules.
                Process me = Process.GetCurrentProcess();
                foreach (Process p in Process.GetProcessesByName(Path.GetFileNameWithoutExtension(me.MainModule.FileName)))
                    foreach (ProcessModule m in p.Modules)
                        if (p.Id != me.Id && m.ModuleName == me.MainModule.ModuleName)
                            return true;
                return false;
            }
            catch (Exception e)	{
                // Any failure, such as a process whose modules cannot be read, is reported as no
                // other instance.
                return false;
            }
        }

        /// <summary>
        /// 0 until the section header is seen, then 1 for the rest of the file; it is never reset,
        /// so every later line is scanned for keys, even past another header.
        /// </summary>
        private int swRead = 0;
        private bool FilenotExist = false;
        private bool fehler = false;
        public ReadIniFile() {
            string filename = Directory.GetCurrentDirectory()+"\\param.ini";
			
			try {
                if (File.Exists(filename)) {
                    StreamReader varfile = File.OpenText(filename);
                    string input = null;
                    while ((input = varfile.ReadLine()) != null) {  
                        readParamValues(input);
                    }
                    varfile.Close();
                } 
                else {
                    // The settings stay null here; a file without the header also leaves them null
                    // but does not set Fehler.
                    fehler = true;
                }
            }
            catch (Exception e) {
                fehler = true;
                MessageBox.Show(e.Message);
            }
        }

        private void readParamValues(string input) {

            String[] time;
            int hours, min;

            // A line starting with "REM", in any case, is skipped.
            if (input.Trim().ToUpper().StartsWith("REM")) return;

            // header vorhanden, Ausgabe des Headers verhindern
            if (input.Trim().ToUpper() == "[FILIALVERWALTUNG-EXE]" && swRead == 0) {
                swRead = 1;
            }
            else if (swRead == 1) {
                // Keys are matched with Contains on the upper-cased line, so they are
                // case-insensitive and one line can pass several tests; the value is everything
                // after the last '=', e.g. LPFAD=C:\Kasse gives C:\Kasse.
                if (input.ToUpper().Contains("RPFAD=")) {
                    rpath = input.Substring(input.LastIndexOf('=')+1);
                }
                if (input.ToUpper().Contains("LPFAD=")) {
                    lpath = input.Substring(input.LastIndexOf('=')+1);
                }
                if (input.ToUpper().Contains("FILE=")) {
                    connfile = input.Substring(input.LastIndexOf('=')+1);
                }
                if (input.ToUpper().Contains("SHARENAME=")) {
                    sharename = input.Substring(input.LastIndexOf('=')+1);
                }
                if (input.ToUpper().Contains("DRIVE=")) {
                    drivename = input.Substring(input.LastIndexOf('=')+1);
                }
                if (input.ToUpper().Contains("USER=")) {
                    user = input.Substring(input.LastIndexOf('=')+1);
                }
                if (input.ToUpper().Contains("PASSWORD=")) {
                    pw = input.Substring(input.LastIndexOf('=')+1);
                }
				if (input.ToUpper().Contains("PROGENDE=")) {
					progEndeString = input.Substring(input.LastIndexOf('=')+1);
					// The flag is set before parsing, so it stays true even if the time below
					// fails to parse.
					progEndeAktiv = true;
					// Expects HH:MM, e.g. 18:30 gives today at 18:30:00; a missing colon or a
					// non-number throws, and the constructor's catch turns that into Fehler and a
					// message box.
					time = progEndeString.Split(':');
					hours = int.Parse(time[0]);
					min =  int.Parse(time[1]);
					progEndeZeit = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day,hours,min,0,0 );
				}
            }
        }
        /// <summary>
        /// True only when param.ini is missing or reading it threw.
        /// </summary>
        public bool Fehler {
            get {
                return fehler;
            }
        }
        public string RemotePath {
            get {
                return rpath;
            }
        }
        public String LocalPath {
            get {
                return lpath;
            }
        }
        public String ConnectionFile {
            get {
                return connfile;
            }
        }
        public String ShareName {
            get {
                return sharename;
            }
        }
        public String DriveName {
            get {
                return drivename;
            }
        }
        public String User {
            get {
                return user;
            }
        }
        public String PassWord {
            get {
                return pw;
            }
        }
    }
}
