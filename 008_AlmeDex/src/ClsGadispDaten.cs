/*
 * Loads guest records and hands them to the UI, either from pipe-separated text files read in
 * Windows-1252 or from the KAGASQL table over a Pervasive PSQL connection. The static loader
 * builds a seven-column table and stores it in clsVariablen.tabGastDetails. The two
 * GetDataTableGaeste overloads copy matching guests into a caller-supplied destination table,
 * filtering by lock state and, optionally, by a search column. The UsePsqlData flag picks the
 * branch: the PSQL branch queries through m_pCon, which only the (bool, bool) constructor creates,
 * while the file branch runs DataTable.Select on a table with the gkurz/gtinr/ggesperrt columns.
 * Errors are logged and not rethrown.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

using Pervasive.Data.SqlClient;
using System.IO;
using System.Text;

namespace AlmeDex
{
    /// <summary>
    /// Holds the connection, flags and UI references shared by the query methods below.
    /// </summary>
    class clsGadispDaten
    {
        /// <summary>
        /// Created and opened by the (bool, bool) constructor; the query methods reopen it whenever
        /// it is found closed.
        /// </summary>
        private PsqlConnection m_pCon;
        private PsqlCommand m_cmd;
        private DataTable m_dtGa;
        private System.Data.SqlClient.SqlDataAdapter m_daGa;

        private string m_servername;
        private string m_database;
        private bool fistInit = false;
        private string tablename = "kagasql";
        
        private DataGridView m_dgv;
        private ListView m_lsv;
        private bool usePsqlData = false;
        private bool anzSaTische = false;
        /// <summary>
        /// Raw lines of the workstation file, kept in read order before they are turned into list
        /// items.
        /// </summary>
        private List<string> m_datenliste;
        private bool showlocked;
        
        public DataTable DtGa
        {
            get { return m_dtGa; }
            set { m_dtGa = value; }
        }
        /// <summary>
        /// Chooses between the PSQL query and the in-memory DataTable filter in both
        /// GetDataTableGaeste overloads.
        /// </summary>
        public bool UsePsqlData
        {
            get { return usePsqlData; }
            set { usePsqlData = value; }
        }

        /// <summary>
        /// When true, both overloads add a table-number greater-than-zero condition ahead of the
        /// lock-state condition.
        /// </summary>
        public bool AnzSaTische
        {
            get { return anzSaTische; }
            set { anzSaTische = value; }
        }

        public DataGridView dgvGaDisp
        {
            get { return m_dgv; }
        }

        public ListView GaDispListView
        {
            get { return m_lsv; }
            set { m_lsv = value; }
        }
        public bool Showlocked
        {
            get { return showlocked; }
            set { showlocked = value; }
        }
        /// <summary>
        /// Reads the workstation-specific file under clsVariablen.GetPath, named "ga" plus the
        /// workstation name plus ".txt", and adds one ListViewItem per valid line to the given
        /// ListView. Read or parse errors are logged, and the reader is closed in finally.
        /// </summary>
        public clsGadispDaten(ListView lsv)
        {
            StreamReader sRead = null;
            m_datenliste = new List<string>();
            try
            {
                sRead = new StreamReader(clsVariablen.GetPath + @"ga" +
                    clsVariablen.Workstation + ".txt",
                    Encoding.GetEncoding(1252));
                m_datenliste.Clear();
                string zeile;
                while ((zeile = sRead.ReadLine()) != null)
                {
                    m_datenliste.Add(zeile);
                }
                // Assigned only after the whole file has been read, so if opening or reading
                // fails, m_lsv stays unset even though the ListView was passed in.
                m_lsv = lsv;

                foreach (string s in m_datenliste) 
                {
                    if (!String.IsNullOrEmpty(s))
                    {
                        string[] array = s.Split('|');
                        // Empty lines and lines that do not split into exactly seven fields are
                        // skipped without logging.
                        if (array.Length == 7) 
                        {
                            ListViewItem lvi = new ListViewItem(array[0].Trim());
                            lvi.SubItems.Add(array[1].Trim());
                            lvi.SubItems.Add(array[2].Trim());
                            lvi.SubItems.Add(array[3].Trim());
                            lvi.SubItems.Add(array[4].Trim());
                            lvi.SubItems.Add(array[5].Trim());
                            // The seventh field becomes a text label: only "1" (after trimming) is
                            // shown as locked; any other value, including empty, shows as not
                            // locked.
                            if (array[6].Trim() == "1")
                            {
                                lvi.SubItems.Add("gesperrt");
                            }
                            else
                            {
                                lvi.SubItems.Add("nicht gesperrt");
                            }
                            lsv.Items.Add(lvi);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(e, "clsGadispDaten", e.Message, "clsKedispDaten-Konstruktor"));
            }
            finally
            {
                if (sRead != null)
                    sRead.Close();
            }
        }

        /// <summary>
        /// Sets the table-number flag and, only when clsVariablen.IsPsqlData is true, opens the
        /// PSQL connection. Otherwise UsePsqlData stays false and the object works on DataTables
        /// only.
        /// </summary>
        public clsGadispDaten(bool anzsati,bool test)
        {
            anzSaTische = anzsati;
            if (clsVariablen.IsPsqlData)
            {
                usePsqlData = clsVariablen.IsPsqlData;
                try
                {
                    m_pCon = new PsqlConnection();
                    // Builds the connection string from the DSN and server name in clsVariablen.
                    m_pCon.ConnectionString = "ServerDSN=" + clsVariablen.PsqlDatabase + ";" +
                        "ServerName=" + clsVariablen.PsqlServer;
                    m_pCon.Open();
                }
                catch (PsqlException e)
                {
                    // On failure the user sees a message and the error is logged, but m_pCon is
                    // kept, so later queries try to open it again.
                    MessageBox.Show("Fehler beim Aufruf der Gästekartei " + e.Message);
                    WriteLog.WriteLogFile("Fehler Gästekartei Konstruktor Psql: " + e.Message);
                }
            }
            else
                usePsqlData = false;
        }
        /// <summary>
        /// Copies all guests with the given lock state (for example 0 or 1) into dest, clearing
        /// dest first. The PSQL branch fills dest from KAGASQL; the other branch filters dt and
        /// sorts by gkurz.
        /// </summary>
        public void GetDataTableGaeste(DataTable dt, int anzgesperrte, DataTable dest)
        {
            try
            {
                string boolsearch = string.Empty;

                string sfilter = string.Empty;
                int imatching = 0;
                string strSelectRestWhere = "SELECT gasqlkurz, " +
                    "(RTRIM(gasqlvorname) + ' ' + RTRIM(gasqlnachname)) as gname, " +
                    "RTRIM(gasqlname2) as gname2, " +
                    "RTRIM(gasqlstr) as gstr, " +
                    "(RTRIM(gasqlstaat) + '-' + RTRIM(gasqlplz) +  RTRIM(gasqlort)) as gplz, gasqltinrka, " +
                    "gasqlgesperrt FROM KAGASQL WHERE ";
                /*Alle Gäste abfragen, die gesperrt bzw. nicht gesperrt sind*/
                if (usePsqlData)
                {
                    if (anzSaTische)
                        strSelectRestWhere += " gasqltinrka > 0 AND ";
                    strSelectRestWhere += "gasqlgesperrt = " + anzgesperrte.ToString();
                    // The connection may have been closed or may never have opened in the
                    // constructor, so it is opened here before the command runs.
                    if (m_pCon.State == ConnectionState.Closed)
                        m_pCon.Open();
                    m_cmd = new PsqlCommand(strSelectRestWhere, m_pCon);
                    PsqlDataReader rdr = m_cmd.ExecuteReader();
                    while (rdr.Read())
                    {
                        string name = rdr.GetString(0);
                    }
                    rdr.Close();
                    dest.Rows.Clear();
                    // The adapter reuses the same command, so Fill runs the query again against
                    // the open connection.
                    PsqlDataAdapter dataadapter = new PsqlDataAdapter(m_cmd);

                    dataadapter.Fill(dest);
                }
                else
                {
                    if (anzSaTische)
                        boolsearch = " gtinr > 0 AND ";
                    string filter, sort;
                    if (dest == null)
                        dest = clsVariablen.tabGastDetails.Clone();
                    /*Gäste in Gastdetailsdatei, die nicht gesperrt sind und mit dem eingegebenen suchwert
                     * im angegebenem Suchfeld beginnen*/
                    filter = sfilter + boolsearch + "ggesperrt = " + anzgesperrte;
                    sort = "gkurz ASC";
                    DataRow[] drFindRes = dt.Select(filter, sort);
                    dest.Rows.Clear();
                    foreach (DataRow r in drFindRes)
                    {
                        dest.ImportRow(r);
                        imatching++;
                    }
                }
            }
            catch (Exception e)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(e, "GetDataTableGaeste", e.Message, "clsGadispDaten-Konstruktor"));
            }
            finally
            { }
        }
        /// <summary>
        /// Like the other overload, but also restricts to rows whose column auswahl matches filter.
        /// A numeric column keeps values at or above the number; other columns use a
        /// case-insensitive contains match in PSQL and a LIKE filter on dt otherwise.
        /// </summary>
        public void GetDataTableGaeste(DataTable dt, int anzgesperrte, string auswahl, string filter, DataTable dest)
        {
            try
            {
                string boolsearch = string.Empty;
                string sfilter = string.Empty;
                string sorter = string.Empty;

                string strSelectRestWhere = "SELECT gasqlkurz, " +
                    "(RTRIM(gasqlvorname) + ' ' + RTRIM(gasqlnachname)) as gasqlname, " +
                    "RTRIM(gasqlname2) as gasqlname2, " +
                    "RTRIM(gasqlstr) as gasqlstr, " +
                    "(RTRIM(gasqlstaat) + '-' + RTRIM(gasqlplz) +  RTRIM(gasqlort)) as gasqlplz2, gasqltinrka, " +
                    "gasqlgesperrt FROM KAGASQL WHERE ";
                /*Alle Gäste abfragen, die gesperrt bzw. nicht gesperrt sind*/
                if (usePsqlData)
                {
                    string likeFilter = null;
                    if (anzSaTische)
                        strSelectRestWhere += "gasqltinrka > 0 AND ";
                    sfilter = string.Empty;
                    sorter = string.Empty;
                    if (auswahl == "gasqltinrka")
                    {
                        long tinrka;
                        // For example, filter "12" gives "gasqltinrka >= 12 AND gasqlgesperrt =
                        // 0"; text that does not parse drops the number condition and keeps only
                        // the lock state.
                        if (long.TryParse(filter, out tinrka))
                            strSelectRestWhere += auswahl + " >= " + tinrka + " AND gasqlgesperrt = " + anzgesperrte.ToString();
                        else
                            strSelectRestWhere += "gasqlgesperrt = " + anzgesperrte;
                    }
                    else
                    {
                        string sauswahl = string.Empty;
                        switch (auswahl)
                        {
                            // The displayed name combines first and last name, so the search runs
                            // on the same lowercased concatenation the SELECT returns as
                            // gasqlname.
                            case "gasqlname":
                                sauswahl = "(LCASE(gasqlvorname) + ' ' + LCASE(gasqlnachname))";
                                strSelectRestWhere += sauswahl + " like ? AND gasqlgesperrt = " + anzgesperrte;
                                // For example, filter "Mai" becomes "%mai%", matching "Maier" or
                                // "Hermainz"; a null filter makes ToLower throw, which is logged
                                // and leaves dest unchanged.
                                likeFilter = "%" + filter.ToLower() + "%";
                                break;
                            case "gasqlplz2":
                                sauswahl = "(LCASE(gasqlstaat) + '-' + LCASE(gasqlplz) +  LCASE(gasqlort))";
                                strSelectRestWhere += sauswahl + " like ? AND gasqlgesperrt = " + anzgesperrte;
                                likeFilter = "%" + filter.ToLower() + "%";
                                break;
                            default:
                                strSelectRestWhere += " LCASE(" + auswahl + ") like ? AND gasqlgesperrt = " + anzgesperrte;
                                likeFilter = "%" + filter.ToLower() + "%";
                                break;
                        }
                    }

                    if (m_pCon.State == ConnectionState.Closed)
                        m_pCon.Open();
                    m_cmd = new PsqlCommand(strSelectRestWhere, m_pCon);
                    if (likeFilter != null)
                        m_cmd.Parameters.Add(new PsqlParameter("filter", likeFilter));
                    PsqlDataAdapter dataadapter = new PsqlDataAdapter(m_cmd);
                    // dest is cleared before Fill, so rows from earlier calls do not stay there.
                    dest.Rows.Clear();
                    dataadapter.Fill(dest);
                }
                else
                {
                    if (anzSaTische)
                        boolsearch = " gtinr > 0 AND ";
                    sfilter = string.Empty;
                    sorter = string.Empty;
                    // A parsable number keeps rows with gtinr at or above it and sorts by gtinr;
                    // otherwise only the lock state filters and the sort falls back to gkurz.
                    if (auswahl == "gtinr")
                    {
                        long tinrka;
                        if (long.TryParse(filter, out tinrka))
                        {
                            sfilter = boolsearch + " [" + auswahl + "] >= " + tinrka + " AND ggesperrt = "
                                + anzgesperrte;
                            sorter = auswahl + " ASC";
                        }
                        else
                        {
                            sfilter = boolsearch + "[ggesperrt] = " + anzgesperrte;
                            sorter = "gkurz ASC";
                        }
                    }
                    else
                    {
                        // Single quotes are doubled for the DataTable expression syntax, for
                        // example "O'Neil" becomes '%O''Neil%'; a null filter is treated as empty,
                        // which matches every row with the given lock state.
                        sfilter = boolsearch + auswahl + " like '%" + (filter ?? string.Empty).Replace("'", "''") + "%' AND ggesperrt = " + anzgesperrte;
                        sorter = auswahl + " ASC";
                    }
                    dest.Rows.Clear();

                    /*Gäste in Gastdetailsdatei, die nicht gesperrt sind und mit dem eingegebenen suchwert
                     * im angegebenem Suchfeld beginnen*/
                    DataRow[] drFindRes = dt.Select(sfilter, sorter);
                    foreach (DataRow r in drFindRes)
                    {
                        dest.ImportRow(r);
                    }
                }
            }
            catch (Exception e)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(e, "GetDataTableGaeste", e.Message, "clsGadispDaten-Konstruktor"));
            }
            finally
            { }
        }

        /// <summary>
        /// Builds a new "GAST" table from the given pipe-separated file and always stores it in
        /// clsVariablen.tabGastDetails via finally. This covers a missing file (an empty table) and
        /// a parse error (the rows read so far).
        /// </summary>
        public static void CreateTableGadispDaten(string filename)
        {
            DataTable tabGastDetails = null;
            StreamReader sRead = null;
            if (tabGastDetails == null)
                tabGastDetails = new DataTable("GAST");
            try
            {
                tabGastDetails.Columns.Add("gkurz", typeof(String));
                tabGastDetails.Columns.Add("gname", typeof(String));
                tabGastDetails.Columns.Add("gname-2", typeof(String));
                tabGastDetails.Columns.Add("gstr", typeof(String));
                tabGastDetails.Columns.Add("gplz", typeof(String));
                tabGastDetails.Columns.Add("gtinr", typeof(decimal));
                tabGastDetails.Columns.Add("ggesperrt", typeof(int));
                if (File.Exists(filename))
                {
                    sRead = new StreamReader(filename,
                        Encoding.GetEncoding(1252));
                }
                else
                {
                    // Returning inside try still runs finally, so the empty table with its seven
                    // columns is published.
                    return;
                }
                string zeile;
                char[] split = { '|' };
                while ((zeile = sRead.ReadLine()) != null)
                {
                    string[] array = zeile.Split(split);
                    DataRow dr = tabGastDetails.NewRow();
                    // The division runs in double, so the cents are kept: 12345 becomes 123.45,
                    // formatted "123.45". A non-numeric or missing
                    // sixth field throws and ends the whole load.
                    dr[5] = string.Format("{0:F}", long.Parse(array[5]) / 100.0);
                    dr[0] = array[0].Trim();
                    dr[1] = array[1].Trim();
                    dr[2] = array[2].Trim();
                    dr[3] = array[3].Trim();
                    dr[4] = array[4].Trim();
                    // A blank seventh field counts as 0 (not locked); a non-numeric one throws and
                    // stops the load at this line.
                    if (string.IsNullOrEmpty(array[6].Trim()))
                        dr[6] = 0;
                    else
                        dr[6] = int.Parse(array[6].Trim());
                    tabGastDetails.Rows.Add(dr);
                }
            }
            catch (Exception e)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(e, "clsGadispDaten", e.Message, "clsKedispDaten-Konstruktor"));
            }
            finally
            {
                if (sRead != null)
                    sRead.Close();
                // Replaces the shared table even when loading stopped early, so readers see only
                // the rows added before the error.
                clsVariablen.tabGastDetails = tabGastDetails;
            }
        }
    }
}
