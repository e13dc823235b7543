/*
 * Reads SQL server, database, user and password settings from the [TISCHPLAN] section of an ini
 * file. The constructor passes each line to readParamValues; once a trimmed line equals
 * [TISCHPLAN] while still outside, swRead becomes 1 and never returns to 0, so every later line,
 * even under another header, is searched for the four keys. Matching is by case-insensitive
 * substring including '=', the value is the text after the last '=', and the getters trim it.
 */
using System;
using System.IO;

namespace AlmeDex
{
    class clsReadIniParam
    {
        #region Variablen

        private string servername = string.Empty;
        private string databasename = string.Empty;
        private string username = string.Empty;
        private string password = string.Empty;

        private int swRead = 0;

        /// <summary>
        /// True when the file is missing; an exception while reading stops the loop and leaves it
        /// false, and the values read so far are kept.
        /// </summary>
        public bool FilenotExist = false;

        #endregion

        #region Defaultkonstruktor

        public clsReadIniParam(string Filename)
        {
            try
            {
                if (File.Exists(Filename))
                {
                    StreamReader sr = System.IO.File.OpenText(Filename);

                    string input = null;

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
         
            //Eingabe aus Editor -> Einlesen Pos-Protokoll - Pos-init.ini
            if (input.Trim() == "[TISCHPLAN]"
                && swRead == 0)
            {
                swRead = 1;
            }
            else
            {
                // A key may appear anywhere in the line, so e.g. "XSQLSERVER=abc" also sets the
                // server; a later match overwrites an earlier one.
                if (swRead == 1
                    && input.ToUpper().Contains("SQLDATENBANK="))
                {
                    databasename = input.Substring(input.LastIndexOf('=') + 1);
                }
                if (swRead == 1
                    && input.ToUpper().Contains("SQLSERVER="))
                {
                    servername = input.Substring(input.LastIndexOf('=') + 1);
                }
                if (swRead == 1
                    && input.ToUpper().Contains("SQLUSER="))
                {
                    username = input.Substring(input.LastIndexOf('=') + 1);
                }
                if (swRead == 1
                    && input.ToUpper().Contains("SQLPW="))
                {
                    password = input.Substring(input.LastIndexOf('=') + 1);
                }
            }

        }

        #endregion

        public string Server
        {
            get { return servername.Trim(); }
        }

        public string Datenbank
        {
            get { return databasename.Trim(); }
        }

        public string UserName
        {
            get { return username.Trim(); }
        }

        public string Password
        {
            get { return password.Trim(); }
        }

        
    }
}
