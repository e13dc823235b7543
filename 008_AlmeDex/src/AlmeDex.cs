/*
 * Builds booking records for a register and lets a table's positions be split between two
 * quantities. KasseBonierung holds one booking and turns it into a pipe-separated line.
 * KassePelrivexFilePCOM.WriteKasseFile then writes that line under BONIERUNG or UPDATETI, with
 * position numbers taken from the rows of OD.GetBonierfenster.BonierListe.
 * KasseTischSplittPosition takes a table's pipe-separated rows and appends a split quantity as
 * field 9. It moves units between field 2 and field 9, totals both sides and pages through the
 * rows eight at a time. Its methods share one set of per-row parse fields, so GetNewStringTisch
 * rebuilds whichever row was parsed last; KasseTischPosition parses a single row for display.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Text;
using System.Drawing;




namespace AlmeDex {
    /// <summary>
    /// One booking. Each of the five constructors fills a different subset of fields, and fields a
    /// constructor does not set keep their defaults: null strings, zero and false.
    /// </summary>
    public class KasseBonierung {

        /// <summary>
        /// Signed quantity. Its sign becomes the "+" or "-" field, and its value is formatted with
        /// d4 in every written line.
        /// </summary>
        private int multiplier;
        /// <summary>
        /// Row index into the booking list; only the list constructor and the sparte constructor
        /// set it.
        /// </summary>
        private int index;
        private string arnr;
        /// <summary>
        /// Only the list constructor sets this. Elsewhere it stays null, which is not equal to
        /// string.Empty, so WriteBonierungToFileFromDisplay takes its UPDATETI branch for such
        /// objects.
        /// </summary>
        private string tipos;
        /// <summary>
        /// Position of the main article. It replaces the last row's position as the final field
        /// when fixBeil is set.
        /// </summary>
        private string posHauptAr;
        private bool beilage;
        private string sparte = string.Empty;
        private bool fixBeil = false;
        /// <summary>
        /// Becomes "BEIL" only when the side-dish constructor receives "DBBE", or copies the given
        /// sparte. WriteBonierungBeilage appends it as a sixth field only when it equals "BEIL".
        /// </summary>
        private string m_sparteFromListe = string.Empty;

        /// <summary>
        /// Side-dish booking. Any beilSparte other than "DBBE" leaves m_sparteFromListe empty, so
        /// the written line has five fields.
        /// </summary>
        public KasseBonierung(int menge, string arnr, bool beilage, string posHaupt,bool bFixBeil, string beilSparte) {
            multiplier = menge;
            this.arnr = arnr;
            this.beilage = beilage;
            this.posHauptAr = posHaupt;
            fixBeil = bFixBeil;

            if (beilSparte == "DBBE") {
                m_sparteFromListe = "BEIL";
            }

        }
        public KasseBonierung(int menge, string arnr, bool beilage) {
            multiplier = menge;
            this.arnr = arnr;
            this.beilage = beilage;
            m_sparteFromListe = string.Empty;   
        }
        /// <summary>
        /// Builds the booking from row index of bonierliste, which needs at least seven '|' fields.
        /// Field 3 becomes the article number and field 0 the position; a row "00012|+|0002|
        /// 42|x|250|N" gives tipos "00012" and arnr "42".
        /// </summary>
        public KasseBonierung(int index, int multiplier, List<string> bonierliste) {
            this.multiplier = multiplier;
            this.index = index;
            string s1 = bonierliste[index];

            char[] c = { '|' };
            string[] s = s1.Split(c);

            // A "J" in field 6 clears tipos, so WriteBonierungToFileFromDisplay writes a new
            // BONIERUNG line instead of updating the position with UPDATETI.
            if(s[6] == "J")
                this.tipos = string.Empty;
            else
                this.tipos = s[0].Trim();
            this.arnr = s[3].Trim();
            m_sparteFromListe = string.Empty;
        
        }
        /// <summary>
        /// Booking of a sparte with no article: arnr is empty and the sparte is also copied to
        /// m_sparteFromListe.
        /// </summary>
        public KasseBonierung(int index, int multiplier, string sparte) {
            this.sparte = sparte;
            this.multiplier = multiplier;
            this.index = index;
            this.arnr = string.Empty;
            m_sparteFromListe = sparte;

        }

        /// <summary>
        /// Menu booking; Sparte then reports "MENU".
        /// </summary>
        public KasseBonierung(int menge, string arnr) {
            multiplier = menge;
            this.arnr = arnr;
            sparte = "MENU";
            m_sparteFromListe = string.Empty;
        }

        

        public int Index {
            get { return index; }
        }

        public int Multiplier {
            get { return multiplier; }
            
        }

        public string Sparte {
            get { return sparte; }
        }
        
        public  bool Beilage {
            get { return beilage; }
        
        }


        /// <summary>
        /// Pads with leading zeros to five characters, so "42" becomes "00042" and longer numbers
        /// are unchanged. The write methods use the unpadded field.
        /// </summary>
        public string Arnr {
            get { return arnr.PadLeft(5,'0'); }
        }

        public string PosHauptArtikel {
            get { return posHauptAr; }
        }

        public bool IsFixBeil {
            get { return fixBeil; }
        }
        
        /// <summary>
        /// Writes a side-dish line "posi|sign|quantity|arnr|posih", with "|BEIL" appended when
        /// m_sparteFromListe is "BEIL". Exceptions are logged and not rethrown, so a failure writes
        /// nothing.
        /// </summary>
        public void WriteBonierungBeilage(PelrivexKasseDevice OD) {

            try {
                string posi; string posih;
                // Index of the last row. A side dish links to the row booked last unless it has a
                // fixed main article.
                int i = OD.GetBonierfenster.BonierListe.Count - 1;

                if (OD.GetBonierfenster.BonierListe.Count > 0) {
                    char[] c = { '|' };
                    string[] s1 = OD.GetBonierfenster.BonierListe[0].Split(c);
                    // posi is field 0 of the first row, taken untrimmed.
                    posi = s1[0];
                    string[] s = OD.GetBonierfenster.BonierListe[i].Split(c);
                    // A fixed side dish uses the stored main position and switches the booking
                    // window to inactive.
                    if (fixBeil) {
                        posih = posHauptAr;
                        OD.GetBonierfenster.BonierfensterAktiv = false;
                    } else
                        posih = s[0].Trim();
                } else {
                    // With an empty list both position fields fall back to "00000".
                    posi = "00000";
                    posih = "00000";
                }

                string z = "+";

                if (multiplier < 0) {
                    z = "-";
                }
                string data;

                // Example: posi "00007", multiplier 2, arnr "123", posih "00005" and sparte "BEIL"
                // give "00007|+|0002|123|00005|BEIL".
                if (m_sparteFromListe == "BEIL")
                    data = posi + "|" + z + "|" + string.Format("{0:d4}", multiplier) + "|" + arnr + "|" + posih+"|"+m_sparteFromListe;
                else
                    data = posi + "|" + z + "|" + string.Format("{0:d4}", multiplier) + "|" + arnr + "|" + posih;
                KassePelrivexFilePCOM.WriteKasseFile("BONIERUNG", data, OD.WS);

            } catch (Exception ex) {
                WriteLog.WriteLogFile(ex.Message);
            }
        
        }

        /// <summary>
        /// Writes a menu line. The main position comes from the row at TiposHauptBeilageIndex, and
        /// a negative index means no main position, written as "00000".
        /// </summary>
        public void WriteBonierungMenuCardToFile(PelrivexKasseDevice OD) {

            try {
                string posi; string posih;


                // The index must be below BonierListe.Count. Otherwise the list throws, the catch
                // logs the message and no line is written.
                if (OD.KasseDaten.TiposHauptBeilageIndex >= 0) {
                    string[] s = OD.GetBonierfenster.BonierListe[OD.KasseDaten.TiposHauptBeilageIndex].Split('|');
                    posih = s[0].Trim();
                } else {
                    posih = "00000";
                }

                if (OD.GetBonierfenster.BonierListe.Count > 0) {
                    string[] s = OD.GetBonierfenster.BonierListe[0].Split('|');
                    posi = s[0];
                } else
                    posi = "00000";

                string z = "+";

                if (multiplier < 0) {
                    z = "-";
                }

                string data = posi + "|" + z + "|" + string.Format("{0:d4}", multiplier) + "|" + arnr + "|" + posih;
                KassePelrivexFilePCOM.WriteKasseFile("BONIERUNG", data, OD.WS);
            } catch (Exception ex) {
                WriteLog.WriteLogFile(ex.Message);
            }
        
        }
        /// <summary>
        /// Writes a BONIERUNG line when tipos is empty. Otherwise it writes an UPDATETI line that
        /// refers to an existing position and adds OD.KasseDaten.Tipos1Zeile.
        /// </summary>
        public void WriteBonierungToFileFromDisplay(PelrivexKasseDevice OD) {

            try {
                string data;
                string z = "+";
                if (multiplier < 0) z = "-";

                // The sign goes into z and the quantity becomes positive, so -3 is written as
                // "-|0003". The field itself is overwritten, so Multiplier returns 3 afterwards.
                if (multiplier < 0) multiplier *= -1;

                string posi;
                if (OD.GetBonierfenster.BonierListe.Count > 0) {
                    string[] s = OD.GetBonierfenster.BonierListe[0].Split('|');
                    posi = s[0];
                } else
                    posi = "00000";

                if (tipos == string.Empty) {
                    data = posi + "|" + z + "|" + string.Format("{0:d4}", multiplier) + "|" + arnr;
                    KassePelrivexFilePCOM.WriteKasseFile("BONIERUNG", data, OD.WS);
                } else {
                    // The UPDATETI line has no posi. It names the position by tipos and ends with
                    // the first table line from KasseDaten.
                    data = z + "|" + string.Format("{0:d4}", multiplier) + "|" + arnr + "|" + tipos + "|" + OD.KasseDaten.Tipos1Zeile;
                    KassePelrivexFilePCOM.WriteKasseFile("UPDATETI", data,OD.WS);
                }


               

            } catch (Exception ex) {
                WriteLog.WriteLogFile(ex.Message);
            }
        }

        
    }

    /// <summary>
    /// Splits a table's rows between the remaining quantity (field 2) and a split quantity (field
    /// 9). It totals both sides and supplies the rows to rebook.
    /// </summary>
    public class KasseTischSplittPosition {

        /// <summary>
        /// One flag per row, true while that row's split quantity is nonzero; ListTischPosUmbuchen
        /// decides its branch from these flags.
        /// </summary>
        private List<bool> CheckIfBookedList;
        public PelrivexKasseDaten _OMDaten;

        /// <summary>
        /// Every input row plus a "|0000" split field. SplittToRight and SplittToLeft rewrite these
        /// entries in place.
        /// </summary>
        private List<string> modiList;
        /// <summary>
        /// Rows on the current page: up to eight consecutive rows starting at aktposition.
        /// </summary>
        private List<string> blList;

        /// <summary>
        /// Totals of field 2 and field 9 from the last GetSumme call; both stay zero until it runs.
        /// </summary>
        private double tisumme1 = 0;
        private double tisumme2 = 0;

        /// <summary>
        /// First row shown. origposition keeps the negative offset when aktposition is clamped to
        /// zero, so PageDown can return to the same page.
        /// </summary>
        private int aktposition = 0;
        private int origposition = 0;

        /// <summary>
        /// Parse buffer shared by all methods; each row parse overwrites these fields.
        /// </summary>
        private string tipos;
        private string vorz;
        private string menge;
        private string tiarnr;
        private string tiarbez;
        private string tipreis;
        private string tibondruck;
        private string menge2;
        private string suvorz;
        private string subetrag;






        public KasseTischSplittPosition(List<string> list, PelrivexKasseDaten ODaten) {

            blList = new List<string>();
            modiList = new List<string>();
            CheckIfBookedList = new List<bool>();

            _OMDaten = ODaten;

            string[] s;
            string data;
            foreach (string str in list) {
                char[] c = { '|' };
                s = str.Split(c);
                tipos = s[0].Trim();
                CheckIfBookedList.Add(false);
                // Appends the split quantity as "0000", the {0:D4} format of zero.
                data = str + "|" + string.Format("{0:D4}", int.Parse("0")); //Splitte MEnge aktuell auf 0 Setzen
                modiList.Add(data);
            }

            // The view starts on the last page. With 11 rows aktposition is 3 and rows 3 to 10 are
            // shown; with 5 rows the offset -3 goes to origposition, aktposition becomes 0 and
            // rows 0 to 4 are shown.
            aktposition = list.Count - 8;

            if (aktposition < 0) {
                origposition = aktposition;
                aktposition = 0;
            }

            blList.Clear();

            for (int i = aktposition; i < aktposition + 8; i++) {
                if (i < modiList.Count)
                    blList.Add(modiList[i]);
            }

        }

        /// <summary>
        /// Moves units from field 2 to field 9 for every row whose trimmed field 0 equals pos.
        /// Returns the last rebuilt row, or an empty string when no row matches.
        /// </summary>
        public string SplittToRight(string pos, int splMenge) {
            string t = string.Empty;

            for (int x = 0; x < modiList.Count; x++) {
                string s1 = modiList[x];
                char[] c = { '|' };
                string[] s = s1.Split(c);
                if (s[0].Trim() == pos) {
                    tipos = s[0].Trim();
                    vorz = s[1].Trim();
                    menge = s[2].Trim();
                    tiarnr = s[3].Trim();
                    tiarbez = s[4].Trim();
                    tipreis = s[5].Trim();
                    tibondruck = s[6].Trim();
                    // Fields 7 and 8 are not read here, so GetNewStringTisch writes back suvorz
                    // and subetrag as the previous parse left them.
                    menge2 = s[9].Trim();
                    int m = int.Parse(menge);
                    int m2 = int.Parse(menge2);

                    // The amount is clamped to what is left: with m 5 and splMenge 7, all 5 move
                    // and the fields become "0000" and "0005". A splMenge of zero or less moves
                    // one unit, but only while m is nonzero.
                    if (splMenge > 0) {
                        if (splMenge > m)
                            splMenge = m;

                        m -= splMenge;
                        m2 += splMenge;

                    } else {
                        if (m != 0) {
                            m -= 1;
                            m2 += 1;
                        }
                    }

                    // The booked flag follows the split quantity: it is true only while field 9 is
                    // nonzero.
                    if (m2 == 0) CheckIfBookedList[x] = false;
                    else CheckIfBookedList[x] = true;

                    // Re-pads to four digits, so 3 becomes "0003".
                    menge = string.Format("{0:D4}", int.Parse(m.ToString()));
                    menge2 = string.Format("{0:D4}", int.Parse(m2.ToString()));
                    modiList[x] = GetNewStringTisch();
                    t = GetNewStringTisch();
                }
            }

            return t;
        }

        /// <summary>
        /// Moves one unit back from field 9 to field 2 for each matching row. A row whose field 9
        /// is zero keeps its quantities. Returns the last rebuilt row or an empty string.
        /// </summary>
        public string SplittToLeft(string pos) {

            string t = string.Empty;

            for (int x = 0; x < modiList.Count; x++) {
                string s1 = modiList[x];
                char[] c = { '|' };
                string[] s = s1.Split(c);
                if (s[0].Trim() == pos) {
                    tipos = s[0].Trim();
                    vorz = s[1].Trim();
                    menge = s[2].Trim();
                    tiarnr = s[3].Trim();
                    tiarbez = s[4].Trim();
                    tipreis = s[5].Trim();
                    tibondruck = s[6].Trim();
                    suvorz = s[7].Trim();
                    subetrag = s[8].Trim();
                    menge2 = s[9].Trim();
                    int m = int.Parse(menge);
                    int m2 = int.Parse(menge2);
                    if (m2 != 0) {
                        m += 1;
                        m2 -= 1;
                    }
                    if (m2 == 0) CheckIfBookedList[x] = false;
                    else CheckIfBookedList[x] = true;

                    menge = string.Format("{0:D4}", int.Parse(m.ToString()));
                    menge2 = string.Format("{0:D4}", int.Parse(m2.ToString()));
                    modiList[x] = GetNewStringTisch();
                    t = GetNewStringTisch();

                }



            }


            return t;

        }




        /// <summary>
        /// Sums both sides as price in cents divided by 100 times quantity, negated for rows with
        /// sign "-". Example: price "250", field 2 "0002" and field 9 "0001" give 5.00 and 2.50,
        /// returned as "5.00|2.50" with the current culture's separator.
        /// </summary>
        public string GetSumme() {

            double d = 0;
            double d2 = 0;

            for (int x = 0; x < modiList.Count; x++) {

                string s1 = modiList[x];
                char[] c = { '|' };
                string[] s = s1.Split(c);
                tipos = s[0].Trim();
                vorz = s[1].Trim();
                menge = s[2].Trim();
                tiarnr = s[3].Trim();
                tiarbez = s[4].Trim();
                tipreis = s[5].Trim();
                tibondruck = s[6].Trim();
                suvorz = s[7].Trim();
                subetrag = s[8].Trim();
                menge2 = s[9].Trim();

                if (vorz == "-") {
                    d += (double.Parse(tipreis) / 100) * int.Parse(menge) * -1;
                    d2 += (double.Parse(tipreis) / 100) * int.Parse(menge2) * -1;

                } else {
                    d += (double.Parse(tipreis) / 100) * int.Parse(menge);
                    d2 += (double.Parse(tipreis) / 100) * int.Parse(menge2);
                }
            }

            // Stored so that ListTischPosUmbuchen can set the new table sum.
            tisumme1 = d;
            tisumme2 = d2;

            return string.Format("{0:F}", d) + "|" + string.Format("{0:F}", d2);
        }

        /// <summary>
        /// Returns "position|quantity" entries for the rows to rebook.
        /// </summary>
        public List<string> ListTischPosUmbuchen() {
            List<string> pl = new List<string>();

            bool b = false;
            // Any true flag ends the loop with b false, and an empty list also leaves b false. So
            // b is true only when rows exist and none has a split quantity.
            foreach (bool x in CheckIfBookedList) {
                if (x == true) {
                    b = false;
                    break;
                }
                b = true;
            }

            if (b) {
                // Splitt Over

                for (int i = 0; i < modiList.Count; i++) {

                    char[] c = { '|' };
                    string[] s = modiList[i].Split(c);
                    tipos = s[0].Trim();
                    // In this branch menge2 holds field 2, the remaining quantity, not the split
                    // field.
                    menge2 = s[2].Trim();

                    int z = int.Parse(menge2);
                    if (z != 0)
                        pl.Add(tipos + "|" + menge2);
                }

                // tisumme1 is the value from the last GetSumme call, so GetSumme must run first
                // for a current sum.
                _OMDaten.SuTisch = string.Format("{0:F}",tisumme1);  //Neuer Tischsummenparameter
                               

            } else {
                // Otherwise only rows with a nonzero split quantity in field 9 are listed.
                for (int i = 0; i < modiList.Count; i++) {

                    char[] c = { '|' };
                    string[] s = modiList[i].Split(c);
                    tipos = s[0].Trim();
                    menge2 = s[9].Trim();

                    int z = int.Parse(menge2);
                    if (z != 0)
                        pl.Add(tipos + "|" + menge2);
                }
            }


            return pl;
        }

        /// <summary>
        /// Moves the view up eight rows and clamps at zero, keeping the negative offset. Example:
        /// aktposition 3 becomes -5, which is stored, and rows 0 to 7 are shown; a later PageDown
        /// returns to 3.
        /// </summary>
        public bool PageUp() {
            if (aktposition == 0) return false;

            aktposition -= 8;
            if (aktposition < 0) {
                origposition = aktposition;
                aktposition = 0;
            }

            blList.Clear();

            // The refill reads eight rows from aktposition, so modiList must hold at least
            // aktposition + 8 rows.
            for (int i = aktposition; i < aktposition + 8; i++) {
                blList.Add(modiList[i]);
            }

            return true;

        }

        /// <summary>
        /// The view only moves when more than eight rows exist and a row lies past the current
        /// page. A negative origposition realigns aktposition; otherwise it advances by eight rows.
        /// </summary>
        public bool PageDown() {


            if (modiList.Count <= 8) return false;


            if (!((modiList.Count - 1) >= (aktposition + 8))) return false;

            if (origposition < 0) {

                // Example: origposition -5 gives aktposition 3, which becomes the new
                // origposition, so later pages step by eight from there.
                aktposition = origposition + 8;

                origposition = aktposition;

            } else {

                aktposition += 8;

            }



            blList.Clear();

            for (int i = aktposition; i < aktposition + 8; i++) {

                blList.Add(modiList[i]);

            }

            return true;

        }

        /// <summary>
        /// Joins the ten parse fields with '|' in row order, giving the same layout modiList
        /// stores.
        /// </summary>
        public string GetNewStringTisch() {
            StringBuilder sb = new StringBuilder();

            sb.Append(tipos);
            sb.Append("|");
            sb.Append(vorz);
            sb.Append("|");
            sb.Append(menge);
            sb.Append("|");
            sb.Append(tiarnr);
            sb.Append("|");
            sb.Append(tiarbez);
            sb.Append("|");
            sb.Append(tipreis);
            sb.Append("|");
            sb.Append(tibondruck);
            sb.Append("|");
            sb.Append(suvorz);
            sb.Append("|");
            sb.Append(subetrag);
            sb.Append("|");
            sb.Append(menge2);

            return sb.ToString();
        }

        public List<string> BlaetterList {
            get { return blList; }
        }

        /// <summary>
        /// This property formats field 2 of whichever row was parsed last. A Swiss setting cuts at the
        /// last '.', otherwise at the last ',', so that the decimals are dropped.
        /// </summary>
        public string FMenge {
            get {
                // Example: menge "0003" formats as "3,00" and is cut to "3", or to "-3" when the
                // sign is "-".
                string s = string.Format("{0:F}", double.Parse(menge));

                if (clsVariablen.schweiz) {
                    if (vorz == "-")
                        s = vorz + s.Substring(0, s.LastIndexOf('.'));
                    else
                        s = s.Substring(0, s.LastIndexOf('.'));
                } else {
                    if (vorz == "-")
                        s = vorz + s.Substring(0, s.LastIndexOf(','));
                    else
                        s = s.Substring(0, s.LastIndexOf(','));
                }

                return s;
            }

        }


        public string FArnr {
            get {
                // Example: "00042" becomes "42.00" in a culture that uses '.' as decimal
                // separator.
                return string.Format("{0:F}", double.Parse(tiarnr));
            }
        }


        public string FArbez {
            get { return tiarbez; }
        }


        public string FPreis {
            // The price field holds cents, so "250" is shown as "2.50".
            get { return string.Format("{0:F}", double.Parse(tipreis) / 100); }
        }


        public string FBonDruck {
            get { return tibondruck; }
        }


        public string TiPos {
            get { return tipos; }
        }









    }


    /// <summary>
    /// Parses one table row for display. The first constructor reads the table sum fields, and the
    /// second reads the split quantity.
    /// </summary>
    public class KasseTischPosition {

        private string tipos;
        private string vorz;
        private string menge;
        private string tiarnr;
        private string tiarbez;
        private string tipreis;
        private string tibondruck;
        private string menge2;
        private string suVorz;
        private string suBetrag;





        /// <summary>
        /// Reads fields 0 to 8 and leaves menge2 empty. FMenge2 then throws FormatException,
        /// because double.Parse rejects an empty string.
        /// </summary>
        public KasseTischPosition(string data) {

            char[] c = { '|' };
            // split Data in Array[]
            string[] s = data.Split(c);
            tipos = s[0].Trim();
            vorz = s[1].Trim();
            menge = s[2].Trim();
            tiarnr = s[3].Trim();
            tiarbez = s[4].Trim();
            tipreis = s[5].Trim();
            tibondruck = s[6].Trim();
            menge2 = string.Empty;
            suVorz = s[7].Trim();
            suBetrag = s[8].Trim();


        }

        /// <summary>
        /// Reads fields 0 to 6 and 9, as found in rows carrying a split quantity. suVorz and
        /// suBetrag stay null, so TischsummeRaw returns "|".
        /// </summary>
        public KasseTischPosition(string data, bool yesno) {

            char[] c = { '|' };
            // split Data in Array[]
            string[] s = data.Split(c);
            tipos = s[0].Trim();
            vorz = s[1].Trim();
            menge = s[2].Trim();
            tiarnr = s[3].Trim();
            tiarbez = s[4].Trim();
            tipreis = s[5].Trim();
            tibondruck = s[6].Trim();
            menge2 = s[9].Trim();
        
        }

        /// <summary>
        /// Sign and amount of the table total, joined by '|'.
        /// </summary>
        public string TischsummeRaw {
            get { return suVorz + "|" + suBetrag; }
        }

        public string FMenge {
            get {
                string s = string.Format("{0:F}", double.Parse(menge));

                if (clsVariablen.schweiz) {
                    if (vorz == "-")
                        s = vorz + s.Substring(0, s.LastIndexOf('.'));
                    else
                        s = s.Substring(0, s.LastIndexOf('.'));
                } else {
                    if (vorz == "-")
                        s = vorz + s.Substring(0, s.LastIndexOf(','));
                    else
                        s = s.Substring(0, s.LastIndexOf(','));
                }
                return s;
            }

        }




        /// <summary>
        /// Same cut as FMenge, applied to the split quantity and signed with the row's vorz.
        /// </summary>
        public string FMenge2 {
            get {
                string s = string.Format("{0:F}", double.Parse(menge2));

                if (clsVariablen.schweiz) {
                    if (vorz == "-")
                        s = vorz + s.Substring(0, s.LastIndexOf('.'));
                    else
                        s = s.Substring(0, s.LastIndexOf('.'));
                } else {
                    if (vorz == "-")
                        s = vorz + s.Substring(0, s.LastIndexOf(','));
                    else
                        s = s.Substring(0, s.LastIndexOf(','));
                }


                return s;
            }
        }





        public string FArnr {
            get {
                return string.Format("{0:F}", double.Parse(tiarnr));
            }
        }


        public string FArbez {
            get { return tiarbez; }
        }


        public string FPreis {
            get { 
                double d = double.Parse(tipreis) / 100;
                return string.Format("{0:F}", d); 
            }
        }


        public string FBonDruck {
            get { return tibondruck; }
        }


        public string TiPos {
            get { return tipos; }
        }







    }


    /// <summary>
    /// Mutable pair of fore and back colours.
    /// </summary>
    public class KassePelrivexFarben {

        private Color _foreColor;
        private Color _backColor;

        public Color ForeColor {
            get { return _foreColor; }
            set { _foreColor = value; }
        
        }

        public Color BackColor {
            get { return _backColor; }
            set { _backColor = value; }

        }

        public KassePelrivexFarben(Color fore, Color back) {
            _foreColor = fore;
            _backColor = back;
        }


    }

}
