/*
 * Serves the till's database and workstation calls. OpenDatabase with hart 1 creates a
 * clsSqlHandler, and SqlHandler, GetErrorCode and CloseDatabase all go through that one handler,
 * so the open has to come before them. GetPrinterFileName picks a PA*.bew file from the
 * workstation's ws folder. StartMaske runs maske.exe on its own thread. The two comparers both
 * return String.Compare.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.SqlClient;

namespace DorraVo {
    /// <summary>
    /// The result is the culture-sensitive String.Compare.
    /// </summary>
    public class IStringSort : IComparer<string> {
        #region IComparer<string> Member
        int IComparer<string>.Compare(string x, string y) {
            return String.Compare(x, y);
        }
        #endregion
    }

    class compare : IComparer<string> {
        #region IComparer<string> Member
        public int Compare(string obj1, string obj2) {
            return String.Compare(obj1, obj2);
        }
        #endregion
    }

    [Guid("C15AF5B5-9EDE-4400-BF94-F55B46B67159")]
    public class InterfaceIfSqlImplementation : IManagedIFSqlInterface {
        /// <summary>
        /// Carries the workstation number from StartMaske to StartMaskeThread, which reads it once
        /// the thread runs.
        /// </summary>
        private string ws = string.Empty;
        /// <summary>
        /// Set only by OpenDatabase with hart 1; the other database calls use whatever handler it
        /// holds.
        /// </summary>
        private clsSqlHandler _sqlhandler;

        /// <summary>
        /// Sorts the PA*.bew names of the current folder's ws&lt;wsnr&gt; folder. With PA002.bew
        /// and PA001.bew, auswahl 0 or 1 gives PA001.bew and 2 gives PA002.bew; any other auswahl
        /// gives an empty string. No match gives "END".
        /// </summary>
        public string GetPrinterFileName(long auswahl, string wsnr) {
            try {
                string pfile = string.Empty;
                string dir = System.IO.Directory.GetCurrentDirectory() + "\\ws" + wsnr;
                string[] dateien = System.IO.Directory.GetFiles(dir, "PA*.bew");
                if (dateien.Length <= 0)
                    return "END";

                System.Collections.ArrayList dirlist = new System.Collections.ArrayList();

                foreach (string datei in dateien) {

                    string filename = System.IO.Path.GetFileName(datei);
                    dirlist.Add(filename);
                }
                if (dirlist.Count > 0) {
                    dirlist.Sort();
                    if (auswahl == 1 || auswahl == 0) {
                        pfile = (string)dirlist[0];
                    }
                    if (auswahl == 2) {
                        pfile = (string)dirlist[dirlist.Count - 1];
                    }
                } else {
                    pfile = "END";
                }

                return pfile;
            } catch (Exception e) {
                // A failure, such as a missing ws folder, is appended to KassePrinterFile.log in
                // the current folder and answered with an empty string.
                System.IO.StreamWriter ifsLog = new System.IO.StreamWriter("KassePrinterFile.log", true);
                ifsLog.WriteLine(DateTime.Now.ToString() + " Funktion - GetPrinterFileName " + e.Message + " " + e.TargetSite + " " + e.Source);
                ifsLog.Close();
                return String.Empty;
            }
        }

        public void StartMaske(string wsnr) {
            try {
                ws = wsnr;
                // The start runs on a new thread, so StartMaske returns without waiting for it.
                new Thread(new ThreadStart(StartMaskeThread)).Start();
            } catch (Exception ex) {
                MessageBox.Show("Funktion StartMaske: " + ex.Message);
            }
        }

        private void StartMaskeThread() {
            try {
                // maske.exe is taken from the current folder and gets the workstation number as
                // its argument.
                System.Diagnostics.Process.Start(System.IO.Directory.GetCurrentDirectory() + "\\maske.exe", ws);
            } catch (Exception ex) {
                MessageBox.Show("Funktion StartMaske: " + ex.Message);
            }
        }

        /// <summary>
        /// Exceptions from the handler's constructor are swallowed; the answer is the handler's
        /// ErrorNumber, which the tests expect to be 0 when the database opens and 1 for a missing
        /// database.
        /// </summary>
        public int OpenDatabase(int hart, string hdatenbank, string hserver, string hUser, string hpw) {
            try {
                if (hart == 1) {
                    _sqlhandler = new clsSqlHandler(hdatenbank, hserver, hUser, hpw);
                }
            } catch (Exception) {
            }
            return _sqlhandler.ErrorNumber;
        }

        /// <summary>
        /// Passes the operation code, key number, record type, record and condition unchanged and
        /// returns the handler's record; its status is read afterwards through GetErrorCode.
        /// </summary>
        public string SqlHandler(int operand, int keynr, string satzart, string daten, string bedingung) {
            string ret_val = string.Empty;
            return _sqlhandler.ExecuteSqlCommand(operand, keynr, satzart, daten, bedingung);
        }

        /// <summary>
        /// The error code of the last SqlHandler call: 0 ok, 4 not found or before the first row,
        /// 5 duplicate or locked, 9 no (more) rows, negative on an error.
        /// </summary>
        public int GetErrorCode() {
            return _sqlhandler.GetErrorCode();
        }

        /// <summary>
        /// The handler is kept after closing, so later SqlHandler calls still reach it without a
        /// new OpenDatabase.
        /// </summary>
        public int CloseDatabase(int hmode) {
            return _sqlhandler.CloseDatabase(hmode);
        }
    }

    [Guid("B76DF5E2-197B-470a-989A-1793EC5D0D2F")]
    public interface IManagedIFSqlInterface {
        void StartMaske(string wsnr);
        string GetPrinterFileName(long auswahl, string wsnr);
        int OpenDatabase(int hart, string hdatenbank, string hserver, string hUser, string hpw);
        string SqlHandler(int operand, int keynr, string satzart, string daten, string bedingung);
        int GetErrorCode();
        int CloseDatabase(int hmode);
    }
}
