/*
 * A Windows Forms booking screen that lays itself out from device settings, connects an optional
 * chip reader, and builds its function buttons from a pipe-delimited data record. The constructor
 * sizes the position list font by screen aspect ratio and configuration, closes the serial lock
 * port, and places the window. It also installs a global keyboard hook and, depending on a
 * one-letter reader setting, creates a chip reader object. Reader events arrive off the UI thread
 * and are marshalled back with Invoke before any control is touched. InitDisplayButtons hides
 * every optional button, then reads fields 0–23 of _MKD.KasseDaten.Daten as button codes and the
 * later fields as header values, using SetButtonText to show and label each configured button from
 * the ButtonText table.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using AlmeDex;
using System.Threading;
using Microsoft.VisualBasic;
using ExtendedTextBox;
using System.Collections;
using MouseKeyboardLibrary;
using Sysbytes.ControlLibrary;



namespace AlmeDex
{
    public partial class DboxBonieren : Form
    {
        /// <summary>
        /// Device object passed to the second constructor; supplies KasseDaten (configuration,
        /// serial lock, chip settings, data record) and WS, the value handed to the kasse file
        /// calls. The parameterless constructor leaves it null.
        /// </summary>
        private PelrivexKasseDevice _MKD;
        private Button letzterSpartenButton;
        /// <summary>
        /// Taken from field 27 of the data record in InitDisplayButtons.
        /// </summary>
        private String aktPreisebene;
        
        private Color oldColor;

        /// <summary>
        /// Price and scale dialogs held by the form; they are not created in the code shown here.
        /// </summary>
        private DboxPreis showDboxPreis;
        private DboxWaage showDboxWaage;
        private Color arColor;

        private int lastIndex = 0;
        private String aktSparte = String.Empty;
        private String aktKarte = String.Empty;
        private String vglaktKarte = String.Empty;
        private String aktHauptSparte = String.Empty;
        private bool rabattAktiv = false;

        private bool isEditSelected = false;

        /// <summary>
        /// Public flags that outside code can set or read; isBonierungAktiv, isStornoAktiv and
        /// isUpDown make the keyboard hook ignore all keys while any of them is true.
        /// </summary>
        public bool isRefreshSutisch = false;

        /// <summary>
        /// While true, keyboardhook_KeyDown ignores every key, as it does for isPreiseRefreshAktiv.
        /// </summary>
        private bool isLoading = false;

        private bool isChipButtonPressed = false;
        private double chipValue = 0.0;

        private int seite = 1;

        private bool isChipButtonDisabledValueTooSmall = false;
        private bool isChipLocked = false;
        private uint vglchipbenutzer;

        private Size SizeOfPanelBeilKarte;
        private Size SizeOfbtnKarte;
        private Size SizeOfbtnBeilagen;

        private Point LocationOfPanelBeilKarte;
        private Point LocationOfbtnBeilage;
        private Point LocationOfbtnKarte;

        private bool ListScaled = false;

        private string aktKartename = String.Empty;

        private bool isSizeSaved;

        private Color vglButtonColor = Color.Black;

        private TextBox extBoxAend = null;
        private bool isAenderungWasAktiv = false;
        private bool umschalt = false;
        private bool chipPres = false;

        /// <summary>
        /// tiFassung is set by InitDisplayButtons, true only when the decoded field 24 value equals
        /// exactly 995.
        /// </summary>
        private bool isFassungsTisch = false;

        public bool isWindowShown = false;

        private int iPosIndex;
        private bool isChipStatusSent = false;
        private string aktTiPos;
        private bool isProduktInfoAktiv = false;

        public bool isBonierungAktiv = false;
        public bool isMBAktiv = false;
        private bool isPreiseRefreshAktiv = false;

        public bool isStornoAktiv = false;

        public bool isSammelnAktiv = false;

        /// <summary>
        /// Set to true by SetChipSiPassButton after a status-1 chip event has been written out.
        /// </summary>
        public bool isChipPolling = false;
        public bool isChipTimerStopped = false;
        public bool lockReadChip = false;

        private DateTime vglDateTime = DateTime.Now;
        private DateTime vglDateTimeFlags = DateTime.Now;

        private double scaleFont = 0.0;
        private double scaleY = 0.0;
        private double scaleX = 0.0;

        private String sDel = "|";
        /// <summary>
        /// Keyed lookup tables; hashTiPos is only created in the device constructor, so it stays
        /// null on the parameterless path.
        /// </summary>
        private Hashtable hashproSp = new Hashtable(); 
        private string beilproSparte = string.Empty;
        private string beilSubSparte = string.Empty;
        private string arSparteDisp = string.Empty;
        private bool arNextSite = false;
        public bool isUpDown = false;

        /// <summary>
        /// Global keyboard hook that gets key presses even when the form lacks focus;
        /// keyboardhook_KeyDown maps function keys onto the form's button handlers.
        /// </summary>
        private KeyboardHook keyboardhook;

        private bool tiFassung = false;
        
        private bool bPgm = false;
        private bool bPgmSparteClick = false;
        private SBButton btnStorePGMArtikel = null;

        private bool isFixeBeilagen = false;
        private Hashtable hashTiPos = null;
        /// <summary>
        /// Caption table indexed by button code minus one: code 1 is "Abmelden", code 12 is
        /// "Rechnung (F2)", code 30 is "MB". It has 30 entries, so codes 1 to 30 are valid.
        /// InitDisplayButtons only looks up codes that match a switch case, so other values never
        /// index this array.
        /// </summary>
        private string[] ButtonText = new string[] { "Abmelden", "Tisch:", "Konto:", "Retr:", "Lager:", "Beilagen", "Karte"
                                                   ,"Storno \n (F6)","Rabatt","?","Edit","Rechnung (F2)","Korrektur","Splitten"
                                                   ,"Bar (F3)","Wareneingang","ZW-Rechnung (F4)","Wunschbon (F4)","ZW-Bon(F9)","Chip" 
                                                   ,"CC","Sammeln","BK","PGM","Bestellvorschlag","Schank \n differenzen","MWST:"
                                                   ,"Produktinfo","man. Kartennummer","MB"};
        private bool NotRefreshPreis = false;
        private String vglSutisch = string.Empty;

        private List<SBButton> _clickBuffer;
        private int vglChipChecking = 0;
        private bool writeLogFile = false;

        /// <summary>
        /// Trimmed copy of field 28 of the data record, also shown in lblRetr.
        /// </summary>
        private string _retr;

        private bool eingabeMenge = true;

        private Panel pnView;
        private ListView lstPositionen;
        private Panel pnSparten;
        private Panel pnArtikel;
        private Panel pnFunktionen;
        private Button btnRE;
        private Button btnSammeln;
        private Button btnZwBon;
        private Button btnZwRe;
        private Button btnSplt;
        private Button btnCancel;
        private Button btnAnzg;
        private Button btn0;
        private Button btn8;
        private Button btn6;
        private Button btn5;
        private Button btn9;
        private Button btn1;
        private Button btn7;
        private Button btn2;
        private Button btn4;
        private Button btn3;
        private Button btnProduktInfo;
        private Button btnSto;
        private Panel pnAnzeige;
        private Label lblRetr;
        private Label lblTischnummer;
        private Button btnRetr;
        private Button btnTi;
        private Button btnAbmelden;
        private Button btnManChip;
        private Button btnPGM;
        private Button btnZwBonSB;
        private Button btnBK;
        private Button btnCC;
        private Button btnBestellvorschlag;
        private Panel pnBeilKarte;
        private Button btnKarte;
        private Button btnBeilagen;
        private Button btnRabatt;
        private Button btnAr;
        private Button btnEdit;
        private Button btnMwst;
        private ExtTextBox txtEingabe;
        private Button btnKomma;
        private ColumnHeader columnHeader1;
        private ColumnHeader columnHeader2;
        private ColumnHeader columnHeader3;
        private ColumnHeader columnHeader4;
        private ColumnHeader columnHeader5;
        private ColumnHeader columnHeader6;
        private ColumnHeader columnHeader7;
        private ColumnHeader columnHeader8;
        private ColumnHeader columnHeader9;
        private Klik.Windows.Forms.SizeLib.v3.SLResizer slResizer1;
        private Label lblBediener;
        private Label lblGastname;
        private Label lblGastKurz;
        private Label lblTagesdatum;
        private Button btnDown;
        private Button btnUp;
        private Label lblSuTisch;
        private Label lblEingabeOK;
        private Button btnPlusMinus;
        private System.Windows.Forms.Timer tmTg;
        private Button btnZwReSB;
        private Panel pnEdit;
        private Button button4;
        private Button button3;
        private Button button2;
        private Button btnBackSpace;
        private Button btnSpace;
        private Button btnUmschalt;
        private Button btnM;
        private Button btnN;
        private Button btnB;
        private Button btnV;
        private Button btnC;
        private Button btnX;
        private Button btnY;
        private Button btnP;
        private Button btnO;
        private Button btnI;
        private Button btnU;
        private Button btnZ;
        private Button btnT;
        private Button btnR;
        private Button btnE;
        private Button btnW;
        private Button btnQ;
        private Button btnL;
        private Button btnK;
        private Button btnJ;
        private Button btnH;
        private Button btnG;
        private Button btnF;
        private Button btnD;
        private Button btnS;
        private Button btnA;
        private Label label1;
        private Button btnEditPlusMinus;
        private Button button5;
        private Button button6;
        private Button button7;
        private Button button8;
        private Button button9;
        private Button button10;
        private Button button11;
        private Button button12;
        private Button button13;
        private Button button14;
        private ExtTextBox txtEditBez;
        private Label label4;
        private ExtTextBox txtEditPreis;
        private Label lblEditPreis;
        private ExtTextBox txtEditMenge;
        private Label label2;
        private ExtTextBox txtEditRetr;
        private Button btnEditOK;
        private Button btnEditAbbrechen;
        private Button btnEditRetrLoeschen;
        private Button btnEditSplitten;
        private Button btnEditZimmer;
        private Button btnEditClear;
        private Label label5;
        private ComboBox cboEditPreis;
        private Button button16;
        private Button button19;
        private Button button18;
        private Button btnEditKomma;
        private Label lblEditRest;
        private Label lblRest;
        private Button btnSchließen;
        private Panel pnInfo;
        private System.Windows.Forms.Timer tgChipleser;
        private Label lblChip;
        private System.Windows.Forms.Timer tmClickBuffer;
        private ListView lstMBDisp;
        private ColumnHeader Menge;
        private ColumnHeader Bez;
        private Panel pnMBDisp;
        private SBButton btnMBOk;
        private SBButton btnMBCancel;
        private Button btnMBDisp;
        private Button btnAltTab;
        private Label lblGastname2;
        private Label lblGastKurz2;

        private IContainer components = null;
        /// <summary>
        /// Constructor without a device: _MKD stays null. It starts on the "REST" card and calls
        /// DisplaySparten with false.
        /// </summary>
        public DboxBonieren()
        {
            this.InitializeComponent();
            this.aktKarte = "REST";
            this.DisplaySparten(aktKarte , false);
        }

        public DboxBonieren(PelrivexKasseDevice mkd)
        {
            // Switched off ahead of InitializeComponent, so the 120 dpi layout is not scaled by
            // Windows Forms.
            if (clsVariablen.is120dpi) this.AutoScaleMode = AutoScaleMode.None;
            this._MKD = mkd;
            this.InitializeComponent();

            Screen scr = Screen.PrimaryScreen;
            int sWidth = scr.Bounds.Width;
            int sHeight = scr.Bounds.Height;
            // A width/height ratio of 1.5 or more selects the smaller list font. For example,
            // 1920x1080 gives 1.78 and 9 pt. 1280x1024 gives 1.25 and 11 pt, unless IsWin7Version
            // forces 9 pt.
            double sRatio = (double)sWidth / (double)sHeight;
            if (sRatio >= 1.5 || clsVariablen.IsWin7Version())
            {
                lstPositionen.Font = new System.Drawing.Font("Sans Serif", 9.0f,
                    System.Drawing.FontStyle.Regular);
            }
            else
            {
                lstPositionen.Font = new System.Drawing.Font("Sans Serif", 11.0f,
                    System.Drawing.FontStyle.Regular);
            }

            // A positive configured size overrides both ratio-based choices; zero or less keeps
            // them.
            if (clsVariablen.FontSizeListView > 0)
            {
                lstPositionen.Font = new System.Drawing.Font("Sans Serif", clsVariablen.FontSizeListView,
                    System.Drawing.FontStyle.Regular);
            }

            // The edit panel is placed and sized in fixed pixels, after InitializeComponent, so
            // the designer values are replaced.
            this.pnEdit.Location = new Point(0, 413);
            this.pnEdit.Size = new Size(1020, 355);

            // Registers this form with the device data as the one to bring to the front.
            this._MKD.KasseDaten.FormBringToFront = this;
            // While this form is open, the serial lock port is closed and its polling timer is
            // stopped.
            if (this._MKD.KasseDaten.SchlossAktiviert)
            {
                if (this._MKD.KasseDaten.SerialPortSchloss.IsOpen) this._MKD.KasseDaten.SerialPortSchloss.Close();
                this._MKD.KasseDaten.TmSchlossTimer.Enabled = false;
            }
            this.BackColor = clsVariablen.FormBackColor; 
            pnFunktionen.BackColor = clsVariablen.FormBackColor; 
            Color aktColor = Color.Cyan;
            Color actColor = Color.Black;

            if (!_MKD.KasseDaten.UseHardColor) aktColor = Color.PaleTurquoise;

            // The two GetColors results are what end up on btnBeilagen. The Cyan/PaleTurquoise and
            // Black values set above are replaced before use.
            aktColor = GetColors(clsVariablen.ColorKarten).BackColor;
            actColor = GetColors(clsVariablen.ColorKarten).ForeColor;

            this.btnBeilagen.BackColor = aktColor;
            this.btnBeilagen.ForeColor = actColor;
            hashTiPos = new Hashtable();

            // The window is placed at the device's configured origin; the Vollbild setting then
            // decides between maximized and normal.
            this.Location = new Point(this._MKD.KasseDaten.Xpos, this._MKD.KasseDaten.Ypos);

            if (this._MKD.KasseDaten.Vollbild) this.WindowState = FormWindowState.Maximized;
            else this.WindowState = FormWindowState.Normal;

            double xScale = clsVariablen.XScale;
            double yScale = clsVariablen.YScale;

            // Default caption with a real line break; SetButtonText replaces it with the
            // ButtonText entry if code 8 is configured.
            this.btnSto.Text = "Storno" + System.Environment.NewLine + "(F6)";

            // The hook is created and wired here but not started; it only delivers keys after
            // Start is called.
            keyboardhook = new KeyboardHook();
            keyboardhook.KeyDown += new KeyEventHandler(keyboardhook_KeyDown);

            // When the schweiz setting is on, the decimal key types a period.
            if (clsVariablen.schweiz) this.btnKomma.Text = ".";
            clsVariablen.forceRefreshBonierungen = false;
            if (clsVariablen.ShowAltTab) this.btnAltTab.Visible = true;
            else this.btnAltTab.Visible = false;

            // The trimmed reader letter chooses the chip hardware. "G", an empty value or any
            // unknown letter creates no reader object here.
            switch (_MKD.KasseDaten.Chipleser.Trim())
            {
                case "G":
                    break;
                case "M":
                    // The Microtronic reader gets AccKey and AccCode joined by a comma, plus the
                    // configured COM port.
                    clsVariablen.m_mprChipLeser = new clsMprChipMicrotronic(clsVariablen.AccKey + ',' + clsVariablen.AccCode, this._MKD.KasseDaten.ChipLeserCom, this._MKD);

                    // If no reader is found, the Chipleser setting is cleared so later code sees
                    // no reader. The user is told, btnZwBon is disabled, and the MidiForm message
                    // label is cleared.
                    if (!clsVariablen.m_mprChipLeser.MprReaderFound)
                    {
                        this._MKD.KasseDaten.Chipleser = string.Empty;
                        WriteLog.WriteLogFile("Chipleser Microtronic wurde nicht gefunden");
                        this.ShowChipMessageBox("Chip-Reader von Microtronic wurde nicht gefunden!");
                        this.btnZwBon.Enabled = false;
                        this._MKD.KasseDaten.MidiForm.SetLabelMessage(string.Empty);
                    }
                    break;
                case "E":
                    clsVariablen.m_ChipEvis = new clsChipEvis(this._MKD.KasseDaten.ChipLeserCom, this._MKD.KasseDaten.ChipBaud, this._MKD.KasseDaten.ChipDatenBit, this._MKD);
                    this._MKD.KasseDaten.MidiForm.SetLabelMessage(string.Empty);
                    break;
                case "S":
                    clsVariablen.m_ChipSipass = new clsChipSipass(this._MKD.KasseDaten.ChipLeserCom, this._MKD.KasseDaten.ChipBaud, this._MKD.KasseDaten.ChipDatenBit, this._MKD);
                    // Both events are subscribed only when the object exists. They arrive on the
                    // reader's side, so their handlers marshal to the UI thread.
                    if (clsVariablen.m_ChipSipass != null)
                    {
                        clsVariablen.m_ChipSipass.ChipSipassEvent += new KassePelrivexChipSipassHandler(m_ChipSipass_ChipSipassEvent);
                        clsVariablen.m_ChipSipass.ChipSipassNoChipEvent +=new EventHandler(m_ChipSipass_ChipSipassNoChipEvent);
                    }
                    this._MKD.KasseDaten.MidiForm.SetLabelMessage(string.Empty);
                    break;
                default:
                    break;
            }

            // Stores the screen position of the article panel. For example, Xpos 100 with
            // pnArtikel at X 479 gives XposForm1 579.
            this._MKD.KasseDaten.XposForm1 = this._MKD.KasseDaten.Xpos + this.pnArtikel.Location.X;
            this._MKD.KasseDaten.YposForm1 = this._MKD.KasseDaten.Ypos + this.pnArtikel.Location.Y;
        }

        #region ChipSipassEvent
        /// <summary>
        /// Called when the Sipass reader reports that no chip is present. Invoke runs
        /// SetChipSipassNoChipPresent on the UI thread and blocks until it finishes.
        /// </summary>
        private void m_ChipSipass_ChipSipassNoChipEvent(object sender, EventArgs e)
        {
            EventHandler handler = new EventHandler(SetChipSipassNoChipPresent);
            this.Invoke(handler, new object[] { sender, e });
        }

        private void SetChipSipassNoChipPresent(object o, EventArgs e)
        {
            // Chip and guest labels are cleared only while btnZwBon is disabled; otherwise the
            // displayed chip data stays.
            if (!this.btnZwBon.Enabled)
            {
                this.lblChip.Text = String.Empty;
                this.lblGastname.Text = String.Empty;
                this.lblGastKurz.Text = String.Empty;
            }
        }

        /// <summary>
        /// Only status 1 is passed to the UI thread; any other status is ignored. Exceptions,
        /// including an Invoke failure while the form is closing, are logged instead of reaching
        /// the reader.
        /// </summary>
        void m_ChipSipass_ChipSipassEvent(object o, KassePelrivexChipSipassArgs e)
        {
            try
            {
                if (e._status == 1)
                {
                    KassePelrivexChipSipassHandler handler = new KassePelrivexChipSipassHandler(SetChipSiPassButton);
                    this.Invoke(handler, new object[] { o, e });
                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new Object(), new LogFileArgs(ex, "m_ChipSipass-Event", ex.Message, "DboxBonieren"));
            }
        }

        /// <summary>
        /// Runs on the UI thread. Polling is stopped first, so no further chip events arrive while
        /// this status is handled.
        /// </summary>
        private void SetChipSiPassButton(object sender, KassePelrivexChipSipassArgs e)
        {
            try
            {
                clsVariablen.m_ChipSipass.StopPolling();
                if (e._status == 1)
                {
                    this.isChipPolling = true;
                    // Writes the reader's payload as a CHIPSTATUS entry for this device's WS, then
                    // marks the form as having a polled chip.
                    KassePelrivexFilePCOM.WriteKasseFile("CHIPSTATUS", e._uebergabe, this._MKD.WS);
                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new Object(), new LogFileArgs(ex, "m_ChipSipass-SetChipSipassButton", ex.Message, "DboxBonieren"));
            }
        }


        #endregion

        /// <summary>
        /// Key presses are dropped when a code mask file exists for this WS, while any busy flag is
        /// set, or when the hook is stopped. F6, Escape, F4, F3 and F2 stop the hook before calling
        /// their handler, so one press cannot trigger the action twice. F9 restarts the hook after
        /// its handler. All other keys do nothing.
        /// </summary>
        private void keyboardhook_KeyDown(object sender, KeyEventArgs e)
        {
            if (KassePelrivexFilePCOM.CheckCodeMaskeFile(_MKD.WS)) return;
            if (this.isBonierungAktiv || this.isStornoAktiv || this.isUpDown || this.isPreiseRefreshAktiv ||
                this.isLoading) return;
            if (!this.keyboardhook.IsStarted) return;
            if (e.KeyCode == System.Windows.Forms.Keys.F6)
            {
                this.keyboardhook.Stop();
                this.btnSto_Click(this.btnSto, new EventArgs());
            }
            if (e.KeyCode == System.Windows.Forms.Keys.Escape)
            {
                this.keyboardhook.Stop();
                this.btnPushButton_Click(this.btnAbmelden, new EventArgs());
            }
            if (e.KeyCode == System.Windows.Forms.Keys.F9)
            {
                this.btnPushButton_Click(this.btnZwBon, new EventArgs());
                keyboardhook.Start();
            }
            if (e.KeyCode == System.Windows.Forms.Keys.F4)
            {
                this.keyboardhook.Stop();
                this.btnPushButton_Click(this.btnZwRe, new EventArgs());
            }
            if (e.KeyCode == System.Windows.Forms.Keys.F3)
            {
                this.keyboardhook.Stop();
                this.btnPushButton_Click(this.btnSplt, new EventArgs());
            }
            if (e.KeyCode == System.Windows.Forms.Keys.F2)
            {
                this.keyboardhook.Stop();
                this.btnPushButton_Click(this.btnRE, new EventArgs());
            }
        }

        /// <summary>
        /// Mirrors the layout. With lefthanded true, the display, list, function and info panels
        /// move to x 550 and the article and Sparten panels to x 2. With false, they swap to x 2
        /// and x 479, and the header buttons and labels are repositioned to match.
        /// </summary>
        private void SwitchAnzeigeToRightOrLeft(bool lefthanded)
        {
            int x = 550;
            if (lefthanded)
            {
                this.pnAnzeige.Location = new System.Drawing.Point(x,2);
                this.pnView.Location = new System.Drawing.Point(x, 64);
                this.pnFunktionen.Location = new Point(x, 351);
                this.pnInfo.Location = new System.Drawing.Point(x, 309);
                this.pnArtikel.Location = new System.Drawing.Point(2, 164);
                this.pnSparten.Location = new System.Drawing.Point(2, 3);
                this.btnAbmelden.Location = new System.Drawing.Point(376, 10);
                this.btnTi.Location = new System.Drawing.Point(281, 10);
                this.btnRetr.Location = new System.Drawing.Point(113, 10);
                this.lblTischnummer.Location = new System.Drawing.Point(232,25);
                this.lblRetr.Location = new System.Drawing.Point(23, 25);
                this.lblTagesdatum.Location = new System.Drawing.Point(11, 4);

            }
            else
            {
                this.pnAnzeige.Location = new System.Drawing.Point(2,2);
                this.pnView.Location = new System.Drawing.Point(2,64);
                this.pnFunktionen.Location = new Point(2,351);
                this.pnInfo.Location = new System.Drawing.Point(2,309);
                this.pnArtikel.Location = new System.Drawing.Point(479,164);
                this.pnSparten.Location = new System.Drawing.Point(479,3);
                this.btnAbmelden.Location = new System.Drawing.Point(7,10);
                this.btnTi.Location = new System.Drawing.Point(91, 10);
                this.btnRetr.Location = new System.Drawing.Point(251, 10);
                this.lblTischnummer.Location = new System.Drawing.Point(162, 25);
                this.lblRetr.Location = new System.Drawing.Point(355,25);
                this.lblTagesdatum.Location = new System.Drawing.Point(373,4);
            }
        }

        /// <summary>
        /// Resets the optional buttons before InitDisplayButtons re-shows the configured ones. All
        /// are hidden except btnKarte, which stays visible but disabled until code 7 appears.
        /// </summary>
        private void SetDisplayButtonsVisible()
        {
            this.btnTi.Visible = false;
            this.btnRetr.Visible = false;
            this.btnEdit.Visible = false;
            this.btnBeilagen.Visible = false;
            this.btnKarte.Enabled = false;
            this.btnRE.Visible = false;
            this.btnZwRe.Visible = false;
            this.btnSplt.Visible = false;
            this.btnZwBon.Visible = false;
            this.btnSto.Visible = false;
            this.btnRabatt.Visible = false;
            this.btnBestellvorschlag.Visible = false;
            this.btnCC.Visible = false;
            this.btnBK.Visible = false;
            this.btnSammeln.Visible = false;
            this.btnPGM.Visible = false;
            this.btnMwst.Visible = false;
            this.btnProduktInfo.Visible = false;
            this.btnZwBonSB.Visible = false;
            this.btnZwReSB.Visible = false;
            this.btnAr.Visible = false;
            this.btnManChip.Visible = false;
            btnMBDisp.Visible = false;
        }
        /// <summary>
        /// The data record must have at least 33 pipe-separated fields, because index 32 is read.
        /// pos records how far parsing got, so a logged exception shows the last step reached. Any
        /// failure stops processing at that point; buttons already set keep their state.
        /// </summary>
        private void InitDisplayButtons()
        {
            String[] daten;
            int pos = 0;
            this.SetDisplayButtonsVisible();
            pos = 1;
            this.rabattAktiv = false;
            pos = 2;
            try
            {
                daten = _MKD.KasseDaten.Daten.Split('|');

                pos = 3;
                // Card short name, looked up in tabKarten after the button loop.
                String Karte = daten[29];

                pos = 4;
                lblGastname2.Text = String.Empty;
                lblGastKurz2.Text = String.Empty;
                lblGastKurz.Text = String.Empty;
                pos = 8;
                lblGastname.Text = String.Empty;

                lblGastKurz2.Text = daten[25];
                lblGastname2.Text = daten[26];
                pos = 9;
                aktPreisebene = daten[27];
                pos = 10;
                this._retr = daten[28].Trim();
                pos = 11;
                lblRetr.Text = _retr;
                pos = 12;
                // Field 24 is parsed as a decimal and divided by 100, then rounded to two places.
                // For example, "1250" gives 12.50, shown with two decimals. Parsing and formatting
                // both use the current culture.
                decimal tiNr = Math.Round(decimal.Parse(daten[24]) / new decimal(100), 2);
                lblTischnummer.Text = String.Format("{0:F2}", tiNr);
                pos = 13;
                if (tiNr == 995) this.tiFassung = true;
                else this.tiFassung = false;
                pos = 14;
                lblTagesdatum.Text = clsHelpFunc.GetDateFromString(daten[30]).ToShortDateString();
                pos = 15;
                lblBediener.Text = daten[31];
                pos = 16;
                this.btnMwst.Text = "Mwst: " + daten[32];
                pos = 17;

                int index = 0;
                pos = 18;
                // Fields 0 to 23 each hold a button code from 1 to 30, and index is that code
                // minus one into ButtonText. A non-numeric field throws a FormatException, which
                // is caught and logged below and skips the remaining fields. Several codes map to
                // the same button, so a later field overwrites the text and tag of an earlier one.
                for (int i = 0; i < 24; i++)
                {
                    index = int.Parse(daten[i]) - 1;
                    pos = 19;
                    switch (int.Parse(daten[i]))
                    {
                        case 1:
                            
                            this.SetButtonText(this.btnAbmelden,index);
                            pos = 20;
                            break;
                        case 2:
                            
                            this.SetButtonText(this.btnTi,index);
                            pos = 21;
                            break;
                        case 3:
                            
                            this.SetButtonText(this.btnTi,index);
                            pos = 22;
                            break;
                        case 4:
                            
                            this.SetButtonText(this.btnRetr,index);
                            pos = 23;
                            break;
                        case 5:
                            
                            this.SetButtonText(this.btnRetr,index);
                            pos = 24;
                            break;
                        case 6:
                            
                            // Besides labelling btnBeilagen, code 6 applies the card colours from
                            // GetColors again, as the constructor does.
                            this.SetButtonText(this.btnBeilagen,index);
                            pos = 25; 

                            Color aktColor = Color.Cyan;
                            Color actColor = Color.Black;

                            if (!_MKD.KasseDaten.UseHardColor) aktColor = Color.PaleTurquoise;

                            aktColor = GetColors(clsVariablen.ColorKarten).BackColor;
                            actColor = GetColors(clsVariablen.ColorKarten).ForeColor;

                            this.btnBeilagen.BackColor = aktColor;
                            this.btnBeilagen.ForeColor = actColor;
                            break;
                        case 7:
                            
                            this.SetButtonText(this.btnKarte,index);
                            this.btnKarte.Enabled = true;
                            pos = 26;
                            break;
                        case 8:
                            
                            this.SetButtonText(this.btnSto,index);
                            pos = 27;
                            break;
                        case 9:
                            
                            this.SetButtonText(this.btnRabatt,index);
                            // Rabatt is treated as active only when code 9 appears in one of the
                            // 24 fields.
                            this.rabattAktiv = true;
                            pos = 28;
                            break;
                        case 10:
                            
                            this.SetButtonText(this.btnAr,index);
                            pos = 29;
                            break;
                        case 11:
                            
                            this.SetButtonText(this.btnEdit,index);
                            pos = 30;
                            break;
                        case 12:
                            
                            this.SetButtonText(this.btnRE,index);
                            pos = 31;
                            break;
                        case 13:
                            
                            this.SetButtonText(this.btnRE,index);
                            pos = 32;
                            break;
                        case 14:
                            
                            // Code 14 depends on where it sits: at field 15 it labels btnSammeln,
                            // anywhere else btnSplt.
                            if(i == 15)
                            {
                                this.SetButtonText(this.btnSammeln,index);
                                pos = 33;
                            }
                            else
                            {
                                this.SetButtonText(this.btnSplt,index);
                                pos = 34;
                            }
                            break;
                        case 15:
                            
                            this.SetButtonText(this.btnSplt,index);
                            pos = 35;
                            break;
                        case 16:
                            
                            this.SetButtonText(this.btnSplt,index);
                            pos = 36;
                            break;
                        case 17:
                            
                            // Code 17 in field 12 goes to the small btnZwReSB with the short
                            // caption "ZW-R"; elsewhere it labels btnZwRe.
                            if (i == 12)
                            {
                                this.SetButtonText(this.btnZwReSB,index);
                                this.btnZwReSB.Text = "ZW-R";
                                pos = 37;
                            }
                            else this.SetButtonText(this.btnZwRe,index);
                            pos = 38;
                            break;
                        case 18:
                            
                            this.SetButtonText(this.btnZwRe,index);
                            pos = 39;
                            break;
                        case 19:
                            // Code 19 in field 17 goes to the small btnZwBonSB with the short
                            // caption "ZW-B"; elsewhere it labels btnZwBon.
                            if (i == 17)
                            {
                                this.SetButtonText(this.btnZwBonSB,index);
                                this.btnZwBonSB.Text = "ZW-B";
                                pos = 40;
                            }
                            else
                            {
                                this.SetButtonText(this.btnZwBon,index);
                                pos = 41;
                            }
                            break;
                        case 20:
                            
                            this.SetButtonText(this.btnZwBon,index);
                            pos = 42;
                            break;
                        case 21:
                            
                            this.SetButtonText(this.btnCC,index);
                            pos = 43;
                            break;
                        case 22:
                            this.SetButtonText(this.btnSammeln,index);
                            pos = 44;
                            break;
                        case 23:
                            
                            this.SetButtonText(this.btnBK,index);
                            pos = 45;
                            break;
                        case 24:
                            this.SetButtonText(this.btnPGM,index);
                            pos = 46;
                            break;
                        case 25:
                            this.SetButtonText(this.btnBestellvorschlag,index);
                            pos = 47;
                            break;
                        case 26:
                            this.SetButtonText(this.btnBestellvorschlag,index);
                            pos = 48;
                            break;
                        case 27:
                            this.SetButtonText(this.btnMwst,index);
                            pos = 49;
                            break;
                        case 28:
                            this.SetButtonText(this.btnProduktInfo,index);
                            pos = 50;
                            break;
                        case 29:
                            this.SetButtonText(this.btnZwBonSB,index);
                            pos = 51;
                            break;
                        case 30:
                            this.SetButtonText(this.btnMBDisp,index);
                            pos = 53;
                            break;
                        default:
                            break;
                    }
                }
                if (clsVariablen.tabKarten != null)
                {
                    // Single quotes in the card name are doubled for the DataTable filter. The
                    // LIKE has no wildcards, so it matches names equal to Karte. Only the first
                    // matching row is used. With no match, aktKarte and aktKartename keep their
                    // previous values.
                    DataRow[] rows = clsVariablen.tabKarten.Select("kkurz LIKE '" + Karte.Replace("'", "''") + "'");
                    pos = 5;
                    if (rows != null)
                    {
                        if (rows.Length > 0)
                        {
                            DataRow row = rows[0];
                            pos = 6;
                            this.aktKarte = row["kkurz"].ToString();
                            this.aktKartename = row["kname"].ToString() + System.Environment.NewLine + row["kname2"].ToString();
                            pos = 7;
                        }
                    }
                }

                this.btnMwst.Text ="Mwst: " + daten[32];
                pos = 53;
                // The card name built above holds kname and kname2 on two lines, so this button
                // shows three lines.
                this.btnKarte.Text = "Karte" + System.Environment.NewLine + aktKartename;
                pos = 54;

            }
            catch (NullReferenceException exc) 
            {
                WriteLog.OnLogFileEvent(new Object(), new LogFileArgs(exc, "InitDisplayButtons NullReferenceExeption", exc.Message + "Position: " + pos.ToString(), "DboxBonieren"));
            }
            catch (Exception ex) 
            {
                WriteLog.OnLogFileEvent(new Object(), new LogFileArgs(ex, "InitDisplayButtons", ex.Message + "Position: " + pos.ToString(), "DboxBonieren"));
            }
        }

        /// <summary>
        /// Makes the button visible, sets its caption to ButtonText[nummer], and stores nummer+1 in
        /// Tag, which is the original button code. For example, nummer 7 shows the Storno caption
        /// with Tag "8".
        /// </summary>
        private void SetButtonText(Button btn, int nummer)
        {
            int index = nummer + 1;
            btn.Visible = true;
            btn.Text = ButtonText[nummer];
            btn.Tag = index.ToString();

        }



    }
}
