using System;
using System.Drawing;
using System.Windows.Forms;
using ExtendedTextBox;
using Sysbytes.ControlLibrary;

namespace AlmeDex
{
    /// <summary>
    /// The layout of the order window (1024 x 768, right-handed as SwitchAnzeigeToRightOrLeft
    /// places it): waiter and table header (pnAnzeige), the booked positions (pnView), guest, chip
    /// and table total (pnInfo), entry line, function keys and number pad (pnFunktionen) on the
    /// left; sections (pnSparten with card and side-dish keys) and articles (pnArtikel, or the staff
    /// meal list pnMBDisp) on the right; the position editor with its keyboard (pnEdit) below.
    /// </summary>
    public partial class DboxBonieren
    {
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            slResizer1 = new Klik.Windows.Forms.SizeLib.v3.SLResizer(components);
            ((System.ComponentModel.ISupportInitialize)slResizer1).BeginInit();
            SuspendLayout();

            // Header: log off, table, retro number, day and waiter.
            pnAnzeige = NewPanel("pnAnzeige", 2, 2, 475, 60);
            btnAbmelden = Key(pnAnzeige, "btnAbmelden", "Abmelden", 7, 10, 80, 45, btnPushButton_Click);
            btnTi = Key(pnAnzeige, "btnTi", "Tisch:", 91, 10, 68, 45, btnTi_Click);
            lblTischnummer = NewLabel(pnAnzeige, "lblTischnummer", 162, 25, 85, 22, 12F);
            btnRetr = Key(pnAnzeige, "btnRetr", "Retr:", 251, 10, 100, 45, btnPushButton_Click);
            lblRetr = NewLabel(pnAnzeige, "lblRetr", 355, 25, 115, 17, 9F);
            lblTagesdatum = NewLabel(pnAnzeige, "lblTagesdatum", 373, 4, 100, 17, 9F);
            lblBediener = NewLabel(pnAnzeige, "lblBediener", 355, 42, 115, 17, 9F);

            // Booked positions: text, quantity, count, group, info, price, code and two extra prices.
            pnView = NewPanel("pnView", 2, 64, 475, 243);
            lstPositionen = new ListView();
            lstPositionen.Name = "lstPositionen";
            lstPositionen.Dock = DockStyle.Fill;
            lstPositionen.View = View.Details;
            lstPositionen.FullRowSelect = true;
            lstPositionen.GridLines = true;
            lstPositionen.HideSelection = false;
            lstPositionen.MultiSelect = false;
            columnHeader1 = Column(lstPositionen, "Artikel", 170);
            columnHeader2 = Column(lstPositionen, "Menge", 60);
            columnHeader3 = Column(lstPositionen, "Anz", 35);
            columnHeader4 = Column(lstPositionen, "Grp", 35);
            columnHeader5 = Column(lstPositionen, "Info", 40);
            columnHeader6 = Column(lstPositionen, "Preis", 60);
            columnHeader7 = Column(lstPositionen, "", 30);
            columnHeader8 = Column(lstPositionen, "", 0);
            columnHeader9 = Column(lstPositionen, "", 0);
            lstPositionen.Click += new EventHandler(lstPositionen_Click);
            lstPositionen.SelectedIndexChanged += new EventHandler(lstPositionen_SelectedIndexChanged);
            lstPositionen.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(lstPositionen_ItemSelectionChanged);
            lstPositionen.MouseClick += new MouseEventHandler(lstPositionen_MouseClick);
            lstPositionen.MouseUp += new MouseEventHandler(lstPositionen_MouseUp);
            pnView.Controls.Add(lstPositionen);

            // Guest of the table, chip reader state.
            pnInfo = NewPanel("pnInfo", 2, 309, 475, 40);
            lblGastKurz2 = NewLabel(pnInfo, "lblGastKurz2", 2, 1, 100, 19, 9F);
            lblGastname2 = NewLabel(pnInfo, "lblGastname2", 104, 1, 150, 19, 9F);
            lblGastKurz = NewLabel(pnInfo, "lblGastKurz", 2, 20, 100, 19, 9F);
            lblGastname = NewLabel(pnInfo, "lblGastname", 104, 20, 150, 19, 9F);
            lblChip = NewLabel(pnInfo, "lblChip", 256, 1, 217, 38, 9F);

            // Entry line: quantity or article number, the quantity taken, table total, edit key.
            txtEingabe = new ExtTextBox();
            txtEingabe.Name = "txtEingabe";
            txtEingabe.Font = new Font("Microsoft Sans Serif", 18F, FontStyle.Bold);
            txtEingabe.TextAlign = HorizontalAlignment.Right;
            txtEingabe.Bounds = new Rectangle(4, 356, 160, 40);
            txtEingabe.InputType = ExtTextBox.enmInputType.Numeric10Space1;
            txtEingabe.MaxLength = 16;
            txtEingabe.OnAcceptMinus = true;
            txtEingabe.Enter += new EventHandler(txtEingabe_Enter);
            txtEingabe.Leave += new EventHandler(txtEingabe_Leave);
            txtEingabe.TextChanged += new EventHandler(txtEingabe_TextChanged);
            txtEingabe.KeyDown += new KeyEventHandler(txtEingabe_KeyDown);
            lblEingabeOK = NewLabel(this, "lblEingabeOK", 168, 356, 80, 40, 14F);
            lblSuTisch = NewLabel(this, "lblSuTisch", 252, 356, 122, 40, 18F);
            lblSuTisch.TextAlign = ContentAlignment.MiddleRight;
            btnEdit = Key(this, "btnEdit", "Edit", 378, 354, 97, 44, btnPushButton_Click);
            Controls.Add(txtEingabe);

            // Function keys (their code and text come with the order instruction) and number pad.
            pnFunktionen = NewPanel("pnFunktionen", 2, 351, 475, 415);
            string[,] functions = {
                { "btnSto", "btnRabatt", "btnAr" }, { "btnRE", "btnZwRe", "btnZwBon" }, { "btnSplt", "btnSammeln", "btnPGM" },
                { "btnCC", "btnBK", "btnMwst" }, { "btnProduktInfo", "btnBestellvorschlag", "btnMBDisp" }, { "btnZwReSB", "btnZwBonSB", "btnManChip" } };
            Button[] f = new Button[18];
            for (int i = 0; i < 18; i++)
                f[i] = Key(pnFunktionen, functions[i / 3, i % 3], functions[i / 3, i % 3].Substring(3), 2 + i % 3 * 84, 56 + i / 3 * 57, 82, 55,
                    i == 0 ? new EventHandler(btnSto_Click) : i == 1 ? new EventHandler(btnRabatt_Click) : btnPushButton_Click);
            btnSto = f[0]; btnRabatt = f[1]; btnAr = f[2]; btnRE = f[3]; btnZwRe = f[4]; btnZwBon = f[5];
            btnSplt = f[6]; btnSammeln = f[7]; btnPGM = f[8]; btnCC = f[9]; btnBK = f[10]; btnMwst = f[11];
            btnProduktInfo = f[12]; btnBestellvorschlag = f[13]; btnMBDisp = f[14]; btnZwReSB = f[15]; btnZwBonSB = f[16]; btnManChip = f[17];
            btnZwBon.EnabledChanged += new EventHandler(btnZwBon_EnabledChanged);
            btn7 = Key(pnFunktionen, "btn7", "7", 258, 56, 52, 55, btn0_Click);
            btn8 = Key(pnFunktionen, "btn8", "8", 312, 56, 52, 55, btn0_Click);
            btn9 = Key(pnFunktionen, "btn9", "9", 366, 56, 52, 55, btn0_Click);
            btnUp = Key(pnFunktionen, "btnUp", "Auf", 420, 56, 52, 55, btnAuf_Click);
            btn4 = Key(pnFunktionen, "btn4", "4", 258, 113, 52, 55, btn0_Click);
            btn5 = Key(pnFunktionen, "btn5", "5", 312, 113, 52, 55, btn0_Click);
            btn6 = Key(pnFunktionen, "btn6", "6", 366, 113, 52, 55, btn0_Click);
            btnDown = Key(pnFunktionen, "btnDown", "Ab", 420, 113, 52, 55, btnDown_Click);
            btn1 = Key(pnFunktionen, "btn1", "1", 258, 170, 52, 55, btn0_Click);
            btn2 = Key(pnFunktionen, "btn2", "2", 312, 170, 52, 55, btn0_Click);
            btn3 = Key(pnFunktionen, "btn3", "3", 366, 170, 52, 55, btn0_Click);
            btnPlusMinus = Key(pnFunktionen, "btnPlusMinus", "+/-", 420, 170, 52, 55, btnPlusMinus_Click);
            btn0 = Key(pnFunktionen, "btn0", "0", 258, 227, 52, 55, btn0_Click);
            btnKomma = Key(pnFunktionen, "btnKomma", ",", 312, 227, 52, 55, btn0_Click);
            btnCancel = Key(pnFunktionen, "btnCancel", "C", 366, 227, 52, 55, btn0_Click);
            btnAnzg = Key(pnFunktionen, "btnAnzg", "OK", 420, 227, 52, 112, btnAnzg_Click);
            btnAltTab = Key(pnFunktionen, "btnAltTab", "Alt-Tab", 258, 284, 160, 55, btnAltTab_Click);

            // Sections, with the card and side-dish keys in their own panel after them.
            pnSparten = NewPanel("pnSparten", 479, 3, 540, 158);
            pnBeilKarte = NewPanel("pnBeilKarte", 396, 104, 136, 52);
            btnKarte = Key(pnBeilKarte, "btnKarte", "Karte", 0, 0, 65, 50, btnKarte_Click);
            btnBeilagen = Key(pnBeilKarte, "btnBeilagen", "Beilagen", 67, 0, 65, 50, bsparte_Click);
            pnSparten.Controls.Add(pnBeilKarte);

            // Articles, and the staff meal list shown in their place.
            pnArtikel = NewPanel("pnArtikel", 479, 164, 540, 602);
            pnMBDisp = NewPanel("pnMBDisp", 479, 164, 540, 602);
            pnMBDisp.Visible = false;
            lstMBDisp = new ListView();
            lstMBDisp.Name = "lstMBDisp";
            lstMBDisp.Bounds = new Rectangle(0, 0, 540, 520);
            lstMBDisp.View = View.Details;
            lstMBDisp.FullRowSelect = true;
            lstMBDisp.HideSelection = false;
            lstMBDisp.MultiSelect = false;
            lstMBDisp.Font = new Font("Microsoft Sans Serif", 12F);
            Menge = Column(lstMBDisp, "Menge", 100);
            Bez = Column(lstMBDisp, "Bezeichnung", 400);
            pnMBDisp.Controls.Add(lstMBDisp);
            btnMBOk = new SBButton();
            btnMBCancel = new SBButton();
            Key(pnMBDisp, btnMBOk, "btnMBOk", "OK", 0, 526, 268, 70, btnMBOk_Click);
            Key(pnMBDisp, btnMBCancel, "btnMBCancel", "Abbrechen", 272, 526, 268, 70, sbButton1_Click);

            // Position editor: fields (Tag: A retro, B quantity, C price, D text), its keys and a
            // keyboard whose keys type into the field last entered.
            pnEdit = NewPanel("pnEdit", 0, 413, 1020, 355);
            pnEdit.Visible = false;
            label1 = NewLabel(pnEdit, "label1", 5, 8, 80, 28, 12F);
            label1.Text = "Retro";
            txtEditRetr = EditBox("txtEditRetr", "A", 90, 5, 150, ExtTextBox.enmInputType.No_Validation);
            label2 = NewLabel(pnEdit, "label2", 5, 45, 80, 28, 12F);
            label2.Text = "Menge";
            txtEditMenge = EditBox("txtEditMenge", "B", 90, 42, 150, ExtTextBox.enmInputType.Decimal);
            txtEditMenge.OnAcceptMinus = true;
            label4 = NewLabel(pnEdit, "label4", 5, 82, 80, 28, 12F);
            label4.Text = "Preis";
            txtEditPreis = EditBox("txtEditPreis", "C", 90, 79, 150, ExtTextBox.enmInputType.Decimal);
            txtEditPreis.DecimalKommaDigits = 2;
            lblEditPreis = NewLabel(pnEdit, "lblEditPreis", 245, 82, 150, 28, 12F);
            label5 = NewLabel(pnEdit, "label5", 5, 119, 80, 28, 12F);
            label5.Text = "Text";
            txtEditBez = EditBox("txtEditBez", "D", 90, 116, 305, ExtTextBox.enmInputType.No_Validation);
            cboEditPreis = new ComboBox();
            cboEditPreis.Name = "cboEditPreis";
            cboEditPreis.Font = new Font("Microsoft Sans Serif", 12F);
            cboEditPreis.Bounds = new Rectangle(245, 5, 150, 28);
            cboEditPreis.Items.AddRange(new object[] { "Preis", "1", "2", "3", "4", "5", "6", "7", "8", "9" });
            cboEditPreis.Click += new EventHandler(cboEditPreis_Click);
            cboEditPreis.SelectedIndexChanged += new EventHandler(cboEditPreis_SelectedIndexChanged);
            pnEdit.Controls.Add(cboEditPreis);
            lblRest = NewLabel(pnEdit, "lblRest", 245, 45, 60, 28, 12F);
            lblRest.Text = "Rest:";
            lblEditRest = NewLabel(pnEdit, "lblEditRest", 305, 45, 90, 28, 12F);
            btnEditOK = Key(pnEdit, "btnEditOK", "OK", 5, 160, 126, 60, btnEditOK_Click);
            btnEditAbbrechen = Key(pnEdit, "btnEditAbbrechen", "Abbrechen", 135, 160, 126, 60, btnEditAbbrechen_Click);
            btnSchließen = Key(pnEdit, "btnSchließen", "Schließen", 265, 160, 130, 60, btnSchließen_Click);
            btnEditSplitten = Key(pnEdit, "btnEditSplitten", "Splitten", 5, 225, 126, 60, btnEditSplitten_Click);
            btnEditZimmer = Key(pnEdit, "btnEditZimmer", "Zimmer", 135, 225, 126, 60, btnEditZimmer_Click);
            btnEditRetrLoeschen = Key(pnEdit, "btnEditRetrLoeschen", "Retro löschen", 265, 225, 130, 60, btnEditRetrLoeschen_Click);
            btnEditClear = Key(pnEdit, "btnEditClear", "Löschen", 5, 290, 126, 60, btnSpace_Click);
            btnEditClear.Tag = "clear";
            btnEditPlusMinus = Key(pnEdit, "btnEditPlusMinus", "+/-", 135, 290, 126, 60, btnEditPlusMinus_Click);
            btnEditKomma = Key(pnEdit, "btnEditKomma", ",", 265, 290, 130, 60, btnSpace_Click);
            string[] row0 = { "button5", "1", "button6", "2", "button7", "3", "button8", "4", "button9", "5", "button10", "6", "button11", "7", "button12", "8", "button13", "9", "button14", "0" };
            string[] row1 = { "btnQ", "Q", "btnW", "W", "btnE", "E", "btnR", "R", "btnT", "T", "btnZ", "Z", "btnU", "U", "btnI", "I", "btnO", "O", "btnP", "P", "button16", "Ü" };
            string[] row2 = { "btnA", "A", "btnS", "S", "btnD", "D", "btnF", "F", "btnG", "G", "btnH", "H", "btnJ", "J", "btnK", "K", "btnL", "L", "button18", "Ö", "button19", "Ä" };
            string[] row3 = { "btnY", "Y", "btnX", "X", "btnC", "C", "btnV", "V", "btnB", "B", "btnN", "N", "btnM", "M", "button2", "ß", "button3", ".", "button4", "-" };
            Button[][] keys = { KeyRow(row0, 412, 5), KeyRow(row1, 412, 69), KeyRow(row2, 412, 133), KeyRow(row3, 490, 197) };
            button5 = keys[0][0]; button6 = keys[0][1]; button7 = keys[0][2]; button8 = keys[0][3]; button9 = keys[0][4];
            button10 = keys[0][5]; button11 = keys[0][6]; button12 = keys[0][7]; button13 = keys[0][8]; button14 = keys[0][9];
            btnQ = keys[1][0]; btnW = keys[1][1]; btnE = keys[1][2]; btnR = keys[1][3]; btnT = keys[1][4]; btnZ = keys[1][5];
            btnU = keys[1][6]; btnI = keys[1][7]; btnO = keys[1][8]; btnP = keys[1][9]; button16 = keys[1][10];
            btnA = keys[2][0]; btnS = keys[2][1]; btnD = keys[2][2]; btnF = keys[2][3]; btnG = keys[2][4]; btnH = keys[2][5];
            btnJ = keys[2][6]; btnK = keys[2][7]; btnL = keys[2][8]; button18 = keys[2][9]; button19 = keys[2][10];
            btnY = keys[3][0]; btnX = keys[3][1]; btnC = keys[3][2]; btnV = keys[3][3]; btnB = keys[3][4]; btnN = keys[3][5];
            btnM = keys[3][6]; button2 = keys[3][7]; button3 = keys[3][8]; button4 = keys[3][9];
            btnBackSpace = Key(pnEdit, "btnBackSpace", "<--", 932, 5, 80, 60, btnSpace_Click);
            btnBackSpace.Tag = "back";
            btnUmschalt = Key(pnEdit, "btnUmschalt", "Umschalt", 412, 197, 74, 60, btnUmschalt_Click);
            btnSpace = Key(pnEdit, "btnSpace", "Leer", 490, 261, 360, 60, btnSpace_Click);
            btnSpace.Tag = "space";

            tmTg = new System.Windows.Forms.Timer(components);
            tmTg.Interval = 1000;
            tmTg.Tick += new EventHandler(tmTg_Tick);
            tmClickBuffer = new System.Windows.Forms.Timer(components);
            tmClickBuffer.Interval = 100;
            tmClickBuffer.Tick += new EventHandler(tmClickBuffer_Tick);
            tgChipleser = new System.Windows.Forms.Timer(components);
            tgChipleser.Interval = 100;
            tgChipleser.Tick += new EventHandler(tgChipleser_Tick);

            slResizer1.MainContainer = this;
            slResizer1.MainContainerStartSize = new Size(1024, 768);
            slResizer1.AfterResize += new EventHandler<Klik.Windows.Forms.SizeLib.v3.AfterResizeEventArgs>(slResizer1_AfterResize);

            Name = "DboxBonieren";
            Text = "Bonieren";
            ClientSize = new Size(1024, 768);
            FormBorderStyle = FormBorderStyle.None;
            StartPosition = FormStartPosition.Manual;
            ControlBox = false;
            ShowInTaskbar = false;
            Controls.AddRange(new Control[] { pnEdit, pnAnzeige, pnView, pnInfo, pnFunktionen, pnSparten, pnMBDisp, pnArtikel });
            Activated += new EventHandler(DboxBonieren_Activated);
            Deactivate += new EventHandler(DboxBonieren_Deactivate);
            FormClosing += new FormClosingEventHandler(DboxBonieren_FormClosing);
            FormClosed += new FormClosedEventHandler(DboxBonieren_FormClosed);
            Load += new EventHandler(DboxBonieren_Load);
            Shown += new EventHandler(DboxBonieren_Shown);
            Resize += new EventHandler(DboxBonieren_Resize);
            ((System.ComponentModel.ISupportInitialize)slResizer1).EndInit();
            ResumeLayout(false);
        }

        private static Panel NewPanel(string name, int x, int y, int w, int h)
        {
            Panel p = new Panel();
            p.Name = name;
            p.Bounds = new Rectangle(x, y, w, h);
            return p;
        }

        private static Button Key(Control parent, string name, string text, int x, int y, int w, int h, EventHandler click)
        {
            return Key(parent, new Button(), name, text, x, y, w, h, click);
        }

        private static Button Key(Control parent, Button b, string name, string text, int x, int y, int w, int h, EventHandler click)
        {
            b.Name = name;
            b.Text = text;
            b.Font = new Font("Microsoft Sans Serif", 9.75F, FontStyle.Bold);
            b.BackColor = Color.LightSteelBlue;
            b.Bounds = new Rectangle(x, y, w, h);
            b.Click += click;
            parent.Controls.Add(b);
            return b;
        }

        /// <summary>Keyboard keys of the editor (name, text pairs) in a row from x, y.</summary>
        private Button[] KeyRow(string[] nameText, int x, int y)
        {
            Button[] row = new Button[nameText.Length / 2];
            for (int i = 0; i < row.Length; i++)
                row[i] = Key(pnEdit, nameText[2 * i], nameText[2 * i + 1], x + i * 52, y, 48, 60, btnSpace_Click);
            return row;
        }

        private static Label NewLabel(Control parent, string name, int x, int y, int w, int h, float size)
        {
            Label l = new Label();
            l.Name = name;
            l.Font = new Font("Microsoft Sans Serif", size, FontStyle.Bold);
            l.Bounds = new Rectangle(x, y, w, h);
            parent.Controls.Add(l);
            return l;
        }

        private static ColumnHeader Column(ListView list, string text, int width)
        {
            ColumnHeader c = new ColumnHeader();
            c.Text = text;
            c.Width = width;
            list.Columns.Add(c);
            return c;
        }

        private ExtTextBox EditBox(string name, string tag, int x, int y, int w, ExtTextBox.enmInputType inputType)
        {
            ExtTextBox t = new ExtTextBox();
            t.Name = name;
            t.Tag = tag;
            t.InputType = inputType;
            t.Font = new Font("Microsoft Sans Serif", 14F, FontStyle.Bold);
            t.Bounds = new Rectangle(x, y, w, 30);
            t.Enter += new EventHandler(txtRetr_Enter);
            t.MouseClick += new MouseEventHandler(txtEditRetr_MouseClick);
            t.KeyDown += new KeyEventHandler(txtEditRetr_KeyDown);
            pnEdit.Controls.Add(t);
            return t;
        }
    }
}
