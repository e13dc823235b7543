/*
 * Reads and writes records of the kagasql table and its two side tables, kagasqlmotivegast and
 * kagasqlrabatte. All work goes through ExecuteSqlKe, which takes an operand code, a key number, a
 * data string and a condition string. Each call first splits the data string into the gasql*
 * fields. Inserts, updates and exact-key reads then use BtLib Btrieve records, while deletes and
 * range queries build a SQL WHERE clause and run it over the Pervasive connection. Range queries
 * cache their rows in dtGa behind a cursor that the next and previous operands step through, so
 * those operands must follow a range query.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Pervasive.Data.SqlClient;
using System.Data;
using BtLib;
using System.Windows.Forms;

namespace DorraVo
{
    /// <summary>
    /// Holds the parsed fields of one record and the query state: clause, parameter values, cached
    /// rows, cursor and direction. This state persists between calls, so consecutive calls on one
    /// instance depend on each other. The constructor opens the Btrieve tables at once.
    /// </summary>
    class clsKaGaPVSW : ifSqlHandler
    {
        #region Felder ga
        /// <summary>
        /// Field 0 of the data string, and the key of the primary index PK_gasqlkurz in all three
        /// Btrieve tables.
        /// </summary>
        private string gasqlkurz;
        /// <summary>
        /// Fields 1 to 19 of the data string are kept as trimmed text and written unchanged into
        /// the Btrieve columns of the same names.
        /// </summary>
        private string gasqlanrede;
        private string gasqltitel;
        private string gasqlnachname;
        private string gasqlvorname;
        private string gasqlname2;
        private string gasqlname3;

        private string gasqlstr;
        private string gasqlstr2;
        private string gasqlpostfach;
        private string gasqlstaat;
        private string gasqlplz;
        private string gasqlort;
        private string gasqltel;
        private string gasqlfax;
        private string gasqlemail;
        private string gasqlkundennr;
        private string gasqluid;
        private string gasqlbem;

        private string gasqlbem2;
        
        //Feld 20
        private int gasqlkonto;

        /// <summary>
        /// Field 21 of the data string; together with gasqltinrka it forms the key that key number
        /// 3 reads through index key2.
        /// </summary>
        private string gasqlke;
        
        /// <summary>
        /// Field 22 of the data string; it is emitted zero-padded to 16 digits.
        /// </summary>
        private long gasqltinrka;
        /// <summary>
        /// Built from fields 23 (sign) and 24 (magnitude) of the data string, and written to
        /// Btrieve as text with a point decimal.
        /// </summary>
        private decimal gasqlverrechnet;

        /// <summary>
        /// Field 25, the key for key number 4 through index key3; karteauf and karteab use the same
        /// sign-then-magnitude pairing at fields 26/27 and 28/29.
        /// </summary>
        private string gasqlkartennr;
        private decimal gasqlkarteauf;
        private decimal gasqlkarteab;

        /// <summary>
        /// Fields 30 to 38 of the data string, parsed as integers or decimals and written to the
        /// columns of the same names in the main table.
        /// </summary>
        private int gasqlpreisebene;
        private int gasqlmwebene;
        private decimal gasqlrabbetr;
        private int gasqlrabstandard;
        private int gasqlstammga;
        private int gasqlgesperrt;
        private decimal gasqlakonto;
        private decimal gasqlrahmen;
        private int gasqlliform;

        /// <summary>
        /// Fields 39 to 48, stored in columns m1 to m10 of the motive table; they start empty, so a
        /// write before any successful parse stores blanks.
        /// </summary>
        private string gasqlm1 = string.Empty;
        private string gasqlm2 = string.Empty;
        private string gasqlm3 = string.Empty; 
        private string gasqlm4 = string.Empty;
        private string gasqlm5 = string.Empty;
        private string gasqlm6 = string.Empty;
        private string gasqlm7 = string.Empty;
        private string gasqlm8 = string.Empty;
        private string gasqlm9 = string.Empty;
        private string gasqlm10 = string.Empty;

        /// <summary>
        /// Fields 49 to 58, read as five pairs of rabwgN and rabN and stored in the kagasqlrabatte
        /// table.
        /// </summary>
        private int gasqlrabwg1;
        private int gasqlrab1;
        private int gasqlrabwg2;
        private int gasqlrab2;
        private int gasqlrabwg3;
        private int gasqlrab3;
        private int gasqlrabwg4;
        private int gasqlrab4;
        private int gasqlrabwg5;
        private int gasqlrab5;
        
        /// <summary>
        /// Key number taken from the caller. It picks the Btrieve index in GetGl, the ORDER BY in
        /// GetGrGl and the condition rewriting in SplittBedingungNeu, and decides whether
        /// SplittDaten stops after the short key.
        /// </summary>
        private short keynumber = 0;
        /// <summary>
        /// Status of the last operation: 0 on success, -1 after an exception, otherwise a Btrieve
        /// status or the cursor codes 9 and 4 set by the query methods.
        /// </summary>
        private int _errorCode = 0;
        private string _errorStatusMeldung;
        /// <summary>
        /// Sort suffix appended to each ORDER BY column; ExecuteSqlKe sets it before every range
        /// query, and GetGrGl reads it to set isDesc.
        /// </summary>
        private string ASCDESC = @" ASC";

        /// <summary>
        /// Public view of _errorCode; ExecuteSqlKe writes 0 through it at the start of every call.
        /// </summary>
        public int ErrorCode
        {
            get { return _errorCode; }
            set { _errorCode = value; }
        }
        /// <summary>
        /// Set by SplittBedingung when it finds a locksqlkey lower bound (bkey) or upper bound
        /// (bkey2); bedkey and bedkey2 then become command parameters. SplittBedingungNeu clears
        /// both flags.
        /// </summary>
        private bool bkey = false;
        private bool bkey2 = false;
        private string bedkey = string.Empty;
        private string bedkey2 = string.Empty;

        /// <summary>
        /// Text of the last failure; ExecuteSqlKe empties it through this property before each
        /// operation.
        /// </summary>
        public string ErrorStatusMeldung
        {
            get { return _errorStatusMeldung; }
            set { _errorStatusMeldung = value; }
        }

        /// <summary>
        /// SQL text that starts with " WHERE " or is empty; it is appended directly to the DELETE
        /// and SELECT statements.
        /// </summary>
        private string _wherebedingung;
        /// <summary>
        /// Values handed to clsHelpFunctions.SqlWhereParameters together with the clause text, then
        /// bound to the command by AddSqlWhereParameters; the same list object lives as long as the
        /// instance.
        /// </summary>
        private List<object> bedwerte = new List<object>();
        // ADO NET Objekte

        private DataTable dtGa;
        private DataTable dtGaRab;
        private DataTable dtGaMot;

        /// <summary>
        /// Adapter of the most recent range query; each GetGrGl call replaces it.
        /// </summary>
        private PsqlDataAdapter daGa;

        /// <summary>
        /// Forced to true at the start of insert, update and exact read, so their Btrieve branch
        /// always runs.
        /// </summary>
        private bool _isBtrieve = false;
        /// <summary>
        /// True after a DESC range query; it reverses the step direction of GetNext and GetPrev.
        /// </summary>
        private bool isDesc = false;
        /// <summary>
        /// Index into dtGa.Rows of the current row. GetGrGl resets it to 0, and GetNext and GetPrev
        /// move it even past either end of the cache.
        /// </summary>
        private int counter = 0;

        // BtrieveObjekte

        private BtLib.Ddf m_BtrvDatenbank;
        /// <summary>
        /// One buffer serves the main table: field assignments, reads and writes all go through it,
        /// so each operation sets index and key before reading.
        /// </summary>
        private BtLib.Record m_kagasql;
        /// <summary>
        /// The side tables are keyed by the same short key. They stay null unless the data
        /// directory and its variant.ddf both exist; side lookups then return empty strings.
        /// </summary>
        private BtLib.Record m_kagasqlmotive;
        private BtLib.Record m_kagasqlrabatte;

        /// <summary>
        /// Directory that holds the Btrieve dictionary; an empty value means the psql subfolder of
        /// the current directory.
        /// </summary>
        private string m_Datapath;

        #endregion

        //Konstruktor für die Klasse
        public clsKaGaPVSW(string datapath)
        {
            // The constructor stores the path, creates an empty cache and opens the tables, so the
            // instance is ready for ExecuteSqlKe straight away.
            m_Datapath = datapath;
            // With an empty table, cursor calls made before any range query still run: GetNext
            // reports 9 and GetPrev returns an empty string with code 0.
            dtGa = new DataTable();
            // A BtLib failure while opening is only recorded in the error fields, and ExecuteSqlKe
            // clears those at its start, so the failure is visible only before the first call.
            OpenBtrieveDatabase();
        }
        /// <summary>
        /// Fills the gasql* fields from the positional data string, in the same field order the
        /// SetRetvalDatensatz methods emit. Empty or null input returns at once and leaves every
        /// field as it was.
        /// </summary>
        private void SplittDaten(string data, int op)
        {
            string[] separateDaten;

            if (String.IsNullOrEmpty(data))
            {
                return;
            }

            try
            {
                // The helper decides how the string is cut. Every index below assumes at least 59
                // parts; a shorter array throws IndexOutOfRangeException into the catch.
                separateDaten = clsHelpFunctions.SplittData(data.Trim());

                if (separateDaten.GetLength(0) > 0)
                {
                    //Nach dem Umschlüsseln kein Kurzname mehr!
                    gasqlkurz = separateDaten[0].Trim();
                    // An exact read on key number 0 needs only the short key, so the rest of the
                    // string may be absent or malformed.
                    if (op == 5 && keynumber == 0)
                        return;

                    gasqlanrede = separateDaten[1].Trim();
                    gasqltitel = separateDaten[2].Trim();
                    gasqlnachname = separateDaten[3].Trim();
                    gasqlvorname = separateDaten[4].Trim();
                    gasqlname2 = separateDaten[5].Trim();
                    gasqlname3 = separateDaten[6].Trim();

                    gasqlstr = separateDaten[7].Trim();
                    gasqlstr2 = separateDaten[8].Trim();
                    gasqlpostfach = separateDaten[9].Trim();
                    gasqlstaat = separateDaten[10].Trim();
                    gasqlplz = separateDaten[11].Trim();
                    gasqlort = separateDaten[12].Trim();
                    gasqltel = separateDaten[13].Trim();
                    gasqlfax = separateDaten[14].Trim();
                    gasqlemail = separateDaten[15].Trim();
                    gasqlkundennr = separateDaten[16].Trim();
                    gasqluid = separateDaten[17].Trim();
                    gasqlbem = separateDaten[18].Trim();
                    gasqlbem2 = separateDaten[19].Trim();
                    // int.Parse throws on blank or non-numeric text. Fields assigned before the
                    // throw keep their new values, and the rest keep the values from the previous
                    // call.
                    gasqlkonto = int.Parse(separateDaten[20].Trim());

                    gasqlke = separateDaten[21].Trim();
                    
                    // Amounts arrive as a sign field followed by a magnitude field. A '-' at 23
                    // negates the value parsed from 24; any other sign text leaves it positive.
                    gasqltinrka = long.Parse(separateDaten[22].Trim());
                    gasqlverrechnet = clsHelpFunctions.GetDoubleFromString2Komma(separateDaten[24].Trim());
                    if (separateDaten[23].Trim() == "-")
                        gasqlverrechnet = (gasqlverrechnet * -1);

                    gasqlkartennr = separateDaten[25].Trim();
                    gasqlkarteauf = clsHelpFunctions.GetDoubleFromString2Komma(separateDaten[27].Trim());
                    if (separateDaten[26].Trim() == "-")
                        gasqlkarteauf = (gasqlkarteauf * -1);

                    gasqlkarteab = clsHelpFunctions.GetDoubleFromString2Komma(separateDaten[29].Trim());
                    if (separateDaten[28].Trim() == "-")
                        gasqlkarteab = (gasqlkarteab * -1);

                    gasqlpreisebene = int.Parse(separateDaten[30].Trim());
                    gasqlmwebene = int.Parse(separateDaten[31].Trim());
                    gasqlrabbetr = clsHelpFunctions.GetDoubleFromString2Komma(separateDaten[32].Trim());
                    gasqlrabstandard = int.Parse(separateDaten[33].Trim());
                    gasqlstammga = int.Parse(separateDaten[34].Trim());
                    gasqlgesperrt = int.Parse(separateDaten[35].Trim());
                    gasqlakonto = clsHelpFunctions.GetDoubleFromString2Komma(separateDaten[36].Trim());
                    gasqlrahmen = clsHelpFunctions.GetDoubleFromString2Komma(separateDaten[37].Trim());
                    gasqlliform = int.Parse(separateDaten[38].Trim());

                    // The motive texts are taken as plain text, so blank values are accepted here.
                    gasqlm1 = separateDaten[39].Trim();
                    gasqlm2 = separateDaten[40].Trim();
                    gasqlm3 = separateDaten[41].Trim();
                    gasqlm4 = separateDaten[42].Trim();
                    gasqlm5 = separateDaten[43].Trim();
                    gasqlm6 = separateDaten[44].Trim();
                    gasqlm7 = separateDaten[45].Trim();
                    gasqlm8 = separateDaten[46].Trim();
                    gasqlm9 = separateDaten[47].Trim();
                    gasqlm10 = separateDaten[48].Trim();

                    // The five rebate pairs are parsed last. A string that ends after the motives
                    // throws here, with all earlier fields already set.
                    gasqlrabwg1 = int.Parse(separateDaten[49].Trim());
                    gasqlrab1 = int.Parse(separateDaten[50].Trim());
                    gasqlrabwg2 = int.Parse(separateDaten[51].Trim());
                    gasqlrab2 = int.Parse(separateDaten[52].Trim());
                    gasqlrabwg3 = int.Parse(separateDaten[53].Trim());
                    gasqlrab3 = int.Parse(separateDaten[54].Trim());
                    gasqlrabwg4 = int.Parse(separateDaten[55].Trim());
                    gasqlrab4 = int.Parse(separateDaten[56].Trim());
                    gasqlrabwg5 = int.Parse(separateDaten[57].Trim());
                    gasqlrab5 = int.Parse(separateDaten[58].Trim());
                }
            }
            catch (System.Exception exc)
            {
                // The message box blocks until it is dismissed. The -1 code then makes
                // ExecuteSqlKe skip the insert or update write.
                MessageBox.Show("SplittDaten: Fehler " + data + " " + exc.Message);
                _errorStatusMeldung = "SplittDaten: Fehler " + exc.Message;
                _errorCode = -1;
            }
        }
        /// <summary>
        /// Builds _wherebedingung from the condition terms by joining them with AND. The finished
        /// text goes with bedwerte to SqlWhereParameters, and its result is stored as the clause.
        /// </summary>
        private void SplittBedingungNeu(string bedingung)
        {
            StringBuilder sbBedingung = new StringBuilder();
            string joinString = string.Empty;
            string[] batchBedingung;
            string term;
            string value;
            bool found;
            bool klammer;
            StringBuilder sb;
            char[] zeichen;

            int ilaenge;
            string s;
            try
            {
                batchBedingung = clsHelpFunctions.SplittData(bedingung);

                // A blank first term means no condition. The return still runs the finally block,
                // which stores an empty clause, so the query gets no WHERE.
                if (batchBedingung.GetLength(0) > 0)
                {
                    if (!string.IsNullOrEmpty(batchBedingung[0].Trim()))
                        sbBedingung.Append(" WHERE ");
                    else
                        return;
                }

                foreach (string data in batchBedingung)
                {
                    term = data;
                    value = data;
                    // Key numbers 0 and 4 get their quoted values normalized; other key numbers
                    // pass each term through with trimming only.
                    if (keynumber == 0 || keynumber == 4)
                    {
                        found = false;
                        klammer = false;
                        // A term that holds several conditions is copied character by character.
                        // Inside a quoted value spaces are dropped, except a space right after the
                        // opening quote, which ends quoted mode and is kept. 'Auto Haus' thus
                        // becomes 'AutoHaus', while text outside quotes stays as written.
                        if (data.ToUpper().Contains(" AND "))//" AND gasqlkurz = $Auto% AND gasqlkonto > '50'""
                        {
                            sb = new StringBuilder();
                            zeichen = data.Trim().ToCharArray();
                            foreach (char z in zeichen)
                            {
                                // found means the scan is inside a quote; klammer means the
                                // previous character was the opening quote.
                                if (z == '\'' && found)
                                {
                                    found = false;
                                }
                                else if (z == '\'' && !found)
                                {
                                    found = true;
                                    klammer = true;
                                    sb.Append(z);
                                    continue;
                                }
                                else if (z == ' ' && found)
                                {
                                    // A space straight after an opening quote leaves quoted mode,
                                    // so that value keeps its spaces until the next quote opens a
                                    // new one.
                                    if (klammer)
                                    {
                                        found = false;
                                        klammer = false;
                                    }
                                    else
                                        continue;
                                }
                                klammer = false;
                                sb.Append(z);
                            }
                            value = sb.ToString();
                            sbBedingung.Append(sb.ToString() + " AND ");
                            continue;
                        }
                        // For a single condition with a quote, up to 8 characters after the quote
                        // are inspected to decide whether the literal is blank.
                        if (data.Contains("'"))
                        {
                            // For "gasqlkurz = 'ABC'" (length 17, quote at 12) the length is
                            // Min(8, 17 - 12 - 2) = 3 and s is ABC. A term ending right after its
                            // quote gives a negative length, and Substring throws into the catch.
                            ilaenge = Math.Min(8, data.Trim().Length - data.IndexOf('\'') - 2);

                            s = data.Trim().Substring(data.IndexOf('\'') + 1, ilaenge);

                            // A blank literal is kept with its inner spaces; only spaces after the
                            // closing quote are cut, so the condition still compares against
                            // spaces.
                            if (string.IsNullOrEmpty(s.Trim()))
                            {
                                sbBedingung.Append(data.TrimEnd(' '));
                                sbBedingung.Append(" AND ");
                                continue;
                            }
                            // Otherwise the trailing spaces inside the literal and the closing
                            // quote are trimmed, and one quote is put back: "kurz = 'ABC   '"
                            // becomes "kurz = 'ABC'".
                            sbBedingung.Append(data.Trim(new char[] { ' ', '\'' }));
                            sbBedingung.Append("' AND ");
                            continue;
                        }

                        sbBedingung.Append(data.Trim());
                        sbBedingung.Append(" AND ");
                        continue;
                    }

                    // For other key numbers, quoted terms keep their leading spaces and drop only
                    // trailing ones, and unquoted terms are trimmed on both sides.
                    if (data.Contains("'"))
                    {
                        sbBedingung.Append(data.TrimEnd(' '));
                        sbBedingung.Append(" AND ");
                    }
                    else
                    {
                        sbBedingung.Append(data.Trim());
                        sbBedingung.Append(" AND ");
                    }

                }
            }
            catch (System.Exception exc)
            {
                // An error shows a message box, and the finally block still builds the clause from
                // the terms appended so far.
                MessageBox.Show("SplittBedingung: " + exc.Message);
            }
            finally
            {
                // Cuts the trailing " AND " left by the loop: " WHERE a = 1 AND b = 2 AND "
                // becomes " WHERE a = 1 AND b = 2" before parameter handling.
                if (sbBedingung.Length > 0)
                    _wherebedingung = clsHelpFunctions.SqlWhereParameters(sbBedingung.ToString().Substring(0, sbBedingung.ToString().LastIndexOf(" AND ")), bedwerte);
                else
                    _wherebedingung = string.Empty;
                // Clearing the flags stops SetCommandParametersBedinung from adding locksqlkey
                // parameters left over from SplittBedingung.
                bkey = false;
                bkey2 = false;
            }
        }
        /// <summary>
        /// Builds a WHERE clause with ? placeholders only for locksqlkey terms, written as
        /// column=value or column=low-high, and keeps the values in bedkey and bedkey2. Terms on
        /// other columns add nothing to the clause.
        /// </summary>
        private void SplittBedingung(string bedingung, int operand)
        {
            StringBuilder sbBedingung = new StringBuilder();
            // ACHTUNG in Bedingung kommen nur locksqlkey > 'xxx' und locksqlkey < 'xxx' vor
            // |GET|GRGL|locksqlkey>'Markt DemoKasse','Markt Demokasse'|
            // |GET|GRGL|sqldatum>'190109','190109'|locksqlkey>'AktuellerMarkt  DemoKasseMarkt DemoKasse14:59:051',locksqlkey<'Markt DemoKasseMarkt DemoKasse15:24:031'|
            string joinString = string.Empty;
            string op1 = "=";
            string op2 = "=";
            try
            {
                string[] batchBedingung = clsHelpFunctions.SplittData(bedingung);
                string term;
                string column;
                string value;
                string value2 = string.Empty;
                if (batchBedingung.GetLength(0) > 0)
                {
                    if (!string.IsNullOrEmpty(batchBedingung[0].Trim()))
                        sbBedingung.Append(" WHERE ");
                    else
                        return;
                }
                foreach (string data in batchBedingung)
                {
                    term = data;
                    // Each term must contain '='. The column is the lowercased text before the
                    // last '=' and the value is the text after it; a term without '=' makes
                    // Substring throw into the catch.
                    column = data.Substring(0, data.LastIndexOf("=")).Trim().ToLower();
                    value = data.Substring(data.LastIndexOf("=") + 1).Trim();
                    value2 = string.Empty;
                    // A '-' anywhere in the term splits the value at its last '-' into a range.
                    // "locksqlkey=A-B" gives value A and value2 B, and with operand 8 yields ">=
                    // ?" and "<= ?"; operand 23 makes the lower bound exclusive.
                    if (data.Contains("-"))
                    {
                        value2 = data.Substring(data.LastIndexOf("-") + 1).Trim();
                        value = value.Substring(0, value.LastIndexOf("-"));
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


                    // Prüfung auf > Zeichen im Suchbegrif, führt zu Fehler auf dem Server
                    if (value2.Contains('»'))
                        value2 = value2.Replace('»', 'Ü');

                    // The lower-bound placeholder comes before the upper one, the same order in
                    // which SetCommandParametersBedinung adds bedkey and bedkey2.
                    if (column.ToLower() == "locksqlkey")
                    {
                        bkey = true;
                        bedkey = value;
                        sbBedingung.Append(joinString + " locksqlkey " + op1 + " ? ");

                        if (!string.IsNullOrEmpty(value2))
                        {
                            bedkey2 = value2;
                            sbBedingung.Append("AND locksqlkey " + op2 + " ? ");
                            bkey2 = true;
                        }
                        // Any later locksqlkey term is joined with AND, and bedkey and bedkey2
                        // then hold that latest term's values.
                        joinString = "AND ";
                        continue;
                    }
                }
            }
            catch (System.Exception exc)
            {
                MessageBox.Show("SplittBedingung: " + exc.Message);
            }
            finally
            {
                // The clause is stored even after an exception, holding whatever had been built by
                // then.
                _wherebedingung = sbBedingung.ToString();
            }
        }
        /// <summary>
        /// Formats the current reader row into the same pipe layout as the other overloads. Columns
        /// are read by ordinal in table order (ke 20, tinrka 21, konto 22), but konto is emitted
        /// before ke and tinrka.
        /// </summary>
        private string SetRetvalDatensatzFromDataReader(PsqlDataReader r)
        {
            StringBuilder sbKontakt = new StringBuilder();
            try
            {
                string sep = "|";
                /*"gasqlkurz,".                      0     
"gasqlanrede,".                     1 
"gasqltitel,".  		                2 
"gasqlnachname,".	                3 
"gasqlvorname,".	                4 
"gasqlname2,".	                    5 
"gasqlname3,".		                6 
"gasqlstr,".		                7 
"gasqlstr2,".		                8 
"gasqlpostfach,".	                9 
"gasqlstaat,".	                    10 
"gasqlplz,".  		                11 	
"gasqlort,".  		                12 
"gasqltel,".	                    13 
"gasqlfax,".	                    14 
"gasqlemail,".	                    15 
"gasqlkundennr,".	                16 
"gasqluid,".  		                17 
"gasqlbem,".  		                18 
"gasqlbem2,".	                    19 
"gasqlke,".	     	                20 
"gasqltinrka,".                     21 
"gasqlkonto,".	                    22 
"gasqlverrechnet,".	                23 
"gasqlkartennr,".	                24
"gasqlkarteauf, ".                  25 
"gasqlkarteab,  ".                  26 
"gasqlpreisebene,". 	            27 
"gasqlmwebene,". 		            28 
"gasqlrabbetr,".  		            29 
"gasqlrabstandard,".	            30 
"gasqlstammga,".		            31 
"gasqlgesperrt,". 		            32 
"gasqlakonto,". 		            33 
"gasqlrahmen,".  		            34 
"gasqlliform,".  		            35 */
                sbKontakt.Append(r.GetString(0) + sep);
                sbKontakt.Append(r.GetString(1) + sep);
                sbKontakt.Append(r.GetString(2) + sep);
                sbKontakt.Append(r.GetString(3) + sep);
                sbKontakt.Append(r.GetString(4) + sep);
                sbKontakt.Append(r.GetString(5) + sep);
                sbKontakt.Append(r.GetString(6) + sep);
                sbKontakt.Append(r.GetString(7) + sep);
                sbKontakt.Append(r.GetString(8) + sep);
                sbKontakt.Append(r.GetString(9) + sep);
                sbKontakt.Append(r.GetString(10) + sep);
                sbKontakt.Append(r.GetString(11) + sep);
                sbKontakt.Append(r.GetString(12) + sep);
                sbKontakt.Append(r.GetString(13) + sep);
                sbKontakt.Append(r.GetString(14) + sep);
                sbKontakt.Append(r.GetString(15) + sep);
                sbKontakt.Append(r.GetString(16) + sep);
                sbKontakt.Append(r.GetString(17) + sep);
                sbKontakt.Append(r.GetString(18) + sep);
                sbKontakt.Append(r.GetString(19) + sep);
                // Column 22 (konto) goes out at position 20, zero-padded to 8 digits: 42 becomes
                // 00000042.
                sbKontakt.Append(string.Format("{0:D8}", r.GetInt32(22)) + sep);
                sbKontakt.Append(r.GetString(20) + sep);
                sbKontakt.Append(string.Format("{0:D16}", r.GetInt64(21)) + sep);
                // Each amount becomes whole hundredths without a sign: -12.5 gives -1250, then
                // 1250, padded to 000001250 and preceded by a separate '-' field. Math.Round
                // rounds midpoints to even, so 0.125 gives 12.
                long dAmount = (int)Math.Abs(Math.Round(r.GetDouble(23) * 100));
                if (r.GetDouble(23) < 0)
                    sbKontakt.Append("-" + sep);
                else
                    sbKontakt.Append("+" + sep);
                sbKontakt.Append(string.Format("{0:D9}", dAmount) + sep);

                sbKontakt.Append(r.GetString(24) + sep);
                dAmount = (long)Math.Abs(Math.Round(r.GetDouble(25) * 100));
                if (r.GetDouble(25) < 0)
                    sbKontakt.Append("-" + sep);
                else
                    sbKontakt.Append("+" + sep);
                sbKontakt.Append(string.Format("{0:D9}", dAmount) + sep);

                dAmount = (long)Math.Abs(Math.Round(r.GetDouble(26) * 100));
                if (r.GetDouble(26) < 0)
                    sbKontakt.Append("-" + sep);
                else
                    sbKontakt.Append("+" + sep);
                sbKontakt.Append(string.Format("{0:D9}", dAmount) + sep);

                sbKontakt.Append(string.Format("{0:D2}", r.GetInt32(27)) + sep);
                sbKontakt.Append(string.Format("{0:D1}", r.GetInt32(28)) + sep);

                // The discount amount, akonto and rahmen have no sign field; only their absolute
                // hundredths are emitted, in 7, 6 and 6 digits.
                dAmount = (long)Math.Abs(Math.Round(r.GetDouble(29) * 100));
                sbKontakt.Append(string.Format("{0:D7}", dAmount) + sep);

                sbKontakt.Append(string.Format("{0:D5}", r.GetInt32(30)) + sep);
                sbKontakt.Append(string.Format("{0:D1}", r.GetInt32(31)) + sep);
                sbKontakt.Append(string.Format("{0:D1}", r.GetInt32(32)) + sep);

                dAmount = (long)Math.Abs(Math.Round(r.GetDouble(33) * 100));
                sbKontakt.Append(string.Format("{0:D6}", dAmount) + sep);
                dAmount = (long)Math.Abs(Math.Round(r.GetDouble(34) * 100));
                sbKontakt.Append(string.Format("{0:D6}", dAmount) + sep);

                sbKontakt.Append(string.Format("{0:D1}", r.GetInt32(35)) + sep);

                // Motive and rebate fields are appended from the Btrieve side tables by short key.
                // When a side record is absent its part is empty, so any later fields move forward
                // and the string is shorter.
                sbKontakt.Append(GetDatenFromMotive(r.GetString(0)));
                sbKontakt.Append(GetDatenFromRabatte(r.GetString(0)));

                clsWriteLog.WriteLogFile("Return-Datensatz Datareader" +sbKontakt.ToString());
                return sbKontakt.ToString();
            }
            catch (System.Exception exc)
            {
                // Any read or format error returns an empty string and leaves the error code
                // unchanged.
                MessageBox.Show("RetVal Datensatz " + exc.Message);
                return string.Empty;
            }
        }
        /// <summary>
        /// Formats the record held in a Btrieve buffer by column name, so column order does not
        /// matter; numbers are parsed back from the buffer's text form.
        /// </summary>
        private string SetRetvalDatensatz(BtLib.Record r)
        {
            StringBuilder sbKontakt = new StringBuilder();
            try
            {
                string sep = "|";
                /*"gasqlkurz,".                      0     
"gasqlanrede,".                     1 
"gasqltitel,".  		                2 
"gasqlnachname,".	                3 
"gasqlvorname,".	                4 
"gasqlname2,".	                    5 
"gasqlname3,".		                6 
"gasqlstr,".		                7 
"gasqlstr2,".		                8 
"gasqlpostfach,".	                9 
"gasqlstaat,".	                    10 
"gasqlplz,".  		                11 	
"gasqlort,".  		                12 
"gasqltel,".	                    13 
"gasqlfax,".	                    14 
"gasqlemail,".	                    15 
"gasqlkundennr,".	                16 
"gasqluid,".  		                17 
"gasqlbem,".  		                18 
"gasqlbem2,".	                    19 
"gasqlke,".	     	                20 
"gasqltinrka,".                     21 
"gasqlkonto,".	                    22 
"gasqlverrechnet,".	                23 
"gasqlkartennr,".	                24
"gasqlkarteauf, ".                  25 
"gasqlkarteab,  ".                  26 
"gasqlpreisebene,". 	            27 
"gasqlmwebene,". 		            28 
"gasqlrabbetr,".  		            29 
"gasqlrabstandard,".	            30 
"gasqlstammga,".		            31 
"gasqlgesperrt,". 		            32 
"gasqlakonto,". 		            33 
"gasqlrahmen,".  		            34 
"gasqlliform,".  		            35 */
                sbKontakt.Append(r["gasqlkurz"].ToString() + sep);
                sbKontakt.Append(r["gasqlanrede"].ToString() + sep);
                sbKontakt.Append(r["gasqltitel"].ToString() + sep);
                sbKontakt.Append(r["gasqlnachname"].ToString() + sep);
                sbKontakt.Append(r["gasqlvorname"].ToString() + sep);
                sbKontakt.Append(r["gasqlname2"].ToString() + sep);
                sbKontakt.Append(r["gasqlname3"].ToString() + sep);
                sbKontakt.Append(r["gasqlstr"].ToString() + sep);
                sbKontakt.Append(r["gasqlstr2"].ToString() + sep);
                sbKontakt.Append(r["gasqlpostfach"].ToString() + sep);
                sbKontakt.Append(r["gasqlstaat"].ToString() + sep);
                sbKontakt.Append(r["gasqlplz"].ToString() + sep);
                sbKontakt.Append(r["gasqlort"].ToString() + sep);
                sbKontakt.Append(r["gasqltel"].ToString() + sep);
                sbKontakt.Append(r["gasqlfax"].ToString() + sep);
                sbKontakt.Append(r["gasqlemail"].ToString() + sep);
                sbKontakt.Append(r["gasqlkundennr"].ToString() + sep);
                sbKontakt.Append(r["gasqluid"].ToString() + sep);
                sbKontakt.Append(r["gasqlbem"].ToString() + sep);
                sbKontakt.Append(r["gasqlbem2"].ToString() + sep);

                // int.Parse works on the buffer text, so a non-numeric value throws into the
                // catch.
                sbKontakt.Append(string.Format("{0:D8}", int.Parse(r["gasqlkonto"].ToString())) + sep);

                sbKontakt.Append(r["gasqlke"].ToString() + sep);

                sbKontakt.Append(string.Format("{0:D16}", long.Parse(r["gasqltinrka"].ToString())) + sep);

                // The point in the stored text is swapped for a comma before double.Parse, which
                // uses the current culture. This matches a culture with comma decimals, the same
                // convention InsertDaten writes against.
                double d = double.Parse(r["gasqlverrechnet"].ToString().Replace('.', ','));
                long dAmount;
                if (d < 0)
                    sbKontakt.Append("-" + sep);
                else
                    sbKontakt.Append("+" + sep);
                // The sign comes first, then the magnitude: 12.34 gives '+' and then 000001234.
                dAmount = (int)Math.Abs(Math.Round(d * 100));
                sbKontakt.Append(string.Format("{0:D9}", dAmount) + sep);

                sbKontakt.Append(r["gasqlkartennr"].ToString() + sep);
                d = double.Parse(r["gasqlkarteauf"].ToString().Replace('.', ','));
                if (d < 0)
                    sbKontakt.Append("-" + sep);
                else
                    sbKontakt.Append("+" + sep);
                dAmount = (long)Math.Abs(Math.Round(d * 100));
                sbKontakt.Append(string.Format("{0:D9}", dAmount) + sep);

                d = double.Parse(r["gasqlkarteab"].ToString().Replace('.', ','));
                if (d < 0)
                    sbKontakt.Append("-" + sep);
                else
                    sbKontakt.Append("+" + sep);
                dAmount = (long)Math.Abs(Math.Round(d * 100));
                sbKontakt.Append(string.Format("{0:D9}", dAmount) + sep);

                sbKontakt.Append(string.Format("{0:D2}", int.Parse(r["gasqlpreisebene"].ToString())) + sep);
                sbKontakt.Append(string.Format("{0:D1}", int.Parse(r["gasqlmwebene"].ToString())) + sep);

                d = double.Parse(r["gasqlrabbetr"].ToString().Replace('.', ','));
                dAmount = (long)Math.Abs(Math.Round(d * 100));
                sbKontakt.Append(string.Format("{0:D7}", dAmount) + sep);

                sbKontakt.Append(string.Format("{0:D5}", int.Parse(r["gasqlrabstandard"].ToString())) + sep);
                sbKontakt.Append(string.Format("{0:D1}", int.Parse(r["gasqlstammga"].ToString())) + sep);
                sbKontakt.Append(string.Format("{0:D1}", int.Parse(r["gasqlgesperrt"].ToString())) + sep);

                d = double.Parse(r["gasqlakonto"].ToString().Replace('.', ','));
                dAmount = (long)Math.Abs(Math.Round(d * 100));
                sbKontakt.Append(string.Format("{0:D6}", dAmount) + sep);

                d = double.Parse(r["gasqlrahmen"].ToString().Replace('.', ','));
                dAmount = (long)Math.Abs(Math.Round(d * 100));
                sbKontakt.Append(string.Format("{0:D6}", dAmount) + sep);

                sbKontakt.Append(string.Format("{0:D1}", int.Parse(r["gasqlliform"].ToString())) + sep);

                // Both side lookups move only the side-table buffers, not m_kagasql, so the main
                // record stays current in its buffer.
                sbKontakt.Append(GetDatenFromMotive(r["gasqlkurz"].ToString()));
                sbKontakt.Append(GetDatenFromRabatte(r["gasqlkurz"].ToString()));

                return sbKontakt.ToString();
            }
            catch (System.Exception exc)
            {
                // On error the result is an empty string, while the error code stays 0 as GetGl
                // set it from the successful read.
                MessageBox.Show("RetVal Datensatz Btrieve" + exc.Message +  " " + exc.Source.ToString());
                return string.Empty;
            }
        }
        /// <summary>
        /// Formats a cached range-query row for GetGrGl, GetNext and GetPrev. It relies on the
        /// SELECT * column order, in which ke, tinrka and konto sit at 20, 21 and 22.
        /// </summary>
        private string SetRetvalDatensatz(DataRow r)
        {
            StringBuilder sbKontakt = new StringBuilder();
            try
            {

                /*"gasqlkurz,".                      0     
"gasqlanrede,".                     1 
"gasqltitel,".  		                2 
"gasqlnachname,".	                3 
"gasqlvorname,".	                4 
"gasqlname2,".	                    5 
"gasqlname3,".		                6 
"gasqlstr,".		                7 
"gasqlstr2,".		                8 
"gasqlpostfach,".	                9 
"gasqlstaat,".	                    10 
"gasqlplz,".  		                11 	
"gasqlort,".  		                12 
"gasqltel,".	                    13 
"gasqlfax,".	                    14 
"gasqlemail,".	                    15 
"gasqlkundennr,".	                16 
"gasqluid,".  		                17 
"gasqlbem,".  		                18 
"gasqlbem2,".	                    19 
"gasqlke,".	     	                20 //verschoben
"gasqltinrka,".                     21 //verschoben
"gasqlkonto,".	                    22 //verschoben
"gasqlverrechnet,".	                23 
"gasqlkartennr,".	                24
"gasqlkarteauf, ".                  25 
"gasqlkarteab,  ".                  26 
"gasqlpreisebene,". 	            27 
"gasqlmwebene,". 		            28 
"gasqlrabbetr,".  		            29 
"gasqlrabstandard,".	            30 
"gasqlstammga,".		            31 
"gasqlgesperrt,". 		            32 
"gasqlakonto,". 		            33 
"gasqlrahmen,".  		            34 
"gasqlliform,".  		            35 */
                string sep = "|";

                sbKontakt.Append(r[0].ToString() + sep);
                sbKontakt.Append(r[1].ToString() + sep);
                sbKontakt.Append(r[2].ToString() + sep);
                sbKontakt.Append(r[3].ToString() + sep);
                sbKontakt.Append(r[4].ToString() + sep);
                sbKontakt.Append(r[5].ToString() + sep);
                sbKontakt.Append(r[6].ToString() + sep);
                sbKontakt.Append(r[7].ToString() + sep);
                sbKontakt.Append(r[8].ToString() + sep);
                sbKontakt.Append(r[9].ToString() + sep);
                sbKontakt.Append(r[10].ToString() + sep);
                sbKontakt.Append(r[11].ToString() + sep);
                sbKontakt.Append(r[12].ToString() + sep);
                sbKontakt.Append(r[13].ToString() + sep);
                sbKontakt.Append(r[14].ToString() + sep);
                sbKontakt.Append(r[15].ToString() + sep);
                sbKontakt.Append(r[16].ToString() + sep);
                sbKontakt.Append(r[17].ToString() + sep);
                sbKontakt.Append(r[18].ToString() + sep);
                sbKontakt.Append(r[19].ToString() + sep);
                // A null cell turns into empty text, and long.Parse then throws into the catch.
                sbKontakt.Append(string.Format("{0:D8}", long.Parse(r[22].ToString())) + sep);
                sbKontakt.Append(r[20].ToString() + sep);
                sbKontakt.Append(string.Format("{0:D16}", long.Parse(r[21].ToString())) + sep);

                // Cell values go through ToString and double.Parse in the same current culture, so
                // the decimal separator survives the round trip: 12.5 yields 1250.
                long dAmount = (long)Math.Abs(Math.Round(double.Parse(r[23].ToString()) * 100));
                if (double.Parse(r[23].ToString()) < 0)
                    sbKontakt.Append("-" + sep);
                else
                    sbKontakt.Append("+" + sep);
                sbKontakt.Append(string.Format("{0:D9}", dAmount) + sep);

                sbKontakt.Append(r[24].ToString() + sep);

                dAmount = (long)Math.Abs(Math.Round(double.Parse(r[25].ToString()) * 100));
                if (double.Parse(r[25].ToString()) < 0)
                    sbKontakt.Append("-" + sep);
                else
                    sbKontakt.Append("+" + sep);
                sbKontakt.Append(string.Format("{0:D9}", dAmount) + sep);

                dAmount = (long)Math.Abs(Math.Round(double.Parse(r[26].ToString()) * 100));
                if (double.Parse(r[26].ToString()) < 0)
                    sbKontakt.Append("-" + sep);
                else
                    sbKontakt.Append("+" + sep);
                sbKontakt.Append(string.Format("{0:D9}", dAmount) + sep);

                // Padding never cuts digits: 123 formatted with D2 stays 123, so wider values
                // lengthen the field.
                sbKontakt.Append(string.Format("{0:D2}", long.Parse(r[27].ToString())) + sep);
                sbKontakt.Append(string.Format("{0:D1}", long.Parse(r[28].ToString())) + sep);

                dAmount = (long)Math.Abs(Math.Round(double.Parse(r[29].ToString()) * 100));
                sbKontakt.Append(string.Format("{0:D7}", dAmount) + sep);

                sbKontakt.Append(string.Format("{0:D5}", int.Parse(r[30].ToString())) + sep);
                sbKontakt.Append(string.Format("{0:D1}", int.Parse(r[31].ToString())) + sep);
                sbKontakt.Append(string.Format("{0:D1}", int.Parse(r[32].ToString())) + sep);

                dAmount = (long)Math.Abs(Math.Round(double.Parse(r[33].ToString()) * 100));
                sbKontakt.Append(string.Format("{0:D6}", dAmount) + sep);
                dAmount = (long)Math.Abs(Math.Round(double.Parse(r[34].ToString()) * 100));
                sbKontakt.Append(string.Format("{0:D6}", dAmount) + sep);

                sbKontakt.Append(string.Format("{0:D1}", long.Parse(r[35].ToString())) + sep);

                sbKontakt.Append(GetDatenFromMotive(r[0].ToString()));
                sbKontakt.Append(GetDatenFromRabatte(r[0].ToString()));

                clsWriteLog.WriteLogFile("Return-Datensatz DataRow (GetGrGl, GetNext, GetPrev)" + sbKontakt.ToString());
                return sbKontakt.ToString();
            }
            catch (System.Exception exc)
            {
                // An error yields an empty string, while GetGrGl, GetNext and GetPrev have already
                // set code 0, so callers see success with no data.
                MessageBox.Show("RetVal Datensatz " + exc.Message);
                return string.Empty;
            }
        }
        /// <summary>
        /// Binds the values in placeholder order: the locksqlkey lower and upper bounds first, then
        /// the values collected in bedwerte.
        /// </summary>
        private void SetCommandParametersBedinung(PsqlCommand cmd)
        {
            if (bkey)
                cmd.Parameters.Add(":locksqlkey", PsqlDbType.Char, 20).Value = bedkey;
            if (bkey2)
                cmd.Parameters.Add(":locksqlkey", PsqlDbType.Char, 20).Value = bedkey2;
            clsHelpFunctions.AddSqlWhereParameters(cmd, bedwerte);
        }
        /// <summary>
        /// Opens the dictionary in the data directory and the three tables on their primary index.
        /// If the directory exists but has no variant.ddf, nothing is opened; if the directory is
        /// absent, only the main table is opened from a fixed fallback path.
        /// </summary>
        private void OpenBtrieveDatabase()
        {
            try
            {
                string dt;
                if (string.IsNullOrEmpty(m_Datapath))
                {
                    // Pfad von der Aufrufenden Anwendung
                    dt = System.Environment.CurrentDirectory + @"\psql";
                }
                else
                    dt = m_Datapath;

                string sqltabelle = "kagasql";
                string motivetabelle = "kagasqlmotivegast";
                string rabatttabelle = "kagasqlrabatte";

                if (System.IO.Directory.Exists(dt))
                {
                    string dd = dt + @"\variant.ddf";
                    if (System.IO.File.Exists(dd))
                    {
                        // All three records share this dictionary and are set to index 0,
                        // PK_gasqlkurz, which the lookup methods also set again before each read.
                        m_BtrvDatenbank = new Ddf(dt);
                        m_kagasql = m_BtrvDatenbank.GetRecord(sqltabelle);
                        Int16 kagasqlstat = m_kagasql.Open();
                        m_kagasql.Index = "PK_gasqlkurz";
                        m_kagasql.IndexNumber = 0;

                        m_kagasqlmotive = m_BtrvDatenbank.GetRecord(motivetabelle);
                        Int16 m_kagasqlmotivestat = m_kagasqlmotive.Open();
                        m_kagasqlmotive.Index = "PK_gasqlkurz";
                        m_kagasqlmotive.IndexNumber = 0;

                        m_kagasqlrabatte = m_BtrvDatenbank.GetRecord(rabatttabelle);
                        Int16 m_kagasqlraabatte = m_kagasqlrabatte.Open();
                        m_kagasqlrabatte.Index = "PK_gasqlkurz";
                        m_kagasqlrabatte.IndexNumber = 0;
                    }
                }
                else
                {
                    // In this fallback the side-table records stay null, so motive and rebate
                    // lookups return empty strings.
                    m_BtrvDatenbank = new Ddf(@"k:\demokasse\psql");
                    m_kagasql = m_BtrvDatenbank.GetRecord(sqltabelle);
                    Int16 kagasqlstat = m_kagasql.Open();
                    m_kagasql.Index = "PK_gasqlkurz";
                    m_kagasql.IndexNumber = 0;
                }
            }
            catch (BtLib.Exception Exc)
            {
                // Only BtLib exceptions are caught here; any other exception leaves the
                // constructor.
                _errorCode = -1;
                _errorStatusMeldung = "Open Btrieve kalocksql Datenbank " + Exc.Message + " " + Exc.BtrieveStatus.ToString();

            }
        }
        /// <summary>
        /// Closes all three tables and drops the dictionary. Call it last, and only after all three
        /// records were opened.
        /// </summary>
        public void CloseBtrieveDatabase()
        {
            m_kagasql.Close();
            m_kagasqlmotive.Close();
            m_kagasqlrabatte.Close();
            m_BtrvDatenbank = null;
        }
        /// <summary>
        /// Inserts the parsed fields as a new main record, then a rebate record and a motive record
        /// under the same short key. It stops at the first nonzero Btrieve status, and earlier
        /// inserts stay in place, so a failed rebate insert leaves a main record without side rows.
        /// </summary>
        private void InsertDaten(PsqlConnection con)
        {
            int ergebnis = 0;
            int ergebnis2 = 0;
            int ergebnis3 = 0;
            _errorCode = 0;
            _isBtrieve = true;

            try
            {
                if (_isBtrieve)
                {
                    m_kagasql[@"gasqlkurz"] = gasqlkurz;
                    m_kagasql[@"gasqlanrede"] = gasqlanrede;
                    m_kagasql[@"gasqltitel"] = gasqltitel;
                    m_kagasql[@"gasqlnachname"] = gasqlnachname;
                    m_kagasql[@"gasqlvorname"] = gasqlvorname;
                    m_kagasql[@"gasqlname2"] = gasqlname2;
                    m_kagasql[@"gasqlname3"] = gasqlname3;
                    m_kagasql[@"gasqlstr"] = gasqlstr;
                    m_kagasql[@"gasqlstr2"] = gasqlstr2;
                    m_kagasql[@"gasqlpostfach"] = gasqlpostfach;
                    m_kagasql[@"gasqlstaat"] = gasqlstaat;
                    m_kagasql[@"gasqlplz"] = gasqlplz;
                    m_kagasql[@"gasqlort"] = gasqlort;
                    m_kagasql[@"gasqltel"] = gasqltel;
                    m_kagasql[@"gasqlfax"] = gasqlfax;
                    m_kagasql[@"gasqlemail"] = gasqlemail;
                    m_kagasql[@"gasqlkundennr"] = gasqlkundennr;
                    m_kagasql[@"gasqluid"] = gasqluid;
                    m_kagasql[@"gasqlbem"] = gasqlbem;
                    m_kagasql[@"gasqlbem2"] = gasqlbem2;
                    m_kagasql[@"gasqlkonto"] = gasqlkonto;


                    m_kagasql["gasqlke"] = gasqlke;
                    m_kagasql["gasqltinrka"] = gasqltinrka;

                    // Decimals are stored as text with two decimals and a point: 12.5 formats as
                    // 12,50 under a comma culture and is stored as 12.50.
                    string dValue = string.Format("{0:F}", gasqlverrechnet).Replace(',', '.');
                    m_kagasql[@"gasqlverrechnet"] = dValue;
                    m_kagasql[@"gasqlkartennr"] = gasqlkartennr;
                    dValue = string.Format("{0:F}", gasqlkarteauf).Replace(',', '.');
                    m_kagasql[@"gasqlkarteauf"] = dValue;
                    dValue = string.Format("{0:F}", gasqlkarteab).Replace(',', '.');
                    m_kagasql[@"gasqlkarteab"] = dValue;

                    m_kagasql[@"gasqlpreisebene"] = gasqlpreisebene;
                    m_kagasql[@"gasqlmwebene"] = gasqlmwebene;
                    dValue = string.Format("{0:F}", gasqlrabbetr).Replace(',', '.');
                    m_kagasql[@"gasqlrabbetr"] = dValue;

                    m_kagasql[@"gasqlrabstandard"] = gasqlrabstandard;
                    m_kagasql[@"gasqlstammga"] = gasqlstammga;
                    m_kagasql[@"gasqlgesperrt"] = gasqlgesperrt;
                    dValue = string.Format("{0:F}", gasqlakonto).Replace(',', '.');
                    m_kagasql[@"gasqlakonto"] = dValue;
                    dValue = string.Format("{0:F}", gasqlrahmen).Replace(',', '.');
                    m_kagasql[@"gasqlrahmen"] = dValue;
                    m_kagasql[@"gasqlliform"] = gasqlliform;

                    // The returned status becomes the error code, and any nonzero status ends the
                    // insert here.
                    ergebnis = m_kagasql.Write(Operation.Insert);
                    m_kagasql.ClearData();
                    if (ergebnis == 5)
                        _errorCode = ergebnis;

                    _errorCode = ergebnis;
                    if (_errorCode != 0)
                        return;

                    // Haben wir Rabatte?
                    m_kagasqlrabatte[@"gasqlkurz"] = gasqlkurz;
                    // The rebate row uses the same short key as the main record, so the lookups by
                    // PK_gasqlkurz find them together.
                    m_kagasqlrabatte[@"gasqlrabwg1"] = gasqlrabwg1;
                    m_kagasqlrabatte[@"gasqlrab1"] = gasqlrab1;
                    m_kagasqlrabatte[@"gasqlrabwg2"] = gasqlrabwg2;
                    m_kagasqlrabatte[@"gasqlrab2"] = gasqlrab2;
                    m_kagasqlrabatte[@"gasqlrabwg3"] = gasqlrabwg3;
                    m_kagasqlrabatte[@"gasqlrab3"] = gasqlrab3;
                    m_kagasqlrabatte[@"gasqlrabwg4"] = gasqlrabwg4;
                    m_kagasqlrabatte[@"gasqlrab4"] = gasqlrab4;
                    m_kagasqlrabatte[@"gasqlrabwg5"] = gasqlrabwg5;
                    m_kagasqlrabatte[@"gasqlrab5"] = gasqlrab5;

                    // A nonzero rebate status ends the insert before the motive row is written.
                    ergebnis2 = m_kagasqlrabatte.Write(Operation.Insert);
                    m_kagasqlrabatte.ClearData();
                    if (ergebnis2 == 5)
                        _errorCode = ergebnis2;

                    _errorCode = ergebnis2;
                    if (_errorCode != 0)
                        return;

                    // Haben wir Motive?
                    m_kagasqlmotive[@"gasqlkurz"] = gasqlkurz;
                    m_kagasqlmotive[@"m1"] = gasqlm1;
                    m_kagasqlmotive[@"m2"] = gasqlm2;
                    m_kagasqlmotive[@"m3"] = gasqlm3;
                    m_kagasqlmotive[@"m4"] = gasqlm4;
                    m_kagasqlmotive[@"m5"] = gasqlm5;
                    m_kagasqlmotive[@"m6"] = gasqlm6;
                    m_kagasqlmotive[@"m7"] = gasqlm7;
                    m_kagasqlmotive[@"m8"] = gasqlm8;
                    m_kagasqlmotive[@"m9"] = gasqlm9;
                    m_kagasqlmotive[@"m10"] = gasqlm10;

                    // The status of the motive insert is the final result of the whole operation.
                    ergebnis3 = m_kagasqlmotive.Write(Operation.Insert);
                    m_kagasqlmotive.ClearData();
                    if (ergebnis3 == 5)
                        _errorCode = ergebnis3;

                    _errorCode = ergebnis3;
                    return;
                    
                }
            }
            catch (BtLib.Exception exc)
            {
                // BtLib, Psql and other exceptions all end as code -1, with a message naming the
                // kind of failure.
                _errorStatusMeldung = "Btrieve INSERT Opernad Fehler " + exc.Message + 
                    " BtrieveStatus: " + exc.BtrieveStatus.ToString() +
                    " ErrorCode: " + exc.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (PsqlException exc)
            {
                _errorStatusMeldung = "PSql Insert Opernad Fehler "
                    + exc.Message + " ErrorCode: " + exc.ErrorCode +
                    " ErrorNumber" + exc.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (System.Exception exc)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Insert Opernad Fehler " + exc.Message + " Quelle: " + exc.Source;
                _errorCode = -1;
            }
        }
        /// <summary>
        /// Deletes the main-table rows matched by the clause SplittBedingungNeu has just built.
        /// Without a WHERE nothing is deleted and the code stays 0, so an empty condition never
        /// reaches the DELETE. Side-table rows are not touched.
        /// </summary>
        private void DeleteDaten(PsqlConnection con)
        {
            int rowcount = 0;
            _errorCode = 0;

            if (!_wherebedingung.Contains("WHERE"))
            {
                return;
            }

            try
            {
                // The connection is opened only when needed and is left open for later calls.
                if (con.State == ConnectionState.Closed)
                {
                    con.Open();
                }

                PsqlCommand cmd = new PsqlCommand();
                // The clause begins with a space, so the result reads "DELETE kagasql WHERE ...".
                string sql_insert = "DELETE kagasql" + _wherebedingung;
                SetCommandParametersBedinung(cmd);

                cmd.CommandText = sql_insert;
                cmd.CommandType = CommandType.Text;
                cmd.Connection = con;

                rowcount = cmd.ExecuteNonQuery();
                // The affected row count does not change the result; deleting zero rows also
                // reports 0.
                if (rowcount == 0)
                    _errorCode = 0;
                else
                    _errorCode = 0;
            }
            catch (PsqlException exc)
            {
                _errorStatusMeldung = "PSql Delete Operand Fehler "
                    + exc.Message + " ErrorCode: " + exc.ErrorCode +
                    " ErrorNumber" + exc.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (System.Exception exc)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Delete Operand Fehler " + exc.Message + " Quelle: " + exc.Source;
                _errorCode = -1;
            }
        }
        /// <summary>
        /// Updates the main, rebate and motive records for the parsed short key. Each one is first
        /// read with ReadEqual and then overwritten with Update. A nonzero read or write status
        /// returns at once, so tables handled earlier stay updated; an absent side record leaves
        /// the main record changed and returns the read status.
        /// </summary>
        private void UpdateDaten(PsqlConnection con)
        {
            _errorCode = 0;
            _isBtrieve = true;

            try
            {
                if (_isBtrieve)
                {
                    // ReadEqual positions the buffer on the stored record, and the Update write
                    // needs that position; the index and key must be set before the read.
                    m_kagasql.Index = "PK_gasqlkurz";
                    m_kagasql.IndexNumber = 0;
                    m_kagasql[@"gasqlkurz"] = gasqlkurz;

                    _errorCode = m_kagasql.Read(Operation.ReadEqual);
                    // Any positive status, such as a key that is not found, is returned unchanged
                    // as the error code.
                    if (_errorCode > 0)
                        return;

                    m_kagasql[@"gasqlanrede"] = gasqlanrede;
                    m_kagasql[@"gasqltitel"] = gasqltitel;
                    m_kagasql[@"gasqlnachname"] = gasqlnachname;
                    m_kagasql[@"gasqlvorname"] = gasqlvorname;
                    m_kagasql[@"gasqlname2"] = gasqlname2;
                    m_kagasql[@"gasqlname3"] = gasqlname3;

                    m_kagasql[@"gasqlstr"] = gasqlstr;
                    m_kagasql[@"gasqlstr2"] = gasqlstr2;
                    m_kagasql[@"gasqlpostfach"] = gasqlpostfach;
                    m_kagasql[@"gasqlstaat"] = gasqlstaat;
                    m_kagasql[@"gasqlplz"] = gasqlplz;
                    m_kagasql[@"gasqlort"] = gasqlort;
                    m_kagasql[@"gasqltel"] = gasqltel;
                    m_kagasql[@"gasqlfax"] = gasqlfax;
                    m_kagasql[@"gasqlemail"] = gasqlemail;
                    m_kagasql[@"gasqlkundennr"] = gasqlkundennr;
                    m_kagasql[@"gasqluid"] = gasqluid;
                    m_kagasql[@"gasqlbem"] = gasqlbem;
                    m_kagasql[@"gasqlbem2"] = gasqlbem2;
                    m_kagasql[@"gasqlkonto"] = gasqlkonto;

                    m_kagasql[@"gasqlke"] = gasqlke;
                    m_kagasql[@"gasqltinrka"] = gasqltinrka;

                    // The same text format as in the insert: two decimals with a point.
                    string dValue = string.Format("{0:F}",gasqlverrechnet).Replace(',', '.');
                    m_kagasql[@"gasqlverrechnet"] = dValue;

                    m_kagasql[@"gasqlkartennr"] = gasqlkartennr;
                    dValue = string.Format("{0:F}", gasqlkarteauf).Replace(',', '.');
                    m_kagasql[@"gasqlkarteauf"] = dValue;
                    dValue = string.Format("{0:F}", gasqlkarteab).Replace(',', '.');
                    m_kagasql[@"gasqlkarteab"] = dValue;

                    m_kagasql[@"gasqlpreisebene"] = gasqlpreisebene;
                    m_kagasql[@"gasqlmwebene"] = gasqlmwebene;
                    dValue = string.Format("{0:F}", gasqlrabbetr).Replace(',', '.');
                    m_kagasql[@"gasqlrabbetr"] = dValue;

                    m_kagasql[@"gasqlrabstandard"] = gasqlrabstandard;
                    m_kagasql[@"gasqlstammga"] = gasqlstammga;
                    m_kagasql[@"gasqlgesperrt"] = gasqlgesperrt;
                    dValue = string.Format("{0:F}", gasqlakonto).Replace(',', '.');
                    m_kagasql[@"gasqlakonto"] = dValue;
                    dValue = string.Format("{0:F}", gasqlrahmen).Replace(',', '.');
                    m_kagasql[@"gasqlrahmen"] = dValue;
                    m_kagasql[@"gasqlliform"] = gasqlliform;
                    _errorCode = m_kagasql.Write(Operation.Update);
                    if (_errorCode == 5)
                        _errorCode = 5;
                    if (_errorCode != 0)
                        return;

                    // Haben wir Rabatte?
                    m_kagasqlrabatte.Index = "PK_gasqlkurz";
                    // The rebate table is read by the same short key on its own primary index
                    // before its update.
                    m_kagasqlrabatte.IndexNumber = 0;
                    m_kagasqlrabatte[@"gasqlkurz"] = gasqlkurz;
                    // A positive status here ends the update after the main record has already
                    // been written.
                    _errorCode = m_kagasqlrabatte.Read(Operation.ReadEqual);
                    if (_errorCode > 0)
                        return;
                    m_kagasqlrabatte[@"gasqlrabwg1"] = gasqlrabwg1;
                    m_kagasqlrabatte[@"gasqlrab1"] = gasqlrab1;
                    m_kagasqlrabatte[@"gasqlrabwg2"] = gasqlrabwg2;
                    m_kagasqlrabatte[@"gasqlrab2"] = gasqlrab2;
                    m_kagasqlrabatte[@"gasqlrabwg3"] = gasqlrabwg3;
                    m_kagasqlrabatte[@"gasqlrab3"] = gasqlrab3;
                    m_kagasqlrabatte[@"gasqlrabwg4"] = gasqlrabwg4;
                    m_kagasqlrabatte[@"gasqlrab4"] = gasqlrab4;
                    m_kagasqlrabatte[@"gasqlrabwg5"] = gasqlrabwg5;
                    m_kagasqlrabatte[@"gasqlrab5"] = gasqlrab5;
                    _errorCode = m_kagasqlrabatte.Write(Operation.Update);
                    if (_errorCode == 5)
                        _errorCode = 5;
                    if (_errorCode != 0)
                        return;

                    // Haben wir Motive?
                    m_kagasqlmotive.Index = "PK_gasqlkurz";
                    m_kagasqlmotive.IndexNumber = 0;
                    m_kagasqlmotive[@"gasqlkurz"] = gasqlkurz;
                    // A missing motive record ends the update with the main and rebate records
                    // already written.
                    _errorCode = m_kagasqlmotive.Read(Operation.ReadEqual);
                    if (_errorCode > 0)
                        return;
                    m_kagasqlmotive[@"m1"] = gasqlm1;
                    m_kagasqlmotive[@"m2"] = gasqlm2;
                    m_kagasqlmotive[@"m3"] = gasqlm3;
                    m_kagasqlmotive[@"m4"] = gasqlm4;
                    m_kagasqlmotive[@"m5"] = gasqlm5;
                    m_kagasqlmotive[@"m6"] = gasqlm6;
                    m_kagasqlmotive[@"m7"] = gasqlm7;
                    m_kagasqlmotive[@"m8"] = gasqlm8;
                    m_kagasqlmotive[@"m9"] = gasqlm9;
                    m_kagasqlmotive[@"m10"] = gasqlm10;
                    _errorCode = m_kagasqlmotive.Write(Operation.Update);
                    if (_errorCode == 5)
                        _errorCode = 5;
                    return;
                }
            }
            catch (BtLib.Exception exc)
            {
                _errorStatusMeldung = "Btrieve Update Opernad Fehler " + exc.Message +
                    " BtrieveStatus: " + exc.BtrieveStatus.ToString() +
                    " ErrorCode: " + exc.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (PsqlException exc)
            {
                _errorStatusMeldung = "PSql Update Opernad Fehler "
                    + exc.Message + " ErrorCode: " + exc.ErrorCode +
                    " ErrorNumber" + exc.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (System.Exception exc)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Update Opernad Fehler " + exc.Message + " Quelle: " + exc.Source;
                _errorCode = -1;
            }
        }
        /// <summary>
        /// Reads the rebate record for a short key and returns its five pairs: wg in 2 digits,
        /// value in 5, each followed by '|'. Wg 3 with value 250 gives "03|00250|". An absent
        /// record, a non-integer value or a table that is not open all yield an empty string.
        /// </summary>
        private string GetDatenFromRabatte(string gakey)
        {
            string sep = "|";
            StringBuilder sb = new StringBuilder();
            try
            {
                m_kagasqlrabatte.Index = "PK_gasqlkurz";
                m_kagasqlrabatte.IndexNumber = 0;
                m_kagasqlrabatte[@"gasqlkurz"] = gakey;

                int status = m_kagasqlrabatte.Read(Operation.ReadEqual);
                BtLib.Record record = m_kagasqlrabatte;
                if (status > 0)
                    return string.Empty;

                sb.Append(string.Format("{0:D2}", int.Parse(record["gasqlrabwg1"].ToString())) + sep);
                // If the text holds a point, the swap makes it "2,50", which int.Parse rejects, so
                // the whole rebate part becomes empty.
                int dg = int.Parse(record["gasqlrab1"].ToString().Replace('.', ','));
                int iAmount = dg;
                sb.Append(string.Format("{0:D5}", iAmount) + sep);

                sb.Append(string.Format("{0:D2}", int.Parse(record["gasqlrabwg2"].ToString())) + sep);
                dg = int.Parse(record["gasqlrab2"].ToString().Replace('.', ','));
                iAmount = dg;
                sb.Append(string.Format("{0:D5}", iAmount) + sep);

                sb.Append(string.Format("{0:D2}", int.Parse(record["gasqlrabwg3"].ToString())) + sep);
                dg = int.Parse(record["gasqlrab3"].ToString().Replace('.', ','));
                iAmount = dg;
                sb.Append(string.Format("{0:D5}", iAmount) + sep);

                sb.Append(string.Format("{0:D2}", int.Parse(record["gasqlrabwg4"].ToString())) + sep);
                dg = int.Parse(record["gasqlrab4"].ToString().Replace('.', ','));
                iAmount = dg;
                sb.Append(string.Format("{0:D5}", iAmount) + sep);

                sb.Append(string.Format("{0:D2}", int.Parse(record["gasqlrabwg5"].ToString())) + sep);
                dg = int.Parse(record["gasqlrab5"].ToString().Replace('.', ','));
                iAmount = dg;
                sb.Append(string.Format("{0:D5}", iAmount) + sep);

                return sb.ToString();
            }
            catch
            {
                return string.Empty;
            }



        }
        /// <summary>
        /// Returns m1 to m10 of the motive record for the short key as text, each followed by '|';
        /// the result is an empty string when no record exists or any error occurs.
        /// </summary>
        private string GetDatenFromMotive(string gakey)
        {
            string sep = "|";
            StringBuilder sb = new StringBuilder();
            try
            {
                m_kagasqlmotive.Index = "PK_gasqlkurz";
                m_kagasqlmotive.IndexNumber = 0;
                m_kagasqlmotive[@"gasqlkurz"] = gakey;

                int status = m_kagasqlmotive.Read(Operation.ReadEqual);
                if (status > 0)
                    return string.Empty;

                BtLib.Record record = m_kagasqlmotive;

                sb.Append(record["m1"].ToString() + sep);
                sb.Append(record["m2"].ToString() + sep);
                sb.Append(record["m3"].ToString() + sep);
                sb.Append(record["m4"].ToString() + sep);
                sb.Append(record["m5"].ToString() + sep);
                sb.Append(record["m6"].ToString() + sep);
                sb.Append(record["m7"].ToString() + sep);
                sb.Append(record["m8"].ToString() + sep);
                sb.Append(record["m9"].ToString() + sep);
                sb.Append(record["m10"].ToString() + sep);

                return sb.ToString();
            }
            catch
            {
                return string.Empty;
            }



        }
        /// <summary>
        /// Runs SELECT * on kagasql with the current clause and an ORDER BY chosen by the key
        /// number. It caches all rows in dtGa and returns the first row, formatted; GetNext and
        /// GetPrev then walk this cache without going back to the database.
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
                
                // isDesc records the direction for the cursor methods; after a DESC query, row 0
                // holds the largest key.
                if (ASCDESC.Trim() == "DESC")
                    isDesc = true;
                else
                    isDesc = false;

                PsqlCommand cmd = new PsqlCommand();

                string orderby = string.Empty;
                // Key numbers 0, 2, 3 and 4 choose the sort columns; any other key number gives no
                // ORDER BY, leaving row order to the server.
                if (keynumber == 0)
                {
                    orderby = @" ORDER BY gasqlkurz" + ASCDESC;
                }
                if (keynumber == 2)/* Da ist ein INDEX dupe in der kagasql.dat darauf*/
                {
                    orderby = @" ORDER BY gasqlkonto" + ASCDESC;
                }
                if (keynumber == 3)//gasqlke!!
                {
                    orderby = @" ORDER BY gasqlke" + ASCDESC + ", gasqltinrka" + ASCDESC;
                }
                if (keynumber == 4)
                {
                    orderby = @" ORDER BY gasqlkartennr" + ASCDESC;
                }
                // For key number 3 this gives "SELECT * FROM kagasql WHERE ... ORDER BY gasqlke
                // ASC, gasqltinrka ASC".
                string sql_select = @"SELECT * FROM kagasql" + _wherebedingung + orderby;

                SetCommandParametersBedinung(cmd);
                cmd.CommandText = sql_select;
                cmd.CommandType = CommandType.Text;
                cmd.Connection = con;

                // Each query replaces the cache, so an earlier result cannot be resumed.
                daGa = new PsqlDataAdapter(cmd);
                dtGa = new DataTable();
                daGa.Fill(dtGa);

                // The cursor starts at row 0 in both directions.
                counter = 0;
                if (dtGa.Rows.Count > 0)
                {
                    DataRow dr = dtGa.Rows[counter];
                    return SetRetvalDatensatz(dtGa.Rows[counter]);
                }

                // keine Daten gefunden
                _errorCode = 9;
            }
            catch (PsqlException exc)
            {
                _errorStatusMeldung = "PSql Fehler Get" + ASCDESC + " " + exc.Message + " ErrorCode: " + exc.ErrorCode +
                    " ErrorNumber" + exc.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (System.Exception exc)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Get" + ASCDESC + " " + exc.Message + " Quelle: " + exc.Source;
                _errorCode = -1;
            }
            // Reached when no rows are found (code 9) or after an exception (code -1).
            return string.Empty;
        }
        /// <summary>
        /// Creates the kalocksql table on the given connection, with locksqlkey as its primary key;
        /// the connection must already be open. A PsqlException sets code -1, and other exceptions
        /// pass to the caller.
        /// </summary>
        private void CreateTable(PsqlConnection pNew)
        {
            try
            {
                string sql = @"CREATE TABLE kalocksql (locksqlkey varchar(32), locksqlwsnr char(3), locksqlhostname varchar(128), PRIMARY KEY (locksqlkey)) ";

                PsqlCommand cmd = new PsqlCommand(sql, pNew);
                cmd.ExecuteNonQuery();
            }
            catch (PsqlException exc)
            {
                _errorStatusMeldung = "PSql Fehler Get" + ASCDESC + " " + exc.Message + " ErrorCode: " + exc.ErrorCode +
                    " ErrorNumber" + exc.Errors[0].Number.ToString();
                _errorCode = -1;
            }



        }
        /// <summary>
        /// Reads one main record by exact key on the index chosen by the key number, using the key
        /// fields SplittDaten filled in, and formats it together with its side-table data. The
        /// Btrieve status becomes the error code.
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
                    // Key numbers map to index name and number: 0 is PK_gasqlkurz by short key, 2
                    // is key1 by konto, 3 is key2 by ke plus tinrka, and 4 is key3 by kartennr.
                    // Any other key number keeps whatever index the buffer had last.
                    if (keynumber == 0)
                    {
                        m_kagasql.Index = "PK_gasqlkurz";
                        m_kagasql.IndexNumber = 0;
                        m_kagasql[@"gasqlkurz"] = gasqlkurz;

                    }
                    else if (keynumber == 2)
                    {
                        bool pv = m_kagasql.ContainsKey("key1");
                        m_kagasql.Index = "key1";
                        m_kagasql.IndexNumber = 2;
                        m_kagasql["gasqlkonto"] = gasqlkonto;
                    }
                    else if (keynumber == 3)
                    {
                        m_kagasql.Index = "key2";
                        m_kagasql.IndexNumber = 3;
                        m_kagasql["gasqlke"] = gasqlke;
                        m_kagasql["gasqltinrka"] = gasqltinrka;
                    }
                    else if (keynumber == 4)
                    {
                        m_kagasql.Index = "key3";
                        m_kagasql.IndexNumber = 4;
                        m_kagasql["gasqlkartennr"] = gasqlkartennr;
                    }

                    // ReadEqual returns 0 on a match; any other status is passed back along with
                    // an empty string.
                    Int16 ergebnis = m_kagasql.Read(Operation.ReadEqual);

                    _errorCode = ergebnis;
                    if (ergebnis == 0)
                        return SetRetvalDatensatz(m_kagasql);

                    return retval;
                }
            }
            catch (PsqlException exc)
            {
                _errorStatusMeldung = "PSql Insert Opernad Fehler "
                    + exc.Message + " ErrorCode: " + exc.ErrorCode +
                    " ErrorNumber" + exc.Errors[0].Number.ToString();
                _errorCode = -1;
            }
            catch (BtLib.Exception exc)
            {
                _errorStatusMeldung = "Btrieve INSERT Opernad Fehler " + exc.Message +
                    " BtrieveStatus: " + exc.BtrieveStatus.ToString() +
                    " ErrorCode: " + exc.ErrorCode.ToString();
                _errorCode = -1;
            }
            catch (System.Exception exc)
            {
                _errorStatusMeldung = "Allgemeiner Fehler Insert Opernad Fehler " + exc.Message + " Quelle: " + exc.Source;
                _errorCode = -1;
            }
            return retval;
        }
        /// <summary>
        /// Steps one row forward in the cached result, or one row back after a DESC query. Leaving
        /// the range gives code 9, but the counter keeps its new value: with 3 ascending rows at
        /// counter 2, GetNext moves to 3 and reports 9, and a following GetPrev returns row 2
        /// again.
        /// </summary>
        private string GetNext()
        {
            if (isDesc)
                counter --;
            else
                counter++;

            _errorCode = 0;
            // The bounds check also catches -1, which a DESC cursor reaches from row 0.
            if (counter >= 0 && counter < dtGa.Rows.Count)
            {
                _errorCode = 0;
                return SetRetvalDatensatz(dtGa.Rows[counter]);
            }
            else
            {
                _errorCode = 9;
                return string.Empty;
            }
        }
        /// <summary>
        /// Works like GetNext in the other direction, but an out-of-range step reports code 4
        /// instead of 9. After a DESC query it moves from row 0 to row 1, the next smaller key,
        /// while GetNext from row 0 reports 9.
        /// </summary>
        private string GetPrev()
        {
            if (isDesc)
            {
                counter = counter + 1;
            }
            else
                counter = counter - 1;

            _errorCode = 0;
            if (dtGa.Rows.Count > 0)
            {
                // An empty cache skips this check and returns an empty string with code 0.
                if (counter < 0 || counter >= dtGa.Rows.Count)
                {
                    _errorCode = 4;
                    return string.Empty;
                }
                else
                {
                    _errorCode = 0;
                    return SetRetvalDatensatz(dtGa.Rows[counter]);
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// The single entry point. It clears the status, stores the key number, parses the data
        /// string for every operand and then dispatches. Insert (2) and update (3) run only if
        /// parsing left code 0, while delete (4) and the range queries (8, 9, 10) rebuild the WHERE
        /// clause first. The return value starts as the input data, so insert, update, delete and
        /// unknown operands return the string unchanged.
        /// </summary>
        public string ExecuteSqlKe(PsqlConnection con, int operand, int key, string daten, string bedingung)
        {
            string retval = daten;
            ErrorStatusMeldung = string.Empty;
            ErrorCode = 0;
            keynumber = (short)key;
            try
            {

                // This also runs for the cursor operands, so a non-empty data string sent with
                // GetNext overwrites the parsed fields and can raise the message box.
                SplittDaten(daten, operand);

                switch (operand)
                {
                    //Insert,TbkOpInsertPlus
                    case 2: if (_errorCode == 0) InsertDaten(con);
                        break;
                    case 4:
                        // TkOpDelete
                        SplittBedingungNeu(bedingung);
                        DeleteDaten(con);
                        break;
                    case 3:
                        // TbkOpUpdate
                        if (_errorCode == 0) UpdateDaten(con);
                        break;
                    case 9:     // TkOpGetGrGt
                        // The sort suffix persists between calls, so each range operand sets it
                        // before GetGrGl; operands 8 and 9 both sort ascending and differ only in
                        // the log line.
                        ASCDESC = " ASC";
                        SplittBedingungNeu(bedingung);
                        retval = GetGrGl(con);
                        clsWriteLog.WriteLogFile("GetGrGl " + retval);
                        break;
                    case 5:
                        // The exact read does not check the parse result: GetGl resets the code to
                        // 0 and uses whatever key fields were set, even if parsing stopped
                        // partway.
                        retval = GetGl(con);
                        break;
                    case 6: // TbkOpGetNext
                        retval = GetNext();
                        break;
                    case 7: // TbkOpGetPrev
                        retval = GetPrev();
                        break;
                    case 8: // TbkOpGetGrGe
                        ASCDESC = " ASC";
                        SplittBedingungNeu(bedingung);
                        retval = GetGrGl(con);
                        break;
                    case 10:// TbkOpGetLeGr
                        // Descending order makes GetGrGl set isDesc, which reverses GetNext and
                        // GetPrev until the next range query.
                        ASCDESC = " DESC";
                        SplittBedingungNeu(bedingung);
                        retval = GetGrGl(con);
                        break;
                    default:
                        break;
                }
            }
            catch (System.Exception exc)
            {
                // Anything the called methods do not catch themselves ends here as code -1, with
                // the operand named in the message.
                _errorStatusMeldung = "Execute Funktion: Operand: " + operand.ToString() + " " + exc.Message;
                _errorCode = -1;
            }
            return retval;
        }

        /// <summary>
        /// Returns the same value as the ErrorCode property.
        /// </summary>
        public int GetErrorCode()
        {
            return _errorCode;
        }

        /// <summary>
        /// Always throws NotSupportedException; only the overload that takes a Pervasive connection
        /// does any work.
        /// </summary>
        public string ExecuteSqlKe(System.Data.SqlClient.SqlConnection con, int operand, int key, string daten, string bedingung)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Returns the message of the last failure; ExecuteSqlKe clears it at the start of each
        /// call.
        /// </summary>
        public string GetSqlStatus()
        {
            return _errorStatusMeldung;
        }
    }
}
