/*
 * Builds a shared table of texts keyed by integer: the constructor takes the language from
 * param.ini, chooses the embedded resource text for that code, and adds each non-comment line to
 * the table. TransText looks a number up in that table. Because the table is static, a clsTrans
 * must be constructed before TransText is called, and each new instance replaces the table.
 */
using System;
using System.IO;
using System.Collections;
using clsTransTischplan.Resources;

namespace clsTransTischplan
{
    public class clsTrans
    {
        private static Hashtable htrans;
        public clsTrans()
        {
            // Any entries from an earlier instance are discarded here.
            htrans = new Hashtable();

            clsReadINI ini = new clsReadINI("param.ini");
            ReadTrans(ini.Language);
        }

        private void ReadTrans(string language)
        {
            // An exception while reading lines stops reading and keeps the entries already added.
            try
            {
                string transtringsfile = "";
                switch (language)
                {
                    case "D":
                        transtringsfile = Resource1.trans;
                        break;
                    case "F":
                        transtringsfile = Resource1.transf;
                        break;
                    case "I":
                        transtringsfile = Resource1.transi;
                        break;
                    case "S":
                        transtringsfile = Resource1.transs;
                        break;
                }
                StringReader transtrings = new StringReader(transtringsfile);
                string input;
                while ((input = transtrings.ReadLine()) != null)
                {
                    readTransValues(input);
                }
                transtrings.Close();
            }
            catch (Exception)
            {
            }

        }


        private void readTransValues(string input)
        {
            // Skips any line containing "REM" in any letter case, anywhere in the line.
            if (input.ToUpper().Contains("REM")) return;
            string text = input.Substring(input.LastIndexOf('=') + 1);
            // The first four characters become the key and the text after the last '=' becomes the
            // value, e.g. "0012=Tisch" gives key 12 and "Tisch"; a short line, non-numeric prefix
            // or repeated key throws.
            int key = int.Parse(input.Substring(0, 4));
            htrans.Add(key, text);
        }

        public static string TransText (int key)
        {
            // The Hashtable indexer returns null for a key that is not present.
            return (String)htrans[key];
        }
    }
}
