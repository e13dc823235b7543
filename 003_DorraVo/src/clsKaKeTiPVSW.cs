/*
 * Reads and writes rows of the kaketisql table for a client that sends and receives records as
 * pipe-delimited strings. It uses a BtLib Btrieve record buffer for some operations and Pervasive
 * SQL commands for others. ExecuteSqlKe is the single entry point: it first parses the data string
 * into the keti* fields, then dispatches on the operand code. Insert, update and exact-key read go
 * through the Btrieve record; delete and range selects run as SQL built from the condition string.
 * Range selects load the whole result into a DataTable, and operands 6 and 7 step a shared counter
 * through that cached table, so they depend on an earlier 8, 9, 10 or 40 call. Results leave as
 * strings in the same field layout as the input, while status goes to ErrorCode and
 * ErrorStatusMeldung.
 */
using System;
using System.Data.SqlClient;
using System.Data.Common;
using Pervasive.Data.SqlClient;
using System.Windows.Forms;
using System.Text;
using System.Data;
using System.Collections.Generic;
using BtLib;
using System.IO;

namespace DorraVo
{
    /// <summary>
    /// One instance holds an open Btrieve record, the last parsed record fields, the last built
    /// WHERE clause and the cached select result, so successive calls on the same instance share
    /// all of that state.
    /// </summary>
    class clsKaKeTiPVSW : ifSqlHandler
    {
        /// <summary>
        /// Sort suffix appended to the ORDER BY in GetGrGl; operands 8 and 9 set it to " ASC" and
        /// operand 10 to " DESC" just before the select.
        /// </summary>
        private string ASCDESC = " ASC";
        /// <summary>
        /// Filled by SplittDaten from the client string; these are the values InsertDaten and
        /// UpdateDaten write, and ketike plus ketinr form the key GetGl and UpdateDaten look up.
        /// </summary>
        private string ketike;
        private long ketinr;
        /// <summary>
        /// Signed amount: SplittDaten parses the unsigned digits and negates the result when the
        /// separate sign field is "-".
        /// </summary>
        private decimal ketisutisch;
        private Int16 ketizei;
        private string ketiname;
        private Int16 ketiwsnr;
        private DateTime ketidatum;
        private Int16 ketiuhrz;
        private Int16 ketisperrereko;
        private string ketieroeffvonke;
        private string ketireart;
        private string ketidboxretr;

        /// <summary>
        /// Status of the last operation: 0 on success, -1 after a caught exception, otherwise the
        /// status returned by a Btrieve Read or Write, or 9 or 4 from the select and cursor
        /// methods.
        /// </summary>
        int _errorCode = 0;
        public int ErrorCode
        {
            get { return _errorCode; }
            set { _errorCode = value; }
        }

        private long _Aktuellekeid;
        /// <summary>
        /// Text of the last caught error; ExecuteSqlKe clears it at the start of every call.
        /// </summary>
        private string _errorStatusMeldung;
        public string ErrorStatusMeldung
        {
            get { return _errorStatusMeldung; }
            set { _errorStatusMeldung = value; }
        }
        /// <summary>
        /// Flag/value pairs set only by SplittBedingung; each true flag makes
        /// SetCommandParametersBedinung bind its value to one "?" marker, and the pairs ending in 2
        /// hold the upper bound of a range.
        /// </summary>
        private bool bketike = false;
        private string bedketike;
        private bool bketitinr = false;
        private long bedketinr;
        private bool bkename = false;
        private string bedkename;
        private bool bketike2 = false;
        private string bedketike2;
        private bool bketitinr2 = false;
        private long bedketinr2;
        private bool bkename2 = false;
        private string bedkename2;
        /// <summary>
        /// WHERE clause, starting with " WHERE " or empty, built by SplittBedingung or
        /// SplittBedingungNeu and appended to the DELETE and SELECT statements.
        /// </summary>
        private string _wherebedingung;
        /// <summary>
        /// The same list is passed to clsHelpFunctions.SqlWhereParameters when SplittBedingungNeu
        /// builds the clause and to AddSqlWhereParameters when a command is prepared, so both
        /// helpers work on one instance.
        /// </summary>
        private List<object> bedwerte = new List<object>();
        /// <summary>
        /// Chooses between the Btrieve path and the SQL path in InsertDaten, UpdateDaten and GetGl;
        /// each of those sets it to true on entry.
        /// </summary>
        private bool _isBtrieve = false;
        /// <summary>
        /// Cached result of the last range select; GetNext and GetPrev index into it with counter.
        /// </summary>
        private DataTable dtKake;
        private PsqlDataAdapter daKaketi;
        /// <summary>
        /// True when the last GetGrGl sorted DESC; it reverses the step direction of GetNext and
        /// GetPrev.
        /// </summary>
        private bool isDesc = false;
        /// <summary>
        /// Zero-based index into dtKake of the row last stepped to; each fill resets it to 0.
        /// </summary>
        private int counter = 0;
        /// <summary>
        /// Btrieve dictionary and the kaketisql record opened from it; m_kaketisql serves as the
        /// key buffer for reads and as the data buffer for writes.
        /// </summary>
        BtLib.Ddf m_BtrvDatenbank;
        Record m_kaketisql;
        string m_Datapath;
        /// <summary>
        /// The Btrieve file is opened here, so an open error shows in ErrorCode and
        /// ErrorStatusMeldung right after construction; an empty path means the psql folder under
        /// the current directory.
        /// </summary>
        public clsKaKeTiPVSW(string datapath)
        {
            m_Datapath = datapath;
            dtKake = new DataTable();
            OpenBtrieveDatabase();
        }

        /// <summary>
        /// Splits the string with clsHelpFunctions.SplittData and assigns the pieces by position:
        /// index 2 is the sign, index 3 the amount digits, and indexes up to 12 are read. Any
        /// exception, such as a missing index or a non-numeric ketinr, is shown in a message box
        /// and leaves _errorCode at -1. That value stops ExecuteSqlKe from running insert or
        /// update.
        /// </summary>
        private void SplittDaten(string data, int op)
        {
            // Empty data leaves the keti* fields from the previous call untouched; the delete,
            // select and cursor operands may pass an empty string.
            if (String.IsNullOrEmpty(data)) return;

            //Daten aufsplitten, Hier wird ein String uebergeben der vom Client folgendermassen
            // aufgebaut ist:
            //ketike Feld + "|" + ketitinr Feld + "|" + ( -, + Vorzeichen ) + " " + "|" +
            // ketisutisch mit 9 Stellen und 2 Stellen nach dem Komma + "|" +
            //ketizei + "|" + ketiname + "|" + ketiwsnr + "|" + ketidatum im Format yyyy-mm-dd + "|" +
            //ketiuhrz + "|" + ketisperrereko + "|" + ketieroeffvonke + "|" + ketireart + "|" + ketidboxretr
            //
            // Wobei der String mit dem Trennzeichen | aufgesplittet wird in die notwendigen Felder

            Int16 ret16 = 0;
            Int64 iresdpni = 0;
            try
            {
                string[] arrhelpdata = clsHelpFunctions.SplittData(data.Trim());
                if (arrhelpdata.GetLength(0) > 0)
                {
                    ketike = arrhelpdata[0];
                    // long.Parse throws on a non-number, so the parse ends with _errorCode -1
                    // before any later field is set.
                    ketinr = long.Parse(arrhelpdata[1].Trim());
                    // For operand 5 only the key is needed, so the remaining pieces are not read
                    // and the string may end here.
                    if (op == 5) return;
                    // The sign is applied after parsing: a "-" sign with digits that parse to
                    // 12.50 gives -12.50.
                    ketisutisch = clsHelpFunctions.GetDoubleFromString2Komma(arrhelpdata[3]);
                    if (arrhelpdata[2].Trim() == "-")
                        ketisutisch *= new Decimal(-1);

                    // The small integer fields fall back to 0 when the text is not a valid Int16,
                    // instead of failing the whole parse.
                    if (Int16.TryParse(arrhelpdata[4], out ret16))
                    {
                        ketizei = ret16;
                    } else ketizei = 0;

                    ketiname = arrhelpdata[5].Trim();

                    if (Int16.TryParse(arrhelpdata[6], out ret16))
                    {
                        ketiwsnr = ret16;
                    } else ketiwsnr = 0;

                    // An empty date field is replaced by the current local time.
                    if (String.IsNullOrEmpty(arrhelpdata[7])) ketidatum = DateTime.Now;
                    else ketidatum = clsHelpFunctions.GetDateFromString(arrhelpdata[7]);

                    if (Int16.TryParse(arrhelpdata[8], out ret16)) ketiuhrz = ret16;
                    else ketiuhrz = 0;

                    if (Int16.TryParse(arrhelpdata[9], out ret16))
                    {
                        ketisperrereko = ret16;
                    } else ketisperrereko = 0;

                    // The last three text fields are stored as given, without trimming.
                    ketieroeffvonke = arrhelpdata[10];
                    ketireart = arrhelpdata[11];
                    ketidboxretr = arrhelpdata[12];
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("SplittDaten: Fehler " + data + " " + ex.Message);
                _errorStatusMeldung = "SplittDaten: Fehler " + ex.Message;
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Builds _wherebedingung from pipe-separated SQL fragments joined with AND. For example,
        /// "ketisqlke='01'|ketisqltinr&gt;5" becomes " WHERE ketisqlke='01' AND ketisqltinr&gt;5"
        /// once the trailing " AND " is cut. The text is then passed through SqlWhereParameters
        /// together with bedwerte. An empty first fragment returns early, but the finally block
        /// still runs and sets the clause to empty, so the next statement has no WHERE.
        /// </summary>
        private void SplittBedingungNeu(string bedingung)
        {
            StringBuilder sbData = new StringBuilder();
            string verknuepfung = string.Empty;
            try
            {
                string[] arrhelpbed = clsHelpFunctions.SplittData(bedingung);
                if (arrhelpbed.GetLength(0) > 0)
                {
                    // Only the first fragment decides whether " WHERE " is written at all.
                    if (!String.IsNullOrEmpty(arrhelpbed[0].Trim()))
                        sbData.Append(" WHERE ");
                    else return;
                }
                foreach (string ss in arrhelpbed)
                {
                    // Fragments containing a quote are trimmed only at the end, so spaces before
                    // or inside a quoted literal survive; other fragments are trimmed on both
                    // sides.
                    if (ss.Contains("'"))
                    {
                        sbData.Append(ss.TrimEnd(' '));
                        sbData.Append(" AND ");
                    }
                    else
                    {
                        sbData.Append(ss.Trim());
                        sbData.Append(" AND ");
                    }
                }
            }

            catch (Exception ex)
            {
                MessageBox.Show("SplittBedingung: " + ex.Message);
            }
            finally
            {
                // Runs after an early return too; the substring drops the final " AND " the loop
                // always appends. Clearing the flags keeps SetCommandParametersBedinung from
                // adding any values left over from SplittBedingung.
                if (sbData.Length > 0) _wherebedingung = clsHelpFunctions.SqlWhereParameters(sbData.ToString().Substring(0, sbData.ToString().LastIndexOf(" AND ")), bedwerte);
                else _wherebedingung = string.Empty;
                bketike = false;
                bketitinr = false;
                bkename = false;
                bketike2 = false;
                bketitinr2 = false;
                bkename2 = false;
            }
        }

        /// <summary>
        /// Turns "attr=value" pieces into parameterised conditions on ketisqlke, ketisqltinr or
        /// ketisqlname and stores the values in the flag/value fields. A value containing "-" is a
        /// range: "ketisqltinr=10-20" gives " WHERE ketisqltinr &gt;= ? AND ketisqltinr &lt;= ? "
        /// with 10 and 20 stored. With operand 23 the lower bound uses "&gt;" instead. Pieces
        /// naming any other attribute add nothing.
        /// </summary>
        private void SplittBedingung(string bedingung, int operand)
        {
            StringBuilder sbData = new StringBuilder();
            string verknuepfung = string.Empty;
            //Hier ist die Bedingung vom Client zusammengestellt worden:-
            //Beispiel: Bedinung z.B. mit g=1 | name=pers (wenn noch Bedinung dann mit & dazu)
            //Mit operator dann aufsplittern
            string op1 = "=";
            string op2 = "=";
            try
            {
                string[] arrhelpbed = clsHelpFunctions.SplittData(bedingung);
                if (arrhelpbed.GetLength(0) > 0)
                {
                    if (!String.IsNullOrEmpty(arrhelpbed[0].Trim()))
                        sbData.Append(" WHERE ");
                    else return;
                }
                foreach (string ss in arrhelpbed)
                {
                    // The attribute is everything before the last "=", lower-cased; the value is
                    // everything after it.
                    string attr = ss.Substring(0, ss.LastIndexOf("=")).Trim().ToLower();
                    string val1 = ss.Substring(ss.LastIndexOf("=") + 1).Trim();
                    string val2 = string.Empty;

                    // The "-" test looks at the whole piece; the upper bound is the text after the
                    // last "-" and the lower bound the text before it.
                    if (ss.Contains("-"))
                    {
                        val2 = ss.Substring(ss.LastIndexOf("-") + 1).Trim();
                        val1 = val1.Substring(0, val1.LastIndexOf("-"));
                        if (operand == 23)
                        {
                            op1 = ">";
                            op2 = "<=";
                        }
                        else
                        {
                            op1 = ">=";
                            op2 = "<=";
                        }
                    }
                    else
                    {
                        op1 = "=";
                        op2 = "=";
                    }
                    // In the upper bound each '»' is replaced by 'Ü' before it is stored.
                    if (val2.Contains("»")) val2 = val2.Replace('»', 'Ü');
                    //Statement erstellen in der clsSQL verwendet wird
                    if (attr.ToLower() == "ketisqlke")
                    {
                        bketike = true;
                        bedketike = val1;
                        sbData.Append(verknuepfung + " ketisqlke " + op1 + " ? ");
                        if (!String.IsNullOrEmpty(val2))
                        {
                            bedketike2 = val2;
                            sbData.Append("AND ketisqlke " + op2 + " ? ");
                            bketike2 = true;
                        }
                        // verknuepfung is empty for the first condition and "AND " afterwards, so
                        // the first condition follows WHERE directly.
                        verknuepfung = "AND ";
                    }
                    if (attr.ToLower() == "ketisqltinr")
                    {
                        bketitinr = true;
                        // Int64.Parse throws on a non-number; the catch shows a message box and
                        // the finally still stores whatever clause was built up to that point.
                        bedketinr = Int64.Parse(val1);
                        sbData.Append(verknuepfung + "ketisqltinr " + op1 + " ? ");
                        verknuepfung = "AND ";
                        if (!String.IsNullOrEmpty(val2))
                        {
                            bedketinr2 = Int64.Parse(val2);
                            sbData.Append("AND ketisqltinr " + op2 + " ? ");
                            bketitinr2 = true;
                        }

                    }
                    if (attr == "ketisqlname")
                    {
                        bkename = true;
                        bedkename = val1.Trim();
                        sbData.Append(verknuepfung + "ketisqlname " + op1 + " ? ");
                        verknuepfung = "AND ";
                        if (!String.IsNullOrEmpty(val2))
                        {
                            bedkename2 = val2.Trim();
                            sbData.Append("AND ketisqlname " + op2 + " ? ");
                            bkename2 = true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("SplittBedingung: " + ex.Message);
            }
            finally
            {
                // Set even after an exception or an early return; an early return leaves the
                // clause empty.
                _wherebedingung = sbData.ToString();
            }
        }

        /// <summary>
        /// Formats the current reader row in the client layout, with each field followed by "|".
        /// For example, amount -7.5 gives sign "-" and "000000750" in hundredths, number 42 gives
        /// "0000000000000042", wsnr 7 gives "007" and uhrz 930 gives "0930". Columns are read by
        /// ordinal, so they must arrive in the table's declared order. On any exception it shows a
        /// message box and returns an empty string.
        /// </summary>
        private string SetRetvalDatensatzFromDataReader(PsqlDataReader r)
        {
            try
            {
                string zwischen = "|";
                string resketi = r.GetString(0);
                string resketinr = string.Format("{0:D16}", r.GetInt64(1));
                string ressutisch = string.Empty;
                // Math.Round rounds an exact half to even by default, so 0.125 becomes 12.5
                // hundredths and then 12.
                int isutich = (int)Math.Abs(Math.Round(r.GetDouble(2) * 100));
                ressutisch = string.Format("{0:D9}", isutich);
                string resVorzeichenSutisch = "+";
                if (r.GetDouble(2) < 0) resVorzeichenSutisch = "-"; else resVorzeichenSutisch = "+";
                string resizei = r.GetInt16(3).ToString();
                string resname = r.GetString(4);
                string reswsnr = string.Format("{0:D3}", r.GetInt16(5));
                string resdatum = clsHelpFunctions.GetDate(r.GetDateTime(6));
                string resuhrz = string.Format("{0:D4}", r.GetInt16(7));
                string ressperrereko = string.Format("{0:D1}", r.GetInt16(8));
                string reseroeffvonke = r.GetString(9);
                string resreart = r.GetString(10);
                string resdboxretr = r.GetString(11);

                return resketi + zwischen + resketinr + zwischen + resVorzeichenSutisch + zwischen + ressutisch + zwischen + resizei +
                       zwischen + resname + zwischen + reswsnr + zwischen + resdatum + zwischen + resuhrz + zwischen + ressperrereko +
                       zwischen + reseroeffvonke + zwischen + resreart + zwischen + resdboxretr + zwischen;
            }
            catch (Exception ex)
            {
                MessageBox.Show("RetVal Datensatz " + ex.Message);
                return string.Empty;
            }
        }

        /// <summary>
        /// Builds the same string layout from the Btrieve record buffer, reading fields by name.
        /// The amount comes back as text with a dot, which is turned into a comma before
        /// GetVorzFromDouble and double.Parse, so the parse expects a comma decimal separator in
        /// the current culture: "12.34" becomes "12,34", then 1234, then "000001234". Unlike the
        /// other two formatters, zei and sperrereko are appended as stored, without padding.
        /// </summary>
        private string SetRetvalDatensatz(Record r)
        {
            StringBuilder sbData = new StringBuilder();
            try
            {
                string zwischen = "|";
                sbData.Append(r["ketisqlke"].ToString() + zwischen);
                sbData.Append(string.Format("{0:D16}", (Int64.Parse(r["ketisqltinr"].ToString()))) +
                              zwischen);
                string vorzeichen = string.Empty;
                sbData.Append(clsHelpFunctions.GetVorzFromDouble(r["ketisqlsutisch"].ToString().Replace('.', ',')) + zwischen);
                double k = double.Parse(r["ketisqlsutisch"].ToString().Replace('.', ','));
                int zif = (int)Math.Abs(Math.Round(k * 100));
                sbData.Append(string.Format("{0:D9}", zif) + zwischen);
                sbData.Append(r["ketisqlzei"].ToString() + zwischen);
                sbData.Append(r["ketisqlname"].ToString() + zwischen);
                sbData.Append(string.Format("{0:D3}", Int16.Parse(r["ketisqlwsnr"].ToString())) + zwischen);
                sbData.Append(clsHelpFunctions.GetDate(DateTime.Parse(r["ketisqldatum"].ToString())) + zwischen);
                sbData.Append(string.Format("{0:D4}", Int16.Parse(r["ketisqluhrz"].ToString())) + zwischen);
                sbData.Append(r["ketisqlsperrereko"].ToString() + zwischen);
                sbData.Append(r["ketisqleroeffvonke"].ToString() + zwischen);
                sbData.Append(r["ketisqlreart"].ToString() + zwischen);
                sbData.Append(r["ketisqldboxretr"].ToString() + zwischen);

                return sbData.ToString();
            }
            catch (Exception ex)
            {
                MessageBox.Show("RetVal Datensatz Btrieve" + ex.Message + " " + ex.Source.ToString());
                return string.Empty;
            }
        }

        /// <summary>
        /// Builds the same layout from a cached DataTable row, reading columns by ordinal and
        /// parsing each through its string form. sperrereko goes through Byte.Parse, so a value
        /// outside 0 to 255 raises; the method then shows a message box and returns an empty
        /// string.
        /// </summary>
        private string SetRetvalDatensatz(DataRow r)
        {
            try
            {
                string zwischen = "|";
                string resketi = r[0].ToString();
                string resketinr = string.Format("{0:D16}", Int64.Parse(r[1].ToString()));
                string ressutisch = string.Empty;
                int isutich = (int)Math.Abs(Math.Round(Double.Parse(r[2].ToString()) * 100));
                ressutisch = string.Format("{0:D9}", isutich);
                string resVorzeichenSutisch = "+";
                if (Double.Parse(r[2].ToString()) < 0) resVorzeichenSutisch = "-"; else resVorzeichenSutisch = "+";
                string resizei = r[3].ToString();
                string resname = r[4].ToString();
                string reswsnr = string.Format("{0:D3}", Int16.Parse(r[5].ToString()));
                string resdatum = clsHelpFunctions.GetDate(DateTime.Parse(r[6].ToString()));
                string resuhrz = string.Format("{0:D4}", Int16.Parse(r[7].ToString()));
                string ressperrereko = string.Format("{0:D1}", Byte.Parse(r[8].ToString()));
                string reseroeffvonke = r[9].ToString();
                string resreart = r[10].ToString();
                string resdboxretr = r[11].ToString();

                return resketi + zwischen + resketinr + zwischen + resVorzeichenSutisch + zwischen + ressutisch + zwischen + resizei +
                       zwischen + resname + zwischen + reswsnr + zwischen + resdatum + zwischen + resuhrz + zwischen + ressperrereko +
                       zwischen + reseroeffvonke + zwischen + resreart + zwischen + resdboxretr + zwischen;
            }
            catch (Exception ex)
            {
                MessageBox.Show("RetVal Datensatz " + ex.Message);
                return string.Empty;
            }
        }

        /// <summary>
        /// Psql "?" markers are bound by position, so the fixed add order here decides which value
        /// fills which marker: ke, ke upper, tinr, tinr upper, name, name upper, then the helper's
        /// values from bedwerte. The flags are cleared afterwards so the next command starts
        /// without them. GetGrGl, GetGrGlTest and DeleteDaten call this while building their
        /// command.
        /// </summary>
        private void SetCommandParametersBedinung(PsqlCommand cmd)
        {
            if (bketike) cmd.Parameters.Add(":ketisqlke", PsqlDbType.PvarChar, 2).Value = bedketike;
            if (bketike2) cmd.Parameters.Add(":ketisqlke", PsqlDbType.PvarChar, 2).Value = bedketike2;
            if (bketitinr) cmd.Parameters.Add(":ketisqltinr", PsqlDbType.Integer).Value = bedketinr;
            if (bketitinr2) cmd.Parameters.Add(":ketisqltinr", PsqlDbType.Integer).Value = bedketinr2;
            if (bkename) cmd.Parameters.Add(":ketisqlname", PsqlDbType.PvarChar, 6).Value = bedkename;
            if (bkename2) cmd.Parameters.Add(":ketisqlname", PsqlDbType.PvarChar, 6).Value = bedkename2;
            clsHelpFunctions.AddSqlWhereParameters(cmd, bedwerte);
            bketike = false;
            bketitinr = false;
            bkename = false;
            bketike2 = false;
            bketitinr2 = false;
            bkename2 = false;

        }

        /// <summary>
        /// Opens the kaketisql record through the dictionary in the data folder and selects the
        /// index named Key1; CreateTable creates an index of that name on (ketisqlke, ketisqltinr).
        /// If the folder exists but holds no variant.ddf, nothing is opened and m_kaketisql stays
        /// null. If the folder does not exist, a fixed drive path is used instead. ExecuteSqlKe
        /// resets the status at its start, so an open failure can be read only before the first
        /// call.
        /// </summary>
        private void OpenBtrieveDatabase()
        {
            try
            {
                string pPath = string.Empty;
                if (String.IsNullOrEmpty(m_Datapath))
                {
                    pPath = Environment.CurrentDirectory + "\\" +  "psql";
                }
                else pPath = m_Datapath;
                string tableName = "kaketisql";
                if (Directory.Exists(pPath))
                {
                    string p2 = pPath + "\\" + "variant.ddf";
                    if (System.IO.File.Exists(p2))
                    {
                        m_BtrvDatenbank = new Ddf(pPath);
                        m_kaketisql = m_BtrvDatenbank.GetRecord(tableName);
                        Int16 btrStatus = m_kaketisql.Open();
                        m_kaketisql.Index = "Key1";
                    }
                }
                else
                {
                    m_BtrvDatenbank = new Ddf(@"k:\demokasse\psql");
                    m_kaketisql = m_BtrvDatenbank.GetRecord(tableName);
                    Int16 btrStatus = m_kaketisql.Open();
                    m_kaketisql.Index = "Key1";
                }
            }
            catch (BtLib.Exception btrieve)
            {
                _errorCode = -1;
                _errorStatusMeldung = "Open Btrieve kaketisql Datenbank " + btrieve.Message + " " + btrieve.BtrieveStatus.ToString();
            }
        }

        /// <summary>
        /// Closes the record and drops the dictionary; operands 2, 3 and 5 use this record, so call
        /// it after the last of them. If nothing was opened, m_kaketisql is null and the call
        /// throws.
        /// </summary>
        public void CloseBtrieveDatabase()
        {
            m_kaketisql.Close();
            m_BtrvDatenbank = null;
        }

        /// <summary>
        /// Copies every parsed keti* field into the record buffer and writes it as a new record;
        /// the status from Write becomes _errorCode, so 0 means inserted. The buffer is cleared
        /// after the write so no values carry into the next operation. con is not used on this
        /// path.
        /// </summary>
        private void InsertDaten(PsqlConnection con)
        {
            int retval = 0;
            _errorCode = 0;
            _isBtrieve = true;
            try
            {
                if (_isBtrieve)
                {
                    m_kaketisql["ketisqlke"] = ketike;
                    m_kaketisql["ketisqltinr"] = ketinr;
                    // "{0:F}" gives two decimals in the current culture and the comma is swapped
                    // for a dot, so under a comma culture 12.5 becomes "12,50" and then "12.50".
                    string ketiSutischStr = String.Format("{0:F}", ketisutisch).Replace(',', '.');
                    m_kaketisql["ketisqlsutisch"] = ketiSutischStr;
                    m_kaketisql["ketisqlzei"] = ketizei;
                    m_kaketisql["ketisqlname"] = ketiname;
                    m_kaketisql["ketisqlwsnr"] = ketiwsnr;
                    // The "s" format gives the sortable form yyyy-MM-ddTHH:mm:ss.
                    m_kaketisql["ketisqldatum"] = string.Format("{0:s}", ketidatum);
                    m_kaketisql["ketisqluhrz"] = ketiuhrz;
                    m_kaketisql["ketisqlsperrereko"] = ketisperrereko;
                    m_kaketisql["ketisqleroeffvonke"] = ketieroeffvonke;
                    m_kaketisql["ketisqlreart"] = ketireart;
                    m_kaketisql["ketisqldboxretr"] = ketidboxretr;
                    retval = m_kaketisql.Write(Operation.Insert);
                    m_kaketisql.ClearData();
                    if (retval == 5) _errorCode = retval;
                    _errorCode = retval;
                }
                else
                {
                    if (con.State == ConnectionState.Closed)
                    {
                        con.Open();
                    }
                    else
                    {
                        PsqlCommand cmd = new PsqlCommand();
                        cmd.CommandText = "InsertKaKe";
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Connection = con;
                        retval = cmd.ExecuteNonQuery();
                        if (retval == 0) _errorCode = 5;
                        else _errorCode = 0;
                    }
                }
            }
            catch (BtLib.Exception btrieve)
            {
                _errorStatusMeldung = "Btrieve INSERT Opernad Fehler " + btrieve.Message + " BtrieveStatus: " + btrieve.BtrieveStatus.ToString() + " ErrorCode: " +
                    btrieve.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (PsqlException pex)
            {
                _errorStatusMeldung = "PSql Insert Opernad Fehler " + pex.Message + " ErrorCode: " + pex.ErrorCode + " ErrorNumber" + pex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (Exception ex)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Insert Opernad Fehler " + ex.Message + " Quelle: " + ex.Source;
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Deletes all rows matching _wherebedingung through SQL. A clause without WHERE returns at
        /// once, so an empty condition never becomes a delete of the whole table. The number of
        /// affected rows is not reported: success leaves _errorCode at 0, and any exception sets -1
        /// with a message.
        /// </summary>
        private void DeleteDaten(PsqlConnection con)
        {
            int retval = 0;
            _errorCode = 0;
            // Depends on SplittBedingungNeu having set the clause first, as ExecuteSqlKe does for
            // operand 4.
            if (!_wherebedingung.Contains("WHERE")) return;

            try
            {
                if (con.State == ConnectionState.Closed)
                {
                    // The block below is not an else: it runs both after the connection is opened
                    // here and when it was already open.
                    con.Open();
                }
                {
                    PsqlCommand cmd = new PsqlCommand();
                    string completestatement = "DELETE kaketisql" + _wherebedingung;
                    SetCommandParametersBedinung(cmd);
                    cmd.CommandText = completestatement;
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = con;
                    retval = cmd.ExecuteNonQuery();
                    if (retval == 0) _errorCode = 0;
                    else _errorCode = 0;
                }

            }
            catch (PsqlException pex)
            {
                _errorStatusMeldung = "PSql Delete Operand Fehler " + pex.Message + " ErrorCode: " + pex.ErrorCode + " ErrorNumber" + pex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (Exception ex)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Delete Operand Fehler " + ex.Message + " Quelle: " + ex.Source;
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Positions the record buffer on the row with key (ketike, ketinr) via GetEqual, then
        /// overwrites all non-key fields and writes an update. If the read returns a nonzero
        /// status, for example because no record has that key, the method returns with that status
        /// in _errorCode and nothing is written. The key fields themselves cannot be changed this
        /// way.
        /// </summary>
        private void UpdateDaten(PsqlConnection con)
        {
            _errorCode = 0;
            _isBtrieve = true;
            try
            {
                if (_isBtrieve)
                {
                    m_kaketisql.Index = "Key1";
                    m_kaketisql["ketisqlke"] = ketike;
                    m_kaketisql["ketisqltinr"] = ketinr;
                    // The read must come first: it positions the record the Update write acts on
                    // and loads the current values into the buffer before they are overwritten.
                    _errorCode = m_kaketisql.Read(Operation.GetEqual);
                    if (_errorCode > 0)
                    {
                        return;
                    }

                    string ketiSutischStr = String.Format("{0:F}",ketisutisch).Replace(',', '.');

                    m_kaketisql["ketisqlsutisch"] = ketiSutischStr;
                    m_kaketisql["ketisqlzei"] = ketizei;
                    m_kaketisql["ketisqlname"] = ketiname;
                    m_kaketisql["ketisqlwsnr"] = ketiwsnr;
                    m_kaketisql["ketisqldatum"] = string.Format("{0:s}", ketidatum);
                    m_kaketisql["ketisqluhrz"] = ketiuhrz;
                    m_kaketisql["ketisqlsperrereko"] = ketisperrereko;
                    m_kaketisql["ketisqleroeffvonke"] = ketieroeffvonke;
                    m_kaketisql["ketisqlreart"] = ketireart;
                    m_kaketisql["ketisqldboxretr"] = ketidboxretr;
                    // The update's status becomes _errorCode, and the method returns before
                    // reaching the SQL code that follows.
                    _errorCode = m_kaketisql.Write(Operation.Update);
                    if (_errorCode == 5)
                        _errorCode = 5;
                    return;
                }
                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }
                else
                {
                    PsqlCommand cmd = new PsqlCommand();
                }
            }
            catch (BtLib.Exception btrieve)
            {
                _errorStatusMeldung = "Btrieve Update Opernad Fehler " + btrieve.Message +
                                    " BtrieveStatus: " + btrieve.BtrieveStatus.ToString() + " ErrorCode: " +
                                    btrieve.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (PsqlException pex)
            {
                _errorStatusMeldung = "PSql Update Opernad Fehler " + pex.Message + " ErrorCode: " + pex.ErrorCode + " ErrorNumber" + pex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (Exception ex)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Update Opernad Fehler " + ex.Message + " Quelle: " + ex.Source;
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Runs SELECT * with the current WHERE clause, loads the full result into dtKake and
        /// returns the first row as a client string. ASCDESC is appended after ketisqltinr only, so
        /// with DESC the order is "ORDER BY ketisqlke, ketisqltinr DESC" and ketisqlke stays
        /// ascending. An empty result sets _errorCode 9 and returns an empty string. isDesc is set
        /// from ASCDESC here and then steers GetNext and GetPrev.
        /// </summary>
        private string GetGrGl(PsqlConnection con)
        {
            PsqlCommand cmd;
            string OrderBy;
            string statement;

            try
            {
                _errorCode = 0;
                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }
                {
                    if (ASCDESC.Trim() == "DESC") isDesc = true;
                    else
                        isDesc = false;
                    cmd = new PsqlCommand();
                    OrderBy = " ORDER BY ketisqlke, ketisqltinr" + ASCDESC;
                    statement = "SELECT * FROM kaketisql" + _wherebedingung + OrderBy;
                    SetCommandParametersBedinung(cmd);
                    cmd.CommandText = statement;
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = con;
                    daKaketi = new PsqlDataAdapter(cmd);
                    dtKake = new DataTable();
                    daKaketi.Fill(dtKake);
                    // The cursor starts on the first row, which is the one returned.
                    counter = 0;
                    if (dtKake.Rows.Count > 0)
                    {
                        return SetRetvalDatensatz(dtKake.Rows[counter]);
                    }
                    else _errorCode = 9;
                }
            }
            catch (PsqlException pex)
            {
                _errorStatusMeldung = "PSql Fehler Get" + ASCDESC + " " + pex.Message + " ErrorCode: " + pex.ErrorCode + " ErrorNumber" + pex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (Exception ex)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Get" + ASCDESC + " " + ex.Message + " Quelle: " + ex.Source;
                _errorCode = -1;
            }
            return string.Empty;
        }

        /// <summary>
        /// Creates the kaketisql table with its twelve columns, then the unique index Key1 on
        /// (ketisqlke, ketisqltinr); the index statement needs the table from the first. The
        /// connection must already be open, because this method does not open it. Only
        /// PsqlException is caught, and it is recorded as -1 with a message.
        /// </summary>
        private void CreateTable(PsqlConnection pNew)
        {
            try
            {
                string statement = "CREATE TABLE kaketisql USING WITH REPLACE (ketisqlke char(2), ketisqltinr bigint, ketisqlsutisch double, ketisqlzei smallint, ketisqlname char(8), ketisqlwsnr smallint, ketisqldatum date, ketisqluhrz smallint, ketisqlsperrereko smallint, ketisqleroeffvonke char(2), ketisqlreart char(6), ketisqldboxretr char(1)) ";
                string statementpk = "CREATE UNIQUE INDEX Key1 on kaketisql (ketisqlke, ketisqltinr)";
                PsqlCommand cmd = new PsqlCommand(statement, pNew);
                cmd.ExecuteNonQuery();
                cmd = new PsqlCommand(statementpk, pNew);
                cmd.ExecuteNonQuery();

            }
            catch (PsqlException pex)
            {
                _errorStatusMeldung = "PSql Fehler Get" + ASCDESC + " " + pex.Message + " ErrorCode: " + pex.ErrorCode + " ErrorNumber" + pex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Same fill-and-return-first-row flow as GetGrGl, but the statement has no ORDER BY, so
        /// the row order, and with it the GetNext/GetPrev order, is whatever the engine returns.
        /// isDesc keeps its previous value. Operand 40 uses it with the clause from
        /// SplittBedingung, whose flag values SetCommandParametersBedinung binds here.
        /// </summary>
        private string GetGrGlTest(PsqlConnection con)
        {
            try
            {
                _errorCode = 0;
                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }
                {
                    PsqlCommand cmd = new PsqlCommand();

                    string OrderBy;
                    OrderBy = " ORDER BY ketisqlke, ketisqltinr";
                    string statement = "SELECT * FROM kaketisql" + _wherebedingung;
                    SetCommandParametersBedinung(cmd);
                    cmd.CommandText = statement;

                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = con;
                    daKaketi = new PsqlDataAdapter(cmd);
                    dtKake = new DataTable();
                    daKaketi.Fill(dtKake);
                    counter = 0;
                    if (dtKake.Rows.Count > 0)
                    {
                        return SetRetvalDatensatz(dtKake.Rows[counter]);
                    }
                    else _errorCode = 9;

                }

            }
            catch (System.Data.SqlClient.SqlException sqlex)
            {
                _errorStatusMeldung = "PSql Insert Opernad Fehler " + sqlex.Message + " ErrorCode: " + sqlex.ErrorCode + " ErrorNumber" + sqlex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (Exception ex)
            {
                MessageBox.Show("Allegemeiner Fehler GETGRGL Opernad Fehler " + ex.Message);
                _errorCode = -1;
            }
            return string.Empty;
        }

        /// <summary>
        /// Puts ketike and ketinr into the buffer on index Key1 (number 0) and reads with GetEqual.
        /// Status 0 returns the record formatted by SetRetvalDatensatz(Record); any other status
        /// stays in _errorCode and an empty string is returned. It does not touch dtKake or
        /// counter, so a later GetNext still steps through the last range select.
        /// </summary>
        private string GetGl(PsqlConnection con)
        {
            _errorCode = 0;
            string retval = string.Empty;
            _isBtrieve = true;
            try
            {
                if (_isBtrieve)
                {
                    m_kaketisql.Index = "Key1";
                    m_kaketisql.IndexNumber = 0;
                    m_kaketisql["ketisqlke"] = ketike;
                    m_kaketisql["ketisqltinr"] = ketinr;
                    Int16 retbtr = 0;
                    retbtr = m_kaketisql.Read(Operation.GetEqual);
                    _errorCode = retbtr;
                    if (retbtr == 0) return SetRetvalDatensatz(m_kaketisql);
                    return retval;
                }
                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }
                else
                {
                    PsqlCommand cmd = new PsqlCommand();
                    cmd.CommandText = "spGetGlKaKe";
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Connection = con;
                    PsqlDataReader r = cmd.ExecuteReader(CommandBehavior.SingleRow);
                    if (r.HasRows)
                    {
                        while (r.Read())
                        {
                            retval = SetRetvalDatensatzFromDataReader(r);
                        }
                    }
                    else _errorCode = 4;

                    r.Close();
                }
            }
            catch (PsqlException pex)
            {
                _errorStatusMeldung = "PSql Insert Opernad Fehler " + pex.Message + " ErrorCode: " + pex.ErrorCode + " ErrorNumber" + pex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (BtLib.Exception btrieve)
            {
                _errorStatusMeldung = "Btrieve INSERT Opernad Fehler " + btrieve.Message + " BtrieveStatus: " + btrieve.BtrieveStatus.ToString() + " ErrorCode: " +
                    btrieve.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (Exception ex)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Insert Opernad Fehler " + ex.Message + " Quelle: " + ex.Source;
                _errorCode = -1;
            }
            return retval;
        }

        /// <summary>
        /// Moves counter one row in the sort direction, downward when isDesc, and returns that
        /// cached row without any database access. Stepping past either end sets 9 and returns
        /// empty, but counter keeps the out-of-range value: with 3 rows and counter at 2, GetNext
        /// moves to 3 and fails, and a following GetPrev returns row 2 again.
        /// </summary>
        private string GetNext()
        {
            if (isDesc) counter--; else counter++;
            _errorCode = 0;
            // Both bounds are checked because stepping downward can make counter negative.
            if (counter >= 0 && counter < dtKake.Rows.Count)
            {
                _errorCode = 0;
                return SetRetvalDatensatz(dtKake.Rows[counter]);
            }
            else
            {
                _errorCode = 9;
                return string.Empty;
            }
        }

        /// <summary>
        /// Mirror of GetNext that steps the other way; an out-of-range index sets 4 instead of 9.
        /// With an empty table it returns an empty string and leaves _errorCode at 0.
        /// </summary>
        private string GetPrev()
        {
            if (isDesc) counter++; else counter--;
            _errorCode = 0;
            if (dtKake.Rows.Count > 0)
            {
                if (counter < 0 || counter >= dtKake.Rows.Count)
                {
                    _errorCode = 4;
                    return string.Empty;
                }
                else
                {
                    _errorCode = 0;
                    return SetRetvalDatensatz(dtKake.Rows[counter]);
                }
            }
            else return string.Empty;
        }

        /// <summary>
        /// Resets the status, parses daten for every operand, then dispatches: 2 insert, 3 update,
        /// 4 delete, 5 read by key, 6 next, 7 previous, 8 and 9 ascending range select, 10
        /// descending range select, 40 range select with the attr=value condition format. Operands
        /// that return no record (2, 3, 4 and unknown codes) hand back daten unchanged, so the
        /// outcome must be read from ErrorCode or GetSqlStatus. The key argument is not read.
        /// </summary>
        public string ExecuteSqlKe(PsqlConnection con, int operand, int key, string daten, string bedingung)
        {
            string retval_result = daten;
            ErrorStatusMeldung = string.Empty;
            ErrorCode = 0;
            try
            {
                // A parse error sets _errorCode -1; only insert and update check it before acting,
                // while the other operands run regardless.
                SplittDaten(daten, operand);
                switch (operand)
                {
                    case 2:
                        if (_errorCode == 0) InsertDaten(con);
                        break;
                    case 4:
                        SplittBedingungNeu(bedingung);
                        DeleteDaten(con);
                        break;
                    case 3:
                        if (_errorCode == 0) UpdateDaten(con);
                        break;
                    case 9:
                        ASCDESC = " ASC";
                        SplittBedingungNeu(bedingung);
                        retval_result = GetGrGl(con);
                        break;
                    case 5:
                        retval_result = GetGl(con);
                        break;
                    case 6:
                        retval_result = GetNext();
                        break;
                    case 7:
                        retval_result = GetPrev();
                        break;
                    case 40:
                        SplittBedingung(bedingung, operand);
                        retval_result = GetGrGlTest(con);
                        break;
                    // Same steps as operand 9: the sort is reset to ascending before the clause is
                    // rebuilt and the select runs.
                    case 8:
                        //Set ASC
                        ASCDESC = " ASC";
                        SplittBedingungNeu(bedingung);
                        retval_result = GetGrGl(con);
                        break;
                    case 10:
                        //Set DESC
                        ASCDESC = " DESC";
                        SplittBedingungNeu(bedingung);
                        retval_result = GetGrGl(con);
                        break;
                    default:
                        break;
                }
            }
            catch (Exception ex)
            {
                _errorStatusMeldung = "Execute Funktion: Operand: " + operand.ToString() + " " + ex.Message;
                _errorCode = -1;
            }
            return retval_result;
        }

        /// <summary>
        /// Returns the same value as the ErrorCode property.
        /// </summary>
        public int GetErrorCode()
        {
            return _errorCode;
        }

        /// <summary>
        /// Overload taking a SqlClient connection; it throws NotSupportedException, so callers must
        /// use the PsqlConnection overload.
        /// </summary>
        public string ExecuteSqlKe(System.Data.SqlClient.SqlConnection con, int operand, int key, string daten, string bedingung)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Returns the same text as ErrorStatusMeldung.
        /// </summary>
        public string GetSqlStatus()
        {
            return _errorStatusMeldung;
        }

    }
}
