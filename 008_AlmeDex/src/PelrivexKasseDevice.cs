using System.Windows.Forms;

namespace AlmeDex
{
    /// <summary>
    /// The front-end of one workstation, the context of the IKassePelrivexState classes: it holds
    /// the session data and the current state, and hands each instruction of the back end to the
    /// state that handles it. Line 1 of the instruction file names the instruction; KasseDaten.Daten
    /// gets it without a leading "SHOW-DBOX" or "REFRESH-DBOX" (so "SHOW-DBOXCHEF" gives "CHEF"),
    /// Daten2 gets line 2 and KasseList the list lines.
    /// </summary>
    public class PelrivexKasseDevice
    {
        private IKassePelrivexState state;
        private readonly clsPowerOnState powerOn;
        private readonly clsAnmeldung anmeldung;
        private readonly clsShowMessageBox showMessageBox;
        private readonly clsDbox2Buttons dbox2Buttons;
        private readonly clsRetrZi retrZi;
        private readonly clsZimmerList zimmerList;
        private readonly clsDboxFunktionen funktionen;
        private readonly clsSplitten splitten;
        private readonly clsBelegteTische belegteTische;
        private readonly clsDboxZlDisp zlDisp;
        private readonly clsInterneKonten interneKonten;
        private readonly clsMessageEmpfangen messageEmpfangen;
        // The order-entry state (clsBonierfenster) joins once its window DboxBonieren builds.
        private object bonierfenster = null;

        public PelrivexKasseDevice(string ws, PelrivexKasseDaten kasseDaten)
        {
            WS = ws;
            KasseDaten = kasseDaten;
            powerOn = new clsPowerOnState(this);
            anmeldung = new clsAnmeldung(this);
            showMessageBox = new clsShowMessageBox(this);
            dbox2Buttons = new clsDbox2Buttons(this);
            retrZi = new clsRetrZi(this);
            zimmerList = new clsZimmerList(this);
            funktionen = new clsDboxFunktionen(this);
            splitten = new clsSplitten(this);
            belegteTische = new clsBelegteTische(this);
            zlDisp = new clsDboxZlDisp(this);
            interneKonten = new clsInterneKonten(this);
            messageEmpfangen = new clsMessageEmpfangen(this);
            state = powerOn;
        }

        public string WS { get; private set; }

        public PelrivexKasseDaten KasseDaten { get; private set; }

        public IKassePelrivexState GetState()
        {
            return state;
        }

        public dynamic GetBonierfenster
        {
            get { return bonierfenster; }
        }

        public void PowerOn()
        {
            state = powerOn;
            state.PowerOn(this);
        }

        /// <summary>
        /// A dialog instruction switches to its state and opens the dialog (modal: instructions that
        /// arrive meanwhile are handled inside); a data instruction goes to the current state.
        /// SHOW-MBOX shows a message box (line 2: MessageBoxButtons value|text) through the current
        /// state, or through clsShowMessageBox while a key lock is in use.
        /// ZLDISP fills the chef's or the table functions' list, else shows the open tables. A
        /// message received (clsMessageEmpfangen), the waiter overview, the stock, payment and
        /// system lists show without a state of their own; SHOW-KASSE brings the back end's window
        /// to front; side dishes (BEILAGEN) are kept for the order window. ORDISP's line 2 is the
        /// data that DboxBelegteTische reads from Daten.
        /// </summary>
        public void HandleInstruction(string instruction, string data)
        {
            string inst = instruction.Trim().ToUpper();
            KasseDaten.Daten = inst.StartsWith("SHOW-DBOX") ? inst.Substring(9) : inst.StartsWith("REFRESH-DBOX") ? inst.Substring(12) : inst;
            KasseDaten.Daten2 = data;
            switch (inst)
            {
                case "SHOW-DBOXANMELDUNG":
                    KasseDaten.DBoxAnmeldungDaten = data;
                    CreateMask(anmeldung);
                    break;
                case "SHOW-DBOXCHEF":
                    CreateMask(anmeldung);
                    break;
                case "SHOW-DBOXZLDISP":
                    if (state == funktionen || state == anmeldung && KasseDaten.ActualForm is DBoxCodeChef)
                        state.HandleDaten(this);
                    else
                        CreateMask(zlDisp);
                    break;
                case "SHOW-DBOXTISCHFUNKTIONEN":
                    CreateMask(funktionen);
                    break;
                case "SHOW-DBOXBONSTATUS":
                case "INS1":
                case "INS2":
                case "UPD1":
                case "UPD2":
                case "DEL1":
                case "DEL2":
                case "SHOW-TISCH":
                    state.HandleDaten(this);
                    break;
                case "SHOW-DBOXMESSAGESENDEN":
                    KasseDaten.Daten = "SHOWMESSAGE";
                    funktionen.HandleDaten(this);
                    break;
                case "SHOW-DBOXMESSAGEEMPFANGEN":
                    messageEmpfangen.CreateMask(this);
                    break;
                case "REFRESH-SPLITT1":
                    splitten.HandleMask(this);
                    break;
                case "SHOW-DBOXSPLITT":
                    CreateMask(splitten);
                    break;
                case "REFRESH-GANAMEZI":
                    // The room lines, read from the instruction's copy (its first line is skipped).
                    clsHelpFunc.LoadZimmerToDataTable(clsVariablen.GetPath + "code-maske" + WS + ".sav");
                    break;
                case "SHOW-DBOXZIMMER":
                    CreateMask(zimmerList);
                    break;
                case "SHOW-DBOXORDISP":
                    KasseDaten.Daten = data;
                    CreateMask(belegteTische);
                    break;
                case "SHOW-DBOXKIDISP":
                    CreateMask(interneKonten);
                    break;
                case "SHOW-DBOXKEDISP":
                    new DboxBedienerUebersicht(this).ShowDialog();
                    break;
                case "SHOW-DBOXLAGDISP":
                    new DboxZlDisp(this).ShowDialog();
                    break;
                case "SHOW-DBOXZADISP":
                    new DboxZlDisp(this, true).ShowDialog();
                    break;
                case "SHOW-DBOXBEILAGEN":
                    KasseDaten.BeilagenListe = KasseDaten.KasseList;
                    break;
                case "SHOW-DBOXSYSINFO":
                    new Forms.DboxSystemInfo(this).ShowDialog();
                    break;
                case "SHOW-KASSE":
                    clsHelpFunc.BringExternWindowToFront(WS);
                    break;
                case "SHOW-DBOX3BUTTONS":
                    CreateMask(dbox2Buttons);
                    break;
                case "SHOW-DBOXRETR":
                case "SHOW-DBOXRETRZI":
                    CreateMask(retrZi);
                    break;
                case "SHOW-MBOX":
                    string[] mbox = data.Split(new char[] { '|' }, 2);
                    KasseDaten.Daten2 = mbox[mbox.Length - 1];
                    KasseDaten.Messageboxdaten = new PelrivexKasseMessageBox("Info", KasseDaten.Daten2,
                        mbox.Length > 1 ? (MessageBoxButtons)int.Parse(mbox[0]) : MessageBoxButtons.OK, MessageBoxIcon.None, 0);
                    (KasseDaten.SchlossAktiviert ? showMessageBox : state).KasseSetMBOX(this);
                    break;
                default:
                    WriteLog.WriteLogFile("Unbekannte Anweisung: " + instruction);
                    break;
            }
        }

        private void CreateMask(IKassePelrivexState next)
        {
            state = next;
            state.CreateMask(this);
        }
    }
}
