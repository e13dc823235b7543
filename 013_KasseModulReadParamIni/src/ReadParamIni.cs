/*
 * Reads settings from a param.ini file when the object is constructed and exposes them as
 * read-only properties. The constructor calls readParamFile, which feeds each line to
 * readParamValues. readParamValues uses the swRead field to track which section the current line
 * belongs to, across calls. Values come from a [SYSTEM] section (program name) and a [HOGATEX]
 * section (paths, file names and several short codes). Read errors are caught and kept as a
 * message instead of being thrown.
 */
using System;
using System.IO;

namespace KasseModulReadParamIni
{
    public class ReadParamIni
    {
        private String programmname;
        private String hogaFileGuest;
        private String hogaFileCharge;
        private String hogaPfad;
        private String fileHoleLim;
        private String pfadKasse;
        private String hogawg;
        private String hogaws;
        private String hogawa;
        private String hogapm;
        private String hogacc;
        private String hogatip;
        /// <summary>
        /// Holds the exception message if opening or reading the file failed; otherwise it stays
        /// null.
        /// </summary>
        private String errorMessage;
        /// <summary>
        /// Section state shared across lines: 0 outside a known section, 1 inside [SYSTEM], 2
        /// inside [HOGATEX].
        /// </summary>
        private int swRead = 0;
        private String paramPath = null;
        public ReadParamIni()
        {
            readParamFile();
        }

        /// <summary>
        /// The path is joined to "param.ini" by plain concatenation, so it must end with a
        /// separator: "C:\kasse\" gives "C:\kasse\param.ini".
        /// </summary>
        public ReadParamIni(String path)
        {
            paramPath = path;
            readParamFile();
        }

        private void readParamFile()
        {
            try
            {
                String inputParamfile;
                if (paramPath != null)
                    inputParamfile = paramPath + "param.ini";
                else
                    inputParamfile = "param.ini";
                StreamReader objreader = File.OpenText(inputParamfile);
                string input = null;
                // Lines are handled in file order because the meaning of each one depends on the
                // section state left by earlier lines.
                while (((input = objreader.ReadLine()) != null))
                {
                    readParamValues(input);
                }
                objreader.Close();
            }
            catch (Exception e)
            {
                errorMessage = e.Message;
            }
        }

        private void readParamValues(String input)
        {
            // A section header only switches state while the state is 0, so a header seen while
            // the state is 1 does not switch it.
            if (input.Trim() == "[SYSTEM]" && swRead == 0)
            {
                swRead = 1;
            }
            else if (input.Trim() == "[HOGATEX]" && swRead == 0)
            {
                swRead = 2;
            }
            else if (input.Trim().ToUpper().StartsWith("REM"))
            {
                return;
            }
            else if (input.Trim().Contains("[") && input.Trim().Contains("]") && swRead == 2)
            {
                swRead = 0;
            }
            else
            {
                // Keys are found by a case-insensitive substring test, so a line can match more
                // than one key. Once the program name is read, the state returns to 0 and the rest
                // of [SYSTEM] is ignored.
                if (swRead == 1 && input.ToUpper().Contains("PROGRAMMNAME="))
                {
                    // Takes the text after the last '=' without trimming: for "HPFAD=a=b" this
                    // gives "b".
                    programmname = input.Substring(((input.LastIndexOf('=') + 1)));
                    swRead = 0;
                }
                if (swRead == 2 && input.ToUpper().Contains("HPFAD="))
                {
                    hogaPfad = input.Substring(((input.LastIndexOf('=') + 1)));
                }
                if (swRead == 2 && input.ToUpper().Contains("FCHARGE="))
                {
                    hogaFileCharge = input.Substring(((input.LastIndexOf('=') + 1)));
                }
                if (swRead == 2 && input.ToUpper().Contains("FGUEST="))
                {
                    hogaFileGuest = input.Substring(((input.LastIndexOf('=') + 1)));
                }
                if (swRead == 2 && input.ToUpper().Contains("FHOLE="))
                {
                    fileHoleLim = input.Substring(((input.LastIndexOf('=') + 1)));
                }
                if (swRead == 2 && input.ToUpper().Contains("KPFAD="))
                {
                    pfadKasse = input.Substring(((input.LastIndexOf('=') + 1)));
                }
                if (swRead == 2 && input.ToUpper().Contains("WG="))
                {
                    // These keys take the text after the first '=' and trim it: for "WG= a=b "
                    // this gives "a=b".
                    hogawg = input.Substring(((input.IndexOf("=") + 1))).Trim();
                }
                if (swRead == 2 && input.ToUpper().Contains("WS="))
                {
                    hogaws = input.Substring(((input.IndexOf("=") + 1))).Trim();
                }
                if (swRead == 2 && input.ToUpper().Contains("WA="))
                {
                    hogawa = input.Substring(((input.IndexOf("=") + 1))).Trim();
                }

                if (swRead == 2 && input.ToUpper().Contains("PM="))
                {
                    hogapm = input.Substring(((input.IndexOf("=") + 1))).Trim();
                }

                if (swRead == 2 && input.ToUpper().Contains("CC="))
                {
                    hogacc = input.Substring(((input.IndexOf("=") + 1))).Trim();
                }

                if (swRead == 2 && input.ToUpper().Contains("TIP="))
                {
                    hogatip = input.Substring(((input.IndexOf("=") + 1))).Trim();
                }
            }
        }

        public String ProgrammName
        {
            get
            {
                // Only this getter checks for null; it returns null if PROGRAMMNAME was never
                // read.
                if (programmname != null)
                    return programmname.Trim();
                else
                    return null;

            }
        }

        public String HogatexPath
        {
            get
            {
                // Trim is called on the stored field directly, so reading this property throws a
                // NullReferenceException if HPFAD was never found. The other trimming getters
                // below behave the same way.
                return hogaPfad.Trim();
            }
        }

        public String HogatexChargeFile
        {
            get
            {
                return hogaFileCharge.Trim();
            }
        }

        public String HogatexGuestFile
        {
            get
            {
                return hogaFileGuest.Trim();
            }
        }

        public String FileHoleLim
        {
            get
            {
                return fileHoleLim.Trim();
            }
        }

        public String PfadKasse
        {
            get
            {
                return pfadKasse.Trim();
            }
        }

        public String HogaWg
        {
            get
            {
                // Returned as stored, already trimmed when read, and null if the key was absent.
                return hogawg;
            }
        }

        public String HogaWs
        {
            get
            {
                return hogaws;
            }
        }

        public String HogaWa
        {
            get
            {
                return hogawa;
            }
        }

        public String HogaPm
        {
            get
            {
                return hogapm;
            }
        }

        public String HogaCC
        {
            get
            {
                return hogacc.Trim();
            }
        }

        public String HogaTip
        {
            get
            {
                return hogatip;
            }
        }
    }
}
