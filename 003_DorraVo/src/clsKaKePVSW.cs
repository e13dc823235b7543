/*
 * Reads and writes records of the kakesql table for a caller that exchanges them as pipe-separated
 * strings. Single-record insert, update and key lookup go through a Btrieve record buffer, while
 * selection, deletion and id numbering use Pervasive SQL commands. ExecuteSqlKe is the entry
 * point: it parses the data string into the ke fields, and for condition-based operations it also
 * turns a condition string into a WHERE clause with bound values, then dispatches on the operand.
 * Range reads fill dtKake and put counter on the first row, and GetNext and GetPrev then step
 * through that table, so a GetGreater or GetFirst call must come first. Inside ExecuteSqlKe,
 * results and failures are reported through the shared _errorCode and _errorStatusMeldung, which
 * the caller reads afterwards with GetErrorCode and GetSqlStatus.
 */
using System;
using System.Linq;
using System.Text;
using Pervasive.Data.SqlClient;
using System.Data.Common;
using System.Data;

namespace DorraVo
{
    /// <summary>
    /// Every operation works on instance state: the parsed record, the condition, the result table,
    /// the cursor and the Btrieve buffer. One instance therefore serves one sequence of calls at a
    /// time.
    /// </summary>
    internal class clsKaKePVSW : ifSqlHandler
    {
        /// <summary>
        /// These fields hold the record that SplittDaten parsed from the data string. Insert,
        /// update and the equal read copy them into the Btrieve buffer, and they keep their values
        /// until a later parse overwrites them.
        /// </summary>
        private DateTime kedat;
        private Int16 kebetrieb;
        private string kekurz;
        private string kelvart;
        private Int16 kezinr;
        private int kearnr;
        private Int16 kemwebene;
        /// <summary>
        /// Id given to the last inserted record: the table's highest kesqlid plus one.
        /// </summary>
        private Int64 keid;
        /// <summary>
        /// Id of the record that one of the SetRetvalDatensatz methods formatted last.
        /// </summary>
        private Int64 _Aktuellekeid;
        private string _errorStatusMeldung;
        /// <summary>
        /// Status of the last operation, with the codes listed on GetErrorCode; UpdateDaten also
        /// uses -2 for an unexpected error.
        /// </summary>
        private int _errorCode = 0;
        /// <summary>
        /// Insert, update and the equal read set this to true on entry and then take the Btrieve
        /// path.
        /// </summary>
        private bool _isBtrieve= false;
        private string m_Datapath = string.Empty;
        /// <summary>
        /// Lower bounds of the selection conditions, one per selectable column. SplittBedingung
        /// fills them.
        /// </summary>
        private DateTime bedkedat;
        private Int16 bedkebetrieb;
        private string bedkekurz;
        private string bedkelvart;
        private Int16 bedkezinr;
        private int bedkearnr;
        private Int16 bedkemwebene;
        /// <summary>
        /// Upper bounds. They are set only when a condition gives a range written with '-'.
        /// </summary>
        private DateTime bedkedat2;
        private Int16 bedkebetrieb2;
        private string bedkekurz2;
        private string bedkelvart2;
        private Int16 bedkezinr2;
        private int bedkearnr2;
        private Int16 bedkemwebene2;
        /// <summary>
        /// There is one flag per bound. A flag is set when SplittBedingung writes its placeholder,
        /// and it is cleared both when SplittBedingung starts and after
        /// SetCommandParametersBedinung binds it. Together the flags decide which parameters a
        /// command gets.
        /// </summary>
        private bool bsqldat = false;
        private bool bsqlbetrieb = false;
        private bool bsqlkurz = false;
        private bool bsqllvart = false;
        private bool bsqlzinr = false;
        private bool bsqlarnr = false;
        private bool bsqlmwebene = false;
        private bool bsqldat2 = false;
        private bool bsqlbetrieb2 = false;
        private bool bsqlkurz2 = false;
        private bool bsqllvart2 = false;
        private bool bsqlzinr2 = false;
        private bool bsqlarnr2 = false;
        private bool bsqlmwebene2 = false;
        private string kevorzmenge;
        /// <summary>
        /// Quantity and turnover already carry the sign taken from their separate sign fields in
        /// the data string.
        /// </summary>
        private decimal kemenge;
        private string kevorzumsatz;
        private decimal keumsatz;
        private string kebukz;
        /// <summary>
        /// WHERE clause text with '?' placeholders. It is empty when no condition was given, and
        /// the delete and the range reads append it to their SQL.
        /// </summary>
        private string _wherebedingung;
        /// <summary>
        /// Rows of the last range read. The constructor supplies an empty table, so GetNext on a
        /// fresh instance returns code 9 and GetPrev returns an empty string.
        /// </summary>
        private DataTable dtKake;
        private PsqlDataAdapter daKake;
        /// <summary>
        /// Stays null when OpenBtrieveDatabase finds the directory but no variant.ddf in it, or
        /// when opening fails.
        /// </summary>
        private BtLib.Ddf m_BtrvDatenbank;
        /// <summary>
        /// Record buffer of the kakesql file. Its field values carry over between calls; only
        /// InsertDaten clears it, after writing.
        /// </summary>
        private BtLib.Record m_kakesql;
        /// <summary>
        /// Index into dtKake of the row returned last.
        /// </summary>
        private int counter = 0;

        /// <summary>
        /// Holds the same value that GetErrorCode returns. The setter lets a caller reset the
        /// status between calls.
        /// </summary>
        public int ErrorCode
        {
            get { return _errorCode; }
            set {_errorCode = value;}
        }
        /// <summary>
        /// Holds the same text that GetSqlStatus returns. ExecuteSqlKe clears it at the start of
        /// each call.
        /// </summary>
        public string ErrorStatusMeldung 
        {
            get 
            {
                return _errorStatusMeldung;
            }
            set 
            {
                _errorStatusMeldung = value;
            }
        }

        /// <summary>
        /// Konstruktor Datenbank für Psql angeben
        /// </summary>
        /// <param name="datapath">Pfad zur Datenbank</param>
        public clsKaKePVSW(string datapath)
        {
            // The Btrieve file is opened once per instance, here. A Btrieve failure does not
            // throw: it leaves _errorCode at -1 and a message instead.
            m_Datapath = datapath;
            dtKake = new DataTable();
            OpenBtrieveDatabase();
        }
        #region OldMethods
        /// <summary>
        /// Parses one pipe-separated record into the ke fields. The fields by index are: 0 date, 1
        /// branch, 2 code, 3 type, 4 payment, 5 article, 6 tax level, 7 quantity sign, 8 quantity,
        /// 9 turnover sign, 10 turnover, and 11 an optional bukz. Any parse error sets
        /// _errorCode to -1, and ExecuteSqlKe then skips an insert or update.
        /// </summary>
        private void SplittDaten(string data)
        {
            Int16 ret16 = 0;
            int ret32 = 0;
            string[] retval;

            // An empty string changes nothing. The ke fields keep the previous record's values,
            // and _errorCode stays as the caller set it.
            if(string.IsNullOrEmpty(data))
                return;
            
            try
            {
                //Zerlege den Datenstring in die Einzelnen "Rohdaten"
                retval = clsHelpFunctions.SplittData(data.Trim());
                // Fields up to index 10 are read after this check without further length checks. A
                // record with fewer than eleven fields therefore throws at the first missing index
                // and ends in the catch below with -1.
                if (retval.GetLength(0) > 0)
                {
                    // A blank date stands for the current local date and time.
                    if (string.IsNullOrEmpty(retval[0]))
                        kedat = DateTime.Now;
                    else
                        kedat = clsHelpFunctions.GetDateFromString(retval[0]);
                    //Datum OK
                    if (string.IsNullOrEmpty(retval[1]))
                        kebetrieb = 0;
                    else
                    {
                        // A blank or non-numeric branch becomes 0 without an error. So does one
                        // outside the Int16 range, because TryParse fails on it.
                        if (Int16.TryParse(retval[1], out ret16))
                        {
                            kebetrieb = ret16;
                        }
                        else
                            kebetrieb = 0;
                        //Betrieb OK
                    }
                    //__________________________________________________________
                    if (string.IsNullOrEmpty(retval[2]))
                        kekurz = string.Empty;
                    else
                        kekurz = retval[2].Trim();
                    //kurzbezeichung OK
                    //__________________________________________________________

                    if (string.IsNullOrEmpty(retval[3]))
                        kelvart = string.Empty;
                    else
                        kelvart = retval[3].Trim();
                    //lohnart OK
                    //__________________________________________________________
                    if (string.IsNullOrEmpty(retval[4]))
                        kezinr = 0;
                    else
                    {
                        // The payment number follows the same rule as the branch: blank or
                        // unparsable values become 0.
                        if (Int16.TryParse(retval[4], out ret16))
                        {
                            kezinr = ret16;
                        }
                        else
                            kezinr = 0;
                        //Zahlungsart OK
                    }
                    //__________________________________________________________
                    if (string.IsNullOrEmpty(retval[5]))
                        kearnr = 0;
                    else
                    {
                        // The article number is parsed as a 32-bit int, so values above 32767 are
                        // accepted here.
                        if (int.TryParse(retval[5], out ret32))
                        {
                            kearnr = ret32;
                        }
                        else
                            kearnr = 0;
                        //Artikel OK
                    }
                    //__________________________________________________________
                    if (string.IsNullOrEmpty(retval[6]))
                        kemwebene = 0;
                    else
                        kemwebene = Int16.Parse(retval[6]);
                    //Mehrwertstufe ok
                    //_________________________________________________________
                    if (!string.IsNullOrEmpty(retval[8].Trim()))
                    {
                        //Menge OK
                        kemenge = clsHelpFunctions.GetDoubleFromString3Komma(retval[8]);
                        //wenn Vorzeichen negativ dann setze menge in minus
                        if (retval[7] == "-")
                            kemenge = kemenge * -1;
                        //_______________________________________________________
                        keumsatz = clsHelpFunctions.GetDoubleFromString2Komma(retval[10]);
                        //wenn Vorzeichen negativ dann setze umsatz in minus
                        if (retval[9] == "-")
                            keumsatz = keumsatz * -1;
                        //Umsatz ok
                        if (retval.GetLength(0) > 11)
                            kebukz = retval[11].Trim();
                        else
                            kebukz = string.Empty;
                    }
                }
            }
            catch (System.Exception)
            {
                // Fields assigned before the failure keep their new values, and the later ones
                // keep their old values.
                _errorCode = -1;
            }
        }
        #endregion
        #region SplittChangeBedingung
        /// <summary>
        /// Diese Methode verarbeitet die SelektionsBedingung die von der Anwendung übergeben wird
        /// </summary>
        /// <param name="bedingung">SelektionsBedingungen</param>
        private void SplittBedingung(string bedingung)
        {
            // The WHERE text is collected here and saved to _wherebedingung in the finally block,
            // whichever way the method exits.
            StringBuilder strWhere = new StringBuilder();
            // The flags are cleared first so that a condition from an earlier call cannot add
            // parameters to this one.
            bsqldat = false;
            bsqlbetrieb = false;
            bsqlkurz = false;
            bsqlzinr = false;
            bsqlarnr = false;
            bsqlmwebene = false;
            bsqllvart = false;

            bsqldat2 = false;
            bsqlbetrieb2 = false;
            bsqlkurz2 = false;
            bsqlzinr2 = false;
            bsqlarnr2 = false;
            bsqlmwebene2 = false;
            bsqllvart2 = false;
            // This is empty for the first matched condition, so the clause starts without AND.
            // Each matched field then sets it to 'AND ' for the next field.
            string SqlAnd = string.Empty;
            string ops = "=";
            string ops2 = "=";
            
            try
            {
                
                string[] query = clsHelpFunctions.SplittData(bedingung);
                // When the first element is blank, the method returns before ' WHERE ' is written,
                // so _wherebedingung ends up empty. DeleteDaten then does nothing, and the range
                // reads select the whole table.
                if (query.GetLength(0) > 0)
                {
                    if (!string.IsNullOrEmpty(query[0].Trim()))
                        strWhere.Append(" WHERE ");
                    else
                        return;
                }
                // Each element is read as name=value or as name=low-high.
                foreach (string b in query)
                {
                    string zeile = b;
                    // The element is split at its last '='. Without an '=', LastIndexOf returns
                    // -1, Substring throws, and the catch reports the error. Names are compared in
                    // lower case, so their case does not matter.
                    string feld = zeile.Substring(0, zeile.LastIndexOf("=")).Trim().ToLower();
                    string wert = zeile.Substring(zeile.LastIndexOf("=") + 1).Trim();
                    string wert2 = string.Empty;

                    // Any '-' in the element makes it a range. For example, 'kesqlbetrieb=3-7'
                    // gives wert '3' and wert2 '7' with >= and <=, which adds 'kesqlbetrieb >= ?
                    // AND kesqlbetrieb <= ? ' to the clause.
                    if (zeile.Contains("-"))
                    {
                        wert2 = zeile.Substring(zeile.LastIndexOf("-") + 1).Trim();
                        wert = wert.Substring(0, wert.LastIndexOf("-"));
                        ops = ">=";
                        ops2 = "<=";
                    }
                    else
                    {
                        // The operators are reset for each element so that a range on one field
                        // does not turn the next field's plain condition into >=.
                        ops = "=";
                        ops2 = "=";
                    }

                    // Only the upper bound gets this character replacement.
                    if (wert2.Contains("»"))
                        wert2 = wert2.Replace("»", "Ü");
                    // A name that matches none of the branches below adds nothing to the clause
                    // and sets no flag.
                    if (feld == "kesqldat")
                    {

                        bsqldat = true;
                        bedkedat = clsHelpFunctions.GetDateFromString(wert);
                        strWhere.Append(SqlAnd + " kesqldat " + ops + " ? ");
                        if (!string.IsNullOrEmpty(wert2))
                        {
                            bedkedat2 = clsHelpFunctions.GetDateFromString(wert2);
                            strWhere.Append("AND kesqldat " + ops2 + " ? ");

                            bsqldat2 = true;
                        }
                        // This field sets SqlAnd after its range part, while the others set it
                        // before; the result is the same because the range part writes its own
                        // AND.
                        SqlAnd = "AND ";
                    }
                    if (feld == "kesqlbetrieb")
                    {

                        bsqlbetrieb = true;
                        // Int16.Parse throws on a non-numeric or out-of-range value. The catch
                        // records the error and throws it on to ExecuteSqlKe.
                        bedkebetrieb = Int16.Parse(wert);
                        strWhere.Append(SqlAnd + "kesqlbetrieb " + ops + " ? ");
                        SqlAnd = "AND ";
                        if (!string.IsNullOrEmpty(wert2))
                        {
                            bedkebetrieb2 = Int16.Parse(wert2);
                            strWhere.Append("AND kesqlbetrieb " + ops2 + " ? ");
                            SqlAnd = "AND ";
                            bsqlbetrieb2 = true;
                        }
                    }

                    if (feld == "kesqlkurz")
                    {

                        bsqlkurz = true;
                        // The code is trimmed. It is bound later as a Char parameter of length 2.
                        bedkekurz = wert.Trim();
                        strWhere.Append(SqlAnd + "kesqlkurz " + ops + " ? ");
                        SqlAnd = "AND ";
                        if (!string.IsNullOrEmpty(wert2))
                        {
                            bedkekurz2 = wert2.Trim();
                            strWhere.Append("AND kesqlkurz " + ops2 + " ? ");
                            SqlAnd = "AND ";
                            bsqlkurz2 = true;
                        }
                    }
                    if (feld == "kesqllvart")
                    {

                        bsqllvart = true;
                        // The type is taken as it stands after the split and bound as a Char
                        // parameter of length 2, like the code.
                        bedkelvart = wert;
                        strWhere.Append(SqlAnd + "kesqllvart " + ops + " ? ");
                        SqlAnd = "AND ";
                        if (!string.IsNullOrEmpty(wert2))
                        {
                            bedkelvart2 = wert2;
                            strWhere.Append("AND kesqllvart " + ops2 + " ? ");
                            SqlAnd = "AND ";
                            bsqllvart2 = true;
                        }
                    }
                    if (feld == "kesqlzinr")
                    {

                        bsqlzinr = true;
                        bedkezinr = Int16.Parse(wert);
                        strWhere.Append(SqlAnd + "kesqlzinr " + ops + " ? ");
                        SqlAnd = "AND ";
                        if (!string.IsNullOrEmpty(wert2))
                        {
                            bedkezinr2 = Int16.Parse(wert2);
                            strWhere.Append("AND kesqlzinr " + ops2 + " ? ");
                            SqlAnd = "AND ";
                            bsqlzinr2 = true;
                        }
                    }
                    if (feld == "kesqlarnr")
                    {

                        bsqlarnr = true;
                        // Article bounds use int.Parse, which matches their Integer parameter
                        // type.
                        bedkearnr = int.Parse(wert);
                        strWhere.Append(SqlAnd + "kesqlarnr " + ops + " ? ");
                        SqlAnd = "AND ";
                        if (!string.IsNullOrEmpty(wert2))
                        {
                            bedkearnr2 = int.Parse(wert2);
                            strWhere.Append("AND kesqlarnr " + ops2 + " ? ");
                            SqlAnd = "AND ";
                            bsqlarnr2 = true;
                        }
                    }
                    if (feld == "kesqlmwebene")
                    {

                        bsqlmwebene = true;
                        bedkemwebene = Int16.Parse(wert);
                        strWhere.Append(SqlAnd + "kesqlmwebene " + ops + " ? ");
                        SqlAnd = "AND ";
                        if (!string.IsNullOrEmpty(wert2))
                        {
                            bedkemwebene2 = Int16.Parse(wert2);
                            strWhere.Append("AND kesqlmwebene " + ops2 + " ? ");
                            SqlAnd = "AND ";
                            bsqlmwebene2 = true;
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                // The message is stored before the rethrow, so it is still available through
                // GetSqlStatus after ExecuteSqlKe catches the exception and sets -1.
                _errorCode = -1;
                _errorStatusMeldung = "SplittBedingung: " + ex.Message;
                throw;
            }
            finally
            {
                // This runs even after a parse error, so _wherebedingung can hold only the
                // conditions built before the failure; the error is thrown on, and they do not run.
                _wherebedingung = strWhere.ToString();
            }
        }
        #endregion
        #region SetGetData
        /// <summary>
        /// Diese Methode setzt einen Datensatz in einen Ma-T-Ra format zusammen
        /// </summary>
        /// <param name="r">Datenreader</param>
        /// <returns>formatierter Datensatz</returns>
        private string SetRetvalDatensatzFromDataReader(PsqlDataReader r)
        {
            string[] retvals = new string[12];  //Records zum zusammenbauen ind Array gesteckt
            try
            {
                // Columns are read by position 0 to 10: date, branch, code, type, payment,
                // article, tax level, quantity, turnover, bukz and id. The spGetGlKaKe result must
                // deliver them in this order.
                string strSepa = "|";
                string co_Datum = clsHelpFunctions.GetDate(r.GetDateTime(0));
                // D2, D5 and D1 pad with leading zeros to at least that many digits: branch 3
                // becomes '03' and article 42 becomes '00042'. Larger numbers are written in full.
                string co_Betrieb = string.Format("{0:D2}", r.GetInt16(1));
                string co_Kurzbez = r.GetString(2);
                string co_Lieferant = r.GetString(3);
                string co_Zahlungsart = string.Format("{0:D5}", r.GetInt16(4));
                string co_ArtikelNr = string.Format("{0:D5}", r.GetInt32(5));
                string co_MWStufe = string.Format("{0:D1}", r.GetInt16(6));
                string mevorz = string.Empty;
                if (r.GetDouble(7) < 0)
                    mevorz = "-";
                else
                    mevorz = "+";
                // Quantity is written in thousandths, with no sign or decimal separator. For
                // example, -12.345 gives sign '-' and 12345, formatted as '000012345'. Math.Round
                // rounds halves to the even neighbour.
                Int32 gpmenge = (Int32)Math.Abs(Math.Round((r.GetDouble(7) * 1000)));  // Menge
                string co_Menge = string.Format("{0:D9}", gpmenge);
                //__________________________________________________
                Int32 gpumsatz = (Int32)Math.Abs(Math.Round((r.GetDouble(8) * 100)));  // Umsatz
                //__________________________________________________
                string column_umsatz = string.Empty;
                if (r.GetDouble(8) < 0)
                    column_umsatz = "-";
                else
                    column_umsatz = "+";
                string co_Umsatz = string.Format("{0:D9}", gpumsatz);
                string co_Buzuordnung = r.GetString(9);
                // The row's id is remembered as the current record.
                _Aktuellekeid = r.GetInt64(10);
                // Every field is followed by '|', the last one included. The fields come in the
                // same order in which SplittDaten reads them.
                retvals = new string[] { co_Datum, strSepa, co_Betrieb, strSepa, co_Kurzbez, strSepa, co_Lieferant, strSepa, co_Zahlungsart, strSepa, co_ArtikelNr, strSepa, co_MWStufe, strSepa, mevorz, strSepa, co_Menge, strSepa, column_umsatz, strSepa, co_Umsatz, strSepa, co_Buzuordnung, strSepa };
                return String.Concat(retvals);
            }
            catch (System.Exception)
            {
                // Any read or format error yields an empty string. _errorCode is not changed here.
                return string.Empty;
            }
        }
        /// <summary>
        /// Diese Methode setzt einen Datensatz in einen Ma-T-Ra format zusammen
        /// </summary>
        /// <param name="r">Btrieve Record</param>
        /// <returns>formatierter Datensatz</returns>
        private string SetRetvalDatensatz(BtLib.Record r)
        {
            StringBuilder strDatensatz = new StringBuilder();
            try
            {
                string strSepa = "|";
                // Values are read by field name through their string form. The date text is parsed
                // back with DateTime.Parse in the current culture.
                strDatensatz.Append(clsHelpFunctions.GetDate(DateTime.Parse(r["kesqldat"].ToString())) + strSepa);
                strDatensatz.Append(string.Format("{0:D2}", Int16.Parse(r["kesqlbetrieb"].ToString())) + strSepa);
                strDatensatz.Append(r["kesqlkurz"].ToString() + strSepa);
                strDatensatz.Append(r["kesqllvart"].ToString() + strSepa);
                strDatensatz.Append(string.Format("{0:D5}", Int16.Parse(r["kesqlzinr"].ToString())) + strSepa);
                strDatensatz.Append(string.Format("{0:D5}", Int32.Parse(r["kesqlarnr"].ToString())) + strSepa);
                strDatensatz.Append(string.Format("{0:D1}", Int16.Parse(r["kesqlmwebene"].ToString())) + strSepa);
                // Dots are turned into commas before parsing, and double.Parse reads a comma as
                // the decimal separator in a culture that uses one. The insert and update paths
                // store these values with a dot.
                strDatensatz.Append(clsHelpFunctions.GetVorzFromDouble(r["kesqlmenge"].ToString().Replace('.', ',')) + strSepa);

                double d01 = double.Parse(r["kesqlmenge"].ToString().Replace('.', ','));
                // Scaling, rounding and padding work as in the reader variant: thousandths for
                // quantity and hundredths for turnover.
                Int32 gpmenge = (Int32)Math.Abs(Math.Round((d01 * 1000)));  // Menge
                strDatensatz.Append(string.Format("{0:D9}", gpmenge) + strSepa);
                strDatensatz.Append(clsHelpFunctions.GetVorzFromDouble(r["kesqlumsatz"].ToString().Replace('.', ',')) + strSepa);
                string column_umsatz = string.Empty;
                double d02 = double.Parse(r["kesqlumsatz"].ToString().Replace('.', ','));
                Int32  gpumsatz = (Int32)Math.Abs(Math.Round((d02 * 100)));  // Umsatz
                strDatensatz.Append(string.Format("{0:D9}", gpumsatz) + strSepa);
                strDatensatz.Append(r["kesqlbukz"].ToString() + strSepa);
                // The id is read from the kesqlid field of the buffer.
                _Aktuellekeid = Int64.Parse(r["kesqlid"].ToString());


                return strDatensatz.ToString();
            }
            catch (System.Exception)
            {
                return string.Empty;
            }
        }
        /// <summary>
        /// Diese Methode setzt einen Datensatz in einen Ma-T-Ra format zusammen
        /// </summary>
        /// <param name="r">Datenzeile</param>
        /// <returns>formatierter Datensatz</returns>
        private string SetRetvalDatensatz(DataRow r)
        {
            string[] retvals = new string[12];  //Records zum zusammenbauen ind Array gesteckt
            try
            {
                // This method formats rows of a SELECT * result, so it reads columns by position.
                // It relies on kakesql's columns being ordered date, branch, code, type, payment,
                // article, tax level, quantity, turnover, bukz, id.
                var strSepa = "|";
                string co_Datum = clsHelpFunctions.GetDate((DateTime)r[0]);
                var co_Betrieb = string.Format("{0:D2}", Int16.Parse(r[1].ToString()));
                string co_Kurzbez = r[2].ToString();
                string co_Lieferant = r[3].ToString();
                var co_Zahlungsart = string.Format("{0:D5}", Int16.Parse(r[4].ToString()));
                var co_ArtikelNr = string.Format("{0:D5}", Int32.Parse(r[5].ToString()));
                var co_MWStufe = string.Format("{0:D1}", Int16.Parse(r[6].ToString()));

                string mevorz = clsHelpFunctions.GetVorzFromDouble(r[7].ToString());
                double d01 = double.Parse(r[7].ToString());
                Int32 gpmenge = (Int32)Math.Abs(Math.Round((d01 * 1000)));  // Menge
                string co_Menge = string.Format("{0:D9}", gpmenge);

                //__________________________________________________
                double d02 = double.Parse(r[8].ToString());
                Int32 gpumsatz = (Int32)Math.Abs(Math.Round((d02 * 100)));  // Umsatz
                string co_Umsatz = string.Format("{0:D9}", gpumsatz);
                string umsatzvorz = clsHelpFunctions.GetVorzFromDouble(r[8].ToString());
                string co_Buzuordnung = r[9].ToString();
                // The row's id is remembered from column 10.
                _Aktuellekeid = Int64.Parse(r[10].ToString());
                retvals = new string[] { co_Datum, strSepa, co_Betrieb, strSepa, co_Kurzbez, strSepa, co_Lieferant, strSepa, co_Zahlungsart, strSepa, co_ArtikelNr, strSepa, co_MWStufe, strSepa, mevorz, strSepa, co_Menge, strSepa, umsatzvorz, strSepa, co_Umsatz, strSepa, co_Buzuordnung, strSepa };
                return String.Concat(retvals);
            }
            catch (System.Exception)
            {
                // A null column or an unparsable value makes the method return an empty string,
                // without changing the status.
                return string.Empty;
            }
        }
        #endregion
        #region SetCommandParameter
        /// <summary>
        /// Binds one parameter for each flag that SplittBedingung set, in a fixed order: fields go
        /// date, branch, code, type, payment, article, tax level, and each field's lower bound
        /// comes before its upper bound. The '?' placeholders in the WHERE text appear in the order
        /// the conditions were given in the condition string.
        /// </summary>
        private void SetCommandParametersBedinung(PsqlCommand cmd)
        {
            if (bsqldat)
                cmd.Parameters.Add(":kesqldat", PsqlDbType.Date).Value = bedkedat;
            if (bsqldat2)
                cmd.Parameters.Add(":kesqldat2", PsqlDbType.Date).Value = bedkedat2;
            if (bsqlbetrieb)
                cmd.Parameters.Add(":kesqlbetrieb", PsqlDbType.SmallInt).Value = bedkebetrieb;
            if (bsqlbetrieb2)
                cmd.Parameters.Add(":kesqlbetrieb2", PsqlDbType.SmallInt).Value = bedkebetrieb2;
            if (bsqlkurz)
                cmd.Parameters.Add(":kesqlkurz", PsqlDbType.Char, 2).Value = bedkekurz;
            if (bsqlkurz2)
                cmd.Parameters.Add(":kesqlkurz2", PsqlDbType.Char, 2).Value = bedkekurz2;
            if (bsqllvart)
                cmd.Parameters.Add(":kesqllvart", PsqlDbType.Char, 2).Value = bedkelvart;
            if (bsqllvart2)
                cmd.Parameters.Add(":kesqllvart2", PsqlDbType.Char, 2).Value = bedkelvart2;
            if (bsqlzinr)
                cmd.Parameters.Add(":kesqlzinr", PsqlDbType.SmallInt).Value = bedkezinr;
            if (bsqlzinr2)
                cmd.Parameters.Add(":kesqlzinr2", PsqlDbType.SmallInt).Value = bedkezinr2;
            if (bsqlarnr)
                cmd.Parameters.Add(":kesqlarnr", PsqlDbType.Integer).Value = bedkearnr;
            if (bsqlarnr2)
                cmd.Parameters.Add(":kesqlarnr2", PsqlDbType.Integer).Value = bedkearnr2;
            if (bsqlmwebene)
                cmd.Parameters.Add(":kesqlmwebene", PsqlDbType.SmallInt).Value = bedkemwebene;
            if (bsqlmwebene2)
                cmd.Parameters.Add(":kesqlmwebene2", PsqlDbType.SmallInt).Value = bedkemwebene2;
            // The flags are cleared after binding, so a second command built from the same
            // condition gets no parameters. SplittBedingung has to run again before each
            // condition-based command.
            bsqldat = false;
            bsqlbetrieb = false;
            bsqlkurz = false;
            bsqlzinr = false;
            bsqlarnr = false;
            bsqlmwebene = false;
            bsqllvart = false;

            bsqldat2 = false;
            bsqlbetrieb2 = false;
            bsqlkurz2 = false;
            bsqlzinr2 = false;
            bsqlarnr2 = false;
            bsqlmwebene2 = false;
            bsqllvart2 = false;
        }
        #endregion
        #region Btrieve Methods
        /// <summary>
        /// Opens the kakesql file through the data dictionary found at the given path, or in a psql
        /// folder below the working directory when no path is given. Key1 is set as the current
        /// index.
        /// </summary>
        private void OpenBtrieveDatabase()
        {
            try
            {
                //wenn datapath null oder leer dann versuche variant im defaultpfad '
                string btrieveDatapath = string.Empty;
                string table = "kakesql";
                if (string.IsNullOrEmpty(m_Datapath))
                {
                    btrieveDatapath = Environment.CurrentDirectory + "\\psql";
                }
                else
                    btrieveDatapath = m_Datapath;
                // If the directory exists but holds no variant.ddf, nothing is opened and no error
                // is set. m_kakesql then stays null, and later Btrieve operations fail in their
                // general handlers.
                if (System.IO.Directory.Exists(btrieveDatapath))
                {
                    string variantdb = btrieveDatapath + "\\variant.ddf";
                    if (System.IO.File.Exists(variantdb))
                    {
                        m_BtrvDatenbank = new BtLib.Ddf(btrieveDatapath);
                        m_kakesql = m_BtrvDatenbank.GetRecord(table);
                        Int16 ret16 = m_kakesql.Open();
                        m_kakesql.Index = "Key1";
                    }
                }
                else
                {
                    // If the directory does not exist, a fixed drive path is opened instead.
                    m_BtrvDatenbank = new BtLib.Ddf(@"k:\demokasse\psql");
                    m_kakesql = m_BtrvDatenbank.GetRecord(table);
                    Int16 ret16 = m_kakesql.Open();
                    m_kakesql.Index = "Key1";
                }
            }
            //kann sein der btrieve Daemon läuft nicht
            //ungültige Variant
            catch (BtLib.Exception ex)
            {
                // The Btrieve status is kept in the message, and the instance is still created.
                _errorStatusMeldung = "Open Btrieve Datenbank " + ex.Message + " " + ex.BtrieveStatus.ToString();
                _errorCode = -1;
            }
        }
        /// <summary>
        /// Inserts the parsed record through the Btrieve buffer. The connection is still needed to
        /// read the highest id: it is opened if closed and left open afterwards.
        /// </summary>
        private void InsertDaten(PsqlConnection con)
        {
            int retcount = 0;
            _errorCode = 0;
            _isBtrieve = true;
            try
            {
                if (_isBtrieve)
                {
                    //logging nach Date (UTC) pretty ideal by ISO8601
                    (m_kakesql)["kesqldat"] = string.Format("{0:s}", kedat);
                    (m_kakesql)["kesqlbetrieb"] = kebetrieb;
                    (m_kakesql)["kesqlkurz"] = kekurz;
                    (m_kakesql)["kesqllvart"] = kelvart;
                    (m_kakesql)["kesqlzinr"] = kezinr;
                    (m_kakesql)["kesqlarnr"] = kearnr;
                    (m_kakesql)["kesqlmwebene"] = kemwebene;
                    // {0:F3} and {0:F} write three and two decimals in the current culture, and the
                    // comma is swapped for a dot. For example, 12.5 on a comma culture becomes
                    // "12,50" and is stored as "12.50".
                    string tempMenge = string.Format("{0:F3}", kemenge).Replace(',', '.');
                    (m_kakesql)["kesqlmenge"] = tempMenge;
                    string tempUmsatz = string.Format("{0:F}", keumsatz).Replace(',', '.');
                    (m_kakesql)["kesqlumsatz"] = tempUmsatz;
                    
                    (m_kakesql)["kesqlbukz"] = kebukz;
                    // The id goes on from the highest in the file, which other instances write too.
                    if (con.State == ConnectionState.Closed)
                        con.Open();
                    // COALESCE turns an empty table's NULL maximum into 0, so the first record
                    // gets id 1. If the highest id is 41, the new record gets 42.
                    PsqlDataReader maxid = new PsqlCommand("SELECT COALESCE(MAX(kesqlid), 0) FROM kakesql", con).ExecuteReader();
                    maxid.Read();
                    keid = maxid.GetInt64(0);
                    maxid.Close();
                    (m_kakesql)["kesqlid"] = keid = keid + 1;
                    // Write returns the Btrieve status, and this status becomes _errorCode as it
                    // is: 0 on success, 5 for a locked record.
                    retcount = m_kakesql.Write(BtLib.Operation.Insert);
                    
                    // Clearing the buffer keeps this record's values out of the next operation
                    // that uses it.
                    m_kakesql.ClearData();
                    if (retcount == 5) // wenn 5 dann record locked
                        _errorCode = retcount;
                    _errorCode = retcount;
                    return;
                }
                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                    return;
                }

                PsqlCommand cmd = new PsqlCommand();
                cmd.Parameters.Add(":kesqldat", PsqlDbType.Date).Value = kedat;
                cmd.Parameters.Add(":kesqlbetrieb", PsqlDbType.SmallInt).Value = kebetrieb;
                cmd.Parameters.Add(":kesqlkurz", PsqlDbType.Char, 2).Value = kekurz;
                cmd.Parameters.Add(":kesqllvart", PsqlDbType.Char, 2).Value = kelvart;
                cmd.Parameters.Add(":kesqlzinr", PsqlDbType.SmallInt).Value = kezinr;
                cmd.Parameters.Add(":kesqlarnr", PsqlDbType.Integer).Value = kearnr;
                cmd.Parameters.Add(":kesqlmwebene", PsqlDbType.SmallInt).Value = kemwebene;
                cmd.Parameters.Add(":kesqlmenge", PsqlDbType.Double).Value = kemenge;
                cmd.Parameters.Add(":kesqlumsatz", PsqlDbType.Double).Value = keumsatz;
                cmd.Parameters.Add(":kesqlbukz", PsqlDbType.Char, 1).Value = kebukz;
                cmd.CommandText = "InsertKaKe";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                retcount = cmd.ExecuteNonQuery();
                if (retcount == 0) // wenn 0 dann record locked nochmal versuchen
                    _errorCode = 5;
                else
                    _errorCode = 0;
            }
            catch (BtLib.Exception ex)
            {
                // A Btrieve failure puts its status number into the message and sets _errorCode to
                // -1.
                _errorStatusMeldung = "Btrieve INSERT Opernad Fehler " + ex.Message + " BtrieveStatus: " + ex.BtrieveStatus.ToString() + " ErrorCode: " + ex.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (PsqlException ex)
            {
                _errorStatusMeldung = "PSql Insert Opernad Fehler " + ex.Message + " ErrorCode: " + ex.ErrorCode + " ErrorNumber" + ex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (System.Exception ex)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Insert Opernad Fehler " + ex.Message + " Quelle: " + ex.Source;
                _errorCode = -1;
            }
        }
        /// <summary>
        /// Deletes every row that matches the condition parsed by SplittBedingung. Without a WHERE
        /// clause it does nothing and leaves _errorCode at 0, so an empty condition never clears
        /// the table.
        /// </summary>
        private void DeleteDaten(PsqlConnection con)
        {
            int rowaffected = 0;
            _errorCode = 0;
            if (_wherebedingung.Contains("WHERE"))
            {
                try
                {
                    if (con.State == ConnectionState.Closed)
                    {
                        con.Open();
                    }
                    PsqlCommand cmd = new PsqlCommand();
                    // _wherebedingung begins with ' WHERE ', which gives 'DELETE kakesql WHERE
                    // ...'.
                    string dgl = "DELETE kakesql" + _wherebedingung;   //genau wie auf sql Server
                    // Binding the parameters also clears the condition flags, so this must follow
                    // the SplittBedingung call for the same request.
                    SetCommandParametersBedinung(cmd);
                    cmd.CommandText = dgl;
                    cmd.CommandType = CommandType.Text;
                    cmd.Connection = con;
                    rowaffected = cmd.ExecuteNonQuery();
                    if (rowaffected == 0)
                        _errorCode = 0;
                    //kann ja sein dass nichts gelöscht wurde
                    else
                        _errorCode = 0;
                }
                catch (PsqlException ex)
                {
                    _errorStatusMeldung = "PSql Insert Opernad Fehler " + ex.Message + " ErrorCode: " + ex.ErrorCode + " ErrorNumber" + ex.Errors[0].Number.ToString();
                    _errorCode = -1;
                }
                catch (System.Exception ex)
                {
                    _errorStatusMeldung = "Allgemeiner Fehler Insert Opernad Fehler " + ex.Message + " Quelle: " + ex.Source;
                    _errorCode = -1;
                }
            }
        }
        /// <summary>
        /// Rewrites quantity, turnover and bukz of the record whose seven key fields match the
        /// parsed record.
        /// </summary>
        private void UpdateDaten(PsqlConnection con)
        {
            int retcount = 0;
            _errorCode = 0;
            _isBtrieve = true;
            try
            {
                if (_isBtrieve)
                {
                    // Key1 is set again because GetEqual searches by the buffer's current index.
                    m_kakesql.Index = "Key1";
                    //logging nach Date (UTC) pretty ideal by ISO8601
                    (m_kakesql)["kesqldat"] = string.Format("{0:s}", kedat);
                    (m_kakesql)["kesqlbetrieb"] = kebetrieb;
                    (m_kakesql)["kesqlkurz"] = kekurz;
                    (m_kakesql)["kesqllvart"] = kelvart;
                    (m_kakesql)["kesqlzinr"] = kezinr;
                    (m_kakesql)["kesqlarnr"] = kearnr;
                    (m_kakesql)["kesqlmwebene"] = kemwebene;
                    
                    //lesen des Datensatzes
                    _errorCode = m_kakesql.Read(BtLib.Operation.GetEqual);
                    // A positive status from the read, such as 4 when no record has these keys,
                    // ends the update with that code and writes nothing. The non-key fields are
                    // set only after the read, because the read fills the whole buffer from the
                    // file and would replace them.
                    if (_errorCode > 0)
                        return;
                    string tempMenge = string.Format("{0:F3}", kemenge).Replace(',', '.');
                    (m_kakesql)["kesqlmenge"] = tempMenge;

                    string tempUmsatz = string.Format("{0:F}", keumsatz).Replace(',', '.');
                    (m_kakesql)["kesqlumsatz"] = tempUmsatz;

                    (m_kakesql)["kesqlbukz"] = kebukz;
                    // The update status becomes _errorCode, with 5 for a locked record.
                    _errorCode = m_kakesql.Write(BtLib.Operation.Update);

                    if (_errorCode == 5) // wenn 5 dann record locked
                        _errorCode = 5;
                    return;
                }
                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                    return;
                }

                PsqlCommand cmd = new PsqlCommand();
                cmd.Parameters.Add(":kesqlmenge", PsqlDbType.Double).Value = kemenge;
                cmd.Parameters.Add(":kesqlumsatz", PsqlDbType.Double).Value = keumsatz;
                cmd.Parameters.Add(":kesqlbukz", PsqlDbType.Char, 1).Value = kebukz;
                cmd.Parameters.Add(":keid", PsqlDbType.BigInt).Value = _Aktuellekeid;
                cmd.CommandText = "spUpdateKaKe";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                retcount = cmd.ExecuteNonQuery();
                if (retcount == 0) // wenn 0 dann Datensatz nicht gefunden
                    _errorCode = 4;
                else
                    _errorCode = 0;
            }
            catch (BtLib.Exception ex)
            {
                _errorStatusMeldung = "Btrieve INSERT Opernad Fehler " + ex.Message + " BtrieveStatus: " + ex.BtrieveStatus.ToString() + " ErrorCode: " + ex.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (PsqlException ex)
            {
                _errorStatusMeldung = "PSql Insert Opernad Fehler " + ex.Message + " ErrorCode: " + ex.ErrorCode + " ErrorNumber" + ex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (System.Exception ex)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Insert Opernad Fehler " + ex.Message + " Quelle: " + ex.Source;
                // An unexpected error gives -2 here, where the other methods give -1.
                _errorCode = -2;
            }
        }
        #endregion
        #region GetSql
        /// <summary>
        /// Runs the range query for GetGreater and loads into dtKake every row that matches the
        /// condition, sorted by the seven key columns. It returns the first row formatted and sets
        /// counter to 0 so that GetNext continues from there.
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
                PsqlCommand cmd = new PsqlCommand();
                string order = " ORDER BY kesqldat, kesqlbetrieb, kesqlkurz, kesqllvart, kesqlzinr, kesqlarnr, kesqlmwebene";
                // The ORDER BY follows the WHERE text, which is empty when there is no condition.
                string cmdtxt = "SELECT * FROM kakesql" + _wherebedingung + order;
                SetCommandParametersBedinung(cmd);
                cmd.CommandText = cmdtxt;
                cmd.CommandType = CommandType.Text;
                cmd.Connection = con;
                daKake = new PsqlDataAdapter(cmd);
                dtKake = new DataTable();
                daKake.Fill(dtKake);
                counter = 0;
                // When no rows match, the result is code 9 and an empty string.
                if (dtKake.Rows.Count > 0)
                {
                    return SetRetvalDatensatz(dtKake.Rows[counter]);
                }
                else
                    _errorCode = 9; //kein Record mehr gefunden;
            }
            catch (System.Data.SqlClient.SqlException ex)
            {
                _errorStatusMeldung = "PSql Insert Opernad Fehler " + ex.Message + " ErrorCode: " + ex.ErrorCode + " ErrorNumber" + ex.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (System.Exception ex)
            {
                // Reading the table resets dtKake beforehand, so a failure after that point leaves
                // GetNext and GetPrev working on an empty or partly filled table.
                _errorStatusMeldung = "Allgemeiner Fehler Insert Opernad Fehler " + ex.Message + " Quelle: " + ex.Source;
                _errorCode = -1;
            }
            return string.Empty;
        }
        /// <summary>
        /// Works like GetGrGl, but serves GetFirst. The query has no ORDER BY, so rows come in the
        /// order the engine returns them. Errors set -1 without a message.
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
                PsqlCommand cmd = new PsqlCommand();
                string order = " ORDER BY kesqldat, kesqlbetrieb, kesqlkurz, kesqllvart, kesqlzinr, kesqlarnr, kesqlmwebene";
                string cmdtxt = "SELECT * FROM kakesql" + _wherebedingung;
                SetCommandParametersBedinung(cmd);
                cmd.CommandText = cmdtxt;
                cmd.CommandType = CommandType.Text;
                cmd.Connection = con;
                daKake = new PsqlDataAdapter(cmd);
                dtKake = new DataTable();
                daKake.Fill(dtKake);
                counter = 0;
                if (dtKake.Rows.Count > 0)
                {
                    return SetRetvalDatensatz(dtKake.Rows[counter]);
                }
                else
                    _errorCode = 9; //kein Record mehr gefunden;
            }
            catch (System.Data.SqlClient.SqlException)
            {
                _errorCode = -1;
            }
            catch (System.Exception)
            {
                _errorCode = -1;
            }
            return string.Empty;
        }
        /// <summary>
        /// Looks up one record by the seven key fields of the parsed data and returns it formatted;
        /// the keys must match exactly.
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
                    m_kakesql.Index = "Key1";
                    //logging nach Date (UTC) pretty ideal by ISO8601
                    (m_kakesql)["kesqldat"] = string.Format("{0:s}", kedat);
                    (m_kakesql)["kesqlbetrieb"] = kebetrieb;
                    (m_kakesql)["kesqlkurz"] = kekurz;
                    (m_kakesql)["kesqllvart"] = kelvart;
                    (m_kakesql)["kesqlzinr"] = kezinr;
                    (m_kakesql)["kesqlarnr"] = kearnr;
                    (m_kakesql)["kesqlmwebene"] = kemwebene;
                    // GetEqual fills the buffer with the record it finds. Any nonzero status, for
                    // example 4 for not found, is returned in _errorCode together with an empty
                    // string.
                    Int16 ret = m_kakesql.Read(BtLib.Operation.GetEqual);
                    _errorCode = ret;
                    if(ret == 0)
                        return SetRetvalDatensatz(m_kakesql);
                    return retval;
                }
                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                    return string.Empty;
                }
                PsqlCommand cmd = new PsqlCommand();
                cmd.Parameters.Add(":kesqldat", PsqlDbType.Date).Value = kedat;
                cmd.Parameters.Add(":kesqlbetrieb", PsqlDbType.SmallInt).Value = kebetrieb;
                cmd.Parameters.Add(":kesqlkurz", PsqlDbType.Char, 2).Value = kekurz;
                cmd.Parameters.Add(":kesqllvart", PsqlDbType.Char, 2).Value = kelvart;
                cmd.Parameters.Add(":kesqlzinr", PsqlDbType.SmallInt).Value = kezinr;
                cmd.Parameters.Add(":kesqlarnr", PsqlDbType.Integer).Value = kearnr;
                cmd.Parameters.Add(":kesqlmwebene", PsqlDbType.SmallInt).Value = kemwebene;
                cmd.CommandText = "spGetGlKaKe";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                PsqlDataReader reader = cmd.ExecuteReader(CommandBehavior.SingleRow);
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        retval = SetRetvalDatensatzFromDataReader(reader);
                    }
                }
                else
                    _errorCode = 4;
                reader.Close();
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
            return retval;
        }
        #endregion
        #region NextPreviousRecord

        /// <summary>
        /// Moves the cursor forward over dtKake. counter is raised before the check, so it keeps
        /// growing past the end: with 3 rows, two calls after the first row return rows 1 and 2,
        /// and the third call returns code 9 with counter at 3.
        /// </summary>
        private string GetNext()
        {
            counter++;
            _errorCode = 0;
            if (counter < dtKake.Rows.Count)
            {
                _errorCode = 0;
                return SetRetvalDatensatz(dtKake.Rows[counter]);
            }
            else
            {
                _errorCode = 9; //ENDE
                return string.Empty;
            }
        }
        /// <summary>
        /// Steps back. Continuing the example, counter 3 goes to 2 and returns the last row again.
        /// Going below row 0 gives code 4 and leaves counter at -1, from which GetNext returns row
        /// 0. An empty table gives an empty string with code 0.
        /// </summary>
        private string GetPrev()
        {
            counter--;
            _errorCode = 0;
            if (dtKake.Rows.Count > 0)
            {
                if (counter < 0)
                {
                    _errorCode = 4;//BOS ANfang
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
        #region Execute SQL
        //für ka-ke
        public string ExecuteSqlKe(PsqlConnection con, int operand, int key, string daten, string bedingung)
        {
            // Operations that return no record hand the input data string back unchanged.
            string retval = daten;
            ErrorStatusMeldung = string.Empty;
            try
            {
                _errorCode = 0;
                // The data string is parsed for every operand. Insert, update and the equal read
                // use these fields, and a parse error (-1) stops only insert and update.
                SplittDaten(daten);
                switch (operand)
                {
                    case (int)ePervasiveMethods.PsqlInsert:
                        if (_errorCode == 0) InsertDaten(con);
                        break;
                    case (int)ePervasiveMethods.PsqlDelete:
                        break;
                    case (int)ePervasiveMethods.PsqlModify:
                        break;
                    case (int)PervasiveMethods.Delete:
                        // Condition-based operations parse bedingung first. If parsing throws, the
                        // catch below sets -1 and the operation does not run.
                        SplittBedingung(bedingung);
                        DeleteDaten(con);
                        break;
                    case (int)PervasiveMethods.ModifyGlobal:
                        // Update uses the seven key fields of the parsed data to find the record
                        // it rewrites.
                        if (_errorCode == 0) UpdateDaten(con);
                        break;
                    case (int)PervasiveMethods.GetGreater:
                        SplittBedingung(bedingung);
                        retval = GetGrGl(con);
                        break;
                    case (int)PervasiveMethods.GetEqual:
                        // The equal read takes its keys from daten; no condition string is
                        // involved.
                        retval = GetGl(con);
                        break;
                    case (int)PervasiveMethods.GetNext:
                        // Stepping uses only dtKake and counter, so both arguments are ignored
                        // here.
                        retval = GetNext();
                        break;
                    case (int)PervasiveMethods.GetPrevious:
                        retval = GetPrev();
                        break;
                    case (int)PervasiveMethods.GetFirst:
                        SplittBedingung(bedingung);
                        // GetFirst loads the same rows as GetGreater, without sorting.
                        retval = GetGrGlTest(con);
                        break;
                    case (int)PervasiveMethods.GetFirsts:
                        break;
                }
            }
            catch (System.Exception)
            {
                // This is reached mainly when SplittBedingung rethrows. The returned string is
                // then the input data.
                _errorCode = -1;
            }
            return retval;
        }
        /// <summary>
        /// Diese Methode liefert die errorcode im Integer Format zurück 
        /// folgende Fehler sind möglich.
        /// 0 = erfolgreich
        /// 1 = Datensatz schon vorhanden
        /// 4 = Datensatz nicht gefunden
        /// 5 = Locking Fehler - tritt in verbinung mit BTrieve auf
        /// 9 = ende der Datei ereicht
        /// 11 = ungültiger Feldinhalt
        /// -1 = none-Btrieve-Fehler
        /// 
        /// Diese Methode muss immer nach dem Zurückkehren eines 8 stelligen Strings aus 
        /// ExecuteSqlMa.Mt.Ra aufgerufen werden. Tut Sie es nicht - dann bekommen Sie eventuele bei Konflikten
        /// einen falschen errorcode
        /// </summary>
        /// <returns>errorcode</returns>
        public int GetErrorCode()
        {
            // Returns the status that the last operation left.
            return _errorCode;
        }
        #endregion
        #region Not Used Methods


        public string ExecuteSqlKe(System.Data.SqlClient.SqlConnection con, int operand, int key, string daten, string bedingung)
        {
            // Only the Pervasive connection is handled; this overload throws on every call.
            throw new NotSupportedException();
        }

        public string GetSqlStatus()
        {
            // Each ExecuteSqlKe call clears this text at its start, so it describes the current
            // call only.
            return _errorStatusMeldung;
        }
        #endregion
    }
}
