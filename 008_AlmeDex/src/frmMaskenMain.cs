using System;
using System.Drawing;
using System.IO;
using System.IO.Ports;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using AlmeDex.Schloesser;
using Splash = AlmeDex.SplashScreen.SplashScreen;

namespace AlmeDex
{
    /// <summary>
    /// The front-end's main window. Its start reads the settings (maske.ini and param.ini in the
    /// current folder, which is the till folder), takes the back end's start line (SetInitData: the
    /// working folder in field 1, the article folder in field 2), loads the back end's files,
    /// starts the back end if it isn't running (clsCheckKasse), then polls code-maske&lt;ws&gt;.txt,
    /// handing each instruction to the PelrivexKasseDevice, and ends when the back end stops. It
    /// also runs the key lock of a login (InitSerialSchloss).
    /// </summary>
    public class frmMaskenMain : Form
    {
        /// <summary>
        /// The key code last handed on to the back end (vglCode) and the last one the lock read
        /// (sCode); "0" is no key.
        /// </summary>
        public static string vglCode = "0";
        public static string sCode = "0";

        private readonly clsReadIni ini;
        private readonly PelrivexKasseDevice device;
        private readonly System.Windows.Forms.Timer tmCodeMaske = new System.Windows.Forms.Timer();
        private readonly System.Windows.Forms.Timer tmCheckKasse = new System.Windows.Forms.Timer();
        private InterfaceSchloss schloss;

        public frmMaskenMain(string ws, string initData)
        {
            Thread splash = new Thread(Splash.ShowSplashScreen);
            splash.Start();
            for (int i = 0; i < 100 && !Application.OpenForms.OfType<SplashScreen.SplashScreenForm>().Any(); i++)
                Thread.Sleep(20);
            Splash.UdpateStatusText("Einstellungen werden gelesen");
            WriteLog.LogFileHandler += (o, e) => WriteLog.WriteLogFile(e);
            ini = new clsReadIni("maske.ini");
            if (string.IsNullOrEmpty(ws))
                ws = ini.WSArray[0];
            PelrivexKasseDaten daten = new PelrivexKasseDaten();
            if (initData != null)
                daten.SetInitData(initData);
            clsVariablen.Path = daten.Arbeitsverzeichnis ?? string.Empty;
            // The till's folder (param.ini, kassa.exe, WS<ws>\prstart.bew, the screen report's files) is the
            // current folder, written as Windows does, so that GetPathOfKasse finds its end.
            clsVariablen.curExePath = Environment.CurrentDirectory + "\\" + Path.GetFileName(Application.ExecutablePath);
            clsVariablen.Workstation = WriteLog.Workstation = ws;
            clsVariablen.HeaderList = ini.HeaderList;
            clsVariablen.FontSizeListView = ini.FontSize;
            clsVariablen.LogWaiterKey = ini.Logwaiterkey == 1;
            clsVariablen.UseOldAddimatVersion = ini.UseOldAddimatVersion;
            clsVariablen.AccKey = ini.AccKey;
            clsVariablen.AccCode = ini.AccCode;
            daten.ShowArtikelNummerInList = ini.ShowArtikelNummerInList;
            clsReadParamPsqlIni param = new clsReadParamPsqlIni(clsVariablen.GetPathOfKasse(false) + "param.ini");
            clsVariablen.IsPsqlData = param.PsqlInUse;
            clsVariablen.PsqlServer = param.SqlServer;
            clsVariablen.PsqlDatabase = param.SqlDatenbank;

            Splash.UdpateStatusText("Artikel werden geladen");
            string artikel = daten.Artikeldateipfad.Length > 0 ? daten.Artikeldateipfad + "\\" : clsVariablen.GetPath;
            clsHelpFunc.LoadArtikel(artikel + "artikel.txt");
            clsHelpFunc.LoadKarten(artikel + "karten.txt");
            clsHelpFunc.LoadFarben(artikel + "farben.txt");
            clsHelpFunc.LoadChipDetails(artikel + "chipdetails.txt");
            clsHelpFunc.LoadZimmerToDataTable(clsVariablen.GetPath + "ganamezi" + ws + ".txt");
            clsHelpFunc.GetColorFromFile();

            daten.MaskeMain = this;
            KassePelrivexFilePCOM.FrmOM = this;
            device = new PelrivexKasseDevice(ws, daten);
            daten.MidiForm = new DboxStart();
            daten.MidiForm.TopLevel = false;
            daten.MidiForm.FormBorderStyle = FormBorderStyle.None;
            daten.MidiForm.Dock = DockStyle.Fill;
            Controls.Add(daten.MidiForm);
            daten.MidiForm.Show();
            Text = "Maske WS " + ws;
            ClientSize = new Size(1024, 768);
            if (daten.Vollbild)
                WindowState = FormWindowState.Maximized;
            StartPosition = FormStartPosition.Manual;
            Location = new Point(daten.Xpos, daten.Ypos);
            if (!clsVariablen.DoNotCheckKasseStart)
                clsCheckKasse.StartKasseIfNotRunning(ws);
            device.PowerOn();
            tmCodeMaske.Interval = 100;
            tmCodeMaske.Tick += new EventHandler(tmCodeMaske_Tick);
            tmCheckKasse.Interval = 2000;
            tmCheckKasse.Tick += new EventHandler(tmCheckKasse_Tick);
            Splash.CloseSplashScreen();
            // Mono's window system is not safe for two window threads at once: the main window's
            // message loop starts once the splash screen's has ended.
            splash.Join(5000);
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            tmCodeMaske.Enabled = true;
            tmCheckKasse.Enabled = true;
        }

        /// <summary>Ends the front-end once the back end has stopped.</summary>
        private void tmCheckKasse_Tick(object sender, EventArgs e)
        {
            if (clsCheckKasse.EndMaskeIfKasseNotRunning(device.WS, this, false))
                Close();
        }

        /// <summary>
        /// Reads a waiting instruction file and hands it on from the message queue: a dialog that
        /// an instruction opens is modal, and as the timer's tick has returned (Mono fires no tick
        /// while one runs), the instructions that fill or answer the dialog are handled inside it.
        /// </summary>
        private void tmCodeMaske_Tick(object sender, EventArgs e)
        {
            string file = clsVariablen.GetPath + "code-maske" + device.WS + ".txt";
            if (!File.Exists(file))
                return;
            try
            {
                string[] inst = KassePelrivexFilePCOM.ReadKasseFile(file, device.WS, device);
                if (inst[0] != "KEINEDATEI" && inst[0] != "FILESPERRE")
                    BeginInvoke((Action)(() => HandleInstruction(inst)));
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(this, new LogFileArgs(ex, "tmCodeMaske_Tick", ex.Message, "frmMaskenMain"));
            }
        }

        private void HandleInstruction(string[] inst)
        {
            try
            {
                device.HandleInstruction(inst[0], inst[1]);
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(this, new LogFileArgs(ex, "HandleInstruction", ex.Message, "frmMaskenMain"));
            }
        }

        /// <summary>
        /// Opens the key lock of the login data: the lock class named in its field 1, on the port
        /// that maske.ini's COM= names (else "COM" and the login data's port), read every
        /// TIMEOUTSCHLOSS ms by TmSchlossTimer.
        /// </summary>
        public void InitSerialSchloss(DataDboxAnmeldung addb)
        {
            PelrivexKasseDaten daten = device.KasseDaten;
            if (daten.SerialPortSchloss != null)
            {
                daten.TmSchlossTimer.Enabled = false;
                daten.SerialPortSchloss.Close();
            }
            SerialPort port = new SerialPort(ini.ComPort.Length > 0 ? ini.ComPort : "COM" + addb.Com);
            if (addb.Baud > 0)
                port.BaudRate = addb.Baud;
            port.DataBits = addb.Databit;
            port.Parity = addb.Paritaet;
            if (addb.Stopbit != StopBits.None)
                port.StopBits = addb.Stopbit;
            switch (addb.Schloss.ToUpper())
            {
                case "AUSTROMAT": schloss = new clsSchlossAustromat(port); break;
                case "ADDIMAT":
                    schloss = clsVariablen.UseOldAddimatVersion ? (InterfaceSchloss)new clsSchlossAddimatAssi_alt(port) : new clsSchlossAddimatAssi(port);
                    break;
                case "GARVOVAN": schloss = new clsSchlossGarvovan(port); break;
                case "TAGKEY": schloss = new clsSchlossTagKey(port); break;
                case "WMF": schloss = new clsSchlossWMFneu(port); break;
                case "DIALOCK": schloss = new clsSchlossDialock(port); break;
                default: throw new ArgumentException("Unbekanntes Schloss: " + addb.Schloss);
            }
            daten.SerialPortSchloss = port;
            if (daten.TmSchlossTimer == null)
            {
                daten.TmSchlossTimer = new System.Windows.Forms.Timer();
                daten.TmSchlossTimer.Tick += new EventHandler(TmSchlossTimer_Tick);
            }
            daten.TmSchlossTimer.Interval = ini.TimeOutSchloss;
            port.Open();
            daten.TmSchlossTimer.Enabled = true;
        }

        /// <summary>
        /// Hands what the lock sent to the lock class (a key code, or "0" for no key, becomes sCode;
        /// an incomplete frame is its own to keep or drop), then lets it send its request or
        /// acknowledgement.
        /// </summary>
        private void TmSchlossTimer_Tick(object sender, EventArgs e)
        {
            SerialPort port = device.KasseDaten.SerialPortSchloss;
            if (!port.IsOpen)
                return;
            if (port.BytesToRead > 0)
            {
                string code = schloss.HandleIncomingData();
                if (code.Length > 0 && code != "KE" && code != "KE0" && code != "Fehler")
                {
                    sCode = code;
                    clsVariablen.isKeyOnSchloss = code != "0";
                }
            }
            schloss.HandleOutgoingData();
        }
    }
}
