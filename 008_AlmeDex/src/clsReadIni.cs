/*
 * Parses a sectioned ini file line by line into settings exposed as properties. The constructor
 * feeds each line to readParamValues, which tracks the current section in swRead: 0 outside known
 * sections, 1 inside [MASKE], 2 inside [MICROTRONIC]. Keys in [MASKE] fill the WS lookup tables,
 * paths, serial settings, font size, timeouts, flags and header list; keys in [MICROTRONIC] fill
 * AccKey and AccCode. A failing line is logged and skipped, so later lines are still read.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.IO;

namespace AlmeDex
{
    class clsReadIni
    {
        #region Variablen

        /// <summary>
        /// Maps the number after '=' on a WS line to the key taken from that line; hashWSOM holds
        /// the same pairs the other way round.
        /// </summary>
        private Hashtable hashOMWS;
        private Hashtable hashWSOM;
        private List<string> headerList;

        private int swRead = 0;
        /// <summary>
        /// Holds the WS keys in file order; it has room for 16, and counter gives how many slots
        /// are filled.
        /// </summary>
        private string[] arWS;

        private string pathofmaske = string.Empty;
        private string pathofcomfile = string.Empty;
        private string baud = string.Empty;
        private string comport = string.Empty;

        private bool m_UseOldAddimatVersion = false;

        private string m_accKey = string.Empty;
        private string m_accCode = string.Empty;

        /// <summary>
        /// True only when the constructor found no file; an exception while reading leaves it
        /// false.
        /// </summary>
        public bool FilenotExist = false;

        private bool bShowArtikelNummerInList = false;

        #endregion

        #region Properties
        public int Logwaiterkey
        {
            get { return m_logwaiterkey; }
            set { m_logwaiterkey = value; }
        }
        public int TimeOutSchloss
        {
            get { return m_TimeOutSchloss; }
            set { m_TimeOutSchloss = value; }
        }

        public float FontSize
        {
            get { return m_FontSize; }
            set { m_FontSize = value; }
        }

        public string AccKey
        {
            get { return m_accKey; }
            set { m_accKey = value; }
        }

        public string AccCode
        {
            get { return m_accCode; }
            set { m_accCode = value; }
        }
        #endregion

        /// <summary>
        /// Field initializers run before the constructor body wherever they appear in the class, so
        /// 200 is the TimeOutSchloss value when the file has no such key.
        /// </summary>
        private float m_FontSize = 0;
        private int m_TimeOutSchloss = 200;
        private int m_logwaiterkey = 0;

        #region Defaultkonstruktor

        public clsReadIni(string Filename)
        {
            try
            {
                hashOMWS = new Hashtable();
                hashWSOM = new Hashtable();
                headerList = new List<string>();
                
                arWS = new string[16];
                pathofmaske = string.Empty;
                pathofcomfile = string.Empty;
                bShowArtikelNummerInList = false;

                if (File.Exists(Filename))
                {
                    StreamReader sr = System.IO.File.OpenText(Filename);

                    string input = null;

                    while ((input = sr.ReadLine()) != null)
                    {
                        // Lines are handled strictly in file order, because each header line
                        // changes how the following lines are read.
                        readParamValues(input);
                    }
                    sr.Close();
                }
                else
                {
                    FilenotExist = true;
                }
            }
            catch (Exception ex)
            {
                FilenotExist = false;
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "clsReadini", ex.Message, "clsReadini"));
            }

            

        }

        /// <summary>
        /// Next free index in arWS; it is incremented only after both tables have accepted a WS
        /// line.
        /// </summary>
        private int counter = 0;

       
        /// <summary>
        /// Most key tests are case-insensitive substring matches, so one line can hit several
        /// branches. The WS and COM keys must start the line instead. The value is always the
        /// text after the last '='.
        /// </summary>
        private void readParamValues(string input)
        {
            try
            {
               
                // A section header switches state unless [MASKE] is active; a second [MASKE]
                // inside [MASKE] is caught below by the '[' check instead.
                if ((input.Trim() == "[MASKE]")
                    && (swRead != 1))
                {
                    swRead = 1;
                    return;
                }
                // [MICROTRONIC] is recognised here only from outside any section; from [MASKE] the
                // '[' check below handles it. Inside [MICROTRONIC], headers other than [MASKE] are
                // ignored, so that section lasts until a [MASKE] line or the end of the file.
                if ((input.Trim() == "[MICROTRONIC]")
                    && (swRead == 0))
                {
                    //Hier werden im Moment die Bezahlsystemdaten ermittelt.
                    
                    swRead = 2;
                    return;
                }
                // A line starting with "REM" is skipped completely inside [MASKE].
                if (swRead == 1 
                    && input.Trim().ToUpper().StartsWith("REM"))
                {
                    //Hier nichts machen. Keine Action ausführen! 
                    return;
                }
                if (swRead == 1
                    && input.ToUpper().StartsWith("WS"))
                {
                    // Takes the three characters after "WS" as the key, and the match ignores
                    // case; e.g. "WS012=7" gives key "012" and value 7, stored as 7 to "012" in
                    // hashOMWS and "012" to 7 in hashWSOM. A line shorter than five characters, a
                    // non-numeric value or a repeated value throws and is logged; a repeated key
                    // with a new value throws after hashOMWS already has its entry.
                    string wsKey = input.Substring(2, 3);
                    //Hier kann es aber passieren, dass die WS-Zahl mehrstellig ist
                    var val = input.Substring(input.LastIndexOf('=') + 1);

                    hashOMWS.Add(int.Parse(val), wsKey);
                    hashWSOM.Add(wsKey, int.Parse(val));

                    // The array holds 16 keys; a 17th WS line throws here after both tables were
                    // updated, and the exception is logged.
                    arWS[counter] = wsKey;
                    counter++;
                }
                if (swRead == 1
                    && input.ToUpper().Contains("PATH1"))
                {
                    // Contains-matching also accepts keys such as PATH10 or MYPATH1; the value is
                    // everything after the last '=', untrimmed.
                    pathofmaske = input.Substring(input.LastIndexOf('=') + 1);
                }
                if (swRead == 1
                    && input.ToUpper().Contains("PATH2"))
                {
                    pathofcomfile = input.Substring(input.LastIndexOf('=') + 1);
                }
                if (swRead == 1
                    && input.ToUpper().Contains("BAUD"))
                {
                    baud = input.Substring(input.LastIndexOf('=') + 1);
                }
                // The key must start the line, so values containing "COM" do not set comport.
                if (swRead == 1
                    && input.TrimStart().ToUpper().StartsWith("COM"))
                {
                    comport = input.Substring(input.LastIndexOf('=') + 1);
                }
                // ACCKEY and ACCCODE are read only in section 2 and are the only keys handled
                // there.
                if (swRead == 2 && input.ToUpper().Contains("ACCKEY"))
                {
                    m_accKey = input.Substring(input.LastIndexOf('=') + 1);
                }
                if (swRead == 2 && input.ToUpper().Contains("ACCCODE"))
                {
                    m_accCode = input.Substring(input.LastIndexOf('=') + 1);
                }
                if (swRead == 1
                    && input.ToUpper().Contains("FONTSIZE"))
                {
                    // float.Parse uses the current culture, so whether '.' or ',' is the decimal
                    // separator depends on the machine; a bad value throws and leaves FontSize
                    // unchanged.
                    FontSize = float.Parse(input.Substring(input.LastIndexOf('=') + 1));
                }
                if (swRead == 1
                    && input.ToUpper().Contains("TIMEOUTSCHLOSS"))
                {
                    m_TimeOutSchloss = int.Parse(input.Substring(input.LastIndexOf('=') + 1));
                }
                if (swRead == 1
                    && input.ToUpper().Contains("LOGWAITERKEY"))
                {
                    m_logwaiterkey = int.Parse(input.Substring(input.LastIndexOf('=') + 1));
                }
                if (swRead == 1
                    && input.ToUpper().Contains("USEOLDADDIMATVERSION"))
                {
                    // Only the exact text "1" after the last '=' sets true; "1 " with a trailing
                    // space or "true" gives false.
                    if (input.Substring(input.LastIndexOf('=') + 1) == "1")
                    {
                        m_UseOldAddimatVersion = true;
                    }
                    else
                    {
                        m_UseOldAddimatVersion = false;
                    }
                }
                if (swRead == 1
                    && input.ToUpper().Contains("SHOWARTIKELNUMMER"))
                {
                    if (input.Substring(input.LastIndexOf('=') + 1) == "1")
                    {
                        bShowArtikelNummerInList = true;
                    }
                    else
                    {
                        bShowArtikelNummerInList = false;
                    }
                }
                // This check runs after the key checks, so a line holding both '[' and a key has
                // already been applied. Lines containing '[' end the [MASKE] section; a
                // [MICROTRONIC] header also starts that section.
                if (swRead == 1 && input.ToUpper().Contains("["))
                {
                    swRead = input.Trim() == "[MICROTRONIC]" ? 2 : 0;
                    return;
                }
                // Runs after the '[' check, so a HEADER= line that also contains '[' ends the
                // section without being added; other HEADER= lines are appended in file order.
                if (swRead == 1
                    && input.ToUpper().Contains("HEADER="))
                {
                    headerList.Add(input.Substring(input.LastIndexOf('=') + 1));
                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "readParamValues", ex.Message, "clsReadini"));
            }
        }

       

        public bool ShowArtikelNummerInList
        {
            get { return bShowArtikelNummerInList; }
        }

        public Hashtable HashOMWS
        {
            get { return hashOMWS; }
        }

        public Hashtable HastWSOM
        {
            get { return hashWSOM; }
        }

        /// <summary>
        /// Returns the internal 16-slot array; slots beyond the WS lines read are null.
        /// </summary>
        public string[] WSArray
        {
            get { return arWS; }
        }

        public string PathOfMaske
        {
            get { return pathofmaske; }
        }

        public string PathOfComFile
        {
            get { return pathofcomfile; }
        }

        public string Baud
        {
            get { return baud; }
        }

        public string ComPort
        {
            get { return comport; }
        }

        /// <summary>
        /// Returns a new empty list if headerList is null, otherwise the internal list itself, so
        /// changes a caller makes affect this object.
        /// </summary>
        public List<string> HeaderList
        {
            get 
            {
                if (headerList == null)
                {
                    return new List<string>();
                }
                else
                {
                    return headerList;
                }
            }
        }

        public bool UseOldAddimatVersion
        {
            get { return m_UseOldAddimatVersion; }
        }
        #endregion
    }
}
