/*
 * Reads database settings from an INI-style text file in the constructor, passing each line to
 * readParamValues, which only acts inside a [SQL] section. There SQLSERVER= gives the server name,
 * while SQLDATENBANK= and SQLDATENBANKLI= each give a name and a path separated by a semicolon.
 * Settings not found stay null. A missing file sets nothing, and read errors are swallowed rather
 * than thrown.
 */
using System;
using System.Windows.Forms;
using System.IO;

namespace DorraVo
{
    class clsReadIni
    {
        private string _sqlServer;
        private string _sqlDatenbank;
        private string _sqlDataPath;
        private string _sqlDatenbankLi;
        private string _sqlDataPathLi;

        public string SqlServer
        {
            get { return _sqlServer; }
            set { _sqlServer = value; }
        }
        public string SqlDatenbank
        {
            get { return _sqlDatenbank; }
            set { _sqlDatenbank = value; }
        }
        public string SqlDataPath
        {
            get { return _sqlDataPath; }
            set { _sqlDataPath = value; }
        }

        public string SqlDatenbankLi
        {
            get { return _sqlDatenbankLi; }
            set { _sqlDatenbankLi = value; }
        }
        public string SqlDataPathLi
        {
            get { return _sqlDataPathLi; }
            set { _sqlDataPathLi = value; }
        }
        
        /// <summary>
        /// Section state carried across lines: 0 outside, 1 inside [SQL]. Only the exact, trimmed,
        /// case-sensitive line [SQL] opens the section, and any later line containing [ closes it.
        /// </summary>
        int swRead = 0;

        bool FilenotExist = false;
        

        public clsReadIni( string Filename)
        {
            try
            {
                if (System.IO.File.Exists(Filename))
                {
                    StreamReader stream = System.IO.File.OpenText(Filename);
                    String input;
                    while ((input = stream.ReadLine()) != null)
                    {
                        readParamValues(input);
                    }

                    stream.Close();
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

                if ((input.Trim() == "[SQL]") && (swRead == 0))
                {
                    swRead = 1;
                    return;
                }

                if ((swRead == 1) && (input.Trim().ToUpper().StartsWith("REM")))
                {
                    //do nothing; 
                    return;
                }

                if ((swRead == 1) && (input.ToUpper().Contains("[")))
                {
                    swRead = 0;
                    return;
                }

                // Keys match anywhere in the upper-cased line, and SQLDATENBANK= cannot match an
                // SQLDATENBANKLI= line because LI comes before the equals sign. The value is
                // everything after the last =, and SQLSERVER is not trimmed.
                if ((swRead == 1) && (input.ToUpper().Contains("SQLSERVER=")))
                {
                    _sqlServer = input.Substring(input.LastIndexOf('=') + 1);
                }

                if ((swRead == 1) && (input.ToUpper().Contains("SQLDATENBANK=")))
                {
                    string valStr = input.Substring(input.LastIndexOf('=') + 1);
                    // A value without a semicolon throws at id[1], and the catch swallows it, so
                    // the name is set while the path keeps its old value.
                    string[] id = valStr.Split(';');
                    _sqlDatenbank = id[0].Trim();
                    _sqlDataPath = id[1].Trim();
                }

                if ((swRead == 1) &&(input.ToUpper().Contains("SQLDATENBANKLI=")))
                {
                    string valStr = input.Substring(input.LastIndexOf('=') + 1);
                    string[] id = valStr.Split(';');
                    _sqlDatenbankLi = id[0].Trim();
                    _sqlDataPathLi = id[1].Trim();
                }
                
            }
            catch (Exception)
            {
            
            }
        }

       
        
    }
}
