/*
 * Holds the shared working state of a Kasse session: configuration parsed from one pipe-separated
 * init string, the current command strings and their parameters, table and operator data, list
 * buffers, chip-reader serial settings, a lock timer and serial port, and references to open
 * forms. PelrivexKasseDaten is mostly a property bag, and SetInitData is its one parsing step.
 * SetInitData must run before anything reads the layout offsets, paths, flags or chip-reader
 * values it fills. The state classes and forms pass a command and its argument through Daten and
 * Daten2, and reply data through MSGBoxDaten. PelrivexKasseMessageBox keeps dialog settings and
 * shows them through frmShowMessageBox. KasseDatenArtikel holds one omListWG entry: WGKurz, WGBez
 * and a subgroup flag.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO.Ports;
using System.Timers;
using System.Drawing;

namespace AlmeDex
{
    /// <summary>
    /// Only m_kasseList and m_omlistWG are created by the constructors. ListBonierung, OMZaList,
    /// ListeBonierteArtikel and BeilagenListe stay null until a setter assigns them, so readers
    /// must check for null.
    /// </summary>
    public class PelrivexKasseDaten
    {
        /// <summary>
        /// Default exit code; it changes only through the ExitCode setter.
        /// </summary>
        private string exitCode = "EXITKEY";
        /// <summary>
        /// Starts as null, but every constructor sets it to empty, so DBoxAnmeldungDaten returns an
        /// empty string rather than null until it is assigned.
        /// </summary>
        private string m_DboxAnmeldungDaten = null;
        private DataDboxAnmeldung dataanmeldung = null;

        /// <summary>
        /// This class only stores these form and image references; callers assign them and read
        /// them back.
        /// </summary>
        private frmMaskenMain maskeMain = null;
        private Form formBringToFront = null;
        private bool isChipButtonBoniersystem = false;
        /// <summary>
        /// A fresh BonierBefehle is created for each instance, so BonierBefehleEnum is non-null
        /// until a setter replaces it.
        /// </summary>
        private BonierBefehle _bonierBefehleEnum = new BonierBefehle();
        private PelrivexKasseMessageBox m_messageboxdaten = null;
        private Image kasseImage = null;

        public DataDboxAnmeldung DataAnmeldung
        {
            get
            {
                return dataanmeldung;
            }
            set
            {
                dataanmeldung = value;
            }
        }

        public frmMaskenMain MaskeMain
        {
            get
            {
                return maskeMain;
            }
            set
            {
                maskeMain = value;
            }
        }
        public Form FormBringToFront
        {
            get
            {
                return formBringToFront;
            }
            set
            {
                formBringToFront = value;
            }
        }
        public bool IsChipButtonBoniersystem
        {
            get
            {
                return isChipButtonBoniersystem;
            }
            set
            {
                isChipButtonBoniersystem = value;
            }
        }

        public BonierBefehle BonierBefehleEnum
        {
            get
            {
                return _bonierBefehleEnum;
            }
            set
            {
                _bonierBefehleEnum = value;
            }
        }

        public PelrivexKasseMessageBox Messageboxdaten
        {
            get { return m_messageboxdaten; }
            set { m_messageboxdaten = value; }
        }

        public Image KasseImage
        {
            get
            {
                return kasseImage;
            }
            set
            {
                kasseImage = value;
            }
        }

        private string m_DboxTischplanDaten;
        public string DboxTischplanDaten
        {
            get
            {
                return m_DboxTischplanDaten;
            }
            set
            {
                m_DboxTischplanDaten = value;
            }
        }

        private DboxStart midiForm = null;
        public DboxStart MidiForm
        {
            get { return midiForm; }
            set { midiForm = value; }
        }
        private Form actualForm = null;
        public Form ActualForm
        {
            get { return actualForm; }
            set { actualForm = value; }
        }

        #region schlosstimer & schlossdaten
        private System.Windows.Forms.Timer tmSchlossTimer = null;
        public System.Windows.Forms.Timer TmSchlossTimer
        {
            get { return tmSchlossTimer; }
            set { tmSchlossTimer = value; }
        }
        private System.IO.Ports.SerialPort m_serialPortSchloss = null;
        public System.IO.Ports.SerialPort SerialPortSchloss
        {
            get { return m_serialPortSchloss; }
            set { m_serialPortSchloss = value; }
        }
        /// <summary>
        /// The lock flag, timer, serial port, Tagedatum and Gadisptinr are only stored here; this
        /// class neither starts the timer nor opens the port. Tagedatum is DateTime.MinValue until
        /// it is assigned.
        /// </summary>
        private bool m_bSchlossAktiviert = false;
        public bool SchlossAktiviert
        {
            get { return m_bSchlossAktiviert; }
            set { m_bSchlossAktiviert = value; }
        }
        private System.DateTime m_Tagedatum;
        public System.DateTime Tagedatum
        {
            get { return m_Tagedatum; }
            set { m_Tagedatum = value; }
        }
        private long m_gadisptinr;
        public long Gadisptinr
        {
            get { return m_gadisptinr; }
            set { m_gadisptinr = value; }
        }
        #endregion
        public string ExitCode
        {
            get { return exitCode; }
            set { exitCode = value; }
        }
        /// <summary>
        /// m_filenameSign and m_signStream start empty, while m_filenameSignWithoutPath starts
        /// null.
        /// </summary>
        private string m_filenameSign = string.Empty;
        private string m_filenameSignWithoutPath;
        private string m_signStream = string.Empty;

        #region Diverse Variablen
        /// <summary>
        /// Changed only by IncrBonCounter and DecrBonCounter, because BonCounter has no setter.
        /// </summary>
        private int m_boncounter = 0;
        private int m_savedKeyCode = 0;

        private bool m_bshowArtikelNummerInList = false;

        private string m_arbeitsverzeichnis;
        private string m_artikeldateipfad;
        private string m_hotelpfad;

        private string m_faname;
        private string m_hersteller;
        private string m_produktname;
        #endregion

        #region Kassendaten
        /// <summary>
        /// m_OMDaten, m_OMDaten2 and m_OMDaten3 back Daten, Daten2 and MSGBoxDaten. The last two
        /// start empty; m_OMDaten starts empty or with the constructor argument.
        /// </summary>
        private string m_OMDaten = string.Empty;
        private string m_OMDaten2 = string.Empty;
        private string m_OMDaten3 = string.Empty;
        private string m_OMKartenZuOrdnung;
        private int m_keycode = 0;
        private int m_msgboxmode = 0;
        private int m_listindex = 0;
        private long m_tischnummer = 0;
        private string m_sutisch;
        private List<string> m_kasseList = null;
        private List<string> m_omZaList = null;
        private List<KasseDatenArtikel> m_omlistWG = null;
        private List<string> m_listebonierteartikel = null;
        private List<KasseBonierung> m_listBonierung = null;
        private string m_bedienername;
        #endregion

        #region Chipleser
        /// <summary>
        /// SetInitData fills these from flag character 6 and from init fields 10 to 13.
        /// </summary>
        private bool m_chipPolling = false;
        private string m_chipleser;
        private string m_ChipLeserCom;

        private int m_ChipBaud;
        private int m_ChipDatenBit;
        #endregion

        #region TIPOS
        private string m_tipos1Zeile = string.Empty;
        private int m_tiposHauptBeilageIndex = 0;
        #endregion

        private bool m_messageempfangen = false;

        public bool m_CreateMaskOK = false;

        public bool _doNotStartGa = false;

        #region Constructors
        /// <summary>
        /// Only this constructor sets m_boniermenge, m_bedienername, m_messageempfangen and
        /// m_chipleser. With the other constructors Chipleser stays null, while Bedienername still
        /// returns empty because its getter maps null to empty.
        /// </summary>
        public PelrivexKasseDaten()
        {
            m_OMDaten = string.Empty;
            m_OMDaten2 = string.Empty;
            m_OMDaten3 = string.Empty;
            m_boniermenge = string.Empty;
            m_DboxAnmeldungDaten = string.Empty;
            m_keycode = 0;
            m_msgboxmode = 0;
            m_listindex = 0;
            m_tischnummer = 0;
            m_kasseList = new List<string>();
            m_omlistWG = new List<KasseDatenArtikel>();
            m_bedienername = string.Empty;
            m_messageempfangen = false;
            m_chipleser = string.Empty;
        }
        /// <summary>
        /// Takes the first command string as Daten; Daten2 and MSGBoxDaten start empty.
        /// </summary>
        public PelrivexKasseDaten(string daten)
        {
            m_OMDaten = daten;
            m_OMDaten2 = string.Empty;
            m_OMDaten3 = string.Empty;
            m_DboxAnmeldungDaten = string.Empty;
            m_keycode = 0;
            m_msgboxmode = 0;
            m_listindex = 0;
            m_tischnummer = 0;
            m_kasseList = new List<string>();
            m_omlistWG = new List<KasseDatenArtikel>();
        }
        /// <summary>
        /// Sets Daten and Daten2 together; MSGBoxDaten starts empty.
        /// </summary>
        public PelrivexKasseDaten(string daten, string daten2)
        {
            m_OMDaten = daten;
            m_OMDaten2 = daten2;
            m_OMDaten3 = string.Empty;
            m_DboxAnmeldungDaten = string.Empty;

            m_keycode = 0;
            m_msgboxmode = 0;
            m_listindex = 0;
            m_tischnummer = 0;
            m_kasseList = new List<string>();
            m_omlistWG = new List<KasseDatenArtikel>();
        }
        #endregion

        #region Property
        public int SaveKeyCode
        {
            get
            {
                return m_savedKeyCode;
            }
            set
            {
                m_savedKeyCode = value;
            }
        }

        /// <summary>
        /// Splits the init string on '|'. Field 0 is a string of flag characters, 1 the working
        /// directory, 2 the article file path, 3 to 6 the sign and value pairs for x and y, and 7
        /// Faname. Fields 8 and 9 are Hersteller and Produktname, 10 to 13 the chip-reader settings
        /// and 19 the card colour. Any exception, such as a missing field or a non-numeric value,
        /// is logged together with the whole input and the method returns. Values assigned before
        /// the failing step keep their new values, and the rest keep their old ones.
        /// </summary>
        public void SetInitData(string data)
        {
            try
            {
                string[] dataSplit = data.Split('|');
                m_arbeitsverzeichnis = dataSplit[1].Trim();
                m_artikeldateipfad = dataSplit[2].Trim();
                #region cfnParameter verarbeiten
                char[] cfnFahlen;
                cfnFahlen = dataSplit[0].ToCharArray();
                // Flag characters 0 to 2 set vollbild, tischnacheinerminuteverlassen and
                // autoAbmelden. Only '1' gives true; any other character gives false.
                if (cfnFahlen[0] == '1')
                    vollbild = true;
                else
                    vollbild = false;

                if (cfnFahlen[1] == '1')
                    tischnacheinerminuteverlassen = true;
                else
                    tischnacheinerminuteverlassen = false;

                if (cfnFahlen[2] == '1')
                    autoAbmelden = true;
                else
                    autoAbmelden = false;

                // Character 3 sets useHardColor and character 4 sets clsVariablen.isWeakProcessor;
                // both are read only when the flag string has more than three characters.
                if (cfnFahlen.GetLength(0) > 3)
                {
                    if (cfnFahlen[3] == '1')
                        useHardColor = true;
                    else
                        useHardColor = false;

                    if (cfnFahlen[4] == '1')
                    {
                        clsVariablen.isWeakProcessor = true;
                    }
                    else
                        clsVariablen.isWeakProcessor = false;
                }
                // Character 5 sets isEkistVk when the flag string is longer than four, and
                // character 6 sets ChipPolling when it is longer than five.
                if (cfnFahlen.GetLength(0) > 4)
                {
                    if (cfnFahlen[5] == '1')
                        isEkistVk = true;
                    else
                        isEkistVk = false;
                }
                if (cfnFahlen.GetLength(0) > 5)
                {
                    if (cfnFahlen[6] == '1')
                        ChipPolling = true;
                    else
                        ChipPolling = false;
                }
                
                #endregion
                // Each offset is divided by four with integer division and negated when its
                // preceding field is "-". For example, fields 3 to 6 of "-", "10", "+", "7" give
                // xpos = -2 and ypos = 1.
                xpos = int.Parse(dataSplit[4].Trim()) / 4;
                if(dataSplit[3].Trim() == "-")
                    xpos *= -1;
                ypos = int.Parse(dataSplit[6].Trim()) / 4;
                if(dataSplit[5].Trim() == "-")
                    ypos *= -1;
                m_faname = dataSplit[7].Trim();
                // An upper bound above 8 means at least ten fields, so indices 8 and 9 exist.
                if (dataSplit.GetUpperBound(0) > 8)
                {
                    m_hersteller = dataSplit[8].Trim();
                    m_produktname = dataSplit[9].Trim();
                }
                // Entered once there are at least twelve fields, and reads indices 10 to 13
                // untrimmed. A reader value of "A" is stored as "E". A parsed baud of 0 becomes
                // 9600, and data bits of 0 become 7.
                if (dataSplit.GetUpperBound(0) > 10)
                {
                    m_chipleser = dataSplit[10];
                    if(m_chipleser == "A") m_chipleser = "E";
                    m_ChipLeserCom = dataSplit[11];
                    m_ChipBaud = int.Parse(dataSplit[12]);
                    m_ChipDatenBit = int.Parse(dataSplit[13]);
                    if (m_ChipBaud == 0) m_ChipBaud = 9600;
                    if (m_ChipDatenBit == 0) m_ChipDatenBit = 7;
                }

                #region Kartenfarben
                // Set last, after every earlier value has been assigned. With fewer than twenty
                // fields this throws, and the catch below logs it.
                clsVariablen.ColorKarten = int.Parse(dataSplit[19].Trim());
                #endregion
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("Fehler in SetInitData: " + data + " Fehlermeldung" + ex.Message);
            }
        }
        public string Arbeitsverzeichnis
        {
            get { return m_arbeitsverzeichnis; }
            set { m_arbeitsverzeichnis = value; }
        }
        /// <summary>
        /// Strips one trailing backslash: "dir\sub\" returns "dir\sub", and "dir\\" returns "dir\".
        /// Null or empty returns an empty string.
        /// </summary>
        public string Artikeldateipfad
        {
            get
            {
                if (!string.IsNullOrEmpty(m_artikeldateipfad))
                {
                    if (m_artikeldateipfad.EndsWith(@"\"))
                    {
                        return m_artikeldateipfad.Remove(m_artikeldateipfad.LastIndexOf(@"\"));
                    }
                    else
                        return m_artikeldateipfad;
                }
                return string.Empty;
            }
            set { m_artikeldateipfad = value; }
        }
        /// <summary>
        /// für das öffnen der kasse in "vollbild" nicht vollbild
        /// </summary>
        private bool vollbild = false;
        /// <summary>
        /// für das öffnen der kasse in "vollbild" nicht vollbild
        /// </summary>
        public bool Vollbild
        {
            get { return vollbild; }
            set { vollbild = value; }
        }
        private bool autoAbmelden = false;
        public bool AutoAbmelden
        {
            get { return autoAbmelden; }
            set { autoAbmelden = value; }
        }
        /// <summary>
        /// Defaults to true, unlike the other flags, so it stays true when SetInitData does not
        /// reach flag character 3.
        /// </summary>
        private bool useHardColor = true;
        public bool UseHardColor
        {
            get { return useHardColor; }
            set { useHardColor = value; }
        }
        /// <summary>
        /// Beschriftung bei j (ja) eine [Ekist] bei n (nein)[Vertragssystem]
        /// </summary>
        private bool isEkistVk = false;
        public bool IsEkistVk
        {
            get { return isEkistVk; }
            set { isEkistVk = value; }
        }
        /// <summary>
        /// SetInitData does not set this, so it stays '\0' until assigned.
        /// </summary>
        private char sortierungNumBez;
        public char SortierungNumBez
        {
            get { return sortierungNumBez; }
            set { sortierungNumBez = value; }
        }
        private bool tischnacheinerminuteverlassen = false;
        public bool Tischnacheinerminuteverlassen
        {
            get { return tischnacheinerminuteverlassen; }
            set { tischnacheinerminuteverlassen = value; }
        }

        private int xpos = 0;
        public int Xpos
        {
            get { return xpos; }
            set { xpos = value; }
        }
        private int ypos = 0;
        public int Ypos
        {
            get { return ypos; }
            set { ypos = value; }
        }

        /// <summary>
        /// These are separate from the xpos and ypos parsed by SetInitData, and nothing in this
        /// class sets them.
        /// </summary>
        private int XposForm = 0;
        public int XposForm1
        {
            get { return XposForm; }
            set { XposForm = value; }
        }
        private int YposForm = 0;
        public int YposForm1
        {
            get { return YposForm; }
            set { YposForm = value; }
        }
        public string Faname
        {
            get { return m_faname; }
            set { m_faname = value; }
        }

        public string Hersteller
        {
            get { return m_hersteller; }
            set { m_hersteller = value; }
        }
        public string Produktname
        {
            get { return m_produktname; }
            set { m_produktname = value; }
        }

        public string Hotelpfad
        {
            get { return m_hotelpfad; }
            set { m_hotelpfad = value; }
        }

        public bool ChipPolling
        {
            get { return m_chipPolling; }
            set { m_chipPolling = value; }
        }

        public string Chipleser
        {
            get { return m_chipleser; }
            set { m_chipleser = value; }
        }
        public string ChipLeserCom
        {
            get { return m_ChipLeserCom; }
            set { m_ChipLeserCom = value; }
        }

        public int ChipBaud
        {
            get { return m_ChipBaud; }
            set { m_ChipBaud = value; }
        }

        public int ChipDatenBit
        { 
            get { return m_ChipDatenBit;}
            set { m_ChipDatenBit = value; }
        }
        #endregion

        #region Verarbeitung Befehle
        public bool ShowArtikelNummerInList
        {
            get { return m_bshowArtikelNummerInList; }
            set { m_bshowArtikelNummerInList = value; }
        }

        private string m_boniermenge = string.Empty;
        public string BonierMenge
        {
            get { return m_boniermenge; }
            set { m_boniermenge = value; }
        }
        public void IncrBonCounter()
        {
            m_boncounter++;
        }
        /// <summary>
        /// Stops at zero, so extra calls leave the counter at 0 instead of going negative.
        /// </summary>
        public void DecrBonCounter()
        {
            if (m_boncounter > 0) m_boncounter--;
        }
        public int BonCounter
        {
            get { return m_boncounter; }
        }

        /// <summary>
        /// Returns the stored name trimmed and upper-cased, so " kellner 1 " gives "KELLNER 1".
        /// Null, empty or blank input gives an empty string. The setter stores the raw value.
        /// </summary>
        public string Bedienername
        {
            get
            {
                if (!string.IsNullOrEmpty(m_bedienername))
                    return m_bedienername.Trim().ToUpper();
                else
                    return string.Empty;
            }
            set
            { m_bedienername = value; }
        }
        public bool MessageEmpfangen
        {
            get { return m_messageempfangen; }
            set { m_messageempfangen = value; }
        }

        /// <summary>
        /// Befehlsstring Parameter 1
        /// </summary>
        public string Daten
        {
            get { return m_OMDaten; }
            set { m_OMDaten = value; }
        }

        /// <summary>
        /// Befehlsstring Parameter 2
        /// </summary>
        public string Daten2
        {
            get { return m_OMDaten2; }
            set { m_OMDaten2 = value; }
        }
        /// <summary>
        /// Tastatur Keycode
        /// </summary>
        public int KeyCode
        {
            get { return m_keycode; }
            set { m_keycode = value; }
        }
        /// <summary>
        /// 0 normale MessageBox, 1 Unterbreiter, 2 Funktionentischeinzeigen, 3 FunktionenAuftische
        /// </summary>
        public int MsgBoxMode
        {
            get { return m_msgboxmode; }
            set { m_msgboxmode = value; }
        }
        /// <summary>
        /// Backed by m_OMDaten3. The state classes write this text out when answering a
        /// KasseAnforderungMBOX request.
        /// </summary>
        public string MSGBoxDaten
        {
            get { return m_OMDaten3; }
            set {m_OMDaten3 = value; }
        }
        public string OMKartenZuOrdnung
        {
            get { return m_OMKartenZuOrdnung; }
            set { m_OMKartenZuOrdnung = value; }
        }
        public int ListIndex
        {
            get { return m_listindex; }
            set { m_listindex = value; }
        }
        /// <summary>
        /// The setter replaces the list reference without copying it; clsSplitten uses this to put
        /// its saved copy back.
        /// </summary>
        public List<string> KasseList
        {
            get { return m_kasseList; }
            set { m_kasseList = value; }
        }
        public List<KasseBonierung> ListBonierung
        {
            get { return m_listBonierung; }
            set { m_listBonierung = value; }
        }
        public List<KasseDatenArtikel> omListWG
        {
            get { return m_omlistWG; }
            set { m_omlistWG = value; }
        }
        public long Tischnummer
        {
            get { return m_tischnummer; }
            set { m_tischnummer = value; }
        }
        private long m_tischnummer_funktionen = 0;
        public long Tischnummer_funktionen
        {
            get { return m_tischnummer_funktionen; }
            set { m_tischnummer_funktionen = value; }
        }

        public List<string> ListeBonierteArtikel
        {
            get { return m_listebonierteartikel; }
            set { m_listebonierteartikel = value; }
        }
        public string SuTisch
        {
            get { return m_sutisch; }
            set { m_sutisch = value; }
        }
        public List<string> OMZaList
        {
            get { return m_omZaList; }
            set { m_omZaList = value; }
        }
        #endregion

        public string Tipos1Zeile
        {
            get { return m_tipos1Zeile; }
            set { m_tipos1Zeile = value; }
        }

        public int TiposHauptBeilageIndex
        {
            get { return m_tiposHauptBeilageIndex; }
            set { m_tiposHauptBeilageIndex = value; }
        }

        private List<string> m_BeilagenListe = null;
        public List<string> BeilagenListe
        {
            get
            {
                return m_BeilagenListe;
            }
            set
            {
                m_BeilagenListe = value;
            }
        }
        public string FilenameSignWithoutPath
        {
            get
            {
                return m_filenameSignWithoutPath;
            }
            set
            {
                m_filenameSignWithoutPath = value;
            }
        }
        public string FilenameSign
        {
            get
            {
                return m_filenameSign;
            }
            set
            {
                m_filenameSign = value;
            }
        }
        public string SignStream
        {
            get
            {
                return m_signStream;
            }
            set
            {
                m_signStream = value;
            }
        }
        public string DBoxAnmeldungDaten
        {
            get
            {
                return m_DboxAnmeldungDaten;
            }
            set
            {
                m_DboxAnmeldungDaten = value;
            }
        }
    }
    /// <summary>
    /// ShowMessageBox passes only the message, the caption and the buttons to frmShowMessageBox;
    /// the icon and option values are only stored.
    /// </summary>
    public class PelrivexKasseMessageBox
    {
        private MessageBox msgbox = null;
        private MessageBoxButtons m_button;
        private MessageBoxIcon m_icon;
        private MessageBoxOptions m_option;
        private string m_message = null;
        private string m_caption = null;

        public PelrivexKasseMessageBox(string caption, string message, MessageBoxButtons button, MessageBoxIcon icon, MessageBoxOptions option)
        {
            m_caption = "Info";
            m_message = message;
            m_button = button;
            m_icon = icon;
            m_option = option;
        }

        /// <summary>
        /// Creates a new frmShowMessageBox on each call and returns the DialogResult of its modal
        /// display.
        /// </summary>
        public DialogResult ShowMessageBox()
        {
            frmShowMessageBox frm = new frmShowMessageBox(m_message, m_caption, m_button);
            return frm.ShowDialog();
        }
    }
    public class KasseDatenArtikel
    {
        private string WGkurz, WGbez;
        private bool WGUntergruppe;

        /// <summary>
        /// The parameterless form gives empty strings and false, never null.
        /// </summary>
        public KasseDatenArtikel()
        {
            WGkurz = string.Empty;
            WGbez = string.Empty;
            WGUntergruppe = false;
        }
        public KasseDatenArtikel(string wgkurz, string wgbez, bool wguntergruppe)
        {
            WGkurz = wgkurz;
            WGbez = wgbez;
            WGUntergruppe = wguntergruppe;
        }
        public string WGKurz
        {
            get { return WGkurz; }
            set { WGkurz = value; }
        }
        public string WGBez 
        {
            get { return WGbez; }
            set { WGbez = value; }
        }
        public bool WGUntergruppeVorhanden
        {
            get { return WGUntergruppe; }
            set { WGUntergruppe = value; }
        }
    }
}
