using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using AlmeDex.Forms;
using KeyboardClassLibrary;

namespace AlmeDex
{
    /// <summary>
    /// The guest file (Gästekartei): searches the guests by name, short name, street, town or table
    /// through clsGadispDaten, on the KAGASQL table of param.ini's PSQL database, or without PSQL on
    /// the back end's guest file ga&lt;ws&gt;.txt (read again when it changed). It lists the guests
    /// that are not locked (with "gesperrte Gäste" the locked ones) whose field holds the search text;
    /// with anzSaTische only guests with a collective table. Opened by clsDboxGaDisp
    /// ("SHOW-DBOXGADISP", Daten2 "1" for guests with a collective table) it answers OK with the chosen
    /// guest's short name, Abbrechen with "C"; opened by another dialog it only keeps the choice (Gast).
    /// </summary>
    public class DboxGaDisp : Form
    {
        private readonly PelrivexKasseDevice _MKD;
        private readonly bool antwort;
        private clsGadispDaten gadisp;
        private readonly TextBox txtSuche = new TextBox();
        private readonly ComboBox cboFeld = new ComboBox();
        private readonly CheckBox chkGesperrt = new CheckBox();
        private readonly ListView lstGaeste = DboxAuswahl.Liste("lstGaeste", 12F, new Rectangle(12, 60, 976, 300));
        private readonly Label lblInfo = new Label();
        // The search fields: the caption, then the column in the PSQL query and in the in-memory table.
        private static readonly string[,] felder = {
            { "Name", "gasqlname", "gname" }, { "Kurzname", "gasqlkurz", "gkurz" }, { "Straße", "gasqlstr", "gstr" },
            { "PLZ/Ort", "gasqlplz2", "gplz" }, { "Tisch", "gasqltinrka", "gtinr" } };

        /// <summary>The chosen guest: short name, name, name 2, street, postcode and town, table.</summary>
        public string[] Gast { get; private set; }

        public DboxGaDisp(PelrivexKasseDevice mkd)
            : this(mkd, false, true)
        {
        }

        public DboxGaDisp(PelrivexKasseDevice mkd, bool anzSaTische)
            : this(mkd, anzSaTische, false)
        {
        }

        private DboxGaDisp(PelrivexKasseDevice mkd, bool anzSaTische, bool antwort)
        {
            _MKD = mkd;
            this.antwort = antwort;
            DboxEingabe.InitDialog(this, "Gästekartei", 1000, 720);

            txtSuche.Name = "txtSuche";
            txtSuche.Font = DboxEingabe.TouchFont;
            txtSuche.Bounds = new Rectangle(12, 14, 360, 32);
            cboFeld.Name = "cboFeld";
            cboFeld.DropDownStyle = ComboBoxStyle.DropDownList;
            cboFeld.Font = DboxEingabe.TouchFont;
            cboFeld.Bounds = new Rectangle(384, 14, 180, 32);
            for (int i = 0; i < felder.GetLength(0); i++)
                cboFeld.Items.Add(felder[i, 0]);
            cboFeld.SelectedIndex = 0;
            chkGesperrt.Name = "chkGesperrt";
            chkGesperrt.Text = "gesperrte Gäste";
            chkGesperrt.Font = DboxEingabe.TouchFont;
            chkGesperrt.Bounds = new Rectangle(576, 14, 220, 32);
            Button btnSuchen = DboxEingabe.TouchButton("btnSuchen", "Suchen", new Rectangle(808, 6, 180, 48));
            btnSuchen.Click += new EventHandler(btnSuchen_Click);
            AcceptButton = btnSuchen;
            foreach (string spalte in new[] { "Kurzname", "Name", "Name 2", "Straße", "PLZ/Ort", "Tisch" })
                lstGaeste.Columns.Add(spalte, spalte == "Tisch" ? 76 : 178);
            lblInfo.Name = "lblInfo";
            lblInfo.Font = DboxEingabe.TouchFont;
            lblInfo.Bounds = new Rectangle(12, 364, 976, 28);
            Keyboardcontrol tastatur = Tastatur(() => txtSuche, new Rectangle(12, 396, 780, 310));
            Button btnOK = DboxEingabe.TouchButton("btnOK", "OK", new Rectangle(806, 560, 182, 66));
            btnOK.Click += new EventHandler(btnOK_Click);
            Button btnCancel = DboxEingabe.TouchButton("btnCancel", "Abbrechen", new Rectangle(806, 640, 182, 66));
            btnCancel.Click += new EventHandler(btnCancel_Click);
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { txtSuche, cboFeld, chkGesperrt, btnSuchen, lstGaeste, lblInfo, tastatur, btnOK, btnCancel });
            if (!antwort)
                Laden(anzSaTische);
        }

        /// <summary>
        /// clsDboxGaDisp shows its window again for each SHOW-DBOXGADISP: each showing starts a new
        /// search with that call's line 2 and the guest file as it is then.
        /// </summary>
        protected override void OnVisibleChanged(EventArgs e)
        {
            if (Visible && antwort)
            {
                txtSuche.Text = string.Empty;
                chkGesperrt.Checked = false;
                cboFeld.SelectedIndex = 0;
                Laden((_MKD.KasseDaten.Daten2 ?? string.Empty).Trim().StartsWith("1"));
            }
            base.OnVisibleChanged(e);
        }

        private void Laden(bool anzSaTische)
        {
            if (!clsVariablen.IsPsqlData)
            {
                string datei = clsVariablen.GetPath + "ga" + _MKD.WS + ".txt";
                if (clsVariablen.tabGastDetails == null || File.GetLastWriteTime(datei) != clsVariablen.gaFilenameDatum)
                {
                    clsGadispDaten.CreateTableGadispDaten(datei);
                    clsVariablen.gaFilenameDatum = File.GetLastWriteTime(datei);
                }
            }
            gadisp = new clsGadispDaten(anzSaTische, false);
            Suchen();
        }

        /// <summary>
        /// The on-screen keyboard of the entry dialogs: it types into the box that target gives
        /// (Enter is the dialog's accept button).
        /// </summary>
        internal static Keyboardcontrol Tastatur(Func<TextBox> target, Rectangle bounds)
        {
            Keyboardcontrol tastatur = new Keyboardcontrol();
            tastatur.Bounds = bounds;
            tastatur.KeyboardType = BoW.Standard;
            tastatur.UserKeyPressed += delegate(object sender, KeyboardEventArgs e)
            {
                TextBox box = target();
                if (e.KeyboardKeyPressed == "{ENTER}")
                    ((Form)tastatur.TopLevelControl).AcceptButton.PerformClick();
                else if (e.KeyboardKeyPressed == "{BACKSPACE}")
                    box.Text = box.Text.Length > 0 ? box.Text.Substring(0, box.Text.Length - 1) : string.Empty;
                else
                    box.Text += e.KeyboardKeyPressed;
            };
            return tastatur;
        }

        private void Suchen()
        {
            DataTable gaeste = clsVariablen.IsPsqlData ? new DataTable() : clsVariablen.tabGastDetails.Clone();
            gadisp.GetDataTableGaeste(clsVariablen.tabGastDetails, chkGesperrt.Checked ? 1 : 0,
                felder[cboFeld.SelectedIndex, clsVariablen.IsPsqlData ? 1 : 2], txtSuche.Text.Trim(), gaeste);
            lstGaeste.BeginUpdate();
            lstGaeste.Items.Clear();
            foreach (DataRow r in gaeste.Rows)
            {
                ListViewItem lvi = new ListViewItem(r[0].ToString().Trim());
                for (int i = 1; i < 6; i++)
                    lvi.SubItems.Add(r[i].ToString().Trim());
                lstGaeste.Items.Add(lvi);
            }
            lstGaeste.EndUpdate();
            lblInfo.Text = gaeste.Rows.Count == 0 ? "Kein Gast gefunden" : "Gefunden: " + gaeste.Rows.Count;
        }

        private void btnSuchen_Click(object sender, EventArgs e)
        {
            Suchen();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            if (lstGaeste.SelectedItems.Count == 0)
                return;
            ListViewItem lvi = lstGaeste.SelectedItems[0];
            Gast = new string[lvi.SubItems.Count];
            for (int i = 0; i < Gast.Length; i++)
                Gast[i] = lvi.SubItems[i].Text;
            if (antwort)
                KassePelrivexFilePCOM.WriteKasseFile("OK", Gast[0], _MKD.WS);
            DialogResult = DialogResult.OK;
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Gast = null;
            if (antwort)
                KassePelrivexFilePCOM.WriteKasseFile("C", _MKD.WS);
            DialogResult = DialogResult.Cancel;
            Close();
        }
    }
}
