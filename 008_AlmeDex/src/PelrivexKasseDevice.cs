using System;
using System.Windows.Forms;

namespace AlmeDex
{
    /// <summary>
    /// The front-end of one workstation, the context of the IKassePelrivexState classes: it holds
    /// the session data and the current state, and hands each instruction of the back end to the
    /// state that handles it. Line 1 of the instruction file names the instruction; KasseDaten.Daten
    /// gets it without a leading "SHOW-DBOX" or "REFRESH-DBOX" (so "SHOW-DBOXCHEF" gives "CHEF"),
    /// Daten2 gets line 2 and KasseList the list lines. The order window's instructions name their
    /// BonierBefehle member: "SHOW-DBOXRABATT" is ShowRabatt, "REFRESH-DBOXPREISE" RefreshPreise,
    /// "SHOW-DBOXCHIPABBUCHEN" ChipAbbuchen.
    /// </summary>
    public class PelrivexKasseDevice
    {
        private IKassePelrivexState state;
        private readonly clsPowerOnState powerOn;
        private readonly clsAnmeldung anmeldung;
        private readonly clsShowMessageBox showMessageBox;
        private readonly clsDbox2Buttons dbox2Buttons;
        private readonly clsRetrZi retrZi;
        private readonly clsRechnungsDruck rechnungsDruck;
        private readonly clsRekorr rekorr;
        private readonly clsDboxGaDisp gaDisp;
        private readonly clsBonierfenster bonierfenster;
        private readonly clsDboxTischUebergabe tischUebergabe;
        private readonly clsZimmerList zimmerList;
        private readonly clsDboxFunktionen funktionen;
        private readonly clsSplitten splitten;
        private readonly clsBelegteTische belegteTische;
        private readonly clsDboxZlDisp zlDisp;
        private readonly clsInterneKonten interneKonten;
        private readonly clsMessageEmpfangen messageEmpfangen;

        public PelrivexKasseDevice(string ws, PelrivexKasseDaten kasseDaten)
        {
            WS = ws;
            KasseDaten = kasseDaten;
            powerOn = new clsPowerOnState(this);
            anmeldung = new clsAnmeldung(this);
            showMessageBox = new clsShowMessageBox(this);
            dbox2Buttons = new clsDbox2Buttons(this);
            retrZi = new clsRetrZi(this);
            rechnungsDruck = new clsRechnungsDruck(this);
            rekorr = new clsRekorr(this);
            gaDisp = new clsDboxGaDisp(this);
            bonierfenster = new clsBonierfenster(this);
            tischUebergabe = new clsDboxTischUebergabe(this);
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

        public clsBonierfenster GetBonierfenster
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
        /// arrive meanwhile are handled inside; a dialog over the order window gives the state back
        /// to it once closed); a data instruction goes to the current state.
        /// SHOW-MBOX shows a message box (line 2: MessageBoxButtons value|text) through the current
        /// state (the start state where that shows none), or through clsShowMessageBox while a key
        /// lock is in use. SHOW-DBOXBONIEREN opens
        /// the order window on the record of line 2, which it reads from Daten (field 24: the table
        /// in hundredths); REFRESH-TISCH* hands its list lines to it as the table's positions,
        /// REFRESH-SPLITT1 keeps them for splitting the bill; SHOW-DBOXTISCHUEBERGABE hands Daten
        /// line 2 (a field to put the cursor in once the dialog is open).
        /// ZLDISP fills the chef's or the table functions' list, else shows the open tables. A
        /// message received (clsMessageEmpfangen), the waiter overview, the stock, payment and
        /// system lists show without a state of their own; SHOW-KASSE brings the back end's window
        /// to front. ZADISP in the order window is the order window's. ORDISP's line 2 is the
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
                    bonierfenster.BonierListe = KasseDaten.KasseList;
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
                    if (state == bonierfenster)
                        goto default;
                    new DboxZlDisp(this, true).ShowDialog();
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
                    (KasseDaten.SchlossAktiviert ? showMessageBox : state == retrZi || state == rechnungsDruck || state == zimmerList
                        || state == splitten ? powerOn : state).KasseSetMBOX(this);
                    break;
                // The invoice (clsRechnungsDruck) and what follows it; the address of a bill in
                // correction goes to the correction.
                case "SHOW-DBOXREDRUCK":
                    CreateMask(rechnungsDruck);
                    break;
                case "SHOW-DBOXADRESSE":
                case "SHOW-DBOXADRESSEGADISP":
                case "SHOW-DBOXADRESSEGADISPSA":
                case "SHOW-DBOXHKS":
                    if (state != rekorr || KasseDaten.Daten != "ADRESSE")
                        state = rechnungsDruck;
                    state.HandleDaten(this);
                    break;
                // The bill correction (clsRekorr): its dialogs, then the back end's data for them.
                case "SHOW-DBOXREDISP":
                case "SHOW-DBOXWEDISPR":
                    CreateMask(rekorr);
                    break;
                case "REFRESH-DBOXREDISP":
                case "SHOWDBOXZDAT":
                case "RETOURDAT":
                case "GAKURZ":
                case "SETFOCUSADRESSE":
                case "REFRESHADRESSE":
                case "BILDSCHIRM":
                    state.HandleDaten(this);
                    break;
                case "REFRESH-DBOXWEDISPR":
                case "WEDISPRRETOUR":
                    state.HandleMask2(this);
                    break;
                case "SHOW-DBOXTIREKORR":
                    state.HandleMask(this);
                    break;
                case "SHOW-DBOXGADISP":
                    CreateMask(gaDisp);
                    break;
                case "SHOW-DBOXBONIEREN":
                    long tisch;
                    string[] record = data.Split('|');
                    KasseDaten.Tischnummer = record.Length > 24 && long.TryParse(record[24], out tisch) ? tisch : 0;
                    KasseDaten.Daten = data;
                    CreateMask(bonierfenster);
                    break;
                case "REFRESH-TISCH":
                case "REFRESH-TISCH-SOFORT":
                case "REFRESH-TISCH-PGUP":
                case "REFRESH-TISCH-PGDN":
                    KasseDaten.ListeBonierteArtikel = KasseDaten.KasseList;
                    KasseDaten.Daten = "REFRESH";
                    if (state == bonierfenster)
                        bonierfenster.HandleMask2(this);
                    break;
                case "SHOW-DBOXTISCHUEBERGABE":
                    KasseDaten.Daten = data;
                    CreateMask(tischUebergabe);
                    break;
                default:
                    BonierBefehle befehl;
                    if (!IsBonierBefehl(KasseDaten.Daten, out befehl))
                    {
                        WriteLog.WriteLogFile("Unbekannte Anweisung: " + instruction);
                        break;
                    }
                    KasseDaten.BonierBefehleEnum = befehl;
                    if (befehl == BonierBefehle.ShowBeilagen)
                        KasseDaten.BeilagenListe = KasseDaten.KasseList;
                    bonierfenster.HandleDaten(this);
                    break;
            }
        }

        private static bool IsBonierBefehl(string name, out BonierBefehle befehl)
        {
            befehl = BonierBefehle.ShowRabatt;
            if (name.Length == 0 || !char.IsLetter(name[0]))
                return false;
            foreach (string prefix in new string[] { "Show", "Refresh", string.Empty })
                if (Enum.TryParse(prefix + name, true, out befehl))
                    return true;
            return false;
        }

        private void CreateMask(IKassePelrivexState next)
        {
            IKassePelrivexState previous = state;
            state = next;
            state.CreateMask(this);
            if (previous == bonierfenster)
                state = previous;
        }
    }
}
