/*
 * Maps pipe-separated text records onto rows of the kakesql table and back. clsSqlHandler opens
 * one SqlConnection in its constructor and sends each call with art "KE" to a single clsKaKe
 * instance. That instance parses the record, builds a parameterized WHERE clause from the
 * condition string, and runs an insert, update, delete or select. Select results stay in a
 * DataTable with a row counter, so later GetNext and GetPrev calls browse the rows of the latest
 * GetGl or GetGrGl. clsHelpFunctions converts between the fixed-width text fields (yyMMdd dates,
 * values scaled by 100 or 1000 with a separate sign) and .NET values.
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
    /// All fields below carry over from one ExecuteSqlKe call to the next: the parsed record, the
    /// condition and its WHERE text, and the result table with its cursor.
    /// </summary>
    class clsKaKe : ifSqlHandler {
        /// <summary>
        /// Record values filled by SplittDaten and written by InsertDaten, and by UpdateDaten for
        /// the three value columns.
        /// </summary>
        private DateTime kedat;
        private short kebetrieb;
        private string kekurz;
        private string kelvart;
        private short kezinr;
        private int kearnr;
        private short kemwebene;
        private long keid;
        /// <summary>
        /// Condition values filled by SplittBedingung; only those whose matching bsql flag is true
        /// are bound as parameters.
        /// </summary>
        private DateTime bedkedat;
        private short bedkebetrieb;
        private string bedkekurz;
        private string bedkelvart;
        private short bedkezinr;
        private int bedkearnr;
        private short bedkemwebene;
        private Boolean bsqldat = false;
        private Boolean bsqlbetrieb = false;
        private Boolean bsqlkurz = false;
        private Boolean bsqllvart = false;
        private Boolean bsqlzinr = false;
        private Boolean bsqlarnr = false;
        private Boolean bsqlmwebene = false;
        private string kevorzmenge;
        private double kemenge;
        private string kevorzumsatz;
        private double keumsatz;
        private string kebukz;
        /// <summary>
        /// The text after WHERE, built by SplittBedingung and read by DeleteDaten, UpdateDaten,
        /// GetGrGl and GetGl.
        /// </summary>
        private String _wherebedingung;
        /// <summary>
        /// Result of the latest select; GetGl and GetGrGl replace it, and GetNext and GetPrev read
        /// it.
        /// </summary>
        private DataTable dtKake;
        private SqlDataAdapter daKake;

        /// <summary>
        /// Row index into dtKake. Each select resets it to 0, and browsing can move it to -1 or to
        /// Rows.Count.
        /// </summary>
        private int counter = 0;
        /// <summary>
        /// Exception from the latest SplittDaten call, or null when every field parsed.
        /// </summary>
        private Exception datenFehler;
        
        /// <summary>
        /// The empty table means GetNext or GetPrev before any select finds zero rows and returns
        /// an empty string.
        /// </summary>
        public clsKaKe() {
            dtKake = new DataTable();
        }

        /// <summary>
        /// Parses a record in the same layout that SetRetvalDatensatz writes. item[7] and item[9]
        /// are the signs, item[8] is the quantity in thousandths and item[10] the amount in
        /// hundredths. If any field fails to parse, the fields assigned before it take the new
        /// values and the rest keep the values from the previous call. The error is kept, and an
        /// insert or update passes it on instead of writing.
        /// </summary>
        private void SplittDaten(string data) {
            // Cleared first so an error from an earlier record does not block this one.
            datenFehler = null;
            try {
                // A record with fewer than twelve items throws IndexOutOfRangeException here,
                // which is kept like a parse error.
                string[] item = clsHelpFunctions.SplittData(data);
                // GetDateFromString returns DateTime.Now instead of throwing, so a bad date does
                // not set datenFehler.
                kedat            = clsHelpFunctions.GetDateFromString(item[0]);
                kebetrieb        = short.Parse(item[1]);
                kekurz           = item[2].Trim();
                kelvart          = item[3].Trim();
                kezinr           = short.Parse(item[4]);
                kearnr           = int.Parse(item[5]);
                kemwebene        = short.Parse(item[6]);
                // Example: item[8] "000002500" gives 2.5, and with item[7] "-" it becomes -2.5.
                // Any sign other than "-" leaves the value positive.
                kemenge          = clsHelpFunctions.GetDoubleFromString3Komma(item[8]);
                if (item[7] == "-")
                    kemenge  *= -1;
                // Example: item[10] "000012345" gives 123.45.
                keumsatz         = clsHelpFunctions.GetDoubleFromString2Komma(item[10]);
                if (item[9] == "-")
                    keumsatz *= -1;
                kebukz           = item[11].Trim();
            } catch (Exception e) { datenFehler = e; }
        }

        private void SplittBedingung(string bedingung, string grklgleich) {
            StringBuilder sb = new StringBuilder();
            // Reset so only names in this condition are bound, not names left over from the
            // previous call.
            bsqldat = false;
            bsqlbetrieb = false;
            bsqlkurz     = false;
            bsqlzinr     = false;
            bsqlarnr     = false;
            bsqlmwebene  = false;
            bsqllvart  = false;
            // Empty for the first clause and " AND " after it, so the text never starts with AND.
            string verknuepfung = String.Empty;
            try {
                string[] item = clsHelpFunctions.SplittData(bedingung);
                foreach (string einzelwert in item) {
                    // The text is split at the last "=". An item without "=" throws here, and the
                    // error is passed on, so no operation runs on the clauses built so far.
                    string fld = einzelwert.Substring(0, einzelwert.LastIndexOf("="));
                    fld = fld.Trim();
                    string s = einzelwert.Substring(einzelwert.LastIndexOf("=") + 1);
                    s = s.Trim();
                    if (fld == "kesqldat") {
                        bsqldat   = true;
                        // Parsed as yyMMdd; an unreadable date becomes DateTime.Now rather than an
                        // error.
                        bedkedat = clsHelpFunctions.GetDateFromString(s);
                        sb.Append(verknuepfung + " [kesqldat] " + grklgleich + " @kesqldat ");
                        verknuepfung = " AND ";
                    }
                    if (fld == "kesqlbetrieb") {
                        bsqlbetrieb = true;
                        // short.Parse throws on non-numeric or out-of-range text, and the rethrow
                        // hands that to ExecuteSqlKe's caller.
                        bedkebetrieb = short.Parse(s);
                        sb.Append(verknuepfung + "[kesqlbetrieb] " + grklgleich + " @kesqlbetrieb");
                        verknuepfung = " AND ";
                    }
                    if (fld == "kesqlkurz") {
                        bsqlkurz   = true;
                        bedkekurz  = s;
                        sb.Append(verknuepfung + "[kesqlkurz] " + grklgleich + " @kesqlkurz");
                        verknuepfung = " AND ";
                    }
                    if (fld == "kesqllvart") {
                        bsqllvart  = true;
                        bedkelvart = s;
                        sb.Append(verknuepfung + "[kesqllvart] " + grklgleich + " @kesqllvart");
                        verknuepfung = " AND ";
                    }
                    if (fld == "kesqlzinr") {
                        bsqlzinr   = true;
                        bedkezinr  = short.Parse(s);
                        sb.Append(verknuepfung + "[kesqlzinr] " + grklgleich + " @kesqlzinr");
                        verknuepfung = " AND ";
                    }
                    if (fld == "kesqlarnr") {
                        bsqlarnr   = true;
                        bedkearnr  = int.Parse(s);
                        sb.Append(verknuepfung + "[kesqlarnr] " + grklgleich + " @kesqlarnr");
                        verknuepfung = " AND ";
                    }
                    if (fld == "kesqlmwebene") {
                        bsqlmwebene = true;
                        bedkemwebene = short.Parse(s);
                        sb.Append(verknuepfung + "[kesqlmwebene] " + grklgleich + " @kesqlmwebene");
                        verknuepfung = " AND ";
                    }
                }
            } catch { throw; }
            finally {
                // Runs on failure too, leaving the clauses built before the failing item; the next
                // SplittBedingung overwrites them.
                _wherebedingung = sb.ToString();
            }
        }

        /// <summary>
        /// Must follow the SplittBedingung call that built _wherebedingung, because the flags
        /// decide which parameters exist. The names and types here must match the clause text
        /// written there.
        /// </summary>
        private void SetCommandParametersBedinung(SqlCommand szSqlCommand) {
            if (bsqldat)
                szSqlCommand.Parameters.Add("@kesqldat", SqlDbType.DateTime
                ).Value = bedkedat;
            if (bsqlbetrieb)
                szSqlCommand.Parameters.Add("@kesqlbetrieb", SqlDbType.SmallInt
                ).Value = bedkebetrieb;
            if (bsqlkurz)
                szSqlCommand.Parameters.Add("@kesqlkurz", SqlDbType.NChar, 2
                ).Value = bedkekurz;
            if (bsqllvart)
                szSqlCommand.Parameters.Add("@kesqllvart", SqlDbType.NChar, 2
                ).Value = bedkelvart;
            if (bsqlzinr)
                szSqlCommand.Parameters.Add("@kesqlzinr", SqlDbType.SmallInt
                ).Value = bedkezinr;
            if (bsqlarnr)
                szSqlCommand.Parameters.Add("@kesqlarnr", SqlDbType.Int
                ).Value = bedkearnr;
            if (bsqlmwebene)
                szSqlCommand.Parameters.Add("@kesqlmwebene", SqlDbType.SmallInt
                ).Value = bedkemwebene;
        }

        /// <summary>
        /// Opens the shared connection if it is closed and leaves it open for later calls. Writes
        /// all ten columns from the fields set by SplittDaten; ExecuteSqlKe calls this only when
        /// datenFehler is null.
        /// </summary>
        private void InsertDaten(SqlConnection con) {
            if (con.State == ConnectionState.Closed) {
                con.Open();
            }
            {
                SqlCommand szSqlCommand = new SqlCommand();
                string szCommandString = "INSERT INTO [kakesql] " +
                "([kesqldat], [kesqlbetrieb], [kesqlkurz], [kesqllvart], [kesqlzinr], [kesqlarnr], [kesqlmwebene], " +
                "[kesqlmenge], [kesqlumsatz], [kesqlbukz])" +
                "Values (" +
                "@kesqldat, @kesqlbetrieb, @kesqlkurz, @kesqllvart, @kesqlzinr, @kesqlarnr, @kesqlmwebene, " +
                "@kesqlmenge, @kesqlumsatz, @kesqlbukz)";

                szSqlCommand.Parameters.Add("@kesqldat", SqlDbType.DateTime).Value = kedat;
                szSqlCommand.Parameters.Add("@kesqlbetrieb", SqlDbType.SmallInt).Value = kebetrieb;
                szSqlCommand.Parameters.Add("@kesqlkurz", SqlDbType.NChar, 2).Value = kekurz;
                szSqlCommand.Parameters.Add("@kesqllvart", SqlDbType.NChar, 2).Value = kelvart;
                szSqlCommand.Parameters.Add("@kesqlzinr", SqlDbType.SmallInt).Value = kezinr;
                szSqlCommand.Parameters.Add("@kesqlarnr", SqlDbType.Int).Value = kearnr;
                szSqlCommand.Parameters.Add("@kesqlmwebene", SqlDbType.SmallInt).Value = kemwebene;
                // The values are already scaled by SplittDaten, for example 2.5 rather than 2500.
                szSqlCommand.Parameters.Add("@kesqlmenge", SqlDbType.Float).Value = kemenge;
                szSqlCommand.Parameters.Add("@kesqlumsatz", SqlDbType.Float).Value = keumsatz;
                szSqlCommand.Parameters.Add("@kesqlbukz", SqlDbType.Char, 1).Value = kebukz;
              

                szSqlCommand.CommandText = szCommandString;
                szSqlCommand.CommandType = CommandType.Text;
                szSqlCommand.Connection = con;
                szSqlCommand.ExecuteNonQuery();
            }
        }
        
        /// <summary>
        /// Removes every row that matches the "=" clauses. It does not read the record fields, so a
        /// record that failed to parse does not stop a delete.
        /// </summary>
        private void DeleteDaten(SqlConnection con) {

            if (con.State == ConnectionState.Closed) {
                con.Open();
            }
            {
                SqlCommand szSqlCommand = new SqlCommand();
                string szCommandString = "DELETE [kakesql] WHERE " + _wherebedingung;
                SetCommandParametersBedinung(szSqlCommand);
                szSqlCommand.CommandText = szCommandString;
                szSqlCommand.CommandType = CommandType.Text;
                szSqlCommand.Connection = con;
                szSqlCommand.ExecuteNonQuery();
            }
        }
        
        /// <summary>
        /// Sets only the three value columns, on every row matching the condition. The key fields
        /// of the record are ignored, because the rows are chosen only by bedingung.
        /// </summary>
        private void UpdateDaten(SqlConnection con) {
            if (con.State == ConnectionState.Closed) {
                con.Open();
            }
            {
                SqlCommand szSqlCommand = new SqlCommand();
                string szCommandString = "UPDATE [kakesql] SET [kesqlmenge] = @kesqlmenge," +
                "[kesqlumsatz] = @kesqlumsatz," +
                "[kesqlbukz] = @kesqlbukz" +
                " WHERE " + _wherebedingung;

                // The condition parameter names never overlap the three value names, so the order
                // of adding them does not matter.
                SetCommandParametersBedinung(szSqlCommand);

                szSqlCommand.Parameters.Add("@kesqlmenge", SqlDbType.Float).Value = kemenge;
                szSqlCommand.Parameters.Add("@kesqlumsatz", SqlDbType.Float).Value = keumsatz;
                szSqlCommand.Parameters.Add("@kesqlbukz", SqlDbType.Char, 1).Value = kebukz;
              

                szSqlCommand.CommandText = szCommandString;
                szSqlCommand.CommandType = CommandType.Text;
                szSqlCommand.Connection = con;
                szSqlCommand.ExecuteNonQuery();
            }
        }
        /// <summary>
        /// Reads columns by position 0 to 9, which relies on SELECT * returning them in the order
        /// used by the INSERT column list. Builds the twelve-field record that SplittDaten reads,
        /// with "|" after each field, so splitting it gives thirteen items and the last is empty.
        /// Example: betrieb 3 gives "03", zinr 12 gives "00012", arnr 120 gives "00120". D formats
        /// set a minimum width, so 123 with D2 stays "123".
        /// </summary>
        private string SetRetvalDatensatz(DataRow r) {
            string sep = "|";

            // Six digits yyMMdd for years 2000 to 2099.
            string v_kedat =        clsHelpFunctions.GetDate((DateTime)r[0]);
            string v_kebetrieb =    string.Format("{0:D2}", short.Parse(r[1].ToString()));
            string v_kekurz =       r[2].ToString();
            string v_kelvart =      r[3].ToString();
            string v_kezinr =       string.Format("{0:D5}", short.Parse(r[4].ToString()));
            string v_kearnr =       string.Format("{0:D5}", int.Parse(r[5].ToString()));
            string v_kemwebene =    string.Format("{0:D1}", short.Parse(r[6].ToString()));
            // Zero gets the sign "+".
            string v_kevorzmenge =  clsHelpFunctions.GetVorzFromDouble(r[7].ToString());
            double d_kemenge = double.Parse(r[7].ToString());
            // The quantity is stored as thousandths without a sign, rounded. Example: -2.5
            // becomes sign "-" and 000002500, and 1.2346 becomes 000001235.
            string v_kemenge =      string.Format("{0:D9}", Math.Abs((int)Math.Round(d_kemenge * 1000)));
            double d_keumsatz = double.Parse(r[8].ToString());
            // Hundredths without a sign. Example: -123.456 becomes -12345.6, rounds to -12346, and
            // is written as "000012346" with the sign "-".
            string v_keumsatz =     string.Format("{0:D9}", Math.Abs((int)Math.Round(d_keumsatz * 100)));
            string v_kevorzumsatz = clsHelpFunctions.GetVorzFromDouble(r[8].ToString());
            string v_kebukz =       r[9].ToString();

            string retVal = v_kedat + sep + v_kebetrieb + sep +
            v_kekurz   + sep + v_kelvart + sep +
            v_kezinr   + sep + v_kearnr  + sep +
            v_kemwebene + sep +
            v_kevorzmenge + sep + v_kemenge + sep +
            v_kevorzumsatz + sep + v_keumsatz + sep +
            v_kebukz + sep
            ;

            return retVal;
        }

        /// <summary>
        /// Loads every row that matches the "&gt;=" clauses into dtKake, resets the counter and
        /// returns the first row as a record. It returns an empty string when nothing matches.
        /// </summary>
        private string GetGrGl(SqlConnection con) {

            if (con.State == ConnectionState.Closed) {
                con.Open();
            }
            {
                SqlCommand szSqlCommand = new SqlCommand();
                string szCommandString = "SELECT * FROM [kakesql] "
                + "WHERE " + _wherebedingung;

                SetCommandParametersBedinung(szSqlCommand);

                szSqlCommand.CommandText = szCommandString;
                szSqlCommand.CommandType = CommandType.Text;
                szSqlCommand.Connection = con;
                // The new adapter and table replace the previous result, so browsing starts over
                // from this select.
                daKake = new SqlDataAdapter(szSqlCommand);
                dtKake = new DataTable();
                daKake.Fill(dtKake);
                counter = 0;
                if (dtKake.Rows.Count > 0)
                    return SetRetvalDatensatz(dtKake.Rows[counter]);
            }
            return String.Empty;
        }
        
        /// <summary>
        /// TOP 1 keeps at most one row. After this call GetNext and GetPrev return an empty string:
        /// the counter moves from 0 to 1 or to -1, both outside the table.
        /// </summary>
        private string GetGl(SqlConnection con) {
            if (con.State == ConnectionState.Closed) {
                con.Open();
            }
            {
                SqlCommand szSqlCommand = new SqlCommand();
                string szCommandString = "SELECT TOP 1 * FROM [kakesql] "
                + "WHERE " + _wherebedingung;

                SetCommandParametersBedinung(szSqlCommand);

                szSqlCommand.CommandText = szCommandString;
                szSqlCommand.CommandType = CommandType.Text;
                szSqlCommand.Connection = con;
                daKake = new SqlDataAdapter(szSqlCommand);
                dtKake = new DataTable();
                daKake.Fill(dtKake);
                counter = 0;
                if (dtKake.Rows.Count > 0)
                    return SetRetvalDatensatz(dtKake.Rows[counter]);
            }
            return String.Empty;
        }

        private string GetNext() {
            // The counter moves even when it passes the end; GetPrev steps back from one past the
            // last row. From before the first row it steps to the first.
            if (counter < 0)
                counter = -1;
            // Example with three rows: a counter of 2 becomes 3 and returns empty. A further call
            // makes it 4. A later GetPrev clamps it to 3, steps to 2, and returns the last row
            // again.
            counter++;
            if (counter < dtKake.Rows.Count)
                return SetRetvalDatensatz(dtKake.Rows[counter]);
            else return String.Empty;
        }

        private string GetPrev() {
            // Returns an empty string once the counter drops below zero. The counter keeps
            // decreasing on further calls; GetNext steps forward from one before the first row.
            if (counter > dtKake.Rows.Count)
                counter = dtKake.Rows.Count;
            counter--;
            // With zero rows it returns an empty string whatever the counter is, although the
            // counter still goes down.
            if (dtKake.Rows.Count > 0) {
                if (counter < 0) {
                    return String.Empty;
                } else {
                    return SetRetvalDatensatz(dtKake.Rows[counter]);
                }
            } else return String.Empty;
        }

        /// <summary>
        /// SplittDaten runs for every operation, including reads. ret_val starts as the input
        /// record, so inserts, updates, deletes and unlisted operations return daten unchanged. An
        /// exception is passed on to the caller.
        /// </summary>
        public string ExecuteSqlKe(SqlConnection con, int operand, int key, string daten, string bedingung) {
            string ret_val = daten;
            try {
                // Parsing runs for every operation. Only insert and update check datenFehler, so a
                // bad record does not stop a delete or a read.
                SplittDaten(daten);
                switch (operand) {
                    case clsOpernand.SqlInsert:// 0x02:
                        // Throws the kept exception so no row is written from a record whose later
                        // fields still hold the previous call's values.
                        if (datenFehler != null) throw datenFehler;
                        InsertDaten(con);
                        break;
                    case clsOpernand.SqlDelete:// 0x04:
                        // Delete and update match each given column with "=".
                        SplittBedingung(bedingung, "=");
                        DeleteDaten(con);
                        break;
                    case clsOpernand.SqlUpdate:// 0x03:
                        if (datenFehler != null) throw datenFehler;
                        SplittBedingung(bedingung, "=");
                        UpdateDaten(con);
                        break;
                    case clsOpernand.SqlGetGrGl://0x09:
                        // Every given column is compared with ">=", so the rows returned meet all
                        // of the lower bounds together.
                        SplittBedingung(bedingung, ">=");
                        ret_val = GetGrGl(con);
                        break;
                    case clsOpernand.SqlGetGl://0x05:
                        SplittBedingung(bedingung, "=");
                        ret_val = GetGl(con);
                        break;
                    case clsOpernand.SqlGetNext:// 0x06:
                        // GetNext and GetPrev ignore bedingung and browse dtKake from the latest
                        // select.
                        ret_val = GetNext();
                        break;
                    case clsOpernand.SqlGetPrev:// 0x07:
                        ret_val = GetPrev();
                        break;
                }
            } catch (Exception) {
                throw;
            }
            return ret_val;
        }
    }
    /// <summary>
    /// Static conversions between the fixed-width text fields and values. The numeric parsers use
    /// double.Parse with the current culture.
    /// </summary>
    class clsHelpFunctions {

        /// <summary>
        /// Reads ddMMyy and puts the two-digit year in 2000 to 2099. Any failure, such as a short
        /// string, non-digits or an invalid day, returns DateTime.Now instead of throwing.
        /// </summary>
        public static DateTime GetDateFromStringTTMMYY(string data) {
            try {
                int v_tt = int.Parse(data.Substring(0, 2));
                int v_mm = int.Parse(data.Substring(2, 2));
                int v_yy = int.Parse(data.Substring(4, 2)) + 2000;
                return new DateTime(v_yy, v_mm, v_tt);
            } catch {
                return DateTime.Now;
            }
        }

        /// <summary>
        /// Same as the function above but in yyMMdd order, the inverse of GetDate for years 2000 to
        /// 2099.
        /// </summary>
        public static DateTime GetDateFromString(string data) {
            try {
                int v_yy = int.Parse(data.Substring(0, 2)) + 2000;
                int v_mm = int.Parse(data.Substring(2, 2));
                int v_tt = int.Parse(data.Substring(4, 2));
                return new DateTime(v_yy, v_mm, v_tt);
            } catch {
                return DateTime.Now;
            }
        }

        /// <summary>
        /// Example: "2500" gives 2.5. Non-numeric text throws FormatException, which SplittDaten
        /// keeps in datenFehler.
        /// </summary>
        public static double GetDoubleFromString3Komma(string wert) {
            return Math.Round((double.Parse(wert) / 1000.0), 3);
        }

        /// <summary>
        /// Example: "12345" gives 123.45.
        /// </summary>
        public static double GetDoubleFromString2Komma(string wert) {
            return Math.Round((double.Parse(wert) / 100.0), 2);
        }

        /// <summary>
        /// Same parsing as GetDateFromString, but returns the date in the current culture's short
        /// format, or an empty string when it cannot be read.
        /// </summary>
        public static string GetDateFromStringConvertToString(string data) {
            try {
                int v_yy = int.Parse(data.Substring(0, 2)) + 2000;
                int v_mm = int.Parse(data.Substring(2, 2));
                int v_tt = int.Parse(data.Substring(4, 2));
                DateTime d = new DateTime(v_yy, v_mm, v_tt);
                return d.ToShortDateString();
            } catch {
                return String.Empty;
            }
        }

        /// <summary>
        /// Each part is two digits, so years 2000 to 2099 give six characters.
        /// </summary>
        public static string GetDate(DateTime d) {
            int yy = d.Year - 2000;
            int MM = d.Month;
            int dd = d.Day;
            return string.Format("{0:d2}", yy) +
            string.Format("{0:d2}", MM) +
            string.Format("{0:d2}", dd);

        }
        /// <summary>
        /// Zero counts as "+", matching the unsigned magnitude written next to the sign.
        /// </summary>
        public static string GetVorzFromDouble(string wert) {
            if (double.Parse(wert) >= 0) return "+"; else return "-";
        }

        /// <summary>
        /// Decodes the bytes with Windows code page 1252.
        /// </summary>
        public static string ConvToString2(params byte[] data) {
            return Encoding.GetEncoding(1252).GetString(data);
        }

        /// <summary>
        /// Empty items are kept, so a trailing "|" yields one final empty item.
        /// </summary>
        public static string[] SplittData(string data) {
            return data.Split(new char[] { '|' });
        }

        /// <summary>
        /// Uses two decimals with the current culture's decimal separator.
        /// </summary>
        public static string FormatDouble2(double wert) {
            return string.Format("{0:F2}", wert);
        }

        public static string FormatDecimal2(decimal wert) {
            return string.Format("{0:F2}", wert);
        }

        public static string GetFormatedDouble2(string wert) {
            double betrag = Math.Round((double.Parse(wert) / 100.0), 2);
            return FormatDouble2(betrag);
        }

        /// <summary>
        /// Example: "000000000" gives an empty string and "150" gives 1.50 in the current culture.
        /// </summary>
        public static string GetFormatedDouble2OrEmptyString(string wert) {
            double betrag = Math.Round((double.Parse(wert) / 100.0), 2);
            if (betrag == 0) return string.Empty; else return FormatDouble2(betrag);
        }

        /// <summary>
        /// Example: "1234" becomes 1.234 and is formatted with three decimals.
        /// </summary>
        public static string GetFormatedDouble3(string wert) {
            double betrag = Math.Round((double.Parse(wert) / 1000.0), 3);
            return FormatDouble3(betrag);
        }

        public static string FormatDouble3(double wert) {
            return string.Format("{0:F3}", wert);
        }

    }
    /// <summary>
    /// Owns the single SqlConnection that every ExecuteSqlCommand call passes down to the handler.
    /// </summary>
    class clsSqlHandler {
        private string sDatabase;
        private string sUser;
        private string sServer;
        private string sPwd;
        private SqlConnection _con;

        /// <summary>
        /// Connect Timeout is in seconds. With Integrated Security=SSPI, SqlClient signs in with
        /// the Windows account, so the user id and password appended here take no part in the
        /// login.
        /// </summary>
        private string setConnectionString() {
            return "Connect Timeout=600;Integrated Security=SSPI;Persist Security Info=False;"
            + "Initial Catalog=" + sDatabase
            + ";Packet Size=4096;Data Source=" + sServer
            + "; user id=" + sUser
            + "; password=" + sPwd;
        }

        /// <summary>
        /// 0 after a successful constructor, 1 after a SqlException while connecting, 2 after any
        /// other exception there. The setter lets callers reset it.
        /// </summary>
        private int _errorNumber = 0;

        public int ErrorNumber {
            get { return _errorNumber; }
            set { _errorNumber = value; }
        }

        private clsKaKe _kake = null;
        private ifSqlHandler _handler = null;

        /// <summary>
        /// Opens the connection at once. On failure _kake is never created and only ErrorNumber
        /// reports it. A later "KE" call then sets _handler to null and ends in the message box
        /// with an empty result.
        /// </summary>
        public clsSqlHandler(string database, string server, string user, string pw) {
            try {
                sDatabase = database;
                sServer = server;
                sUser = user;
                sPwd = pw;
                _con = new SqlConnection(setConnectionString());
                if (_con.State == ConnectionState.Closed) {
                    _con.Open();
                }
                    _kake = new clsKaKe();
            } catch (SqlException) {
                _errorNumber = 1;
            } catch (Exception) {
                _errorNumber = 2;
            }
            finally { }
        }

        /// <summary>
        /// Only "KE" selects a handler. Another art keeps the handler from the previous call, or
        /// null before the first call. Exceptions are shown in a message box, so an empty string
        /// comes back both when no row matched and after an error.
        /// </summary>
        public string ExecuteSqlCommand(int operand, int key, string art, string daten, string bedingung) {
            string ret_val = string.Empty;
            try {
                switch (art) {
                    case "KE":
                        _handler = _kake;
                        break;
                }
                ret_val = _handler.ExecuteSqlKe(_con, operand, key, daten, bedingung);
            } catch (Exception ex) {
                MessageBox.Show(ex.Message);
            }
            return ret_val;
        }
    }

    /// <summary>
    /// Operation codes passed as operand; ExecuteSqlKe acts on 2, 3, 4, 5, 6, 7 and 9.
    /// </summary>
    internal static class clsOpernand {
        public const int SqlInsert = 2;
        public const int SqlUpdate = 3;
        public const int SqlDelete = 4;
        public const int SqlGetGl = 5;
        public const int SqlGetNext = 6;
        public const int SqlGetPrev = 7;
        public const int SqlGetGr = 8;
        public const int SqlGetGrGl = 9;
        public const int SqlGetKl = 10;
        public const int SqlGetKlGl = 11;
        public const int SqlGetHigh = 13;
        public const int SqlStatFile = 15;
        public const int SqlGetPos = 22;
        public const int SqlGetDir = 23;
    }

    /// <summary>
    /// The single call through which clsSqlHandler reaches clsKaKe, taking the connection, the
    /// operation code, the record and the condition.
    /// </summary>
    public interface ifSqlHandler {
        string ExecuteSqlKe(SqlConnection con, int operand, int key, string daten, string bedingung);
    }
}
