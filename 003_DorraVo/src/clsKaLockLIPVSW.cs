/*
 * Keeps lock records in table kalocksql, each a locksqlkey with locksqlwsnr, locksqlwsname and
 * locksqlhostname, and serves them through ExecuteSqlKe, which acts according to an operand
 * number. Insert, update and exact lookup of a single record go through the Btrieve record opened
 * in the constructor. Delete and range reads build a parameterised SQL statement on the passed
 * PsqlConnection from the condition split into the shared _wherebedingung and bedwerte. A range
 * read caches its rows in dtKaLock, and the next and previous operands walk that cache with
 * counter, so one of operands 8, 9 or 10 must come before 6 or 7. Most outcomes are reported
 * through _errorCode and _errorStatusMeldung rather than thrown.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Windows.Forms;

using Pervasive.Data.SqlClient;
using BtLib;



namespace DorraVo
{
    class clsKaLockLIPVSW : ifSqlHandler
    {
        /// <summary>
        /// Sort suffix with its leading space, appended straight after ORDER BY locksqlkey;
        /// operands 8 and 9 set it to ASC and 10 to DESC, and GetGrGl derives isDesc from it.
        /// </summary>
        string ASCDESC = " ASC";
        /// <summary>
        /// Status of the last operation: 0 for success, -1 for a caught exception, 9 or 4 when a
        /// range or cursor read has no row, otherwise the Btrieve status of the last Read or Write.
        /// </summary>
        private int _errorCode = 0;
        /// <summary>
        /// When set, these make SetCommandParametersBedinung bind bedkey and bedkey2;
        /// SplittBedingungNeu clears both.
        /// </summary>
        private bool bkey;
        private bool bkey2;
        /// <summary>
        /// Fields of the current input record, filled by SplittDaten from daten in the order
        /// locksqlkey, locksqlwsnr, locksqlwsname, locksqlhostname and used by the Btrieve insert,
        /// update and lookup.
        /// </summary>
        private string lockkey;
        private string lockwsnr;
        private string lockhostname;
        private string locksqlwsname;
        
        
        private string _errorStatusMeldung = string.Empty;
        /// <summary>
        /// Generated WHERE clause with a leading space, or empty when there is no condition; it is
        /// spliced into the DELETE and SELECT text, and SetCommandParametersBedinung binds its
        /// parameters.
        /// </summary>
        private string _wherebedingung;
        /// <summary>
        /// Condition values handed to clsHelpFunctions.SqlWhereParameters and later to
        /// clsHelpFunctions.AddSqlWhereParameters; the list object lives as long as this instance.
        /// </summary>
        private List<object> bedwerte = new List<object>();
        

        private string bedkey = String.Empty;
        private string bedkey2 = String.Empty;
        

        /// <summary>
        /// Rows of the last range read; each GetGrGl replaces it, and GetNext and GetPrev only read
        /// from it.
        /// </summary>
        private DataTable dtKaLock;
        private PsqlDataAdapter daLock;

        /// <summary>
        /// m_kalocksql stays null when OpenBtrieveDatabase finds the directory but no variant.ddf
        /// in it.
        /// </summary>
        private Ddf m_BtrvDatenbank;
        private Record m_kalocksql;

        private bool _isBtrieve = false;

        /// <summary>
        /// Directory holding the Btrieve dictionary; null or empty means the psql folder below the
        /// current directory.
        /// </summary>
        private string m_Datapath;
        private bool isDesc = false;
        /// <summary>
        /// Index of the cached row last returned. It is not clamped: after running off either end
        /// it stays outside the row range, so one step back returns the edge row again.
        /// </summary>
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

        #region Constructor -> Destructor
        /// <summary>
        /// The record is opened here once and used by every later Btrieve operand. A Btrieve open
        /// failure shows only through ErrorCode and GetSqlStatus after construction.
        /// </summary>
        public clsKaLockLIPVSW(string datapath) 
        {
            m_Datapath = datapath;
            dtKaLock = new DataTable();
            OpenBtrieveDatabase();

        }

        #endregion

        #region Private functions
        /// <summary>
        /// Parses daten with clsHelpFunctions.SplittData into the four lock fields. Null or empty
        /// input returns at once and leaves the previous fields in place, so a following operand
        /// reuses the last key. A record with fewer than four parts throws inside the try, shows a
        /// message box and sets _errorCode to -1, which makes operands 2 and 3 skip their write.
        /// </summary>
        private void SplittDaten(string data)
        {
            string[] dataArray;
            if (string.IsNullOrEmpty(data)) return;

            try
            {
                dataArray = clsHelpFunctions.SplittData(data.Trim());

                if (dataArray.GetLength(0) > 0)
                {
                    lockkey = dataArray[0].Trim();
                    lockwsnr = dataArray[1].Trim();
                    locksqlwsname = dataArray[2].Trim();
                    lockhostname = dataArray[3].Trim();
                    
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("SplittDaten: Fehler " + data + " " + ex.Message);
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Builds the WHERE clause for delete and range reads from the parts of bedingung. A blank
        /// first part means no condition; the early return still runs the finally block, which sets
        /// _wherebedingung to empty. Otherwise each part is appended and joined with AND. The
        /// finally block then cuts off the trailing AND and passes the text with bedwerte to
        /// clsHelpFunctions.SqlWhereParameters, whose result becomes the clause.
        /// </summary>
        private void SplittBedingungNeu(string bedingung)
        {
            
            StringBuilder newbed = new StringBuilder();
            string BedTrenner = string.Empty;
   
            try
            {
                string[] berarray = clsHelpFunctions.SplittData(bedingung);
                if (berarray.GetLength(0) > 0)
                {
                    if (!string.IsNullOrEmpty(berarray[0].Trim()))
                        newbed.Append(" WHERE ");
                    else
                        return;
                }

                foreach (string bArr in berarray)
                {
                    
                    // A part holding a quote loses its trailing spaces and quotes and gets exactly
                    // one closing quote back, e.g. locksqlkey = 'K1 ' becomes locksqlkey = 'K1'.
                    // Spaces before the closing quote are removed too, and leading spaces stay
                    // because only TrimEnd is used.
                    if (bArr.Contains("'"))
                    {
                        newbed.Append(bArr.TrimEnd(' ', '\''));
                        newbed.Append("' AND ");
                    }
                    else
                    {
                        newbed.Append(bArr.Trim());
                        newbed.Append(" AND ");
                    }
                }
                
            }
            catch(Exception ex)
            {
                MessageBox.Show("SplittBedingung: " + ex.Message);
            }
            finally
            {
                // Example: the parts locksqlkey = 'K1' and locksqlwsnr = 1 give " WHERE locksqlkey
                // = 'K1' AND locksqlwsnr = 1" before the helper call, because the Substring drops
                // the last " AND ".
                if (newbed.Length > 0)
                    _wherebedingung = clsHelpFunctions.SqlWhereParameters(newbed.ToString().Substring(0, newbed.ToString().LastIndexOf(" AND ")), bedwerte);
                else
                    _wherebedingung = String.Empty;

                // Cleared so that, for a clause built here, SetCommandParametersBedinung binds
                // only the bedwerte values.
                bkey = false;
                bkey2 = false;
            }
        }

        private void SplittBedingung(string bedingung,int operand)
        {
            
            StringBuilder newbed = new StringBuilder();
            string BedTrenner = string.Empty;
            string op = "=";
            string op2 = "=";

           
            try
            {
                string[] berarray = clsHelpFunctions.SplittData(bedingung);
                if (berarray.GetLength(0) > 0)
                {
                    if (!string.IsNullOrEmpty(berarray[0].Trim()))
                        newbed.Append(" WHERE ");
                    else
                        return;
                }

                foreach(string bArr in berarray)
                {
                    string val = bArr.Substring(0, bArr.LastIndexOf("=")).Trim().ToLower();
                    string val1 = bArr.Substring(bArr.LastIndexOf("=") + 1).Trim();
                    string val2 = String.Empty;
                    

                    if (bArr.Contains("-"))
                    {
                        val2 = bArr.Substring(bArr.LastIndexOf("-") + 1).Trim();
                        val1 = val1.Substring(0, val1.LastIndexOf("-"));
                        if (operand == 23)
                        {
                            op = ">";
                            op2 = "<=";
                        }
                        else
                        {
                            op = ">=";
                            op2 = "<=";
                        }
                    }
                    else
                    {
                        op = "=";
                        op2 = "=";
                    }

                    if(val2.Contains("»"))
                        val2 = val2.Replace("»","Ü");

                    if (val.ToLower() == "locksqlkey")
                    {
                        bkey = true;
                        bedkey = val1;
                        newbed.Append(BedTrenner + " locksqlkey " + op + " ? ");
                        if (!string.IsNullOrEmpty(val2))
                        {
                            bedkey2 = val2;
                            newbed.Append("AND locksqlkey " + op2 + " ? ");
                            bkey2 = true;
                        }
                        BedTrenner = "AND ";
                    }
                    
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("SplittBedingung: " + ex.Message);
            }
            finally
            {
                _wherebedingung = newbed.ToString();
            }
        }
   
        private string SetRetvalDatensatzFromDataReader(PsqlDataReader r)
        {
            try
            {
                string Trenner = "|";
                string r0 = r.GetString(0);
                string r1 = r.GetString(1);
                string r2 = r.GetString(2);
                string r3 = r.GetString(3);
                return r0 + Trenner + r1 + Trenner + r2+ Trenner + r3 + Trenner;
            }
            catch (Exception ex)
            {
                MessageBox.Show("RetVal Datensatz " + ex.Message);
                return string.Empty;
            }
        }

        /// <summary>
        /// Formats the current Btrieve record as
        /// locksqlkey|locksqlwsnr|locksqlwsname|locksqlhostname| with a trailing separator, e.g.
        /// K1|001|WS|HOST|. On failure it shows a message box and returns an empty string.
        /// </summary>
        private string SetRetvalDatensatz(Record r)
        {
            try
            {
                string Trenner = "|";
                string r0 = r["locksqlkey"].ToString();
                string r1 = r["locksqlwsnr"].ToString();
                string r2 = r["locksqlwsname"].ToString();
                string r3 = r["locksqlhostname"].ToString();

                return r0 + Trenner + r1 + Trenner + r2+ Trenner + r3 + Trenner;
            }
            catch(Exception ex)
            {
                MessageBox.Show("RetVal Datensatz Btrieve" + ex.Message + " " + ex.Source.ToString());
                return string.Empty;
            }
        }

        /// <summary>
        /// Uses the same layout as the Record overload but reads columns by position. The first
        /// four columns of SELECT * must therefore be in locksqlkey, locksqlwsnr, locksqlwsname,
        /// locksqlhostname order for callers to get the same string.
        /// </summary>
        private string SetRetvalDatensatz(DataRow r)
        {
            try
            {
                string Trenner = "|";
                string r0 = r[0].ToString();
                string r1 = r[1].ToString();
                string r2 = r[2].ToString();
                string r3 = r[3].ToString();
                return r0 + Trenner + r1 + Trenner + r2+ Trenner + r3 + Trenner;
            }
            catch (Exception ex)
            {
                MessageBox.Show("RetVal Datensatz " + ex.Message);
                return string.Empty;
            }
        }


        /// <summary>
        /// Adds the locksqlkey parameters only when bkey or bkey2 is set, then adds the condition
        /// values through clsHelpFunctions.AddSqlWhereParameters. After SplittBedingungNeu both
        /// flags are false, so only bedwerte is bound.
        /// </summary>
        private void SetCommandParametersBedinung(PsqlCommand cmd)
        {
            if (bkey)
                cmd.Parameters.Add(":locksqlkey", PsqlDbType.Text, 20).Value = bedkey;
                
            if (bkey2)
                cmd.Parameters.Add(":locksqlkey", PsqlDbType.Text, 20).Value = bedkey2;
            clsHelpFunctions.AddSqlWhereParameters(cmd, bedwerte);
        }

        /// <summary>
        /// Takes the dictionary directory from m_Datapath, or the psql folder under the current
        /// directory when m_Datapath is empty. It opens the kalocksql record there on index
        /// PK_locksqlkey, number 0, the same index UpdateDaten and GetGl set again before each
        /// keyed read. If the directory exists without variant.ddf, nothing is opened; if the
        /// directory does not exist, a fixed directory written in this method is used. Only
        /// BtLib.Exception is caught and turned into -1 plus a message, so other exceptions leave
        /// the constructor.
        /// </summary>
        private void OpenBtrieveDatabase()
        {
            try
            {
                
                string dpath = string.Empty;
                string psql_datenbank = "kalocksql";

                if(String.IsNullOrEmpty(m_Datapath))
                {
                    dpath = Environment.CurrentDirectory + "\\psql";
                }
                else
                    dpath = m_Datapath;
                
                if (System.IO.Directory.Exists(dpath))
                {
                    //pruefen ob variant.ddf ues Verzeichnes existert
                    string fname = dpath + "\\variant.ddf";
                    if (System.IO.File.Exists(fname))
                    {

                        m_BtrvDatenbank = new Ddf(dpath);
                        m_kalocksql = m_BtrvDatenbank.GetRecord(psql_datenbank);
                        short ret = m_kalocksql.Open();
                        m_kalocksql.Index = "PK_locksqlkey";
                        m_kalocksql.IndexNumber = 0;
                    }
                    else return;
                }
                else
                {
                    m_BtrvDatenbank = new Ddf(@"k:\demokasse\psql");
                    m_kalocksql = m_BtrvDatenbank.GetRecord(psql_datenbank);
                    short ret = m_kalocksql.Open();
                    m_kalocksql.Index = "PK_locksqlkey";
                    m_kalocksql.IndexNumber = 0;
                }
            }
            catch (BtLib.Exception btEx)
            {
                _errorCode = -1;
                _errorStatusMeldung = "Open Btrieve kalocksql Datenbank " + btEx.Message + " " + btEx.BtrieveStatus.ToString();
            }
        }

        /// <summary>
        /// Nothing in this class reopens the record, so Btrieve operands need a new instance after
        /// this call. With m_kalocksql null, this call throws.
        /// </summary>
        public void CloseBtrieveDatabase()
        {
            m_kalocksql.Close();
            m_BtrvDatenbank = null;
        }

        /// <summary>
        /// Writes the four parsed lock fields as a new Btrieve record, and _errorCode takes the
        /// status returned by Write, 0 meaning inserted. ClearData leaves the record buffer empty
        /// for the next operation. BtLib and other exceptions become -1 with a message.
        /// </summary>
        private void InsertDaten(PsqlConnection con)
        {
            int ret = 0;
            _errorCode = 0;

            _isBtrieve = true;
            try
            {
                //wir arbeiten mit Btrieve und Sql
                if (_isBtrieve)
                {
                    m_kalocksql["locksqlkey"] = lockkey;
                    m_kalocksql["locksqlwsnr"] = lockwsnr;
                    m_kalocksql["locksqlwsname"] = locksqlwsname;
                    m_kalocksql["locksqlhostname"] = lockhostname;

                    ret = m_kalocksql.Write(BtLib.Operation.Insert);
                    m_kalocksql.ClearData();

                    if (ret == 5)
                        _errorCode = ret;

                    _errorCode = ret;
                      
                    return;
                }
                
                //wir sind nur noch in Sql unterwegs
                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }
                else
                {
                }
            }
            catch (BtLib.Exception btEx)
            {
                _errorStatusMeldung = "Btrieve INSERT Opernad Fehler " + btEx.Message + " BtrieveStatus: " + btEx.BtrieveStatus.ToString() + " ErrorCode: " + btEx.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (PsqlException psEx)
            {
                _errorStatusMeldung = "PSql Insert Opernad Fehler " + psEx.Message + " ErrorCode: " + psEx.ErrorCode + " ErrorNumber" + psEx.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (Exception theException)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Insert Opernad Fehler " + theException.Message + " Quelle: " + theException.Source;
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Runs DELETE kalocksql with the clause built by SplittBedingungNeu. The connection is
        /// opened when closed and is left open. A PSQL or other exception gives -1 with a message.
        /// </summary>
        private void DeleteDaten(PsqlConnection con)
        {

            int ret = 0;
            
            _errorCode = 0;

            // For an empty condition SplittBedingungNeu leaves _wherebedingung empty, so nothing
            // is deleted and _errorCode stays 0.
            if (!_wherebedingung.Contains("WHERE")) return;

            try
            {
                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }
                {
                    PsqlCommand myCommand = new PsqlCommand();

                    string deleteString = "DELETE kalocksql" + _wherebedingung;

                    SetCommandParametersBedinung(myCommand);

                    myCommand.CommandText = deleteString;
                    myCommand.CommandType = CommandType.Text;
                    myCommand.Connection = con;

                    ret = myCommand.ExecuteNonQuery();

                    // Any affected-row count, including 0, leaves _errorCode at 0.
                    if (ret == 0)
                        _errorCode = 0;
                    else
                        _errorCode = 0;
                }
            }
            catch (PsqlException psEx)
            {
                _errorStatusMeldung = "PSql Delete Operand Fehler " + psEx.Message + " ErrorCode: " + psEx.ErrorCode + " ErrorNumber" + psEx.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (Exception theException)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Delete Operand Fehler " + theException.Message + " Quelle: " + theException.Source;
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Updates the Btrieve record whose locksqlkey equals the parsed key. A positive status
        /// from the keyed read is kept as _errorCode, and nothing is written. Only the three other
        /// fields are overwritten, and the Write status becomes _errorCode, so locksqlkey cannot be
        /// changed this way.
        /// </summary>
        private void UpdateDaten(PsqlConnection con)
        {
            _errorCode = 0;
           
                _isBtrieve = true;
            try
            {
                //wir arbeiten mit Btrieve und Sql
                if (_isBtrieve)
                {
                    m_kalocksql.Index = "PK_locksqlkey";
                    m_kalocksql.IndexNumber = 0;
                    m_kalocksql["locksqlkey"] = lockkey;
                    // The read has to come first, because the update writes back the record it
                    // positioned on.
                    _errorCode = m_kalocksql.Read(Operation.Equal);
                    if (_errorCode > 0) return;

                    m_kalocksql["locksqlwsnr"] = lockwsnr;
                    m_kalocksql["locksqlwsname"] = locksqlwsname;
                    m_kalocksql["locksqlhostname"] = lockhostname;
                    _errorCode = m_kalocksql.Write(Operation.Update);

                    if (_errorCode == 5)
                        _errorCode = 5;

                    return;
                }

                //wir sind nur noch in Sql unterwegs
                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }
                else
                {
                }
            }
            catch (BtLib.Exception btEx)
            {
                _errorStatusMeldung = "Btrieve Update Opernad Fehler " + btEx.Message + " BtrieveStatus: " + btEx.BtrieveStatus.ToString() + " ErrorCode: " + btEx.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (PsqlException psEx)
            {
                _errorStatusMeldung = "PSql Update Opernad Fehler " + psEx.Message + " ErrorCode: " + psEx.ErrorCode + " ErrorNumber" + psEx.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (Exception theException)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Update Opernad Fehler " + theException.Message + " Quelle: " + theException.Source;
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Range read behind operands 8, 9 and 10. It runs SELECT * FROM kalocksql with the current
        /// clause, ordered by locksqlkey in the ASCDESC direction, loads all rows into a fresh
        /// dtKaLock and resets counter to 0. It returns the first row as formatted by
        /// SetRetvalDatensatz, or an empty string with _errorCode 9 when nothing matches.
        /// Exceptions give -1 and an empty string.
        /// </summary>
        private string GetGrGl(PsqlConnection con)
        {
            try
            {
                _errorCode = 0;
                
                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }
                {
                    // The trimmed suffix decides: " DESC" sets isDesc for GetNext and GetPrev, "
                    // ASC" clears it.
                    if (ASCDESC.Trim() == "DESC")
                        isDesc = true;
                    else
                        isDesc = false;

                    PsqlCommand myCommand = new PsqlCommand();
                    string order = " ORDER BY locksqlkey" + ASCDESC;
                    string selectString =  "SELECT * FROM kalocksql" + _wherebedingung + order;

                    SetCommandParametersBedinung(myCommand);

                    myCommand.CommandText = selectString;
                    myCommand.CommandType = CommandType.Text;
                    myCommand.Connection = con;

                    // The whole result is buffered here, so GetNext and GetPrev work on this table
                    // alone and never touch the connection.
                    daLock = new PsqlDataAdapter(myCommand);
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
            catch (PsqlException psEx)
            {
                _errorStatusMeldung = "PSql Fehler Get" + ASCDESC + " " + psEx.Message + " ErrorCode: " + psEx.ErrorCode + " ErrorNumber" + psEx.Errors[0].Number.ToString() ;
                _errorCode = -1;
            }
            catch (Exception theException)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Get" + ASCDESC + " " + theException.Message + " Quelle: " + theException.Source;
                _errorCode = -1;
            }

            return string.Empty;
        }

        private void CreateTable(PsqlConnection pNew)
        {
            
            try
            {
                string SQLtext = "CREATE TABLE kalocksql (locksqlkey varchar(32), locksqlwsnr char(3), locksqlhostname varchar(128), PRIMARY KEY (locksqlkey)) ";
                PsqlCommand Cmd = new PsqlCommand(SQLtext, pNew);
                Cmd.ExecuteNonQuery();
            }
            catch (PsqlException psEx)
            {
                _errorStatusMeldung = "PSql Fehler Get" + ASCDESC + " " + psEx.Message + " ErrorCode: " + psEx.ErrorCode + " ErrorNumber" + psEx.Errors[0].Number.ToString();
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Exact lookup for operand 5. It reads the Btrieve record whose locksqlkey equals lockkey,
        /// taken from daten rather than bedingung. Status 0 returns the formatted record; any other
        /// status stays in _errorCode and an empty string is returned. It leaves dtKaLock and
        /// counter alone, so a following 6 or 7 still steps through the last range read.
        /// </summary>
        private string GetGl(PsqlConnection con)
        {
            _errorCode = 0;
            string retVal = string.Empty;
            _isBtrieve = true;

            try
            {
                if (_isBtrieve)
                {
                    m_kalocksql.Index = "PK_locksqlkey";
                    m_kalocksql.IndexNumber = 0;
                    m_kalocksql["locksqlkey"] = lockkey;
                    short sret = m_kalocksql.Read(Operation.Equal);
                    _errorCode = sret;
                    if (sret == 0)
                        return SetRetvalDatensatz(m_kalocksql);
                    else
                        return retVal;
                }


                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }
                else
                {
                    
                }
                
            }
            catch (PsqlException psEx)
            {
                _errorStatusMeldung = "PSql Insert Opernad Fehler " + psEx.Message + " ErrorCode: " + psEx.ErrorCode + " ErrorNumber" + psEx.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (BtLib.Exception btEx)
            {
                _errorStatusMeldung = "Btrieve INSERT Opernad Fehler " + btEx.Message + " BtrieveStatus: " + btEx.BtrieveStatus.ToString() + " ErrorCode: " + btEx.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (Exception theException)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Insert Opernad Fehler " + theException.Message + " Quelle: " + theException.Source;
                _errorCode = -1;
            }

            return retVal;
        }

        /// <summary>
        /// Moves counter one row, down when isDesc is set and up otherwise. It returns that cached
        /// row, or an empty string with _errorCode 9 once counter leaves the table. Example: after
        /// an ascending range read of three rows, counter is 0; three calls return rows 1 and 2 and
        /// then set 9 with counter at 3.
        /// </summary>
        private string GetNext()
        {            
            if (isDesc)
                counter --;
            else
                counter ++;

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

        /// <summary>
        /// Moves counter opposite to GetNext and returns that row, or sets _errorCode 4 when
        /// counter is outside the cached rows. An empty cache returns an empty string with
        /// _errorCode 0, where GetNext reports 9. Continuing the GetNext example, counter 3 steps
        /// back to 2 and returns the last row again.
        /// </summary>
        private string GetPrev()
        {
           if (isDesc)
               counter++;
           else
               counter--;

           _errorCode = 0;

            if (dtKaLock.Rows.Count > 0)
            {
                if(counter < 0 || counter >= dtKaLock.Rows.Count)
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
            else return string.Empty;
        }
        #endregion
        
        #region PublicFunctions

        /// <summary>
        /// Handles one request: it clears message and code, parses daten, then dispatches on
        /// operand (2 insert, 3 update, 4 delete, 5 exact read, 6 next, 7 previous, 8 and 9
        /// ascending range read, 10 descending range read). The return value starts as daten, so
        /// insert, update, delete and any unknown operand hand the input back unchanged. Reads
        /// replace it with a formatted record or an empty string.
        /// </summary>
        public string ExecuteSqlKe(PsqlConnection con, int operand, int key, string daten, string bedingung)
        {
            string retmess = daten;
            ErrorStatusMeldung = string.Empty;
            ErrorCode = 0;
            try
            {
                // This runs for every operand, so reads and deletes also overwrite the lock fields
                // when daten is non-empty. A parse error only stops operands 2 and 3.
                SplittDaten(daten);

                switch (operand)
                {
                    case 2:
                        {
                            if (_errorCode == 0) InsertDaten(con);
                           
                            break;
                        }
                   
                    case 4:
                        {
                            //Achtung spezielle Bedingungssplittung wegen like Bedingungen
                            SplittBedingungNeu(bedingung);
                            DeleteDaten(con);

                            break;
                        }
                    case 3:
                        {
                            if (_errorCode == 0) UpdateDaten(con);

                            break;
                        }
                    case 9:
                        {
                            ASCDESC = " ASC";
                            SplittBedingungNeu(bedingung);
                            retmess = GetGrGl(con);
                            // Only this operand passes its result to clsWriteLog.WriteLogFile.
                            clsWriteLog.WriteLogFile("GetGrGl " + retmess);
                            break;
                        }
                    case 5:
                        {
                            retmess = GetGl(con);
                            break;
                        }
                    case 6:
                        {
                            retmess = GetNext();
                            break;
                        }
                    case 7:
                        {
                            retmess = GetPrev();
                            break;
                        }
                    case 8:
                        {
                            ASCDESC = " ASC";
                            //Achtung spezielle Bedingungssplittung wegen like Bedingungen
                            SplittBedingungNeu(bedingung);
                            retmess = GetGrGl(con);
                            break;
                        }
                    case 10:
                        {
                            // Descending order: GetGrGl sets isDesc from this, which reverses the
                            // step direction of GetNext and GetPrev.
                            ASCDESC = " DESC";
                            SplittBedingungNeu(bedingung);
                            retmess = GetGrGl(con);
                            break;
                        }
                            
                }

            }
            catch (Exception ex)
            {
                ErrorStatusMeldung = "Execute Funktion: Operand: " + operand.ToString() + " " + ex.Message;
                ErrorCode = -1;
            }
            return retmess;
        }

        

        /// <summary>
        /// Same value as the ErrorCode property.
        /// </summary>
        public int GetErrorCode()
        {
            return _errorCode;
        }

        #endregion
        
        #region ifSqlHandler Members


        /// <summary>
        /// Present for ifSqlHandler; every call throws NotSupportedException, so callers must use
        /// the PsqlConnection overload.
        /// </summary>
        public string ExecuteSqlKe(SqlConnection con, int operand, int key, string daten, string bedingung)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// ExecuteSqlKe clears this message at the start of each request, so a constructor open
        /// failure can only be read before the first request.
        /// </summary>
        public string GetSqlStatus()
        {
            return _errorStatusMeldung;
        }

        #endregion
        
        
    }


    
}
