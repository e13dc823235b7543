/*
 * Exchanges plain-text command files through a folder: the WriteKasseFile overloads create
 * maske-code files, and the ReadKasseFile overloads parse code-maske files, back them up, raise
 * OrdermanFileEvent and then delete or move them. Reading splits a file into up to two header
 * lines, returned as an array, and, after a recognised instruction keyword, the remaining lines,
 * collected in the static list exposed by List. The methods share the static reader, writer, list
 * and blisteinlesen flag, and the readers of code-maske and arv files reset list and the flag on
 * entry, so List reflects only the most recent such read. Backups with the .sav extension can be
 * restored by CopyOrdermanSaveFileToOriginal and removed by DeleteFiles.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Threading;
using System.Collections;


namespace AlmeDex
{
    class KassePelrivexFilePCOM
    {
        //Codemaskenlogik für Orderman
        //Überschreiben einer vorhandenen Datei
        //Verschieben nach dem Einlesen in die Seite
        #region variablen

        private static System.IO.StreamWriter sw;
        /// <summary>
        /// Shared by every reader method; each opens a new reader here and closes it in its finally
        /// block, which also runs on early returns from inside the try.
        /// </summary>
        private static System.IO.StreamReader sr;
        /// <summary>
        /// Lines after the instruction keyword from the latest ReadKasseFile or
        /// ReadOrdermanArtikelFile call; those methods assign a fresh list at their start rather
        /// than clearing this one.
        /// </summary>
        private static List<string> list;

        /// <summary>
        /// True once an instruction keyword has been seen in the current file; from then on each
        /// line goes to list instead of the header array.
        /// </summary>
        private static bool blisteinlesen = false;

        private static frmMaskenMain _frmOM;
        #endregion


        public static frmMaskenMain FrmOM
        {
            get { return _frmOM; }
            set { _frmOM = value; }
        }

       
        public static event KassePelrivexFileHandler OrdermanFileEvent;
        /// <summary>
        /// Raises OrdermanFileEvent only when a handler is attached; the ReadKasseFile overloads
        /// call it after backing up a processed file and before deleting it.
        /// </summary>
        public static void OnOrdermanFileEvent(object o, KassePelrivexFileArgs e)
        {
            if (OrdermanFileEvent != null)
            {
                OrdermanFileEvent(o, e);
            }
        }




        /// <summary>
        /// Checks for the input file that ReadKasseFile(ws) reads: code-maske plus the trimmed ws
        /// plus .txt under clsVariablen.GetPath, e.g. ws " 3 " gives code-maske3.txt.
        /// </summary>
        public static bool CheckCodeMaskeFile(string ws)
        {
            string filename = clsVariablen.GetPath + "code-maske" + ws.Trim() + ".txt";
            return File.Exists(filename);
        }

        #region Schreiben

        /// <summary>
        /// Writes text as a single line to maske-code[-hwd]&lt;ws&gt;.txt in clsVariablen.Path, or
        /// in the current directory when Path is empty, using code page 1252; it first waits for
        /// any existing file of that name to disappear.
        /// </summary>
        public static void WriteKasseFile(string text, string ws)
        {
            //Dateipfade anlegen
            string a;

            if (clsVariablen.Path.Length > 0)
            {
                a = clsVariablen.Path + "\\";
            }
            else
            {
                a = System.Environment.CurrentDirectory + "\\";
            }

            string writeToAn = string.Empty;
            // writeToAnotherFile is a one-shot switch: it adds "-hwd" to this write's file name
            // and the finally block resets it, so a caller must set it again before each write
            // that needs the -hwd file.
            if (clsVariablen.writeToAnotherFile)
                writeToAn = "-hwd";

            //Dateipfade anlegen
            string myFile = a + "maske-code" + writeToAn + ws.Trim() + ".txt";
            //Hauptdatei muss anschließend wieder auf false gesetzt werden!
            
            
            //gibt es die Datei schon?
            while (File.Exists(myFile))
            {
                // Polls every 10 ms with no time limit, so the call blocks until the earlier file
                // of the same name is gone.
                Thread.Sleep(10);
            }

            // The writer is kept in the static sw field; the finally block closes it on every path
            // out of the try.
            sw = new StreamWriter(myFile, false, System.Text.Encoding.GetEncoding(1252));

            try
            {
                // Uses code page 1252, like the other overloads.
                sw.WriteLine(text);
            }
            catch (IOException e)
            {
                // On an I/O error the partial file is closed and deleted and the whole write is
                // retried by calling this method again. The retry runs inside this catch, before
                // this call's finally, so writeToAnotherFile is still set and the retry targets
                // the same -hwd or plain path.
                WriteLog.WriteLogFile("IO-Excption: " + e.Message);
                sw.Close();
                File.Delete(myFile);
                WriteKasseFile(text, ws);
            }
            catch (Exception e)
            {
                // Other exceptions are logged and not retried.
                WriteLog.WriteLogFile(e.Message);
            }
            finally
            {
                clsVariablen.writeToAnotherFile = false;
                sw.Close();
            }

        }

        //Doppeltes schreiben in die Datei, Artikelinformationen und Aktion
        public static void WriteKasseFile(string text, string text2, string ws)
        {
            //Dateipfade anlegen
            string computername = string.Empty;

            // Unlike the single-line overload, this one always builds the path from
            // clsVariablen.GetPath and, on an I/O error, only logs instead of deleting and
            // retrying.
            if (clsVariablen.writeToAnotherFile)
                computername = "-hwd";

            //Dateipfade anlegen
            string myFile = clsVariablen.GetPath + "maske-code" + computername + ws.Trim() + ".txt";
            //Hauptdatei muss anschließend wieder auf false gesetzt werden!
            
            //gibt es die Datei schon?
            while (File.Exists(myFile))
            {
                Thread.Sleep(10);
            }
            //Textcodierung einmal anpassen
            sw = new StreamWriter(myFile, false, System.Text.Encoding.GetEncoding(1252));

            try
            {
                sw.WriteLine(text);
                // Writes two lines: text, then text2 with clsVariablen.strDelimit appended; e.g.
                // text "A" and text2 "B" give the line A and then B followed by the delimiter.
                sw.WriteLine(text2 + clsVariablen.strDelimit);//zusätzliche Informationen

            }
            catch (IOException e)
            {
                WriteLog.WriteLogFile(e.Message);
            }
            catch (Exception e)
            {
                WriteLog.WriteLogFile(e.Message);
            }
            finally
            {
                clsVariablen.writeToAnotherFile = false;
                sw.Close();
            }
        }

        /// <summary>
        /// Writes text as the first line and each entry of list on its own line, in list order. The
        /// list parameter hides the static list field, so this method neither reads nor changes the
        /// lines collected by the readers.
        /// </summary>
        public static void WriteKasseFile(string text, List<string> list, string ws)
        {
            //Dateipfade anlegen
            string computername = string.Empty;

            if (clsVariablen.writeToAnotherFile)
                computername = "-hwd";

            //Dateipfade anlegen
            string myFile = clsVariablen.GetPath + "maske-code" + computername + ws.Trim() + ".txt";
            //Hauptdatei muss anschließend wieder auf false gesetzt werden!
            
            //gibt es die Datei schon?
            while (File.Exists(myFile))
            {
                Thread.Sleep(10);
            }
            //Textcodierung einmal anpassen
            sw = new StreamWriter(myFile, false, System.Text.Encoding.GetEncoding(1252));

            try
            {
                sw.WriteLine(text);

                foreach (string r in list)
                {
                    sw.WriteLine(r);//zusätzliche Informationen
                }

            }
            catch (IOException)
            {
                // On an I/O error the partial file is closed, deleted and rewritten by a recursive
                // call without logging; as in the first overload, the retry still sees
                // writeToAnotherFile unchanged.
                sw.Close();
                File.Delete(myFile);
                WriteKasseFile(text, list, ws);
            }
            catch (Exception e)
            {
                WriteLog.WriteLogFile(e.Message);
            }
            finally
            {
                clsVariablen.writeToAnotherFile = false;
                sw.Close();
            }
        }
        #endregion
        
        #region Lesen

        public static void Test()
        { 
            
        }

        /// <summary>
        /// Reads the given file and returns a two-element array: slot 0 holds the first line and
        /// slot 1 the second, unless a list keyword on the first line sends the later lines to
        /// list. Result codes in slot 0: "KEINEDATEI" when the file is missing or empty or holds a
        /// PRINT-DS keyword, and "FILESPERRE" on an IOException. On every outcome the finally block
        /// hands list to om.KasseDaten.KasseList if that list is already non-null.
        /// </summary>
        public static string[] ReadKasseFile(string filename,string ws, PelrivexKasseDevice om)
        {
            bool blisartikelduplikat = false;
            bool bFirstRow = false;
            bool bduplikateArtikel = false;
            string inst = string.Empty;
            // Reset on entry because the flag is static and an earlier read that ended in an
            // exception leaves it set.
            blisteinlesen = false;

            string[] OrdMain = new string[2];
            OrdMain[0] = string.Empty;
            OrdMain[1] = string.Empty;
            // A new list is created per call, so a reference obtained earlier through List keeps
            // the old lines.
            list = new List<string>();


            try
            {
                //Dateipfade anlegen
                FileInfo fi = new FileInfo(filename);
                
                // The && short-circuits, so fi.Length is read only for an existing file; a
                // zero-length file is reported like a missing one.
                if (File.Exists(filename) && (fi.Length > 0))
                {
                    int mycount = 0;
                    sr = new StreamReader(filename, System.Text.Encoding.GetEncoding(1252));
                    string text = string.Empty;

                    // ReadLine returns null at end of file; lines are stored untrimmed in the
                    // array and in list, and only the keyword tests trim and upper-case them.
                    while ((text = sr.ReadLine()) != null)
                    {
                        if (!bFirstRow)
                        {
                            // Only the first line sets inst, trimmed and upper-cased; the
                            // REFRESH-ARV branch can overwrite it later.
                            inst = text.Trim().ToUpper();
                        }

                        bFirstRow = true;

                        if (blisteinlesen)
                        {
                            list.Add(text);
                        }
                        else
                        {
                            OrdMain[mycount] = text;

                            mycount++;
                            // Without a list keyword on the first line, the second line fills slot
                            // 1 and the loop stops here, before that line is tested against the
                            // keywords; e.g. lines "X" and "PRINT-DS1" give slot 0 "X", slot 1
                            // "PRINT-DS1" and no print handling.
                            if (mycount > 1)
                            {
                                break;
                            }
                           
                        }

                        // Keyword tests run for every line that is read, including lines already
                        // added to list, so a PRINT-DS or REFRESH-ARV line anywhere in the list
                        // section still sets its flag.
                        if (text.Trim().ToUpper() == "SHOW-DBOXMESSAGEEMPFANGEN")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXORDISP")
                        {
                            
                        }
                        else if (text.Trim().ToUpper() == "PRINT-DS1")
                        {
                            // PRINT-DS1 to PRINT-DS9 do not start list mode; they mark the file to
                            // be moved aside instead of processed.
                            bduplikateArtikel = true;
                        }
                        else if (text.Trim().ToUpper() == "PRINT-DS2")
                        {
                            bduplikateArtikel = true;
                        }
                        else if (text.Trim().ToUpper() == "PRINT-DS3")
                        {
                            bduplikateArtikel = true;
                        }
                        else if (text.Trim().ToUpper() == "PRINT-DS4")
                        {
                            bduplikateArtikel = true;
                        }
                        else if (text.Trim().ToUpper() == "PRINT-DS5")
                        {
                            bduplikateArtikel = true;
                        }
                        else if (text.Trim().ToUpper() == "PRINT-DS6")
                        {
                            bduplikateArtikel = true;
                        }
                        else if (text.Trim().ToUpper() == "PRINT-DS7")
                        {
                            bduplikateArtikel = true;
                        }
                        else if (text.Trim().ToUpper() == "PRINT-DS8")
                        {
                            bduplikateArtikel = true;
                        }
                        else if (text.Trim().ToUpper() == "PRINT-DS9")
                        {
                            bduplikateArtikel = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-DBOXREDISP")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-DBOXWEDISPR")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-ZLGWAE")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-ZLGZART")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXHKS")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-TISCH")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-TISCH-SOFORT")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-TISCH-PGUP")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-TISCH-PGDN")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXMBDISP")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-GANAMEZI")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-SPLITT1")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXKIDISP")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXMESSAGESENDEN")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-ARV")
                        {
                            // REFRESH-ARV also forces inst to REFRESH-ARV, which makes
                            // CopyInstFile skip the .sav backup and makes CopyArtikelFile copy to
                            // arv.
                            blisteinlesen = true;
                            blisartikelduplikat = true;
                            //instructentfernen
                            inst = "REFRESH-ARV";
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXBEILAGEN")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXZLDISP")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXKEDISP")
                        {
                            blisteinlesen = true;
                        }
                        
                    }
                    sr.Close();

                    if (bduplikateArtikel)
                    {
                        //drucker 5 duplikate
                        string savfilename = string.Empty;
                        // A PRINT-DS file is moved to PC-OM<ws>.txt in
                        // clsVariablen.GetPathOfKasse(false), replacing an existing one, with ws
                        // left untrimmed here; it is not backed up, no event is raised, and the
                        // caller gets "KEINEDATEI" even though the file existed.
                        savfilename = clsVariablen.GetPathOfKasse(false) + "PC-OM" + ws + ".txt";

                        if (File.Exists(savfilename))
                            File.Delete(savfilename);

                        File.Move(filename, savfilename);
                        // After the move the source no longer exists, and File.Delete does not
                        // throw for a missing file.
                        File.Delete(filename);
                        OrdMain[0] = "KEINEDATEI";
                        // This return still runs the finally block, so list reaches om before the
                        // method leaves.
                        return OrdMain;
                    }
                    else
                    {
                        // The backup and the ARV copy are made before the event is raised and
                        // before the file is deleted.
                        CopyInstFile(filename, inst,clsVariablen.GetPath, ws);

                        if (blisartikelduplikat)
                        {

                            //Wenn Instruction nm "Reread" ist,
                            //dann mache eine Kopie in arv Datei
                            CopyArtikelFile(filename, inst, clsVariablen.GetPath, ws);
                            blisartikelduplikat = false;
                        }

                        // Event auslösen
                        OnOrdermanFileEvent(new object(), new KassePelrivexFileArgs(OrdMain[0], "PC", ws));
                        
                        // Runs only after the handlers have returned; an exception thrown by a
                        // handler is caught below and leaves the file undeleted.
                        File.Delete(filename);
                        blisteinlesen = false;
                    }


                }
                else
                {
                    OrdMain[0] = "KEINEDATEI";
                    return OrdMain;
                }

            }
            catch (System.IO.IOException)
            {
                if (sr != null)
                    sr.Close();

                // Any IOException during the read, the copies, the move or the delete yields
                // "FILESPERRE".
                OrdMain[0] = "FILESPERRE";
                return OrdMain;
            }
            catch (Exception)
            {
                // Other exceptions are swallowed without logging, and the partly filled array is
                // returned.
                if (sr != null)
                    sr.Close();
            }
            finally
            {
                // KasseList is replaced only when it already holds a list; a null KasseList stays
                // null.
                if (om.KasseDaten.KasseList != null)
                {
                    om.KasseDaten.KasseList = list;
                }
                if (sr != null)
                    sr.Close();
            }
            return OrdMain;
        }
       

        /// <summary>
        /// Same parsing as the overload above, but for the fixed file code-maske&lt;ws&gt;.txt
        /// under clsVariablen.GetPath and with these differences: there is no break after the
        /// second header line, no PRINT-DS handling, a partly different keyword set
        /// (SHOW-DBOXORDISP starts list mode here), an empty file is processed rather than reported
        /// missing, exceptions are logged, and no om list is updated.
        /// </summary>
        public static string[] ReadKasseFile(string ws)
        {
            bool blisartikelduplikat = false;
            bool bFirstRow = false;
            string inst = string.Empty;
            blisteinlesen = false;
            string filename = clsVariablen.GetPath + "code-maske" + ws.Trim() + ".txt";
            string[] OrdMain = new string[2];
            OrdMain[0] = string.Empty;
            OrdMain[1] = string.Empty;
            list = new List<string>();

            try
            {
                //Dateipfade anlegen
                if (File.Exists(filename))
                {
                    int mycount = 0;
                    sr = new StreamReader(filename, System.Text.Encoding.GetEncoding(1252));
                    string text = string.Empty;


                    while ((text = sr.ReadLine()) != null)
                    {
                        if (!bFirstRow)
                        {
                            inst = text.Trim().ToUpper();
                        }

                        bFirstRow = true;


                        if (blisteinlesen)
                        {
                            list.Add(text);
                        }
                        else
                        {
                            OrdMain[mycount] = text;
                            mycount++;

                        }

                        if (text.Trim().ToUpper() == "SHOW-DBOXMESSAGEEMPFANGEN")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXORDISP")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOX3BUTTONS")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXREDISP")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-TISCH")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-TISCH-SOFORT")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-TISCH-PGUP")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-TISCH-PGDN")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXREDRUCK")
                        {

                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-GANAMEZI")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXTISCHFUNKTIONEN")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXSPLITT")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXKIDISP")
                        {
                            blisteinlesen = true;
                        }
                        else if (text.Trim().ToUpper() == "REFRESH-ARV")
                        {
                            blisteinlesen = true;
                            blisartikelduplikat = true;
                            //instructentfernen
                            inst = "REFRESH-ARV";
                        }
                        else if (text.Trim().ToUpper() == "SHOW-DBOXBEILAGEN")
                        {
                            blisteinlesen = true;
                        }

                    }
                    sr.Close();

                    // Backs up the file to code-maske<ws>.sav unless inst is one of CopyInstFile's
                    // excluded instructions; an empty inst from an empty file is backed up too.
                    CopyInstFile(filename, inst,clsVariablen.GetPath,ws);

                    if (blisartikelduplikat)
                    {
                     

                        //Wenn Instruction nm "Reread" ist,
                        //dann mache eine Kopie in arv Datei
                        CopyArtikelFile(filename, inst,clsVariablen.GetPath, ws);
                        blisartikelduplikat = false;
                    }

                    // Event auslösen
                    OnOrdermanFileEvent(new object(), new KassePelrivexFileArgs(OrdMain[0], "PC",ws));
                    // Runs after the event handlers have returned, so they can still open the
                    // file; list keeps the extracted lines after deletion.
                    File.Delete(filename);
                    blisteinlesen = false;

                }
                else
                {
                    OrdMain[0] = "KEINEDATEI";
                    return OrdMain;
                }

            }
            catch (System.IO.IOException ex)
            {
                if (sr != null)
                    sr.Close();
                WriteLog.OnLogFileEvent(
                  new object(), new LogFileArgs(ex, "ReadOrdermanFile-IOException", ex.Message, "OrdermanFilePCOM"));
                OrdMain[0] = "FILESPERRE";
       
                return OrdMain;
            }
            catch (Exception ex)
            {
                if (sr != null)
                    sr.Close();
                // Other exceptions are logged, and the partly filled array is returned like a
                // normal result.
                WriteLog.OnLogFileEvent(
                 new object(), new LogFileArgs(ex, "ReadOrdermanFile-Allgemeine Exception", ex.Message, "OrdermanFilePCOM"));
            }
            finally
            {
                if (sr != null)
                    sr.Close();
            }
            return OrdMain;
        }
        #endregion
        
        #region Dateicopy
        /// <summary>
        /// Copies filename to arv&lt;ws&gt;.txt when inst is exactly REFRESH-ARV and to
        /// are&lt;ws&gt;.txt otherwise, overwriting the target. Both readers here call it only
        /// after forcing inst to REFRESH-ARV, so from them the copy goes to arv, the file
        /// ReadOrdermanArtikelFile reads back. Errors are logged, not thrown.
        /// </summary>
        public static void CopyArtikelFile(string filename, string inst, string path, string ws)
        {
            try
            {
                if (File.Exists(filename))
                {
                    string myDestination = String.Empty;
                    //Dateipfade anlegen

                    if (inst == "REFRESH-ARV")
                    {
                        myDestination = path + "arv" + ws.Trim() + ".txt";
                    }
                    else
                    {
                        myDestination = path + "are" + ws.Trim() + ".txt";
                    }
                 
                    File.Copy(filename, myDestination, true);
                }
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile(ex.Message + " " + filename);
            }
        }

        /// <summary>
        /// Saves filename as code-maske&lt;ws&gt;.sav in path, overwriting any older backup, except
        /// for the instructions in the switch, which return without copying; e.g. inst
        /// "REFRESH-TISCH" is backed up and "REFRESH-ARV" is not. The comparison is exact, so inst
        /// must already be trimmed and upper-cased, as the readers pass it.
        /// </summary>
        public static void CopyInstFile(string filename, string inst, string path, string ws)
        {
            try
            {
                if (File.Exists(filename))
                {
                    string myDestination = String.Empty;
                    //Einstruction Sicherung
                    switch (inst)
                    {
                        case "REFRESH-ARE": return; 
                        case "REFRESH-ARV": return;
                        case "SHOW-DBOXREDISP": return;
                        case "SHOW-DBOXORDISP": return;
                        case "TESTORDERMANEXE": return;
                    };
                    //Dateipfade anlegen

                    myDestination = path + "code-maske" + ws.Trim() + ".sav";
                    File.Copy(filename, myDestination, true);
                }

            }
            
            catch (Exception ex)
            {
                WriteLog.WriteLogFile(ex.Message + " " + filename);
            }
        }

        /// <summary>
        /// Exposes the static list itself, not a copy, as left by the last read; it is null until
        /// ReadKasseFile or ReadOrdermanArtikelFile has run once.
        /// </summary>
        public static List<string> List
        {
            get { return list; }
        }

        #endregion

        /// <summary>
        /// Builds a table from orderman-tasten&lt;ws&gt;.ini, with ws not trimmed. Lines up to and
        /// including the first one containing ORDERMAN-TASTEN (case-sensitive) are ignored, and
        /// each later non-empty line is split on single spaces into key, Art and Element; e.g. "12
        /// A B" adds key "12" with Art "A" and Element "B". A missing file returns an empty table.
        /// </summary>
        public static Hashtable ReadOrdermanArtikelFileMenuCard(string ws)
        {
            bool bflag = false;
            blisteinlesen = false;

            string filename = clsVariablen.GetPath + "orderman-tasten" + ws + ".ini";
            Hashtable har = new Hashtable();

            try
            {
                //Dateipfade anlegen
                if (File.Exists(filename))
                {
                    sr = new StreamReader(filename, System.Text.Encoding.GetEncoding(1252));
                    
                    string text = string.Empty;
                    
                    while ((text = sr.ReadLine()) != null)
                    {
                        // Any line containing REM in any case is skipped, wherever it occurs, so a
                        // data line with those letters inside a word is skipped as well.
                        if (text.ToUpper().Contains("REM"))
                        { 
                        
                        }
                        else
                        {
                            if (bflag)
                            {
                                if (text != string.Empty)
                                {
                                    string[] arr = text.Split(' ');
                                    // A line with fewer than three fields, or a repeated key,
                                    // throws; the catch logs it and returns the entries added so
                                    // far. Two spaces in a row produce an empty field between
                                    // them.
                                    har.Add(arr[0].Trim(), new KassePelrivexArtikelMenu(arr[1].Trim(), arr[2].Trim()));
                                }
                            }

                            // Checked after the add, so the marker line itself is never parsed as
                            // an entry.
                            if (text.Contains("ORDERMAN-TASTEN"))
                            {
                                bflag = true;
                            }
                        }

                        
                    }
                }
                else return new Hashtable();
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile(ex.Message + " " + filename);
            }
            finally
            {
                if (sr != null)
                    sr.Close();
            }
            return har;
           

        }




        /// <summary>
        /// Reloads list from arv&lt;ws&gt;.txt, the copy made by CopyArtikelFile: lines after a
        /// REFRESH-ARV line go to list, and earlier lines go into a local array that is discarded.
        /// Returns false only when the file is missing; on an exception it logs and still returns
        /// true. The file is not deleted.
        /// </summary>
        public static bool ReadOrdermanArtikelFile(string ws)
        {

            blisteinlesen = false;
            string filename = clsVariablen.GetPath + "arv" + ws.Trim() + ".txt";
            string[] OrdMain = new string[2];
            OrdMain[0] = string.Empty;
            OrdMain[1] = string.Empty;
            list = new List<string>();

            try
            {
                //Dateipfade anlegen
                if (File.Exists(filename))
                {
                    int mycount = 0;
                    sr = new StreamReader(filename, System.Text.Encoding.GetEncoding(1252));
                    string text = string.Empty;


                    while ((text = sr.ReadLine()) != null)
                    {
                        if (blisteinlesen)
                        {
                            list.Add(text);
                        }
                        else
                        {
                            OrdMain[mycount] = text;
                            mycount++;

                        }


                        if (text.Trim().ToUpper() == "REFRESH-ARV")
                        {
                            blisteinlesen = true;
                        }
                    }
                }
                else return false;


            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile(ex.Message + " " + filename);

            }
            finally
            {
                if (sr != null)
                    sr.Close();

                blisteinlesen = false;
            }

            return true;
        }



        /// <summary>
        /// Deletes every file whose extension is .sav in any letter case, in clsVariablen.Path or,
        /// when that is empty, the current directory; exceptions from Directory.GetFiles or
        /// File.Delete reach the caller.
        /// </summary>
        public static void DeleteFiles()
        {
            string myFile;

            if (clsVariablen.Path.Length > 0)
            {
                myFile = myFile = clsVariablen.Path + "\\";
            }
            else
            {
                myFile = System.Environment.CurrentDirectory + "\\";
            }

            //Es dürfen nur die gelöscht werden, die nicht mehr gebraucht werden
            string[] dir = Directory.GetFiles(myFile);

            foreach (string s in dir)
            {
                FileInfo fi = new FileInfo(s);

                if (fi.Extension.ToLower() == ".sav")
                {
                    File.Delete(s);
                }
            }
        }

        /// <summary>
        /// Deletes Maske-Code&lt;ws&gt;.txt, without the -hwd suffix, from clsVariablen.Path or the
        /// current directory; errors are logged.
        /// </summary>
        public static void DeleteOMPCFile(string ws)
        {
            string file = string.Empty;
            string myFile = string.Empty;

            if (clsVariablen.Path.Length > 0)
            {
                myFile = myFile = clsVariablen.Path + "\\";
            }
            else
            {
                myFile = System.Environment.CurrentDirectory + "\\";
            }

         
            try
            {
                file = myFile + "Maske-Code" + ws.Trim() + ".txt";
                if (File.Exists(file))
                    File.Delete(file);
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile(ex.Message + " " + file);
            }

            
        }

        /// <summary>
        /// Restores the last backup by copying code-maske&lt;ws&gt;.sav over
        /// code-maske&lt;ws&gt;.txt, so the next ReadKasseFile(ws) processes the saved instruction
        /// again; nothing happens when no backup exists.
        /// </summary>
        public static void CopyOrdermanSaveFileToOriginal(string ws)
        {
            string sourcePath = clsVariablen.GetPath + "code-maske" + ws.Trim() + ".sav";
            string destPath = clsVariablen.GetPath + "code-maske" + ws.Trim() + ".txt";

            try
            {
                if (File.Exists(sourcePath))
                {
                    File.Copy(sourcePath, destPath, true);
                }
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile(ex.Message + " " + sourcePath);
            }
        }


    }
}
