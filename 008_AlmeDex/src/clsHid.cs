/*
 * Parses two pipe-separated settings strings into holder objects. DataDboxAnmeldung reads login
 * switches, the business date, the day-change time and serial lock port settings. DataTischplan
 * reads table-plan option flags, a room and a preset table number, and the operator's names. Both
 * constructors split on '|', treat the first field as a row of single-character flags where '1'
 * means on, and convert the remaining fields by position. DataDboxAnmeldung catches and logs any
 * parse failure, keeping whatever it had parsed, while DataTischplan lets exceptions reach its
 * caller. All values are also writable through properties afterwards.
 */
using System;
using System.Security;

using System.Security.Permissions;


using AlmeDex;
using System.Threading;
using System.Windows.Forms;


namespace AlmeDex
{
    /// <summary>
    /// Holds one parsed login configuration line; the serial port fields are filled only when a
    /// lock serial number is present.
    /// </summary>
    public class DataDboxAnmeldung
    {
        /// <summary>
        /// True when field 1 is non-empty; this gates whether fields 2 to 8 are read at all.
        /// </summary>
        bool m_schlossaktiv;
        string m_schloss;
        /// <summary>
        /// Port name from field 2, trimmed; stays null when no lock serial is given.
        /// </summary>
        string m_com;
        /// <summary>
        /// Field 3 as an integer; becomes 0 when the text is not numeric.
        /// </summary>
        int m_baud;
        /// <summary>
        /// Field 4 as an integer; falls back to 8 when the text is not numeric.
        /// </summary>
        int m_databit;
        System.IO.Ports.StopBits m_stopbit;
        string m_protokoll;
        System.IO.Ports.Parity m_paritaet;
        /// <summary>
        /// Field 8 as an integer; becomes 0 when the text is not numeric.
        /// </summary>
        int m_timeout;
        /// <summary>
        /// Second flag character of field 0.
        /// </summary>
        bool m_manuellanmelden;
        /// <summary>
        /// First flag character of field 0.
        /// </summary>
        bool m_hauptmaske;
        /// <summary>
        /// Optional third flag character; it is mirrored into clsVariablen.ShowAltTab whenever it
        /// is present.
        /// </summary>
        bool m_showAltTab;
        /// <summary>
        /// Business date parsed from field 9 by clsHelpFunc.GetDateFromString.
        /// </summary>
        DateTime m_tagesdatum;
        /// <summary>
        /// True only when field 10, trimmed, is exactly "1".
        /// </summary>
        bool m_zurueckHauptmaske;
        /// <summary>
        /// Day-change time from field 11, placed on the calendar date current at construction.
        /// </summary>
        DateTime m_uhrzeittageswechsel;

        
        public bool Schlossaktiv
        {
            get { return m_schlossaktiv; }
            set { m_schlossaktiv = value; }
        }

        public string Schloss
        {
            get { return m_schloss; }
            set { m_schloss = value; }
        }
        public string Com
        {
            get { return m_com; }
            set { m_com = value; }
        }
        public int Baud
        {
            get { return m_baud; }
            set { m_baud = value; }
        }
        public int Databit
        {
            get { return m_databit; }
            set { m_databit = value; }
        }
        public System.IO.Ports.StopBits Stopbit
        {
            get { return m_stopbit; }
            set { m_stopbit = value; }
        }
        public string Protokoll
        {
            get { return m_protokoll; }
            set { m_protokoll = value; }
        }
        public System.IO.Ports.Parity Paritaet
        {
            get { return m_paritaet; }
            set { m_paritaet = value; }
        }
        public int Timeout
        {
            get { return m_timeout; }
            set { m_timeout = value; }
        }        
        public bool Manuellanmelden
        {
            get { return m_manuellanmelden; }
            set { m_manuellanmelden = value; }
        }
        public bool Hauptmaske
        {
            get { return m_hauptmaske; }
            set { m_hauptmaske = value; }
        }
        public bool ShowAltTab
        {
            get { return m_showAltTab; }
            set { m_showAltTab = value; }
        }

        public DateTime Tagesdatum
        {
            get { return m_tagesdatum; }
            set { m_tagesdatum = value; }
        }

        public bool ZurueckHauptmaske
        {
            get { return m_zurueckHauptmaske; }
            set { m_zurueckHauptmaske = value; }
        }

        public DateTime Uhrzeittageswechsel
        {
            get { return m_uhrzeittageswechsel; }
            set { m_uhrzeittageswechsel = value; }
        }
        
        /// <summary>
        /// Expected layout: [0] flags, [1] lock serial, [2] to [8] serial settings, [9] date, [10]
        /// return flag, [11] time as four digits HHmm. Input with fewer than 12 fields, or a flag
        /// field shorter than two characters, throws inside the try. The failure is logged, and the
        /// object keeps only what was parsed before that point.
        /// </summary>
        public DataDboxAnmeldung( string data)
        {
            try
            {
                string str = data;

                string[] split = str.Split(new char[] { '|' });
                char[] grundfunktionen = split[0].ToCharArray();
                if (grundfunktionen[0] == '1')
                    m_hauptmaske = true;
                else
                    m_hauptmaske = false;

                if (grundfunktionen[1] == '1')
                    m_manuellanmelden = true;
                else
                    m_manuellanmelden = false;

                // When the third flag is missing, m_showAltTab stays false and the shared
                // clsVariablen.ShowAltTab is left as it was.
                if (grundfunktionen.Length > 2)
                {
                    if (grundfunktionen[2] == '1')
                    {
                        m_showAltTab = true;
                        clsVariablen.ShowAltTab = true; // show button needs it and does not know the parameters
                    }
                    else
                    {
                        m_showAltTab = false;
                        clsVariablen.ShowAltTab = false;
                    }
                }

                //Schloss
                m_schloss = split[1].Trim();
                //Kasse
                m_tagesdatum = clsHelpFunc.GetDateFromString(split[9]);
                if (split[10].Trim() == "1")
                    m_zurueckHauptmaske = true;
                else
                    m_zurueckHauptmaske = false;

                // Fields 9 to 11 are read before the lock check, so the date, return flag and
                // day-change time are set even when no lock is configured.
                DateTime dt = DateTime.Now;
                // Example: "0530" yields hour 5 and minute 30, giving 05:30 on today's date. A
                // value shorter than four characters or a non-numeric one throws and is logged.
                int hour = int.Parse(split[11].Substring(0, 2));
                int minute = int.Parse(split[11].Substring(2, 2));
                m_uhrzeittageswechsel = new DateTime(dt.Year, dt.Month, dt.Day, hour, minute, 0);

                m_tagesdatum = clsHelpFunc.GetDateFromString(split[9]);


                //Schloss-Seriennummer vorhanden? Wenn ja, dann Schlossdaten einlesen
                if (!string.IsNullOrEmpty(m_schloss))
                    m_schlossaktiv = true;
                else
                {
                    m_schlossaktiv = false;
                    // Returning here leaves port, baud, data bits, stop bits, parity and timeout
                    // at their type defaults.
                    return;
                }
                //Schloss-Com
                m_com = split[2].Trim();
                //Schloss-Baud
                if (!int.TryParse(split[3].Trim(), out m_baud))
                    m_baud = 0;
                //Schloss-Databit
                if (!int.TryParse(split[4].Trim(), out m_databit))
                    m_databit = 8;
                //Schloss-Stopbit
                switch (split[5].Trim())
                {
                    // Stop-bit codes "1", "2" and "0" map to One, Two and None; any other text
                    // leaves the field at its default value.
                    case "1":
                        {
                            m_stopbit = System.IO.Ports.StopBits.One;
                            break;
                        }
                    case "2":
                        {
                            m_stopbit = System.IO.Ports.StopBits.Two;
                            break;
                        }
                    case "0":
                        {
                            m_stopbit = System.IO.Ports.StopBits.None;
                            break;
                        }
                    default:
                        break;
                }

                //Schloss-Paritaet

                switch (split[6].Trim())
                {
                    // Parity codes "E", "N" and "O" map to Even, None and Odd; any other text
                    // leaves the field at its default value.
                    case "E":
                        {
                            m_paritaet = System.IO.Ports.Parity.Even;
                            break;
                        }
                    case "N":
                        {
                            m_paritaet = System.IO.Ports.Parity.None;
                            break;
                        }
                    case "O":
                        {
                            m_paritaet = System.IO.Ports.Parity.Odd;
                            break;
                        }
                    default:
                        break;
                }

                //Schloss Protokoll
                switch (split[7].Trim())
                {
                    case "X":
                        break;
                    case "R":
                        break;
                    case "N":
                        break;
                }

                //Schloss-Timeout
                if (!int.TryParse(split[8].Trim(), out m_timeout))
                    m_timeout = 0;
            }
            catch (Exception exp)
            {
                // Logging replaces rethrowing, so construction always completes and callers may
                // receive a partly filled object.
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(exp, "DataDboxAnmeldung", exp.Message, "clsAnmeldung"));
            }
            
        }
    }

    /// <summary>
    /// Holds table-plan options and operator identity parsed from one pipe-separated line.
    /// </summary>
    class DataTischplan
    {
        /// <summary>
        /// The constructor leaves zimmer, kellnerschloss, zimmernr_zuordnen, stammgastalphabetisch,
        /// text2, text3, tischbedienergeladen, paramXpos, paramYpos, paramVollbild and
        /// timeOutTische untouched. They keep their defaults until set through their properties.
        /// </summary>
        string bedienername;
        string bedienerkurzbez;
        string bedienerkurzbez2;
        bool tischgestaltung;
        bool raumgestaltung;
        bool zimmer;
        bool chip;
        bool tischverschieben;
        int raumnummer;
        bool mitZimmerstarten;
        bool zimmergrafischstarten;
        bool stammgaestegrafischstarten;
        bool kellnerschloss;
        /// <summary>
        /// Field 5, trimmed and kept as raw text; it is not split into separate numbers here.
        /// </summary>
        string erlaubteRaumnummern;
        /// <summary>
        /// Filled from clsVariablen.GetPathOfKasse(true), not from the input line.
        /// </summary>
        string pfadangabe;
        bool zimmernr_zuordnen;
        bool alleBedieneraufjedenTi;
        bool mittischbelegungstarten;
        bool screenshot_erlauben;
        bool stammgastalphabetisch; //Wenn freigeschaltet, werden die Stammgäste in der Stammgastuebernahme alphabetisch, sonst numerisch sortiert.
        bool automatischetischzuordnung;
        string text1;
        string text2;
        string text3;
        int bonsteuerung;
        bool rekorr;
        bool tischbedienergeladen;
        int paramXpos;
        int paramYpos;
        int paramVollbild;
        bool tiReservierung; //Artikel Reservierungen werden gebucht
        decimal vorgabetischnummer; //Tischnummer, die beim ankommen im Tischplan direkt vorausgewählt ist
        bool nureigenetische;
        bool nureigenetischeonoff;
        bool grafischertischplan;
        bool showButtonKartei;
        bool showButtonZimmer;
        bool uebungskellner;
        int timeOutTische;

        public string Bedienername
        {
            get { return bedienername; }
            set { bedienername = value; }
        }

        public string Bedienerkurzbez
        {
            get { return bedienerkurzbez; }
            set { bedienerkurzbez = value; }
        }

        public string Bedienerkurzbez2
        {
            get { return bedienerkurzbez2; }
            set { bedienerkurzbez2 = value; }
        }

        public bool Tischgestaltung
        {
            get { return tischgestaltung; }
            set { tischgestaltung = value; }
        }

        public bool Raumgestaltung
        {
            get { return raumgestaltung; }
            set { raumgestaltung = value; }
        }

        public bool Zimmer
        {
            get { return zimmer; }
            set { zimmer = value; }
        }

        public bool Chip
        {
            get { return chip; }
            set { chip = value; }
        }

        public bool Tischverschieben
        {
            get { return tischverschieben; }
            set { tischverschieben = value; }
        }

        public int Raumnummer
        {
            get { return raumnummer; }
            set { raumnummer = value; }
        }

        public bool MitZimmerstarten
        {
            get { return mitZimmerstarten; }
            set { mitZimmerstarten = value; }
        }

        public bool Zimmergrafischstarten
        {
            get { return zimmergrafischstarten; }
            set { zimmergrafischstarten = value; }
        }

        public bool Stammgaestegrafischstarten
        {
            get { return stammgaestegrafischstarten; }
            set { stammgaestegrafischstarten = value; }
        }

        public bool Kellnerschloss
        {
            get { return kellnerschloss; }
            set { kellnerschloss = value; }
        }

        public string ErlaubteRaumnummern
        {
            get { return erlaubteRaumnummern; }
            set { erlaubteRaumnummern = value; }
        }

        public string Pfadangabe
        {
            get { return pfadangabe; }
            set { pfadangabe = value; }
        }

        public bool Zimmernr_zuordnen
        {
            get { return zimmernr_zuordnen; }
            set { zimmernr_zuordnen = value; }
        }

        public bool AlleBedieneraufjedenTi
        {
            get { return alleBedieneraufjedenTi; }
            set { alleBedieneraufjedenTi = value; }
        }

        public bool Mittischbelegungstarten
        {
            get { return mittischbelegungstarten; }
            set { mittischbelegungstarten = value; }
        }

        public bool Screenshot_erlauben
        {
            get { return screenshot_erlauben; }
            set { screenshot_erlauben = value; }
        }

        public bool Stammgastalphabetisch
        {
            get { return stammgastalphabetisch; }
            set { stammgastalphabetisch = value; }
        }

        public bool Automatischetischzuordnung
        {
            get { return automatischetischzuordnung; }
            set { automatischetischzuordnung = value; }
        }

        public string Text1
        {
            get { return text1; }
            set { text1 = value; }
        }
        public string Text2
        {
            get { return text2; }
            set { text2 = value; }
        }
        public string Text3
        {
            get { return text3; }
            set { text3 = value; }
        }

        public int Bonsteuerung
        {
            get { return bonsteuerung; }
            set { bonsteuerung = value; }
        }

        public bool Rekorr
        {
            get { return rekorr; }
            set { rekorr = value; }
        }

        public bool Tischbedienergeladen
        {
            get { return tischbedienergeladen; }
            set { tischbedienergeladen = value; }
        }

        public int ParamXpos
        {
            get { return paramXpos; }
            set { paramXpos = value; }
        }

        public int ParamYpos
        {
            get { return paramYpos; }
            set { paramYpos = value; }
        }

        public int ParamVollbild
        {
            get { return paramVollbild; }
            set { paramVollbild = value; }
        }

        public bool TiReservierung
        {
            get { return tiReservierung; }
            set { tiReservierung = value; }
        }

        public decimal Vorgabetischnummer
        {
            get { return vorgabetischnummer; }
            set { vorgabetischnummer = value; }
        }

        public bool Nureigenetische
        {
            get { return nureigenetische; }
            set { nureigenetische = value; }
        }

        public bool Nureigenetischeonoff
        {
            get { return nureigenetischeonoff; }
            set { nureigenetischeonoff = value; }
        }

        public bool Grafischertischplan
        {
            get { return grafischertischplan; }
            set { grafischertischplan = value; }
        }

        public bool ShowButtonKartei
        {
            get { return showButtonKartei; }
            set { showButtonKartei = value; }
        }

        public bool ShowButtonZimmer
        {
            get { return showButtonZimmer; }
            set { showButtonZimmer = value; }
        }

        public bool Uebungskellner
        {
            get { return uebungskellner; }
            set { uebungskellner = value; }
        }

        public int TimeOutTische
        {
            get { return timeOutTische; }
            set { timeOutTische = value; }
        }


        /// <summary>
        /// Layout: [0] exactly 18 flag characters, [1] room number, [2] preset table number in
        /// hundredths, [3] operator short name, [4] operator name, [5] allowed room numbers, [6]
        /// free text. There is no try/catch, so fewer than seven fields or a non-numeric number
        /// throws to the caller.
        /// </summary>
        public DataTischplan(string data)
        {
            string str = data;

            string[] split = str.Split(new char[] {'|'} );
            char[] grundfunktionen = split[0].ToCharArray();
            // Flags are read only when field 0 has exactly 18 characters; any other length leaves
            // every flag false. Positions map in order, from table design at 0 to the room button
            // at 17.
            if (grundfunktionen.Length == 18)
            {
                if (grundfunktionen[0] == '1')
                    tischgestaltung = true;

                if (grundfunktionen[1] == '1')
                    raumgestaltung = true;

                if (grundfunktionen[2] == '1')
                    chip = true;

                if (grundfunktionen[3] == '1')
                    tischverschieben = true;

                if (grundfunktionen[4] == '1')
                    mitZimmerstarten = true;

                if (grundfunktionen[5] == '1')
                    zimmergrafischstarten = true;

                if (grundfunktionen[6] == '1')
                    stammgaestegrafischstarten = true;

                    if (grundfunktionen[7] == '1')
                        alleBedieneraufjedenTi = true;

                    if (grundfunktionen[8] == '1')
                        mittischbelegungstarten = true;

                    if (grundfunktionen[9] == '1')
                        screenshot_erlauben = true;

                    if (grundfunktionen[10] == '1')
                        uebungskellner = true;

                    if (grundfunktionen[11] == '1')
                        rekorr = true;

                    if (grundfunktionen[12] == '1')
                        nureigenetische = true;

                    if (grundfunktionen[13] == '1')
                        nureigenetischeonoff = true;

                    if (grundfunktionen[14] == '1')
                        tiReservierung = true;

                    if (grundfunktionen[15] == '1')
                        grafischertischplan = true;

                    if (grundfunktionen[16] == '1')
                        showButtonKartei = true;

                    // Setting the property here has the same effect as assigning showButtonZimmer
                    // directly.
                    if (grundfunktionen[17] == '1')
                        ShowButtonZimmer = true;

                    // The brace after this line closes the length check, whatever the indentation
                    // below suggests. Everything from field 2 onwards runs for every input.
                    automatischetischzuordnung = false;
                }

                // The division is done on the long before the cast, so fractions are dropped:
                // "1250" and "1299" both give 12. A blank field gives 0.
                if(string.IsNullOrEmpty(split[2].Trim()))
                    vorgabetischnummer =(decimal) (0);
                else
                    vorgabetischnummer = (decimal)(long.Parse(split[2]) / 100);


                // A blank room field means room 0; otherwise field 1 must be an integer.
                if (string.IsNullOrEmpty(split[1].Trim()))
                { raumnummer = 0; }
                else
                { raumnummer = int.Parse(split[1]); }

                // Both short-name fields receive the same untrimmed field 3, so any surrounding
                // spaces are kept.
                bedienerkurzbez = split[3];

                bedienerkurzbez2 = split[3];

                bedienername = split[4].Trim();

                erlaubteRaumnummern = split[5].Trim();

                // Bonsteuerung is reset to 0 through its property on every construction.
                Bonsteuerung = 0;
                text1 = split[6].Trim();

                pfadangabe = clsVariablen.GetPathOfKasse(true);

        }


    }
}
