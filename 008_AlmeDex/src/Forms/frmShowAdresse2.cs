/*
 * Edits a bill address made of a short name and four text lines, and answers the back end with
 * them or with "C". The request kind in Daten decides the preset, the guest-file button and that
 * button's collective-table filter. A chosen guest overwrites the short name and all four boxes.
 * The four boxes share one on-screen keyboard that types into the box last entered, and OK joins
 * the label and the trimmed boxes with "|".
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace AlmeDex.Forms
{
    /// <summary>
    /// The address of a bill (clsRechnungsDruck "ADRESSE", "ADRESSEGADISP", "ADRESSEGADISPSA"; the bill
    /// correction's "ADRESSE"): name, name 2, street, postcode and town, preset from Daten2
    /// ("short name|name|name 2|street|postcode town"), typed on the on-screen keyboard or taken from
    /// the guest file (the GADISP forms; SA: guests with a collective table only). OK answers "OK" with
    /// the address in the same form, Abbrechen "C".
    /// </summary>
    public class frmShowAdresse2 : Form
    {
        private readonly PelrivexKasseDevice _MKD;
        private readonly bool nurSammeltische;
        private readonly Label lblKurz = new Label();
        private readonly TextBox[] zeilen = new TextBox[4];
        private TextBox aktiv;
        /// <summary>True from Load until the window is closed.</summary>
        public bool isWindowShown = false;

        public frmShowAdresse2(PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
            // Daten names the request: only "ADRESSE" presets from Daten2, both "ADRESSEGADISP"
            // kinds show the guest-file button, and the "SA" ending limits the guest file to
            // collective tables.
            string art = mkd.KasseDaten.Daten ?? string.Empty;
            nurSammeltische = art.EndsWith("SA");
            DboxEingabe.InitDialog(this, "Adresse", 800, 700);
            string[] daten = clsHelpFunc.SplittStringData(art == "ADRESSE" ? mkd.KasseDaten.Daten2 ?? string.Empty : string.Empty);
            lblKurz.Name = "lblKurz";
            lblKurz.Font = DboxEingabe.TouchFont;
            lblKurz.Bounds = new Rectangle(180, 12, 300, 30);
            lblKurz.Text = daten[0].Trim();
            Controls.Add(lblKurz);
            string[] namen = { "txtName", "txtName2", "txtStrasse", "txtOrt" };
            string[] texte = { "Name", "Name 2", "Straße", "PLZ/Ort" };
            for (int i = 0; i < zeilen.Length; i++)
            {
                Label l = new Label();
                l.Text = texte[i];
                l.Font = DboxEingabe.TouchFont;
                l.Bounds = new Rectangle(12, 52 + i * 44, 160, 30);
                TextBox t = new TextBox();
                t.Name = namen[i];
                t.Font = DboxEingabe.TouchFont;
                t.Bounds = new Rectangle(180, 50 + i * 44, 608, 32);
                // With Daten2 "A|B|C|D|E", the label gets A and the boxes get B to E. A shorter
                // line such as "A|B" fills Name only and leaves the other boxes empty.
                t.Text = i + 1 < daten.Length ? daten[i + 1].Trim() : string.Empty;
                // Entering a box makes it the one that the keyboard's target function returns.
                t.Enter += delegate(object sender, EventArgs e) { aktiv = (TextBox)sender; };
                zeilen[i] = t;
                Controls.Add(l);
                Controls.Add(t);
            }
            // Until a box is entered, the keyboard's target is Name.
            aktiv = zeilen[0];
            // The keyboard gets a function rather than a box, so each call reads the current value
            // of aktiv.
            Controls.Add(DboxGaDisp.Tastatur(() => aktiv, new Rectangle(12, 232, 776, 330)));
            Button btnGaeste = DboxEingabe.TouchButton("btnGaestekartei", "Gästekartei", new Rectangle(12, 620, 220, 66));
            btnGaeste.Visible = art.StartsWith("ADRESSEGADISP");
            btnGaeste.Click += new EventHandler(btnGaeste_Click);
            Button btnOK = DboxEingabe.TouchButton("btnOK", "OK", new Rectangle(412, 620, 182, 66));
            btnOK.Click += new EventHandler(btnOK_Click);
            Button btnCancel = DboxEingabe.TouchButton("btnCancel", "Abbrechen", new Rectangle(606, 620, 182, 66));
            btnCancel.Click += new EventHandler(btnCancel_Click);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { btnGaeste, btnOK, btnCancel });
            Load += delegate { isWindowShown = true; };
            FormClosed += delegate { isWindowShown = false; };
        }

        /// <summary>Takes the address of the guest chosen in the guest file.</summary>
        private void btnGaeste_Click(object sender, EventArgs e)
        {
            using (DboxGaDisp gaDisp = new DboxGaDisp(_MKD, nurSammeltische))
            {
                // A cancelled guest choice leaves all fields as they were.
                if (gaDisp.ShowDialog(this) != DialogResult.OK)
                    return;
                lblKurz.Text = gaDisp.Gast[0];
                for (int i = 0; i < zeilen.Length; i++)
                    zeilen[i].Text = gaDisp.Gast[i + 1];
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // The answer lists the fields in the order of Daten2, with empty boxes included, e.g.
            // "A|B||C|D" when there is no Name 2. The short name is not trimmed here.
            string adresse = lblKurz.Text;
            foreach (TextBox t in zeilen)
                adresse += "|" + t.Text.Trim();
            KassePelrivexFilePCOM.WriteKasseFile("OK", adresse, _MKD.WS);
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("C", _MKD.WS);
            Close();
        }
    }
}
