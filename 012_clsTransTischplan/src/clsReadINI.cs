/*
 * Reads a settings text file line by line and keeps the value of a LANGUAGE= entry that appears
 * after a line whose trimmed text is [NLS]. All reading happens in the constructor, and Language
 * only reports the stored result, using "D" when nothing was read.
 */
using System;
using System.IO;

namespace clsTransTischplan
{
    class clsReadINI
    {
        string language = string.Empty;
        /// <summary>
        /// Stays 0 until the [NLS] line is seen, then stays 1 for the rest of the file, so
        /// LANGUAGE= lines in any later section still count.
        /// </summary>
        int swRead = 0;

        public bool FilenotExist;
        private void readParamValues(string input)
        {
            if (input.Trim() == "[NLS]" && swRead == 0)
                swRead = 1;
            else
            {
                if (swRead == 1)
                {
                    if (input.ToUpper().Contains("LANGUAGE="))
                    {
                        // Keeps everything after the last '=' in upper case, e.g. "language=fr"
                        // gives "FR"; a later matching line overwrites an earlier one.
                        language = input.Substring(input.LastIndexOf('=') + 1).ToUpper();
                    }
                }
            }
        }

        public clsReadINI(string Filename)
        {
            //try catch baut Fehler bei nicht vorhandener Datei und nachfolgenden Leserversuchen
            try
            {
                if (File.Exists(Filename))
                {
                    StreamReader in_s = new StreamReader(Filename);
                    string input;
                    while ((input = in_s.ReadLine()) != null)
                    {
                        readParamValues(input);
                    }
                    in_s.Close();
                }
                else
                {
                    // Set to true only when the file is absent.
                    FilenotExist = true;
                }

            }
            catch (Exception)
            {
                FilenotExist = false;
            }
        }


        public string Language
        {
            get
            {
                // With no value read this gives "D"; otherwise the trimmed value, e.g. " F " gives
                // "F".
                if (language == string.Empty) return "D";
                if (language.Length == 0) return "D";
                return language.Trim();
            }
        }
    }
}
