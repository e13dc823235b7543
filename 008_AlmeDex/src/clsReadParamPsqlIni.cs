/*
 * Reads database settings from the [SQL] section of an ini file and chooses between two key sets
 * by the working directory. If the lower-cased current directory contains "kasseoff", mode 2 uses
 * the local host name as the server and reads SQLDATENBANKOFF=; otherwise mode 1 reads SQLSERVER=
 * and SQLDATENBANK=. Both modes read SQLDB= into PsqlInUse. [SQL] enters the section, any line
 * with '[' leaves it, and REM lines inside it are skipped.
 */
using System;
using System.Net;

namespace AlmeDex
{
    class clsReadParamPsqlIni
    {
        #region Variablen

        private bool _psqlInUse = false;
        private string _sqlServer;
        private string _sqlDatenbank;
        private string _btrvDataPath;

        public bool PsqlInUse { get { return _psqlInUse;} set{ _psqlInUse = value; } }

        public string SqlServer { get { return _sqlServer; } set { _sqlServer = value; } }
        public string SqlDatenbank { get { return _sqlDatenbank; } set { _sqlDatenbank = value; } }
        public string BtrvDataPath { get { return _btrvDataPath; } set { _btrvDataPath = value; } }
        #endregion

        #region Kosntanten
        private int swRead = 0;
        private bool FilenotExist = false;
        private int mode = 0; //1= runmode, 2=offmode
        #endregion

        #region Defaultkonstruktor

        public clsReadParamPsqlIni(string Filename)
        {
            try
            {
                // Evaluated once before reading, so the mode is fixed for the whole file.
                var path = Environment.CurrentDirectory.ToLower();

                if (path.Contains("kasseoff"))
                    mode = 2;
                else
                    mode = 1;

                if (System.IO.File.Exists(Filename))
                {
                    var sr = System.IO.File.OpenText(Filename);

                    string input;

                    while ((input = sr.ReadLine()) != null)
                    {
                        readParamValues(input);
                    }
                    sr.Close();
                }
                else
                {
                    FilenotExist = true;
                }
            }
            catch (Exception)
            {
                FilenotExist = false;
            }
        }


        private void readParamValues(string input)
        {
            try
            {
                //Section in Section X einlesen
                if (input.Trim() == "[SQL]" && swRead == 0)
                {
                    swRead = 1;
                    return;
                }
                //Schau für einen Kommentar
                if (swRead == 1 && input.Trim().ToUpper().StartsWith("REM"))
                {
                    //Hier passiert nichts
                    return;
                }
                // Any '[' ends the section. Because [SQL] is accepted only from swRead 0, a [SQL]
                // line met while already inside leaves the section instead of re-entering it; a
                // later [SQL] line enters it again.
                if (swRead == 1 && input.ToUpper().Contains("["))
                {
                    swRead = 0;
                    return;
                }
                if (swRead == 1 && input.ToUpper().Contains("SQLDB="))
                {
                    var val = input.Substring(input.LastIndexOf('=') + 1);
                    // Only the exact text "1" sets PsqlInUse; any other value, including an empty
                    // one, clears it.
                    if (val == "1")
                        _psqlInUse = true;
                    else
                        _psqlInUse = false;
                }


                if (mode == 1)
                {
                    if (swRead == 1 && input.ToUpper().Contains("SQLSERVER="))
                    {
                        _sqlServer = input.Substring(input.LastIndexOf('=') + 1);
                    }
                    // "SQLDATENBANKOFF=" does not contain "SQLDATENBANK=", so mode 1 ignores the
                    // off key.
                    if (swRead == 1 && input.ToUpper().Contains("SQLDATENBANK="))
                    {
                        // The value must have the form database;path, e.g. "SQLDATENBANK=db1;dir"
                        // gives SqlDatenbank "db1" and BtrvDataPath "dir". Without a ';' the
                        // second index throws after SqlDatenbank was set, and the empty catch
                        // swallows it, so BtrvDataPath keeps its earlier value.
                        string[] valPair = input.Substring(input.LastIndexOf('=') + 1).Split(';');

                        _sqlDatenbank = valPair[0].Trim();
                        _btrvDataPath = valPair[1].Trim();
                    }

                }

                if (mode == 2)
                {
                    if (swRead == 1 && input.ToUpper().Contains("SQLSERVER="))
                    {
                        _sqlServer = input.Substring(input.LastIndexOf('=') + 1);
                        // In mode 2 the file's server value is replaced at once by this machine's
                        // DNS host name, so only the presence of the key matters.
                        _sqlServer = Dns.GetHostName();
                    }
                    if (swRead == 1 && input.ToUpper().Contains("SQLDATENBANKOFF="))
                    {
                        string[] valPair = input.Substring(input.LastIndexOf('=') + 1).Split(';');

                        _sqlDatenbank = valPair[0].Trim();
                        _btrvDataPath = valPair[1].Trim();
                    }
                }
            }
            catch (Exception)
            {
            }

            #endregion
        }
    }
}
