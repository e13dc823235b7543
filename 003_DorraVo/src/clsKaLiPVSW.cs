/*
 * Maintains rows of the Pervasive table kalisql through two routes. Inserts, updates and
 * single-key reads go through a Btrieve record opened in the constructor, while filtered, ordered
 * reads and deletes run as ADO.NET commands on the caller's PsqlConnection. ExecuteSqlKe is the
 * entry point: it resets the error state, loads the incoming data string into the record fields,
 * then dispatches on the operand. A first/last query caches its whole result in a DataTable, and
 * later Next/Prev calls only move an index through that cache, so they depend on a preceding
 * GetFirst, GetLast or LikeFirst. Reads return the row as one '|'-separated string with
 * fixed-width number fields, and most failures are reported through the error code and status
 * text.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using Pervasive.Data.SqlClient;
using System.Windows.Forms;

namespace DorraVo
{
    /// <summary>
    /// Keeps all state between calls in instance fields (parsed record, WHERE text and its values,
    /// cached result and cursor), so one instance serves one sequence of calls at a time.
    /// </summary>
    internal class clsKaLiPVSW : ifSqlHandler
    {
        #region Variable




        /// <summary>
        /// Parsed record fields, filled by SplittDaten from the data string and read by
        /// InsertDaten, UpdateDaten and GetGl; linr is also the key value for the Btrieve GetEqual
        /// lookups.
        /// </summary>
        private int linr;
        private string liname;
        private string liname2;
        private string listr;
        private string liort;
        private string litel;
        private string libem;
        private string likunr;
        private int liziel;
        private string lifax;
        private string liemail;
        private decimal liminbest;
        private bool lidrnetto;
        private bool liimportpfeiffer;
        /// <summary>
        /// 0 means success; -1 marks a caught exception, and other values come from Btrieve status
        /// codes or retErrorcode.
        /// </summary>
        private int _errorCode = 0;
        /// <summary>
        /// Sort direction appended directly after the ORDER BY column, so it must keep its leading
        /// space; ExecuteSqlKe sets it for each first/last operand and it stays in effect for later
        /// calls.
        /// </summary>
        private string ASCDESC = " ASC";

        private string _errorStatusMeldung;
        /// <summary>
        /// WHERE clause text, with leading space and keyword, built by SplittBedingungNeu and
        /// appended to the SELECT and DELETE statements; empty means no filter.
        /// </summary>
        private string _wherebedingung;
        /// <summary>
        /// Condition values shared between building the WHERE text and binding command parameters;
        /// both clsHelpFunctions calls receive this same list.
        /// </summary>
        private List<object> bedwerte = new List<object>();
        private bool _isBtrieve = false;

        private int bedlinr = 0;
        private int bedlinr2 = 0;
        private bool blinr = false;
        private bool blinr2 = false;

        /// <summary>
        /// Mirrors ASCDESC for the cached result, so GetNext and GetPrev know which way the index
        /// runs.
        /// </summary>
        bool isDesc = false;
        /// <summary>
        /// Current row index into dtKake; reset to 0 by GetGrGl, moved by GetNext and GetPrev, and
        /// allowed to run outside the row range.
        /// </summary>
        int counter = 0;
        /// <summary>
        /// Result of the last ordered query; created empty in the constructor, so Next or Prev
        /// before any query find no rows.
        /// </summary>
        private DataTable dtKake;
        PsqlDataAdapter dali;
        private BtLib.Ddf m_BtrvDatenbank;
        /// <summary>
        /// Btrieve record for table kalisql, opened once in the constructor and used as a shared
        /// buffer: fields are assigned first, then Read or Write acts on them.
        /// </summary>
        private BtLib.Record m_kalisql;
        /// <summary>
        /// Folder holding variant.ddf; empty falls back to a psql folder under the current
        /// directory.
        /// </summary>
        private string m_Datapath="";
        #endregion

        #region Eigenschaften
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
        #endregion

        #region Konstruktor
        /// <summary>
        /// Opens the Btrieve record immediately; an open failure only sets ErrorCode and the status
        /// text, and the next ExecuteSqlKe call resets both, so they must be checked right after
        /// construction.
        /// </summary>
        public clsKaLiPVSW(string datapath)
        {
            m_Datapath = datapath;
            dtKake = new DataTable();
            OpenBtrieveDatabase();
        }
        #endregion

        #region Private Funktionen
        /// <summary>
        /// Die Funktion wird über das Datenstring gesplittet.
        /// Die Felder werden extrahiert
        /// </summary>
        /// <param name="data"></param>
        private void SplittDaten(string data)
        {
            // Empty input parses nothing, so the record fields keep the values from the previous
            // call.
            if (string.IsNullOrEmpty(data)) return;
            try
            {
                string[] fields = clsHelpFunctions.SplittData(data.Trim());
                if (fields.GetLength(0) > 0)
                {

                    int retval = 0;
                    // A non-numeric first field sets linr to 0 and stops here, leaving every other
                    // field as it was.
                    if (int.TryParse(fields[0], out retval))
                    {
                        linr = retval;
                    }
                    else
                    {
                        linr = 0;
                        return;
                    }
                    // Fields 1 to 13 are read by position; fewer than 14 fields or a non-numeric
                    // field 7 throws into the catch, which sets ErrorCode to -1 so ExecuteSqlKe
                    // skips Insert and Update.
                    liname = fields[1].Trim();
                    liname2 = fields[2].Trim();
                    listr = fields[3].Trim();
                    liort = fields[4].Trim();
                    litel = fields[5].Trim();
                    libem = fields[6].Trim();
                    liziel = int.Parse(fields[7].Trim());
                    likunr = fields[8].Trim();
                    lifax = fields[9].Trim();
                    liemail = fields[10].Trim();
                    liminbest = clsHelpFunctions.GetDoubleFromString2Komma(fields[11]);
                    retval=0;
                    // The flags become true only for the text 1; 0, other numbers or non-numeric
                    // text give false.
                    if (int.TryParse(fields[12], out retval)){
                        if (retval == 1) lidrnetto = true;
                        else lidrnetto = false;
                    }
                    else lidrnetto = false;
                    if (int.TryParse(fields[13], out retval))
                    {
                        if (retval == 1) liimportpfeiffer = true;
                        else liimportpfeiffer = false;
                    }
                    else liimportpfeiffer = false;
                }
            }
            catch (System.Exception ex)
            {
                // The error is both shown in a message box and stored; the stored -1 is what stops
                // the write operations.
                MessageBox.Show("SplittDaten: Fehler " + data+" "+ex.Message);
                _errorStatusMeldung = "SplittDaten: Fehler " + ex.Message;
                _errorCode = -1;
            }
        }
        /// <summary>
        /// Builds _wherebedingung by joining the condition fields with AND. A field containing a
        /// quote has its trailing blanks and quotes stripped before the closing quote is put back,
        /// so padded values compare without the padding. Example: fields lisqlnr=5 and
        /// lisqlname='MAYER  ' build " WHERE lisqlnr=5 AND lisqlname='MAYER' AND ", and the finally
        /// block cuts this to " WHERE lisqlnr=5 AND lisqlname='MAYER'" before passing it with
        /// bedwerte to SqlWhereParameters.
        /// </summary>
        private void SplittBedingungNeu(string bedingung)
        {
            StringBuilder sb = new StringBuilder();
            string sand = string.Empty;
            try
            {
                string[] fields = clsHelpFunctions.SplittData(bedingung);
                if (fields.GetLength(0) > 0)
                {
                    // An empty first field means no filter: the early return still passes through
                    // finally, where the empty builder sets _wherebedingung to empty.
                    if (!string.IsNullOrEmpty(fields[0].Trim()))
                        sb.Append(" WHERE ");
                    else return;
                }
                foreach (string s in fields)
                {
                    // Only trailing characters are trimmed in the quoted case, so blanks before
                    // the field name stay in the text.
                    if (s.Contains("'"))
                    {
                        sb.Append(s.TrimEnd(' ', '\''));
                        sb.Append("' AND ");
                    }
                    else
                    {
                        sb.Append(s.Trim());
                        sb.Append(" AND ");
                    }
                   
                }
            }
            catch (System.Exception ex)
            {
                MessageBox.Show("SplittBedingung: " + ex.Message);
            }
            finally
            {
                // Runs even after an error or early return; it drops the trailing " AND " and
                // clears the lisqlnr flags, so SetCommandParametersBedinung then binds only the
                // bedwerte values.
                if (sb.Length > 0) _wherebedingung = clsHelpFunctions.SqlWhereParameters(sb.ToString().Substring(0, sb.ToString().LastIndexOf(" AND ")), bedwerte);
                else _wherebedingung=string.Empty;
                blinr2 = false;
                blinr = false;
            }
           
        }
        private void SplittBedingung(string bedingung, int operand)
        {
            StringBuilder sb = new StringBuilder();
            string sand = string.Empty;
            string op1 = "="; string op2 = "=";
            try
            {
                string[] bedingungen = clsHelpFunctions.SplittData(bedingung);
                if (bedingungen.GetLength(0) > 0)
                {
                    if (!string.IsNullOrEmpty(bedingungen[0].Trim()))
                        sb.Append(" WHERE ");
                    else return;
                }
                foreach (string b in bedingungen)
                {
                    string feld = b.Substring(0, b.LastIndexOf("=")).Trim().ToLower();
                    string v_von = b.Substring(b.LastIndexOf("=") + 1).Trim();
                    string v_bis = string.Empty;
                    if (b.Contains("-"))
                    {
                        v_bis = b.Substring(b.LastIndexOf("-") + 1).Trim();
                        v_von = v_von.Substring(0, v_von.LastIndexOf("-"));
                        if (operand == (int)operator1.Like)
                        {
                            op1=">";
                            op2="<=";
                        }
                       
                        else
                        {
                            op1=">="; 
                            op2="<=";
                        }
                    }
                    else
                    {
                         op1="=";
                        op2="=";
                    }
                    if (v_bis.Contains("»")) v_bis = v_bis.Replace("»", "Ü");
                    if (feld.ToLower() == "lisqlnr")
                    {
                        blinr = true;
                        bedlinr = int.Parse(v_von);
                        sb.Append(sand + " lisqlnr " + op1 + " ? ");
                        if (!string.IsNullOrEmpty(v_bis))
                        {
                            bedlinr2 = int.Parse(v_bis);
                            sb.Append("AND lisqlnr " + op2 +" ? ");
                            blinr2 = true;
                        }
                        sand = "AND ";
                    }
                }
            }
            catch (System.Exception ex)
            {
                MessageBox.Show("SplittBedingung: " + ex.Message);
            }
            finally
            {
                _wherebedingung = sb.ToString();
            }

        }
        private string SetRetvalDatensatzFromDataReader(PsqlDataReader r)
        {
            try
            {
                string trenner = "|";
                string nr = string.Format("{0:D3}", r.GetInt32(0));
                string name = r.GetString(1);
                string name2 = r.GetString(2);
                string str = r.GetString(3);
                string ort = r.GetString(4);
                string tel = r.GetString(5);
                string bem = r.GetString(6);
                int ziel1 = r.GetInt32(7);
                string kunr = r.GetString(8);
                string fax = r.GetString(9);
                string email = r.GetString(10);
                string minbest = string.Empty;
                double d1 = double.Parse(r.GetDouble(11).ToString().Replace('.', ','));
                int minib = (int)Math.Abs(Math.Round(d1 * 100, 0));
                minbest = string.Format("{0:D9}", minib);
                int drnetto = r.GetInt32(12);
                string importform = r.GetInt32(13).ToString();
                return nr + trenner + name + trenner + name2 + trenner + str + trenner + ort + trenner + tel + trenner + bem + trenner + string.Format("{0:D3}", ziel1) + trenner + kunr + trenner + fax + trenner + email + trenner + minbest + trenner + string.Format("{0:D1}", drnetto) + trenner + importform + trenner;
            }
            catch (System.Exception ex)
            {
                MessageBox.Show("RetVal Datensatz " + ex.Message);
                return string.Empty;
            }
        }
        /// <summary>
        /// Formats the current Btrieve record as the 14-field string returned to callers, with a
        /// '|' after every field including the last. Numbers get fixed widths: lisqlnr 7 becomes
        /// 007, lisqlziel 30 becomes 030, and lisqlminbest 12.5 becomes 000001250 (times 100,
        /// rounded, sign dropped). Any parse failure shows a message box and returns an empty
        /// string without touching ErrorCode.
        /// </summary>
        private string SetRetvalDatensatz(BtLib.Record r)
        {
            try
            {
                string trenner = "|";
                string nr = string.Format("{0:D3}", long.Parse(r["lisqlnr"].ToString()));
                string name = r["lisqlname"].ToString();
                string name2 = r["lisqlname2"].ToString();
                string str = r["lisqlstr"].ToString();
                string ort = r["lisqlort"].ToString();
                string tel = r["lisqltel"].ToString();
                string bem = r["lisqlbem"].ToString();
                int ziel = 0;
                int tempziel = 0;
                // A non-numeric lisqlziel becomes 0 instead of failing the whole record.
                if (int.TryParse(r["lisqlziel"].ToString(), out ziel)) { tempziel = ziel; }
                else tempziel = 0;
                string kunr = r["lisqlkunr"].ToString();
                string fax = r["lisqlfax"].ToString();
                string email = r["lisqlemail"].ToString();
                string minbest = string.Empty;
                // The stored text has '.' switched to ',' before double.Parse, which reads it with
                // the current culture's number format.
                double d1 = double.Parse(r["lisqlminbest"].ToString().Replace('.', ','));
                int minib = (int)Math.Abs(Math.Round(d1 * 100, 0));
                minbest = string.Format("{0:D9}", minib);
                // lisqldrnetto and lisqlimportpfeiffer must parse as integers; anything else
                // throws and the record comes back as an empty string.
                int drnetto = int.Parse(r["lisqldrnetto"].ToString());
                string importform = int.Parse(r["lisqlimportpfeiffer"].ToString()).ToString();
                return nr + trenner + name + trenner + name2 + trenner + str + trenner + ort + trenner + tel + trenner + bem + trenner + string.Format("{0:D3}", tempziel) + trenner + kunr + trenner + fax + trenner + email + trenner + minbest + trenner + string.Format("{0:D1}", drnetto) + trenner + importform + trenner;
            }
            catch (System.Exception ex)
            {
                MessageBox.Show("RetVal Datensatz Btrieve" + ex.Message + " " + ex.Source.ToString());
                return string.Empty;
            }
        }
        /// <summary>
        /// Same format for a row of the cached query result, but the columns are taken by position
        /// 0 to 13, so it depends on SELECT * returning the columns in table order.
        /// </summary>
        private string SetRetvalDatensatz(DataRow r)
        {
            try
            {
                string trenner = "|";
                string nr = string.Format("{0:D3}", int.Parse(r[0].ToString()));
                string name = r[1].ToString();
                string name2 = r[2].ToString();
                string str = r[3].ToString();
                string ort = r[4].ToString();
                string tel = r[5].ToString();
                string bem = r[6].ToString();
                int ziel = 0;
                int tempziel = 0;
                if (int.TryParse(r[7].ToString(), out ziel)) { tempziel = ziel; }
                else tempziel = 0;
                string kunr = r[8].ToString();
                string fax = r[9].ToString();
                string email = r[10].ToString();
                string minbest = string.Empty;
                double d1 = double.Parse(r[11].ToString().Replace('.', ','));
                int minib = (int)Math.Abs(Math.Round(d1 * 100, 0));
                minbest = string.Format("{0:D9}", minib);
                int drnetto = int.Parse(r[12].ToString());
                string importform = int.Parse(r[13].ToString()).ToString();
                return nr + trenner + name + trenner + name2 + trenner + str + trenner + ort + trenner + tel + trenner + bem + trenner + string.Format("{0:D3}", tempziel) + trenner + kunr + trenner + fax + trenner + email + trenner + minbest + trenner + string.Format("{0:D1}", drnetto) + trenner + importform + trenner;
            }
            catch (System.Exception ex)
            {
                MessageBox.Show("RetVal Datensatz " + ex.Message);
                return string.Empty;
            }
        }
        #region Befehle von der Datenbank verarbeiten(ADO.NET)
        /// <summary>
        /// Binds the condition values to the command; because SplittBedingungNeu clears the lisqlnr
        /// flags, after it only the bedwerte list is added.
        /// </summary>
        private void SetCommandParametersBedinung(PsqlCommand cmd)
        {
            if (blinr) cmd.Parameters.Add(":lisqlnr", PsqlDbType.Integer).Value = bedlinr;
            if (blinr2) cmd.Parameters.Add(":lisqlnr", PsqlDbType.Integer).Value = bedlinr2;
            clsHelpFunctions.AddSqlWhereParameters(cmd, bedwerte);
        }
        #endregion
        /// <summary>
        /// Resolves the data folder and opens table kalisql through variant.ddf, selecting key0 as
        /// index 0 so later GetEqual reads use that key.
        /// </summary>
        private void OpenBtrieveDatabase()
        {
            try
            {
                string path = string.Empty;
                if (string.IsNullOrEmpty(m_Datapath)) { path = Environment.CurrentDirectory + "\\psql"; }
                else path = m_Datapath;
                string tablename = "kalisql";
                // If the folder exists but holds no variant.ddf, nothing is opened and no error is
                // set; m_kalisql stays null, so later Btrieve operations throw and report -1.
                if (System.IO.Directory.Exists(path))
                {
                    string filepath = path + "\\variant.ddf";
                    if (System.IO.File.Exists(filepath))
                    {
                        m_BtrvDatenbank = new BtLib.Ddf(path);
                        m_kalisql = m_BtrvDatenbank.GetRecord(tablename);
                        short retVal = m_kalisql.Open();
                        m_kalisql.Index = "key0";
                        m_kalisql.IndexNumber = 0;
                    }
                }
                else
                {
                    // A missing folder falls back to a fixed drive path rather than failing.
                    m_BtrvDatenbank = new BtLib.Ddf("k:\\demokasse\\psql");
                    m_kalisql = m_BtrvDatenbank.GetRecord(tablename);
                    short retVal = m_kalisql.Open();
                    m_kalisql.Index = "key0";
                    m_kalisql.IndexNumber = 0;
                }
            }
            catch (BtLib.Exception ex) { _errorCode = -1; _errorStatusMeldung = "Open Btrieve kalisql Datenbank " + ex.Message + " " + ex.BtrieveStatus.ToString(); }
        }
        /// <summary>
        /// Needs a successfully opened record; if opening failed, m_kalisql is null and this call
        /// throws.
        /// </summary>
        public void CloseBtrieveDatabase()
        {
            m_kalisql.Close();
            m_BtrvDatenbank = null;
        }
        /// <summary>
        /// Der neue Datensatz wird anlegt.
        /// </summary>
        /// <param name="con"></param>
        private void InsertDaten(PsqlConnection con)
        {
            int retVal = 0;
            _errorCode = 0;
            _isBtrieve = true;
            try
            {
                if (_isBtrieve)
                {
                    m_kalisql["lisqlnr"] = linr; 
                    m_kalisql["lisqlname"] = liname; 
                    m_kalisql["lisqlname2"] = liname2; 
                    m_kalisql["lisqlstr"] = listr; 
                    m_kalisql["lisqlort"] = liort; 
                    m_kalisql["lisqltel"] = litel; 
                    m_kalisql["lisqlbem"] = libem; 
                    m_kalisql["lisqlziel"] = liziel; 
                    m_kalisql["lisqlkunr"] = likunr; 
                    m_kalisql["lisqlfax"] = lifax; 
                    m_kalisql["lisqlemail"] = liemail;
                    // The decimal is formatted with the current culture's default number of
                    // decimals and ',' turned into '.', e.g. 12.5 becomes 12.50 under a
                    // two-decimal culture.
                    string minibest = string.Format("{0:F}", liminbest).Replace(',', '.');
                    m_kalisql["lisqlminbest"] = minibest;
                    if (lidrnetto) m_kalisql["lisqldrnetto"] = 1; else m_kalisql["lisqldrnetto"] = 0;
                    if (liimportpfeiffer) m_kalisql["lisqlimportpfeiffer"] = 1; else m_kalisql["lisqlimportpfeiffer"] = 0;
                    retVal = m_kalisql.Write(BtLib.Operation.Insert);
                    // Clears the buffer after the write so no field values carry over into the
                    // next operation on the shared record.
                    m_kalisql.ClearData();
                    if (retVal == 5) _errorCode = retVal;
                    _errorCode = retVal;
                }
                else
                {
                    if (con.State == ConnectionState.Closed)
                    {
                        con.Open();
                    }
                }

            }
            catch (BtLib.Exception ex)
            {
                _errorStatusMeldung = "Btrieve INSERT Opernad Fehler " + ex.Message+" BtrieveStatus: " + ex.BtrieveStatus.ToString() +" ErrorCode: "+ex.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (PsqlException ex)
            {
                _errorStatusMeldung = "PSql Insert Opernad Fehler " + ex.Message +" ErrorCode: "+ex.ErrorCode+" ErrorNumber"+ex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (System.Exception ex)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Insert Opernad Fehler " + ex.Message+" Quelle: "+ex.Source;
                _errorCode = -1;
            }
        }
        /// <summary>
        /// Runs DELETE over the caller's connection with the WHERE text from SplittBedingungNeu.
        /// Without a WHERE clause nothing is executed, so an empty condition never clears the
        /// table. ErrorCode stays 0 whether or not any row matched.
        /// </summary>
        private void DeleteDaten(PsqlConnection con)
        {
            int Rows = 0;
            _errorCode = 0;
                if (!_wherebedingung.Contains("WHERE"))
                {
                }
                else
                {
                    try
                    {
                        // Opens the connection only if it is closed and leaves it open afterwards.
                        if (con.State == ConnectionState.Closed)
                        {
                            con.Open();
                        }
                        {
                            PsqlCommand cmd = new PsqlCommand();
                            string cmdString = "DELETE kalisql" + _wherebedingung;
                            // bedwerte supplies the values for the parameters in the WHERE text.
                            SetCommandParametersBedinung(cmd);
                            cmd.CommandText = cmdString;
                            cmd.CommandType = CommandType.Text;
                            cmd.Connection = con;
                            Rows = cmd.ExecuteNonQuery();
                            if (Rows == 0) _errorCode = 0;
                            else _errorCode = 0;
                        }

                    }
                    catch (PsqlException ex)
                    {
                        _errorStatusMeldung = "PSql Delete Operand Fehler " + ex.Message + " ErrorCode: " + ex.ErrorCode + " ErrorNumber" + ex.Errors[0].Number.ToString();
                        _errorCode = -1;
                    }
                    catch (System.Exception ex)
                    {
                        _errorStatusMeldung = "Allgemeiner Fehler Delete Operand Fehler " + ex.Message + " Quelle: " + ex.Source;
                        _errorCode = -1;
                    }
                }
        }
        /// <summary>
        /// Looks up the record by linr with GetEqual; a positive status returns at once with that
        /// status as ErrorCode and nothing written. Otherwise every field is overwritten from the
        /// parsed data and written back, and the update's status becomes ErrorCode.
        /// </summary>
        private void UpdateDaten(PsqlConnection con)
        {
            int retVal = 0;
            _errorCode = 0;
            _isBtrieve = true;
            try
            {
                if (_isBtrieve)
                {
                    m_kalisql.Index = "key0";
                    m_kalisql.IndexNumber = 0;
                    m_kalisql["lisqlnr"] = linr;
                    _errorCode = m_kalisql.Read(BtLib.Operation.GetEqual);
                    if (_errorCode > 0) return;
                    m_kalisql["lisqlname"] = liname;
                    m_kalisql["lisqlname2"] = liname2;
                    m_kalisql["lisqlstr"] = listr;
                    m_kalisql["lisqlort"] = liort;
                    m_kalisql["lisqltel"] = litel;
                    m_kalisql["lisqlbem"] = libem;
                    m_kalisql["lisqlziel"] = liziel;
                    m_kalisql["lisqlkunr"] = likunr;
                    m_kalisql["lisqlfax"] = lifax;
                    m_kalisql["lisqlemail"] = liemail;
                    string minibest = string.Format("{0:F}", liminbest).Replace(',', '.');
                    m_kalisql["lisqlminbest"] = minibest;
                    if (lidrnetto) m_kalisql["lisqldrnetto"] = 1; else m_kalisql["lisqldrnetto"] = 0;
                    if (liimportpfeiffer) m_kalisql["lisqlimportpfeiffer"] = 1; else m_kalisql["lisqlimportpfeiffer"] = 0;
                    // Unlike InsertDaten, the buffer is not cleared afterwards, so it still holds
                    // this record.
                    _errorCode = m_kalisql.Write(BtLib.Operation.Update);
                }
                else
                {
                    if (con.State == ConnectionState.Closed)
                    {
                        con.Open();
                    }
                }

            }
            catch (BtLib.Exception ex)
            {
                _errorStatusMeldung = "Btrieve Update Opernad Fehler " + ex.Message + " BtrieveStatus: " + ex.BtrieveStatus.ToString() + " ErrorCode: " + ex.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (PsqlException ex)
            {
                _errorStatusMeldung = "PSql Update Opernad Fehler " + ex.Message + " ErrorCode: " + ex.ErrorCode + " ErrorNumber" + ex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (System.Exception ex)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Update Opernad Fehler " + ex.Message + " Quelle: " + ex.Source;
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Runs the ordered SELECT for GetFirst, GetLast and LikeFirst, caches the whole result in
        /// dtKake and returns its first row; with DESC that is the row with the highest lisqlnr. An
        /// empty result gives RowNotFound and an empty string, and any exception gives -1 and an
        /// empty string.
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
                        // isDesc records the direction so GetNext and GetPrev move the index the
                        // matching way.
                        if (ASCDESC.Trim() == "DESC") isDesc = true; else isDesc = false;
                        PsqlCommand cmd = new PsqlCommand();
                        string orderby = " ORDER BY lisqlnr" + ASCDESC;
                        string cmdString = "SELECT * FROM kalisql" + _wherebedingung + orderby;
                        SetCommandParametersBedinung(cmd);
                        cmd.CommandText = cmdString;
                        cmd.CommandType = CommandType.Text;
                        cmd.Connection = con;
                        dali = new PsqlDataAdapter(cmd);
                        // A fresh table replaces the previous cache and counter restarts at 0, so
                        // any earlier Next/Prev position is lost.
                        dtKake = new DataTable();
                        dali.Fill(dtKake);
                        counter = 0;
                        if (dtKake.Rows.Count>0)
                        {
                              return  SetRetvalDatensatz(dtKake.Rows[counter]);
                        }
                        else _errorCode = (int)retErrorcode.RowNotFound;

                    }
            }
            catch (PsqlException ex)
            {
                _errorStatusMeldung = "PSql Fehler Get" + ASCDESC + " " + ex.Message + " ErrorCode: " + ex.ErrorCode + " ErrorNumber" + ex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (System.Exception ex)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Get" + ASCDESC + " " + ex.Message + " Quelle: " + ex.Source;
                _errorCode = -1;
            }
            return string.Empty;
        }
        private void CreateTable(PsqlConnection pNew)
        {
            try
            {
                String createTableString = "CREATE TABLE kalisql (lisqlnr integer, lisqlname varchar(25), lisqlname2 varchar(25), lisqlstr varchar(25), lisqlort varchar(25), lisqltel varchar(25), lisqlbem varchar(240), lisqlziel integer, lisqlkunr varchar(15), lisqlfax varchar(25), lisqlemail varchar(30), lisqlminbest double, lisqldrnetto integer, lisqlimportpfeffer varchar(1), PRIMARY KEY (lisqlnr)) ";
                PsqlCommand cresteTbCmd = new PsqlCommand(createTableString, pNew);
                cresteTbCmd.ExecuteNonQuery();
            }
            catch (PsqlException ex)
            {
                _errorStatusMeldung = "PSql Fehler Get" + ASCDESC + " " + ex.Message + " ErrorCode: " + ex.ErrorCode + " ErrorNumber" + ex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
        }
        /// <summary>
        /// Key lookup for GetKey: puts linr, parsed from the data string, into the buffer and reads
        /// with GetEqual on key0. Status 0 returns the formatted record; any other status is kept
        /// as ErrorCode and an empty string is returned.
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
                    m_kalisql.Index = "key0";
                    m_kalisql.IndexNumber = 0;
                    m_kalisql["lisqlnr"] = linr;
                    short retVal2 = m_kalisql.Read(BtLib.Operation.GetEqual);
                    _errorCode =retVal2;
                    if (retVal2==0) return SetRetvalDatensatz(m_kalisql);
                    return retVal;
                }
                else
                {
                    if (con.State == ConnectionState.Closed)
                    {
                        con.Open();
                    }
                }

            }
            catch (PsqlException ex)
            {
                _errorStatusMeldung = "PSql Insert Opernad Fehler " + ex.Message + " ErrorCode: " + ex.ErrorCode + " ErrorNumber" + ex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (BtLib.Exception ex)
            {
                _errorStatusMeldung = "Btrieve INSERT Opernad Fehler " + ex.Message + " BtrieveStatus: " + ex.BtrieveStatus.ToString() + " ErrorCode: " + ex.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (System.Exception ex)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Insert Opernad Fehler " + ex.Message + " Quelle: " + ex.Source;
                _errorCode = -1;
            }
            return retVal;
        }
        /// <summary>
        /// Moves one row in the query's direction: forward through the cache for ASC, backward for
        /// DESC. Example after GetLast on rows 1, 2, 3 (cached as 3, 2, 1): counter goes from 0 to
        /// -1 and RowNotFound is returned, whereas GetPrev would move to index 1, row 2. The index
        /// is not clamped, so after stepping past an end the opposite call returns the end row
        /// again.
        /// </summary>
        private string GetNext()
        {
            if (isDesc) counter--;
            else counter++;
            _errorCode = 0;
            if (counter >= 0 && counter < dtKake.Rows.Count)
            {
                _errorCode = 0;
                return SetRetvalDatensatz(dtKake.Rows[counter]);
            }
            else
            {
                _errorCode = (int)retErrorcode.RowNotFound;
                return string.Empty;
            }
        }
        /// <summary>
        /// Mirror of GetNext, but leaving the range gives Bof instead of RowNotFound. With no
        /// cached rows it returns an empty string with ErrorCode 0, where GetNext reports
        /// RowNotFound.
        /// </summary>
        private string GetPrev()
        {
            if (isDesc) counter++;
            else counter--;
            _errorCode = 0; if (dtKake.Rows.Count > 0)
            {
                if (counter < 0 || counter >= dtKake.Rows.Count)
                {
                    _errorCode = (int)retErrorcode.Bof;
                    return string.Empty;
                }
                else
                {
                    _errorCode = 0;
                    return SetRetvalDatensatz(dtKake.Rows[counter]);
                }
            }
            return string.Empty;
        }
        #endregion
        /// <summary>
        /// Entry point for every operation. ErrorCode and the status text are reset first, then the
        /// data string is parsed for every operand, so GetKey takes its key from daten. The return
        /// value starts as daten: insert, update and delete hand the input back unchanged, reads
        /// return a formatted record or an empty string, and an unknown operand returns daten with
        /// ErrorCode 0. The outcome is read through GetErrorCode and GetSqlStatus.
        /// </summary>
        public string ExecuteSqlKe(PsqlConnection con, int operand, int key, string daten, string bedingung)
        {
            string retval = daten;
            ErrorStatusMeldung = string.Empty;
            ErrorCode = 0;
            try
            {
                SplittDaten(daten);
                switch (operand)
                {
                    case (int)operator1.Insert:
                        // Insert and Update run only if parsing left ErrorCode at 0; a parse
                        // exception has already set it to -1.
                        if (_errorCode == 0) InsertDaten(con);
                        break;
                    case (int)operator1.Delete:
                        // Delete, LikeFirst, GetFirst and GetLast rebuild the WHERE text from
                        // bedingung, while Next and Prev reuse the cached result.
                        SplittBedingungNeu(bedingung);
                        DeleteDaten(con);
                        break;
                    case (int)operator1.Update:
                        if (_errorCode == 0) UpdateDaten(con);
                        break;
                    case (int)operator1.LikeFirst:
                        ASCDESC = " ASC";
                        SplittBedingungNeu(bedingung);
                        retval = GetGrGl(con);
                        // Only LikeFirst logs its result; otherwise it runs the same ascending
                        // query as GetFirst.
                        clsWriteLog.WriteLogFile("GetGrGl "+retval);
                        break;
                    case (int)operator1.GetKey:
                        retval = GetGl(con);
                        break;
                    case (int)operator1.Next:
                        retval = GetNext();
                        break;
                    case (int)operator1.Prev:
                        retval = GetPrev();
                        break;
                    case (int)operator1.GetFirst:
                        ASCDESC = " ASC";
                        SplittBedingungNeu(bedingung);
                        retval = GetGrGl(con);
                        break;
                    case (int)operator1.GetLast:
                        // DESC makes the first cached row the highest lisqlnr and swaps the
                        // direction of Next and Prev.
                        ASCDESC = " DESC";
                        SplittBedingungNeu(bedingung);
                        retval = GetGrGl(con);
                        break;
                }
            }
            catch (System.Exception ex)
            {
                _errorStatusMeldung = "Execute Funktion: Operand: " + operand.ToString() + " " + ex.Message;
                _errorCode = -1;
            }
            return retval;
        }

        /// <summary>
        /// Same value as the ErrorCode property.
        /// </summary>
        public int GetErrorCode()
        {
            return _errorCode;
        }

        /// <summary>
        /// Only Pervasive connections are handled; the SqlClient overload always throws
        /// NotSupportedException.
        /// </summary>
        public string ExecuteSqlKe(System.Data.SqlClient.SqlConnection con, int operand, int key, string daten, string bedingung)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Returns the status text of the last failure; ExecuteSqlKe clears it to empty at the
        /// start of each call.
        /// </summary>
        public string GetSqlStatus()
        {
            return _errorStatusMeldung;
        }



    }
}
