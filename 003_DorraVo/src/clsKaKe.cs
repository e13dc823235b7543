/*
 * Converts record strings to and from rows of the kakesql table on SQL Server, reached through
 * ExecuteSqlKe. Every call first parses the data string into the ke* fields; the operand then
 * picks a path. Insert, update and exact lookup call stored procedures with those fields. Delete
 * and the ranged lookup turn the condition string into _wherebedingung, plus bed* values and bsql*
 * flags that SetCommandParametersBedinung binds as parameters. The ranged lookup caches its rows
 * in dtKake with the cursor in counter, which next and previous then walk without querying again.
 * Results come back as "|"-separated strings, and each outcome is left in _errorCode: 0 for
 * success, -1 for an exception, and 4, 5 or 9 when no row was found or affected.
 */
using System;
using System.Text;
using System.Data.SqlTypes;
using BtLib;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using Pervasive.Data.SqlClient;

namespace DorraVo
{
    /// <summary>
    /// One instance keeps the cursor and the cached rows between calls, so a ranged lookup and the
    /// next and previous calls after it must go through the same object.
    /// </summary>
    class clsKaKe : ifSqlHandler
    {
        /// <summary>
        /// Reads and writes the same backing field that GetErrorCode returns, so a caller can also
        /// reset the code from outside.
        /// </summary>
        public int ErrorCode { 
            get { return _errorCode; }
            set { _errorCode = value; } 
        }
        private int _errorCode = 0;

        //Fehlervariabel
       
        private DateTime kedat;
        /// <summary>
        /// Together with kedat, these hold positions 0–6 of the parsed data string and supply the
        /// key parameters for insert and exact lookup.
        /// </summary>
        private short kebetrieb;
        private string kekurz;
        private string kelvart;
        private short kezinr;
        private Int32 kearnr;
        private short kemwebene;
        private Int64 _Aktuellekeid = 0;

        /// <summary>
        /// Lower bounds, or single values, parsed by SplittBedingung; the fields ending in 2 hold
        /// the upper bound of a range.
        /// </summary>
        private DateTime bedkedat;
        private short bedkebetrieb=0;
        private string bedkekurz;
        private string bedkelvart;
        private short bedkezinr;
        private Int32 bedkearnr;
        private short bedkemwebene;
        private DateTime bedkedat2;
        private short bedkebetrieb2;
        private string bedkekurz2;
        private string bedkelvart2;
        private short bedkezinr2;
        private Int32 bedkearnr2;
        private short bedkemwebene2;
        /// <summary>
        /// Each flag is set when its field appears in the condition. Parameters are added only for
        /// set flags, which keeps them in step with the placeholders written into _wherebedingung.
        /// </summary>
        private Boolean bsqldat = false;
        private Boolean bsqlbetrieb = false;
        private Boolean bsqlkurz = false;
        private Boolean bsqllvart = false;
        private Boolean bsqlzinr = false;
        private Boolean bsqlarnr = false;
        private Boolean bsqlmwebene = false;
        private Boolean bsqldat2 = false;
        private Boolean bsqlbetrieb2 = false;
        private Boolean bsqlkurz2 = false;
        private Boolean bsqllvart2 = false;
        private Boolean bsqlzinr2 = false;
        private Boolean bsqlarnr2 = false;
        private Boolean bsqlmwebene2 = false;
        private string kevorzmenge;
        /// <summary>
        /// Quantity and sales are stored with their sign already applied. They are overwritten only
        /// when position 8 of the data string is non-blank; otherwise they keep the values of an
        /// earlier call.
        /// </summary>
        private decimal kemenge;
        private string kevorzumsatz;
        private decimal keumsatz;
        private string kebukz;

        /// <summary>
        /// Predicate text built by SplittBedingung and appended after WHERE by DeleteDaten and
        /// GetGrGl. It holds only column names, operators and @-placeholders, never the values
        /// themselves.
        /// </summary>
        private string _wherebedingung = null;
       
        /// <summary>
        /// Index into dtKake. GetGrGl resets it to 0, and GetNext and GetPrev may leave it at -1 or
        /// at Rows.Count or beyond after running off either end.
        /// </summary>
        private int counter = 0;

        /// <summary>
        /// Rows of the last ranged lookup. The table is replaced on each GetGrGl.
        /// </summary>
        private System.Data.DataTable dtKake;
        private SqlDataAdapter daKake;

        public clsKaKe()
        {
            // An empty table is created up front so that GetNext and GetPrev can read Rows.Count
            // before any lookup has run.
            dtKake = new System.Data.DataTable();
        }

        /// <summary>
        /// Fills the ke* fields from a record string split by clsHelpFunctions.SplittData. Blank or
        /// non-numeric key numbers become 0, blank text becomes empty and a blank date becomes the
        /// current time. The mwebene field uses Int16.Parse instead, so a bad value there throws.
        /// </summary>
        private void SplittDaten(string data)
        {
            short tmp = 0;
            Int32 tmpl = 0;
            string[] dataarr;

            // Null or empty data leaves every field as the previous call set it, so cursor-only
            // operations can pass no data at all.
            if (string.IsNullOrEmpty(data))
                return;
            
            try
            {
                dataarr = clsHelpFunctions.SplittData(data.Trim());

                // Indices 0–6 are read whenever the array is non-empty, and indices up to 11 are
                // read when position 8 is non-blank. A shorter array throws and ends in the catch
                // below with -1.
                if (dataarr.GetLength(0) > 0)
                {
                    if (string.IsNullOrEmpty(dataarr[0]))
                        kedat = DateTime.Now;
                    else
                        kedat = Convert.ToDateTime(clsHelpFunctions.GetDateFromString(dataarr[0]));

                    if (string.IsNullOrEmpty(dataarr[1]))
                        kebetrieb = 0;
                    else
                        if (short.TryParse(dataarr[1], out tmp))
                            kebetrieb = tmp;
                        else
                            kebetrieb = 0;

                    if (string.IsNullOrEmpty(dataarr[2]))
                        kekurz = string.Empty;
                    else
                        kekurz = dataarr[2].Trim();

                    if (string.IsNullOrEmpty(dataarr[3]))
                        kelvart = string.Empty;
                    else
                        kelvart = dataarr[3].Trim();

                    if(string.IsNullOrEmpty(dataarr[4]))
                        kezinr = 0;
                    else
                        if (short.TryParse(dataarr[4], out tmp))
                            kezinr = tmp;
                        else
                            kezinr = 0;

                    if(string.IsNullOrEmpty(dataarr[5]))
                        kearnr = 0;
                    else
                        if (Int32.TryParse(dataarr[5], out tmpl))
                            kearnr = tmpl;
                        else
                            kearnr = 0;

                    if (string.IsNullOrEmpty(dataarr[6]))
                        kemwebene = 0;
                    else
                        kemwebene = Int16.Parse(dataarr[6]);

                    // Position 7 carries the sign of the quantity and position 9 the sign of
                    // sales. Only "-" negates the value; anything else keeps it positive. For
                    // example, [7]="-" with [8] parsing to 12.5 gives kemenge = -12.5.
                    if (!string.IsNullOrEmpty(dataarr[8].Trim()))
                    {
                        kemenge = clsHelpFunctions.GetDoubleFromString3Komma(dataarr[8]);

                        if (dataarr[7] == "-")
                            kemenge = kemenge * -1;

                        keumsatz = clsHelpFunctions.GetDoubleFromString2Komma(dataarr[10]);
                        if (dataarr[9] == "-")
                            keumsatz = keumsatz * -1;

                        kebukz = dataarr[11].Trim();
                    }
                }
            }
            catch (Exception e)
            {
                // Setting -1 here makes ExecuteSqlKe skip insert and update, which run only when
                // _errorCode is still 0 after parsing.
                MessageBox.Show("SplittDaten: Fehler " + data + " " + e.Message);
                _errorCode = -1;
            }
        }

        private void SplittBedingung(string bedingung)
        {
            var out1 = new StringBuilder();
            var and = string.Empty;
            // All flags are cleared first, so fields from an earlier condition cannot add
            // parameters that this predicate does not use.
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


            var check1 = "=";
            var check2 = "=";

            try
            {
                var feldarr = clsHelpFunctions.SplittData(bedingung);

                foreach (var vl in feldarr)
                {
                    // The name is everything before the last "=" and is lower-cased, so field
                    // names match regardless of case. An entry without "=" makes Substring throw.
                    var feld_name = vl.Substring(0, vl.LastIndexOf("=")).Trim().ToLower();

                    var feld_vl = vl.Substring(vl.LastIndexOf("=") + 1).Trim();

                    var feld_vl2 = string.Empty;
                    // Any "-" in the entry makes it a range split at the last "-". A value that
                    // itself contains "-" therefore cannot be used as a single equality value.
                    if (vl.Contains("-"))
                    {
                        feld_vl2 = vl.Substring(vl.LastIndexOf("-") + 1).Trim();
                        feld_vl = feld_vl.Substring(0, feld_vl.LastIndexOf("-"));
                        // The operators are chosen again for each entry, so range fields and
                        // equality fields can be mixed in one condition.
                        check1 = ">=";
                        check2 = "<=";
                    }
                    else
                    {
                        check1 = "=";
                        check2 = "=";
                    }

                    // This substitution is applied to the upper bound only; the lower bound is
                    // used as given.
                    if (feld_vl2.Contains("»"))
                        feld_vl2 = feld_vl2.Replace("»", "Ü");

                    if (feld_name == "kesqldat")
                    {
                        bsqldat = true;
                        bedkedat = clsHelpFunctions.GetDateFromString(feld_vl);
                        out1.Append(and + " [kesqldat] " + check1 + " @kesqldat ");
                        if (!string.IsNullOrEmpty(feld_vl2))
                        {
                            bedkedat2 = clsHelpFunctions.GetDateFromString(feld_vl2);
                            out1.Append("AND [kesqldat] " + check2 + " @kesqldat2 ");
                            bsqldat2 = true;
                        }
                        and = "AND ";
                    }
                    if (feld_name == "kesqlbetrieb")
                    {
                        bsqlbetrieb = true;
                        // short.Parse and Int32.Parse throw on non-numeric bounds, which sends
                        // control to the catch below.
                        bedkebetrieb = short.Parse(feld_vl);
                        out1.Append(and + "[kesqlbetrieb] " + check1 + " @kesqlbetrieb ");
                        and = "AND ";
                        if (!string.IsNullOrEmpty(feld_vl2))
                        {
                            bedkebetrieb2 = short.Parse(feld_vl2);
                            out1.Append("AND [kesqlbetrieb] " + check2 + " @kesqlbetrieb2 ");
                            bsqlbetrieb2 = true;
                        }
                    }
                    if (feld_name == "kesqlkurz")
                    {
                        bsqlkurz = true;
                        bedkekurz = feld_vl.Trim();
                        out1.Append(and + "[kesqlkurz] " + check1 + " @kesqlkurz ");
                        and = "AND ";
                        if (!string.IsNullOrEmpty(feld_vl2))
                        {
                            bedkekurz2 = feld_vl2.Trim();
                            out1.Append("AND [kesqlkurz] " + check2 + " @kesqlkurz2 ");
                            bsqlkurz2 = true;
                        }
                    }
                    if (feld_name == "kesqllvart")
                    {
                        bsqllvart = true;
                        bedkelvart = feld_vl;
                        out1.Append(and + "[kesqllvart] " + check1 + " @kesqllvart ");
                        and = "AND ";
                        if (!string.IsNullOrEmpty(feld_vl2))
                        {
                            bedkelvart2 = feld_vl2;
                            out1.Append("AND [kesqllvart] " + check2 + " @kesqllvart2 ");
                            bsqllvart2 = true;
                        }
                    }
                    if (feld_name == "kesqlzinr")
                    {
                        bsqlzinr = true;
                        bedkezinr = short.Parse(feld_vl);
                        out1.Append(and + "[kesqlzinr] " + check1 + " @kesqlzinr ");
                        and = "AND ";
                        if (!string.IsNullOrEmpty(feld_vl2))
                        {
                            bedkezinr2 = short.Parse(feld_vl2);
                            out1.Append("AND [kesqlzinr] " + check2 + " @kesqlzinr2 ");
                            bsqlzinr2 = true;
                        }
                    }
                    if (feld_name == "kesqlarnr")
                    {
                        bsqlarnr = true;
                        bedkearnr = Int32.Parse(feld_vl);
                        out1.Append(and + "[kesqlarnr] " + check1 + " @kesqlarnr ");
                        and = "AND ";
                        if (!string.IsNullOrEmpty(feld_vl2))
                        {
                            bedkearnr2 = Int32.Parse(feld_vl2);
                            out1.Append("AND [kesqlarnr] " + check2 + " @kesqlarnr2 ");
                            bsqlarnr2 = true;
                        }
                    }
                    if (feld_name == "kesqlmwebene")
                    {
                        bsqlmwebene = true;
                        bedkemwebene = short.Parse(feld_vl);
                        out1.Append(and + "[kesqlmwebene] " + check1 + " @kesqlmwebene ");
                        and = "AND ";
                        if (!string.IsNullOrEmpty(feld_vl2))
                        {
                            bedkemwebene2 = short.Parse(feld_vl2);
                            out1.Append("AND [kesqlmwebene] " + check2 + " @kesqlmwebene2 ");
                            bsqlmwebene2 = true;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                MessageBox.Show("SplittBedingung: " + e.Message);
                // Rethrowing after the message lets ExecuteSqlKe set -1 and skips the delete or
                // lookup that would have used the incomplete predicate.
                throw;
            }
            finally
            {
                // This runs even after an exception, so _wherebedingung then holds whatever part
                // of the predicate was built before the failure.
                _wherebedingung = out1.ToString();
            }
        }

        /// <summary>
        /// Formats the current reader row as the pipe-separated record in a fixed order. That order
        /// is: date, betrieb as 2 digits, kurz, lvart, zinr as 5 digits, arnr as 5 digits, mwebene
        /// as 1 digit, quantity sign, quantity ×1000 as 9 digits, sales sign, sales ×100 as 9
        /// digits and bukz, each followed by "|".
        /// </summary>
        private string SetRetvalDatensatzFromDataReader(SqlDataReader r)
        {
            try
            {
                string d = "|";
                var kesqldat_tmp = clsHelpFunctions.GetDate(r.GetDateTime(0));
                var kesqlbetrieb_tmp = string.Format("{0:D2}", r.GetInt16(1));
                var kesqlkurz_tmp = r.GetString(2);
                var kesqllvart_tmp = r.GetString(3);
                var kesqlzinr_tmp = string.Format("{0:D5}",r.GetInt16(4));
                var kesqlarnr_tmp = string.Format("{0:D5}", r.GetInt32(5));
                var kesqlmwebene_tmp = string.Format("{0:D1}", r.GetInt16(6));
                var kevorzmenge_tmp = string.Empty;
                if (r.GetDouble(7) >= 0)
                    kevorzmenge_tmp = "+";
                else
                    kevorzmenge_tmp = "-";
                // The magnitude is scaled, rounded and zero-padded, and the sign goes in its own
                // field. For example, -12.5 gives "-" and "000012500", and sales of 3.456 gives
                // "000000346". A quantity of 1,000,000 or more produces more than 9 digits.
                int kemenge_tmp = (int)Math.Abs(Math.Round((r.GetDouble(7) * 1000)));
                var kemenge_tmparr = string.Format("{0:D9}", kemenge_tmp);

                int keumsatz_tmp = (int)Math.Abs(Math.Round(r.GetDouble(8) * 100));
                var keumsatz_tmparr = string.Format("{0:D9}", keumsatz_tmp);

                var kevorzumsatz_tmp = string.Empty;
                if (r.GetDouble(8) >= 0)
                    kevorzumsatz_tmp = "+";
                else
                    kevorzumsatz_tmp = "-";

                var kesqlbukz_tmp = r.GetString(9);

                // Recording the row id here is what lets a following update address this exact
                // row.
                _Aktuellekeid = r.GetInt64(10);

                return kesqldat_tmp + d + kesqlbetrieb_tmp + d + kesqlkurz_tmp + d + kesqllvart_tmp + d +
                kesqlzinr_tmp + d + kesqlarnr_tmp + d + kesqlmwebene_tmp + d + kevorzmenge_tmp + d + kemenge_tmparr + d + kevorzumsatz_tmp + d + keumsatz_tmparr + d + kesqlbukz_tmp + d;
            }
            catch (Exception e)
            {
                // On failure it returns an empty string and leaves _errorCode as it was.
                MessageBox.Show("RetVal Datensatz " + e.Message);
                return string.Empty;
            }
        }

        /// <summary>
        /// Produces the same layout as the reader version, but from a cached DataRow. Each column
        /// is parsed from its ToString form, and the signs come from
        /// clsHelpFunctions.GetVorzFromDouble. Columns are read by position, so the row must follow
        /// that column order.
        /// </summary>
        private string SetRetvalDatensatz(DataRow r)
        {
            try
            {
                string d = "|";
                var kesqldat_tmp = clsHelpFunctions.GetDate((DateTime)r[0]);
                var kesqlbetrieb_tmp = string.Format("{0:D2}", short.Parse(r[1].ToString()));
                var kesqlkurz_tmp = r[2].ToString();
                var kesqllvart_tmp = r[3].ToString();
                var kesqlzinr_tmp = string.Format("{0:D5}", short.Parse(r[4].ToString()));
                var kesqlarnr_tmp = string.Format("{0:D5}", int.Parse(r[5].ToString()));
                var kesqlmwebene_tmp = string.Format("{0:D1}", short.Parse(r[6].ToString()));
                var kevorzmenge_tmp = clsHelpFunctions.GetVorzFromDouble(r[7].ToString());

                double kemenge_tmpsub = double.Parse(r[7].ToString());
                int kemenge_tmp = (int)Math.Abs(Math.Round(kemenge_tmpsub * 1000));
                var kemenge_tmparr = string.Format("{0:D9}", kemenge_tmp);

                double keumsatz_tmpsub = double.Parse(r[8].ToString());
                int keumsatz_tmp = (int)Math.Abs(Math.Round(keumsatz_tmpsub * 100));
                var keumsatz_tmparr = string.Format("{0:D9}", keumsatz_tmp);

                var kevorzumsatz_tmp = clsHelpFunctions.GetVorzFromDouble(r[8].ToString());
                var kesqlbukz_tmp = r[9].ToString();

                _Aktuellekeid = Int64.Parse(r[10].ToString());
                
                return kesqldat_tmp + d + kesqlbetrieb_tmp + d + kesqlkurz_tmp + d + kesqllvart_tmp + d +
                kesqlzinr_tmp + d + kesqlarnr_tmp + d + kesqlmwebene_tmp + d + kevorzmenge_tmp + d + kemenge_tmparr + d + kevorzumsatz_tmp + d + keumsatz_tmparr + d + kesqlbukz_tmp + d;
            }
            catch (Exception e)
            {
                MessageBox.Show("RetVal Datensatz " + e.Message);
                return string.Empty;
            }
        }

        /// <summary>
        /// Binds one parameter for each placeholder SplittBedingung wrote, then clears all flags.
        /// It must therefore run after SplittBedingung and once per predicate. kurz and lvart
        /// bounds are bound as NChar of length 2.
        /// </summary>
        private void SetCommandParametersBedinung(SqlCommand cmd)
        {
            if(bsqldat)
                cmd.Parameters.Add("@kesqldat", SqlDbType.DateTime).Value = bedkedat;

            if(bsqlbetrieb)
                cmd.Parameters.Add("@kesqlbetrieb", SqlDbType.SmallInt).Value = bedkebetrieb;

            if(bsqlkurz)
                cmd.Parameters.Add("@kesqlkurz", SqlDbType.NChar, 2).Value = bedkekurz;

            if(bsqllvart)
                cmd.Parameters.Add("@kesqllvart", SqlDbType.NChar, 2).Value = bedkelvart;
            if(bsqlzinr)
                cmd.Parameters.Add("@kesqlzinr", SqlDbType.SmallInt).Value = bedkezinr;
            if(bsqlarnr)
                cmd.Parameters.Add("@kesqlarnr", SqlDbType.Int).Value = bedkearnr;
            if(bsqlmwebene)
                cmd.Parameters.Add("@kesqlmwebene", SqlDbType.SmallInt).Value = bedkemwebene;

            if(bsqldat2)
                cmd.Parameters.Add("@kesqldat2", SqlDbType.DateTime).Value = bedkedat2;
            if(bsqlbetrieb2)
                cmd.Parameters.Add("@kesqlbetrieb2", SqlDbType.SmallInt).Value = bedkebetrieb2;
            if(bsqlkurz2)
                cmd.Parameters.Add("@kesqlkurz2", SqlDbType.NChar, 2).Value = bedkekurz2;
            if(bsqllvart2)
                cmd.Parameters.Add("@kesqllvart2", SqlDbType.NChar, 2).Value = bedkelvart2;
            if(bsqlzinr2)
                cmd.Parameters.Add("@kesqlzinr2", SqlDbType.SmallInt).Value = bedkezinr2;
            if(bsqlarnr2)
                cmd.Parameters.Add("@kesqlarnr2", SqlDbType.Int).Value = bedkearnr2;
            if(bsqlmwebene2)
                cmd.Parameters.Add("@kesqlmwebene2", SqlDbType.SmallInt).Value = bedkemwebene2;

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

        /// <summary>
        /// Calls sp_InsertKaKe with every parsed field. If no row is affected the code is 5. The
        /// connection is opened only when it is closed, and it is left open afterwards.
        /// </summary>
        private void InsertDaten(SqlConnection con)
        {
            int Aktualisiert = 0;
            _errorCode = 0;

            try
            {
                if (con.State == System.Data.ConnectionState.Closed)
                {
                    con.Open();
                }

                var cmd = new SqlCommand();

                cmd.Parameters.Add("@kesqldat", SqlDbType.DateTime).Value = kedat;
                cmd.Parameters.Add("@kesqlbetrieb", SqlDbType.SmallInt).Value = kebetrieb;
                cmd.Parameters.Add("@kesqlkurz", SqlDbType.NChar, 2).Value = kekurz;
                cmd.Parameters.Add("@kesqllvart", SqlDbType.NChar, 2).Value = kelvart;
                cmd.Parameters.Add("@kesqlzinr", SqlDbType.SmallInt).Value = kezinr;
                cmd.Parameters.Add("@kesqlarnr", SqlDbType.Int).Value = kearnr;
                cmd.Parameters.Add("@kesqlmwebene", SqlDbType.SmallInt).Value = kemwebene;
                cmd.Parameters.Add("@kesqlmenge", SqlDbType.Float).Value = kemenge;
                cmd.Parameters.Add("@kesqlumsatz", SqlDbType.Float).Value = keumsatz;
                cmd.Parameters.Add("@kesqlbukz", SqlDbType.Char, 1).Value = kebukz;
                cmd.CommandText = "sp_InsertKaKe";
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                cmd.Connection = con;

                Aktualisiert = cmd.ExecuteNonQuery();

                if (Aktualisiert == 0)
                    _errorCode = 5;
                else
                    _errorCode = 0;
            }
            catch (SqlException e)
            {
                MessageBox.Show("SQL-Fehler INSERT Opernad Fehler " + e.Message);
                _errorCode = -1;
            }
            catch (Exception e)
            {
                MessageBox.Show("Allegemeiner INSERT Opernad Fehler " + e.Message);
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Deletes the kakesql rows matching the predicate and reports 0 whether or not any row was
        /// removed. With no recognised condition field the statement ends in a bare WHERE, which
        /// the server rejects, giving -1.
        /// </summary>
        private void DeleteDaten(SqlConnection con)
        {
            int Aktualisiert = 0;
            _errorCode = 0;

            try
            {
                if (con.State == System.Data.ConnectionState.Closed)
                {
                    con.Open();
                }
                var cmd = new SqlCommand();
                var CommandText = "DELETE [kakesql] WHERE " + _wherebedingung;

                // The parameters must match the placeholders already in _wherebedingung, so this
                // call depends on SplittBedingung having run for the same request.
                SetCommandParametersBedinung(cmd);
                
                cmd.CommandText = CommandText;
                cmd.CommandType = CommandType.Text;
                cmd.Connection = con;

                Aktualisiert = cmd.ExecuteNonQuery();

                if (Aktualisiert == 0)
                    _errorCode = 0;
                else
                    _errorCode = 0;
            }
            catch (SqlException e)
            {
                MessageBox.Show("SQL-Fehler DELETE Opernad Fehler " + e.Message);
                _errorCode = -1;
            }
            catch (Exception e)
            {
                MessageBox.Show("Allegemeiner Fehler DELETE Opernad Fehler " + e.Message);
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Calls sp_UpdateKaKe with the quantity, sales and bukz fields for the row whose id was
        /// last read. If no row is affected the code is 4.
        /// </summary>
        private void UpdateDaten(SqlConnection con)
        {
            int Aktualisiert = 0;
            _errorCode = 0;
            try
            {
                if (con.State == System.Data.ConnectionState.Closed)
                {
                    con.Open();
                }
                var cmd = new SqlCommand();
                
                cmd.Parameters.Add("@kesqlmenge", SqlDbType.Float).Value = kemenge;
                cmd.Parameters.Add("@kesqlumsatz", SqlDbType.Float).Value = keumsatz;
                cmd.Parameters.Add("@kesqlbukz", SqlDbType.Char, 1).Value = kebukz;
                cmd.Parameters.Add("@keid", SqlDbType.BigInt).Value = _Aktuellekeid;

                cmd.CommandText = "sp_UpdateKaKe";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;

                Aktualisiert = cmd.ExecuteNonQuery();

                if (Aktualisiert == 0)
                    _errorCode = 4;
                else
                    _errorCode = 0;
            }
            catch (SqlException e)
            {
                MessageBox.Show("SQL-Fehler UPDATE Opernad Fehler " + e.Message);
                _errorCode = -1;
            }
            catch (Exception e)
            {
                MessageBox.Show("Allegemeiner Fehler UPDATE Opernad Fehler " + e.Message);
                _errorCode = -1;
            }
        }

        /// <summary>
        /// Loads every row matching the predicate into dtKake, ordered by the key columns, and
        /// returns the first row formatted. An empty result gives code 9. The cursor starts at 0,
        /// so the first GetNext returns the second row.
        /// </summary>
        private string GetGrGl(SqlConnection con)
        {
            _errorCode = 0;
            try
            {
                if (con.State == System.Data.ConnectionState.Closed)
                {
                    con.Open();
                }
                var cmd = new SqlCommand();

                var order = " ORDER BY kesqldat, kesqlbetrieb, kesqlkurz, kesqllvart, kesqlzinr, kesqlarnr, kesqlmwebene";

                // SELECT * feeds SetRetvalDatensatz, which reads columns 0–10 by position, so the
                // table's column order has to match that layout.
                var CommandText = "SELECT * FROM [kakesql] WHERE " + _wherebedingung + order;

                SetCommandParametersBedinung(cmd);

                cmd.CommandText = CommandText;
                cmd.CommandType = CommandType.Text;
                cmd.Connection = con;

                daKake = new SqlDataAdapter(cmd);
                dtKake = new DataTable();
                daKake.Fill(dtKake);
                counter = 0;
                if (dtKake.Rows.Count > 0)
                {
                    return SetRetvalDatensatz(dtKake.Rows[counter]);
                }
                else
                {
                    _errorCode = 9;
                }
            }
            catch (SqlException e)
            {
                MessageBox.Show("SQL-Fehler GETGRGL Opernad Fehler " + e.Message);
                _errorCode = -1;
            }
            catch (Exception e)
            {
                MessageBox.Show("Allegemeiner Fehler GETGRGL Opernad Fehler " + e.Message);
                _errorCode = -1;
            }
            return string.Empty;
        }

        /// <summary>
        /// Exact lookup through sp_GetGlKaKe using the parsed key fields. It returns the formatted
        /// row, or an empty string with code 4. It does not touch dtKake or counter, so next and
        /// previous still walk the last ranged lookup.
        /// </summary>
        private string GetGl(SqlConnection con)
        {
            _errorCode = 0;
            var ret_val=string.Empty;
            try
            {
                if (con.State == System.Data.ConnectionState.Closed)
                {
                    con.Open();
                }

                var cmd = new SqlCommand();
               
                cmd.Parameters.Add("@kesqldat", SqlDbType.DateTime).Value = kedat;
                cmd.Parameters.Add("@kesqlbetrieb", SqlDbType.SmallInt).Value = kebetrieb;
                cmd.Parameters.Add("@kesqlkurz", SqlDbType.NChar, 2).Value = kekurz;
                cmd.Parameters.Add("@kesqllvart", SqlDbType.NChar, 2).Value = kelvart;
                cmd.Parameters.Add("@kesqlzinr", SqlDbType.SmallInt).Value = kezinr;
                cmd.Parameters.Add("@kesqlarnr", SqlDbType.Int).Value = kearnr;
                cmd.Parameters.Add("@kesqlmwebene", SqlDbType.SmallInt).Value = kemwebene;
                
                cmd.CommandText = "sp_GetGlKaKe";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;

                // With SingleRow, at most one row is delivered, so the read loop below formats
                // only one record and also updates _Aktuellekeid.
                var r = cmd.ExecuteReader(CommandBehavior.SingleRow);

                if (r.HasRows)
                {
                    while (r.Read())
                    {
                        ret_val=SetRetvalDatensatzFromDataReader(r);
                    }
                }
                else
                    _errorCode = 4;
                r.Close();

                return ret_val; 
            }
            catch (SqlException e)
            {
                MessageBox.Show("SQL-Fehler GETGL Opernad Fehler " + e.Message);
                _errorCode = -1;
            }
            catch (Exception e)
            {
                MessageBox.Show("Allegemeiner Fehler GETGL Opernad Fehler " + e.Message);
                _errorCode = -1;
            }

            return ret_val;
        }

        /// <summary>
        /// Steps forward in the cached result of the last GetGrGl. Past the end it returns empty
        /// with code 9.
        /// </summary>
        private string GetNext()
        {
            // A cursor left at -1 by GetPrev is held at -1 here, so the increment lands on row 0.
            // For example, after GetPrev has run below the first row, the next call returns row 0.
            if (counter < 0)
                counter = -1;
            counter++;

            _errorCode = 0;

            if (counter < dtKake.Rows.Count)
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
        /// Steps back in the cached result. Below the first row it returns empty with code 4.
        /// </summary>
        private string GetPrev()
        {
            // Repeated GetNext past the end keeps raising counter. Clamping it makes the first
            // GetPrev after that return the last row. For example, with 3 rows and counter at 5,
            // counter becomes 3 and then 2, giving the row at index 2.
            if (counter > dtKake.Rows.Count)
                counter = dtKake.Rows.Count;
            counter--;

            _errorCode = 0;
            // With no cached rows, it returns an empty string and leaves the code at 0.
            if (dtKake.Rows.Count > 0)
            {
                if (counter < 0)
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
            else
                return string.Empty;

            
        }

        /// <summary>
        /// Parses daten for every operand, then dispatches on it. Insert and update run only if
        /// parsing left the code at 0. Delete and the ranged lookup parse the condition first. Next
        /// and previous use only cached rows. For insert, update, delete and any operand without a
        /// case, the input daten is returned unchanged.
        /// </summary>
        public string ExecuteSqlKe(SqlConnection con, int operand, int key, string daten, string bedingung)
        {
            string retval = daten;
            try
            {
                _errorCode = 0;
                SplittDaten(daten);

                switch (operand)
                {
                    case clsOpernand.SqlInsert:
                        if (_errorCode == 0) InsertDaten(con);
                        break;
                    case clsOpernand.SqlDelete:
                        SplittBedingung(bedingung);
                        DeleteDaten(con);
                        break;
                    case clsOpernand.SqlUpdate:
                        if (_errorCode == 0) UpdateDaten(con);
                        break;
                    case clsOpernand.SqlGetGrGl:
                        SplittBedingung(bedingung);
                        retval = GetGrGl(con);
                        break;
                    case clsOpernand.SqlGetGl:
                        retval = GetGl(con);
                        break;
                    case clsOpernand.SqlGetNext:
                        retval = GetNext();
                        break;
                    case clsOpernand.SqlGetPrev:
                        retval = GetPrev();
                        break;
                }
            }
            catch (Exception e)
            {
                // This catches exceptions that escape the helpers, such as the one rethrown by
                // SplittBedingung, and reports them as -1.
                MessageBox.Show("ExecuteSql Funktion: Opernad:" + operand.ToString() + " " + daten);
                _errorCode = -1;
            }

            return retval;
        }

        /// <summary>
        /// The interface's accessor for the outcome of the last ExecuteSqlKe call.
        /// </summary>
        public int GetErrorCode()
        {
            return _errorCode;
        }

        public string ExecuteSqlKe(PsqlConnection con, int operand, int key, string daten, string bedingung)
        {
            throw new NotSupportedException();
        }

        public string GetSqlStatus()
        {
            throw new NotSupportedException();
        }
    }
}
