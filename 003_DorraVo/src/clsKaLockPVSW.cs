/*
 * Handles the lock records of table kalocksql (key, workstation number, workstation name, host
 * name) through one entry point, ExecuteSqlKe, which takes an operation code, a '|' separated
 * record and a '|' separated condition. Insert, update and the exact-key read go through a Btrieve
 * record opened in the constructor. Delete and the range reads run SQL over the passed
 * PsqlConnection. A range read caches all matching rows in a DataTable, so later GetNext/GetPrev
 * calls only step a counter through them. The last split record, the WHERE clause and the row
 * cursor stay in fields between calls, so a range read must come before GetNext or GetPrev.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using Pervasive.Data;
using Pervasive.Data.SqlClient;
using System.Data;
using BtLib;
namespace DorraVo
{
    class clsKaLockPVSW:ifSqlHandler
    {
        /// <summary>
        /// ORDER BY direction for GetGrGl, set by ExecuteSqlKe for each range operation. " DESC"
        /// also sets isDesc, which reverses how GetNext and GetPrev move the counter.
        /// </summary>
        private string ASCDESC = " ASC";
        private int _errorCode = 0;
        /// <summary>
        /// Fields of the record last split by SplittDaten. An empty daten leaves the previous
        /// call's values in place.
        /// </summary>
        private string lockkey;
        private string lockwsnr;
        private string lockhostname;
        private string locksqlwsname;

        /// <summary>
        /// Set only by SplittBedingung, which makes SetCommandParametersBedinung add bedkey and
        /// bedkey2 as parameters. SplittBedingungNeu resets both.
        /// </summary>
        private bool bkey = false;
        private bool bkey2 = false;

        private string _errorStatusMeldung;
        private string bedkey = string.Empty;
        private string bedkey2 = string.Empty;

        /// <summary>
        /// Either empty or " WHERE ..." with "?" markers. bedwerte holds the matching values until
        /// SetCommandParametersBedinung consumes them.
        /// </summary>
        private string _wherebedingung;
        private List<object> bedwerte = new List<object>();
        /// <summary>
        /// Rows of the last GetGrGl query; counter is the index of the current row in it.
        /// </summary>
        private System.Data.DataTable dtKaLock;
        private PsqlDataAdapter daLock;

        private bool _isBtrieve = false;
        private BtLib.Ddf m_BtrvDatenbank;
        private BtLib.Record m_kalocksql;
        private string m_Datapath;
        private bool isDesc = false;
        private int counter = 0;

        public int ErrorCode
        {
            get { return _errorCode; }
            set { _errorCode = value; }
        }
        public string ErrorStatusMeldung
        {
            get { return _errorStatusMeldung; }
            set { _errorStatusMeldung = value; }
        }

        /// <summary>
        /// A failure to open Btrieve is only recorded in ErrorCode and ErrorStatusMeldung.
        /// ExecuteSqlKe resets both on entry, so they must be read right after construction.
        /// </summary>
        public clsKaLockPVSW(string datapath)
        {
            m_Datapath = datapath;
            dtKaLock = new DataTable();
            OpenBtrieveDatabase();
        }

        private void SplittDaten(string data)
        {
            //Locksqlkey|wsnr|wsname|hostname
            string[] sarray;

            // Returns without touching the lock fields, so the previous record's values stay in
            // effect.
            if (string.IsNullOrEmpty(data))
                return;
            try
            {
                clsWriteLog.WriteLogFile("Splittda" + data);
                sarray = clsHelpFunctions.SplittData(data.Trim());
                // Split always returns at least one element. A record with fewer than four parts
                // throws once the code reaches a missing index; it is caught below, showing a
                // message box and setting -1. Fields read before the missing part keep their new
                // values: "K1|001" still sets lockkey and lockwsnr.
                if (sarray.GetLength(0) > 0)
                {
                    lockkey = sarray[0].Trim();
                    lockwsnr = sarray[1].Trim();
                    locksqlwsname = sarray[2].Trim();
                    lockhostname = sarray[3].Trim();
                }
            }
            catch (System.Exception e)
            {
                System.Windows.Forms.MessageBox.Show("SplittDaten: Fehler " + data + " " + e.Message);
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Builds the WHERE clause from '|' separated terms such as "locksqlkey = 'K1'", joining
        /// them with AND, then lets SqlWhereParameters replace the literals with "?" and put their
        /// values into bedwerte.
        /// </summary>
        private void SplittBedingungNeu(string bedingung)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            string op = string.Empty;

            try
            {
                string[] steile = clsHelpFunctions.SplittData(bedingung);
                if (steile.GetLength(0) > 0)
                {
                    // An empty first part returns at once, but the finally block still runs and
                    // sets the WHERE clause to empty.
                    if (!string.IsNullOrEmpty(steile[0].Trim()))
                        sb.Append(" WHERE ");
                    else
                        return;
                }

                foreach (string s in steile)
                {
                    // Trailing spaces and quotes are trimmed and exactly one closing quote is put
                    // back, so "locksqlkey = 'K1' " becomes "locksqlkey = 'K1'".
                    if (s.Contains("'"))
                    {
                        sb.Append(s.TrimEnd(new char[] { ' ', '\'' }));
                        sb.Append("' AND ");
                    }
                    else
                    {
                        sb.Append(s.Trim());
                        sb.Append(" AND ");
                    }

                }
            }
            catch (System.Exception e)
            {
                System.Windows.Forms.MessageBox.Show("SplittBedingung: " + e.Message);
            }
            finally
            {
                // Cuts off the last " AND ". If a term is not of the form SqlWhereParameters
                // accepts, its ArgumentException leaves this finally block and reaches
                // ExecuteSqlKe's catch, so code -1 is set and no query runs.
                if (sb.Length > 0)
                    _wherebedingung = clsHelpFunctions.SqlWhereParameters(sb.ToString().Substring(0, sb.ToString().LastIndexOf(" AND ")), bedwerte);
                else
                    _wherebedingung = string.Empty;
                bkey = false;
                bkey2 = false;
            }
        }

        /// <summary>
        /// Builds a key-only WHERE clause whose values are held in bedkey and bedkey2. "locksqlkey
        /// = A-B" with operand 23 gives " WHERE  locksqlkey &gt; ? AND locksqlkey &lt;= ? " with
        /// bounds "A" and "B". Any other operand uses &gt;= for the lower bound.
        /// </summary>
        private void SplittBedingung(string bedingung, int operand)
        {
            //locksqlkey = kasse
            //locksqlkey = kasse-kasse

            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            string op = string.Empty;
            string f1, f2;

            string eq = "=";
            string eq2 = "=";

            try
            {
                string[] steile = clsHelpFunctions.SplittData(bedingung);
                if (steile.GetLength(0) > 0)
                {
                    if (!string.IsNullOrEmpty(steile[0].Trim()))
                        sb.Append(" WHERE ");
                    else
                        return;
                }

                foreach (string s in steile)
                {
                    // Uses the text before the last '=' as the field name and the text after it as
                    // the value.
                    string feld = s.Substring(0, s.LastIndexOf("=")).Trim().ToLower();
                    f1 = s.Substring(s.LastIndexOf("=") + 1).Trim();
                    f2 = string.Empty;

                    // A '-' anywhere in the term makes it a range: the text before the last '-' is
                    // the lower bound and the text after it is the upper bound.
                    if (s.Contains("-"))
                    {
                        f2 = s.Substring(s.LastIndexOf("-") + 1).Trim();
                        f1 = f1.Substring(0, f1.LastIndexOf("-"));
                        if (operand == 23)
                        {
                            eq = ">";
                            eq2 = "<=";
                        }
                        else
                        {
                            eq = ">=";
                            eq2 = "<=";
                        }
                    }
                    else
                    {
                        eq = "=";
                        eq2 = "=";
                    }

                    if (f2.Contains("»"))
                        f2 = f2.Replace("»", "Ü");

                    // Only locksqlkey terms produce SQL; terms on other fields are skipped.
                    if (feld.ToLower() == "locksqlkey")
                    {
                        bkey = true;
                        bedkey = f1;
                        sb.Append(op + " locksqlkey " + eq + " ? ");
                        if (!string.IsNullOrEmpty(f2))
                        {
                            bedkey2 = f2;
                            sb.Append("AND locksqlkey " + eq2 + " ? ");
                            bkey2 = true;
                        }
                        op = "AND ";
                    }
                }
            }
            catch (System.Exception e)
            {
                System.Windows.Forms.MessageBox.Show("SplittBedingung: " + e.Message);
            }
            finally
            {
                _wherebedingung = sb.ToString();
            }
        }

        /// <summary>
        /// Joins the first four columns as strings, each followed by '|'. A read error shows a
        /// message box and returns empty.
        /// </summary>
        private string SetRetvalDatensatzFromDataReader(PsqlDataReader r)
        {
            try
            {
                string FT = "|";
                string a1 = r.GetString(0);
                string a2 = r.GetString(1);
                string a3 = r.GetString(2);
                string a4 = r.GetString(3);
                return a1 + FT + a2 + FT + a3 + FT + a4 + FT;
            }
            catch (System.Exception e)
            {
                System.Windows.Forms.MessageBox.Show("RetVal Datensatz " + e.Message);
                return string.Empty;
            }
        }

        /// <summary>
        /// Reads the Btrieve record by field name and returns the same "key|wsnr|wsname|host|"
        /// layout.
        /// </summary>
        private string SetRetvalDatensatz(Record r)
        {
            try
            {
                string FT = "|";

                string a1 = r["locksqlkey"].ToString();
                string a2 = r["locksqlwsnr"].ToString();
                string a3 = r["locksqlwsname"].ToString();
                string a4 = r["locksqlhostname"].ToString();

                return a1 + FT + a2 + FT + a3 + FT + a4 + FT;
            }
            catch (System.Exception e)
            {
                System.Windows.Forms.MessageBox.Show("RetVal Datensatz Btrieve" + e.Message + " " + e.Source.ToString() );
                return string.Empty;
            }
        }

        /// <summary>
        /// Reads by position 0 to 3, so the result follows the column order that SELECT * returns.
        /// </summary>
        private string SetRetvalDatensatz(DataRow r)
        {
            try
            {
                string FT = "|";

                string a1 = r[0].ToString();
                string a2 = r[1].ToString();
                string a3 = r[2].ToString();
                string a4 = r[3].ToString();
                return a1 + FT + a2 + FT + a3 + FT + a4 + FT;
            }
            catch (System.Exception e)
            {
                System.Windows.Forms.MessageBox.Show("RetVal Datensatz " + e.Message);
                return string.Empty;
            }
        }

        /// <summary>
        /// Parameters are added in "?" order: the key bounds from SplittBedingung first, then the
        /// literals from bedwerte, which AddSqlWhereParameters then empties.
        /// </summary>
        private void SetCommandParametersBedinung(PsqlCommand cmd)
        {
            if (bkey)
                cmd.Parameters.Add(":locksqlkey", PsqlDbType.Char, 20).Value = bedkey;
            if (bkey2)
                cmd.Parameters.Add(":locksqlkey", PsqlDbType.Char, 20).Value = bedkey2;
            clsHelpFunctions.AddSqlWhereParameters(cmd, bedwerte);
        }

        #region Btrieve Database

        private void OpenBtrieveDatabase()
        {
            try
            {
                string dataPath = string.Empty;
                // Uses the "psql" folder under the current directory when no data path was given.
                if (string.IsNullOrEmpty(m_Datapath))
                {
                    dataPath = System.Environment.CurrentDirectory + "\\psql";
                }
                else
                    dataPath = m_Datapath;

                string kalocksql = "kalocksql";
                if (System.IO.Directory.Exists(dataPath))
                {
                    string vddf = dataPath + "\\variant.ddf";
                    // If the folder exists without variant.ddf, nothing is opened and m_kalocksql
                    // stays null. Later Btrieve operations then end in their general catch with
                    // code -1.
                    if (System.IO.File.Exists(vddf))
                    {
                        m_BtrvDatenbank = new BtLib.Ddf(dataPath);
                        m_kalocksql = m_BtrvDatenbank.GetRecord(kalocksql);
                        short retVal = m_kalocksql.Open();
                        // Key reads and updates use this index on locksqlkey.
                        m_kalocksql.Index = "PK_locksqlkey";
                        m_kalocksql.IndexNumber = 0;
                    }
                }
                else
                {
                    // If the folder does not exist, a fixed fallback path is opened instead.
                    m_BtrvDatenbank = new BtLib.Ddf("k:\\demokasse\\psql");
                    m_kalocksql = m_BtrvDatenbank.GetRecord(kalocksql);
                    short retVal = m_kalocksql.Open();
                    m_kalocksql.Index = "PK_locksqlkey";
                    m_kalocksql.IndexNumber = 0;
                }
            }
            catch (BtLib.Exception e)
            {
                _errorCode = -1;
                _errorStatusMeldung = "Open Btrieve kalocksql Datenbank " + e.Message + " " + e.BtrieveStatus.ToString();
            }
        }

        /// <summary>
        /// Throws NullReferenceException if the record was never opened.
        /// </summary>
        public void CloseBtrieveDatabase()
        {
            m_kalocksql.Close();
            m_BtrvDatenbank = null;
        }
        #endregion

        /// <summary>
        /// Writes the four split lock fields as a new Btrieve record.
        /// </summary>
        private void InsertDaten(PsqlConnection con)
        {
            int retVal = 0;
            _errorCode = 0;
            _isBtrieve = true;
            try
            {
                if (_isBtrieve)
                {
                    ((Hashtable)m_kalocksql)["locksqlkey"] = lockkey;
                    ((Hashtable)m_kalocksql)["locksqlwsnr"] = lockwsnr;
                    ((Hashtable)m_kalocksql)["locksqlwsname"] = locksqlwsname;
                    ((Hashtable)m_kalocksql)["locksqlhostname"] = lockhostname;

                    // The Btrieve status becomes the error code as it is: 0 on success, and a
                    // duplicate key status passes through unchanged. ClearData then empties the
                    // record buffer.
                    retVal = m_kalocksql.Write((BtLib.Operation)(int)RECORD_OPERAND.OP_INSERT);
                    m_kalocksql.ClearData();
                    if (retVal == StatusCode.SB_STAT_DUPLICATE_KEY_VALUE)
                        _errorCode = retVal;
                    _errorCode = retVal;
                    return;
                }

                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }
            }
            catch (BtLib.Exception e)
            {
                _errorStatusMeldung = "Btrieve INSERT Opernad Fehler " + e.Message + " BtrieveStatus: " + e.BtrieveStatus.ToString() + " ErrorCode: " + e.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (PsqlException e)
            {
                _errorStatusMeldung = "PSql Insert Opernad Fehler " + e.Message + " ErrorCode: " + e.ErrorCode + " ErrorNumber" + e.Errors[0].Number;
                _errorCode = -1;
            }
            catch (System.Exception e)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Insert Opernad Fehler " + e.Message + " Quelle: " + e.Source;
                _errorCode = -1;
            }
        }

        private void DeleteDaten(PsqlConnection con)
        {
            int retVal = 0;
            _errorCode = 0;
            // Without a WHERE clause nothing is deleted and the code stays 0, so an empty
            // condition never clears the whole table.
            if (!_wherebedingung.Contains("WHERE"))
                return;

            try
            {
                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }
                {
                    PsqlCommand cmd = new PsqlCommand();
                    string query = "DELETE kalocksql" + _wherebedingung;
                    SetCommandParametersBedinung(cmd);
                    cmd.CommandText = query;
                    cmd.CommandType = System.Data.CommandType.Text;
                    cmd.Connection = con;
                    retVal = cmd.ExecuteNonQuery();
                    // Deleting no rows and deleting some both report 0.
                    if (retVal == 0)
                        _errorCode = 0; //kein Datensatz gefunden
                    else
                        _errorCode = 0; //ok gelöscht
                }
            }
            catch (PsqlException e)
            {
                _errorStatusMeldung = "PSql Delete Operand Fehler " + e.Message + " ErrorCode: " + e.ErrorCode + " ErrorNumber" + e.Errors[0].Number;
                _errorCode = -1;
            }
            catch (System.Exception e)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Delete Operand Fehler " + e.Message + " Quelle: " + e.Source;
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Finds the record for lockkey, then overwrites its three non-key fields.
        /// </summary>
        private void UpdateDaten(PsqlConnection con)
        {
            _errorCode = 0;
            _isBtrieve = true;
            try
            {
                if (_isBtrieve)
                {
                    m_kalocksql.Index = "PK_locksqlkey";
                    m_kalocksql.IndexNumber = 0;

                    ((Hashtable)m_kalocksql)["locksqlkey"] = lockkey;

                    // A status above zero, such as key not found, is returned without writing.
                    _errorCode = m_kalocksql.Read((BtLib.Operation)(int)RECORD_OPERAND.OP_GETGL);
                    if (_errorCode > 0)
                        return;

                    ((Hashtable)m_kalocksql)["locksqlwsnr"] = lockwsnr;
                    ((Hashtable)m_kalocksql)["locksqlwsname"] = locksqlwsname;
                    ((Hashtable)m_kalocksql)["locksqlhostname"] = lockhostname;

                    _errorCode = m_kalocksql.Write((BtLib.Operation)(int)RECORD_OPERAND.OP_UPDATE);
                    if (_errorCode == StatusCode.SB_STAT_DUPLICATE_KEY_VALUE)
                        _errorCode = StatusCode.SB_STAT_DUPLICATE_KEY_VALUE;
                    return;
                }

                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }
            }
            catch (BtLib.Exception e)
            {
                _errorStatusMeldung = "Btrieve Update Opernad Fehler " + e.Message + " BtrieveStatus: " + e.BtrieveStatus.ToString() + " ErrorCode: " + e.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (PsqlException e)
            {
                _errorStatusMeldung = "PSql Update Opernad Fehler " + e.Message + " ErrorCode: " + e.ErrorCode + " ErrorNumber" + e.Errors[0].Number;
                _errorCode = -1;
            }
            catch (System.Exception e)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Update Opernad Fehler " + e.Message + " Quelle: " + e.Source;
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Runs SELECT * with the current WHERE clause, sorted by key in direction ASCDESC, fills
        /// dtKaLock with every row and returns the first row. It replaces any earlier row cache and
        /// resets counter to 0. No rows gives code 9 and an empty string.
        /// </summary>
        private string GetGrGl(PsqlConnection con)
        {
            PsqlCommand cmd;
            string order, query;
            try
            {
                _errorCode = 0;

                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }
                {
                    if (ASCDESC.Trim() == "DESC")
                        isDesc = true;
                    else
                        isDesc = false;

                    cmd = new PsqlCommand();
                    order = " ORDER BY locksqlkey" + ASCDESC;
                    query = "SELECT * FROM kalocksql" + _wherebedingung + order;
                    SetCommandParametersBedinung(cmd);
                    cmd.CommandText = query;
                    cmd.CommandType = System.Data.CommandType.Text;
                    cmd.Connection = con;

                    daLock = new PsqlDataAdapter(cmd);
                    dtKaLock = new DataTable();
                    daLock.Fill(dtKaLock);
                    counter = 0;
                    if (dtKaLock.Rows.Count > 0)
                    {
                        return SetRetvalDatensatz(dtKaLock.Rows[counter]);
                    }
                    else
                        _errorCode = 9;

                }
            }
            catch (PsqlException e)
            {
                _errorStatusMeldung = "PSql Fehler Get" + ASCDESC + " " + e.Message + " ErrorCode: " + e.ErrorCode + " ErrorNumber" + e.Errors[0].Number;
                _errorCode = -1;
            }
            catch (System.Exception e)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Get" + ASCDESC + " " + e.Message + " Quelle: " + e.Source;
                _errorCode = -1;
            }
            return string.Empty;
        }

        /// <summary>
        /// Creates kalocksql with locksqlkey as primary key. SQL errors are only recorded in the
        /// error fields.
        /// </summary>
        private void CreateTable(PsqlConnection pNew)
        {
            try
            {
                string CreateQuery = "CREATE TABLE kalocksql (locksqlkey varchar(32), locksqlwsnr char(3), locksqlhostname varchar(128), PRIMARY KEY (locksqlkey)) ";
                PsqlCommand cmd = new PsqlCommand(CreateQuery, pNew);
                cmd.ExecuteNonQuery();
            }
            catch (PsqlException e)
            {
                _errorStatusMeldung = "PSql Fehler Get" + ASCDESC + " " + e.Message + " ErrorCode: " + e.ErrorCode + " ErrorNumber" + e.Errors[0].Number;
                _errorCode = -1;
            }
        }


        /// <summary>
        /// Exact-key read on lockkey through Btrieve. It returns the record text on status 0,
        /// otherwise an empty string with the Btrieve status as the code. dtKaLock and counter are
        /// not changed.
        /// </summary>
        private string GetGl(PsqlConnection con)
        {
            _errorCode = 0;
            string retVal = string.Empty;

            _isBtrieve = true;
            try
            {
                short ret;
                if (_isBtrieve)
                {
                    m_kalocksql.Index = "PK_locksqlkey";
                    m_kalocksql.IndexNumber = 0;
                    ((Hashtable)m_kalocksql)["locksqlkey"] = lockkey;

                    ret = m_kalocksql.Read((BtLib.Operation)(int)RECORD_OPERAND.OP_GETGL);
                    _errorCode = ret;
                    if (ret == 0)
                        return SetRetvalDatensatz(m_kalocksql);

                    return retVal;
                }

                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }
            }
            catch (PsqlException e)
            {
                _errorStatusMeldung = "PSql Insert Opernad Fehler " + e.Message + " ErrorCode: " + e.ErrorCode + " ErrorNumber" + e.Errors[0].Number;
                _errorCode = -1;
            }
            catch (BtLib.Exception e)
            {
                _errorStatusMeldung = "Btrieve INSERT Opernad Fehler " + e.Message + " BtrieveStatus: " + e.BtrieveStatus.ToString() + " ErrorCode: " + e.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (System.Exception e)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Insert Opernad Fehler " + e.Message + " Quelle: " + e.Source;
                _errorCode = -1;
            }
            return retVal;
        }

        private string GetNext()
        {
            // With three ascending rows and counter 0, calls give rows 1 and 2, then code 9. In
            // DESC mode the counter moves toward lower indexes. The counter is not clamped, so
            // after a failure GetPrev steps back into range.
            if (isDesc)
                counter--;
            else
                counter++;

            _errorCode = 0;
            if (counter >= 0 && counter < dtKaLock.Rows.Count)
            {
                _errorCode = 0;
                return SetRetvalDatensatz(dtKaLock.Rows[counter]);
            }
            else
            {
                _errorCode = 9;
                return string.Empty;
            }
        }

        private string GetPrev()
        {
            // Moves opposite to GetNext. Leaving the row range gives code 4, while an empty cache
            // returns empty with code 0.
            if (isDesc)
                counter++;
            else
                counter--;

            _errorCode = 0;
            if (dtKaLock.Rows.Count > 0)
            {
                if (counter < 0 || counter >= dtKaLock.Rows.Count)
                {
                    _errorCode = 4;
                    return string.Empty;
                }
                else
                {
                    _errorCode = 0;
                    return SetRetvalDatensatz(dtKaLock.Rows[counter]);
                }
            }


            return string.Empty;
        }

        /// <summary>
        /// The single entry point: it resets status, splits daten, then dispatches on operand. It
        /// returns the record text for reads, and daten unchanged for insert, delete, update and
        /// unknown operands.
        /// </summary>
        public string ExecuteSqlKe(PsqlConnection con, int operand, int key, string daten, string bedingung)
        {
            string retVal = daten;
            ErrorStatusMeldung = string.Empty; ErrorCode = 0;
            try
            {
                SplittDaten(daten);
                switch (operand)
                {
                    // Insert and update are skipped when SplittDaten failed with -1.
                    case (int)RECORD_OPERAND.OP_INSERT: if (_errorCode == 0) InsertDaten(con); break;
                    case (int)RECORD_OPERAND.OP_DELETE: SplittBedingungNeu(bedingung); DeleteDaten(con); break;
                    case (int)RECORD_OPERAND.OP_UPDATE: if (_errorCode == 0) UpdateDaten(con); break;
                    case (int)RECORD_OPERAND.OP_GETGRGL: ASCDESC = " ASC"; SplittBedingungNeu(bedingung); retVal = GetGrGl(con);
                        clsWriteLog.WriteLogFile("GetGrGl " + retVal);
                        break;
                    // The key for this read comes from daten through SplittDaten, not from
                    // bedingung.
                    case (int)RECORD_OPERAND.OP_GETGL: retVal = GetGl(con); break;
                    case (int)RECORD_OPERAND.OP_GETNEXT: retVal = GetNext(); break;
                    case (int)RECORD_OPERAND.OP_GETPREV: retVal = GetPrev(); break;
                    // Each range read sets its sort direction before parsing the condition and
                    // querying.
                    case (int)RECORD_OPERAND.OP_GETGR: ASCDESC = " ASC"; SplittBedingungNeu(bedingung); retVal = GetGrGl(con); break;
                    case (int)RECORD_OPERAND.OP_GETGRDESC: ASCDESC = " DESC"; SplittBedingungNeu(bedingung); retVal = GetGrGl(con); break;
                }
            }
            catch (System.Exception e)
            {
                _errorStatusMeldung = "Execute Funktion: Operand: " + operand + " " + e.Message;
                _errorCode = -1;
            }
            return retVal;
        }

        /// <summary>
        /// Same value as the ErrorCode property.
        /// </summary>
        public int GetErrorCode()
        {
            return _errorCode;
        }

        #region ifSqlHandler Member


        /// <summary>
        /// Only the Pervasive connection is served; the SqlClient overload always throws.
        /// </summary>
        public string ExecuteSqlKe(System.Data.SqlClient.SqlConnection con, int operand, int key, string daten, string bedingung)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Message of the last failure, or empty after a successful call.
        /// </summary>
        public string GetSqlStatus()
        {
            return _errorStatusMeldung;
        }


        #endregion
    }
}
