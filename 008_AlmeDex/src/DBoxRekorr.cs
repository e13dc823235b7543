using System;
using System.Drawing;
using System.Windows.Forms;
using AlmeDex.Forms;
using Klik.Windows.Forms.SizeLib.v3;

namespace AlmeDex
{
    /// <summary>
    /// Bill correction (clsRekorr, "SHOW-DBOXREDISP"): the bills that the back end lists
    /// ("REFRESH-DBOXREDISP", lines "bill|yymmdd|table|guest|amount in cents"), chosen by a period
    /// ("DATUM"; the back end opens the date entry with "SHOWDBOXZDAT" and shows the period it took
    /// with "RETOURDAT") or by a guest of the guest file ("GAST" with the guest's short name; the back
    /// end shows it with "GAKURZ"). For the chosen bill: Umbuchen answers "OK" with its number (the
    /// back end may then ask for the table, DboxTiRekorr), Adresse "ADRESSE" (the back end opens the
    /// address with "ADRESSE" and shows the new one with "REFRESHADRESSE bill|guest"), Bildschirm
    /// "BILDSCHIRM" (the back end shows the bill with "BILDSCHIRM"). The dialog stays open for the
    /// back end's answers; Schließen answers "C" and closes it.
    /// </summary>
    public class DBoxRekorr : DboxAuswahl
    {
        private readonly PelrivexKasseDevice _MKD;
        private readonly SLResizer slResizer1;
        private readonly Label lblZeitraum = new Label();
        private readonly Label lblGast = new Label();
        private frmShowAdresse2 adresse;
        /// <summary>Set once the resizer has scaled the dialog to its window.</summary>
        public bool isScaled = false;
        /// <summary>True while the dialog is shown.</summary>
        public bool isShown = false;

        public DBoxRekorr(PelrivexKasseDevice mkd)
            : base("Rechnungskorrektur", mkd.WS, "Rechnung", "Datum", "Tisch", "Gast", "Betrag")
        {
            _MKD = mkd;
            _MKD.KasseDaten.FormBringToFront = this;
            btnOK.Text = "Umbuchen";
            btnCancel.Text = "Schließen";
            lblTitel.Visible = false;
            lblZeitraum.Name = "lblZeitraum";
            lblGast.Name = "lblGast";
            lblZeitraum.Font = lblGast.Font = DboxEingabe.TouchFont;
            lblZeitraum.Bounds = new Rectangle(12, 16, 380, 30);
            lblGast.Bounds = new Rectangle(404, 16, 384, 30);
            Controls.AddRange(new Control[] { lblZeitraum, lblGast,
                Knopf("btnZeitraum", "Zeitraum", 12, btnZeitraum_Click), Knopf("btnGast", "Gast", 112, btnGast_Click),
                Knopf("btnAdresse", "Adresse", 212, btnAdresse_Click), Knopf("btnBildschirm", "Bildschirm", 312, btnBildschirm_Click) });
            lstAuswahl.Width = 670;
            slResizer1 = new SLResizer(null);
            slResizer1.MainContainer = this;
            slResizer1.MainContainerStartSize = ClientSize;
            slResizer1.AfterResize += delegate { isScaled = true; };
            StartPosition = FormStartPosition.Manual;
            Location = new Point(mkd.KasseDaten.Xpos, mkd.KasseDaten.Ypos);
            if (mkd.KasseDaten.Vollbild)
                WindowState = FormWindowState.Maximized;
            VisibleChanged += delegate { isShown = Visible; };
        }

        private Button Knopf(string name, string text, int y, EventHandler click)
        {
            Button b = DboxEingabe.TouchButton(name, text, new Rectangle(690, 60 + y, 98, 90));
            b.Font = new Font("Microsoft Sans Serif", 11.25F, FontStyle.Bold);
            b.Click += click;
            return b;
        }

        /// <summary>The bills of the back end's list (KasseList), dates and amounts shown readable.</summary>
        public void FillListWithData(PelrivexKasseDaten daten)
        {
            Fill(daten.KasseList);
            foreach (ListViewItem lvi in lstAuswahl.Items)
            {
                if (lvi.SubItems.Count > 1)
                    lvi.SubItems[1].Text = clsHelpFunc.GetDateFromStringConToString(lvi.SubItems[1].Text);
                if (lvi.SubItems.Count > 4)
                    lvi.SubItems[4].Text = clsHelpFunc.GetFormatedDouble2(lvi.SubItems[4].Text);
            }
        }

        /// <summary>Keeps the dialog's size from now on (it is shown again after a refresh).</summary>
        public void SetResizerToDisabled()
        {
            slResizer1.MainContainer = null;
        }

        /// <summary>The period entry (Daten2 as frmShowDboxZDat takes it), which answers itself.</summary>
        public void ShowDboxZDat()
        {
            using (frmShowDboxZDat zdat = new frmShowDboxZDat(_MKD, _MKD.KasseDaten.Daten2))
                zdat.ShowDialog(this);
            _MKD.KasseDaten.FormBringToFront = this;
        }

        /// <summary>Shows the period that the back end took (Daten2 "yymmdd|yymmdd").</summary>
        public void RetourDat()
        {
            string[] d = clsHelpFunc.SplittStringData(_MKD.KasseDaten.Daten2);
            lblZeitraum.Text = clsHelpFunc.GetDateFromStringConToString(d[0]) + " - " + clsHelpFunc.GetDateFromStringConToString(d[d.Length > 1 ? 1 : 0]);
        }

        public void RefreshGaKurz(string gaKurz)
        {
            lblGast.Text = "Gast: " + gaKurz.Trim();
        }

        /// <summary>The address of the chosen bill (Daten2 as frmShowAdresse2 takes it).</summary>
        public void ShowAdresseDialog()
        {
            adresse = new frmShowAdresse2(_MKD);
            adresse.ShowDialog(this);
        }

        public void SetFocusAdresse()
        {
            if (adresse != null && adresse.isWindowShown)
                adresse.BringToFront();
            else
                ShowAdresseDialog();
        }

        /// <summary>Puts the new guest (Daten2 "bill|guest") into its bill's line.</summary>
        public void RefreshDBoxAdresse()
        {
            string[] d = clsHelpFunc.SplittStringData(_MKD.KasseDaten.Daten2);
            foreach (ListViewItem lvi in lstAuswahl.Items)
                if (d.Length > 1 && lvi.Text == d[0].Trim() && lvi.SubItems.Count > 3)
                    lvi.SubItems[3].Text = d[1].Trim();
        }

        protected override void btnOK_Click(object sender, EventArgs e)
        {
            if (Auswahl != null)
                KassePelrivexFilePCOM.WriteKasseFile("OK", Auswahl, ws);
        }

        private void btnZeitraum_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("DATUM", ws);
        }

        private void btnGast_Click(object sender, EventArgs e)
        {
            using (DboxGaDisp gaDisp = new DboxGaDisp(_MKD, false))
                if (gaDisp.ShowDialog(this) == DialogResult.OK)
                    KassePelrivexFilePCOM.WriteKasseFile("GAST", gaDisp.Gast[0], ws);
        }

        private void btnAdresse_Click(object sender, EventArgs e)
        {
            if (Auswahl != null)
                KassePelrivexFilePCOM.WriteKasseFile("ADRESSE", Auswahl, ws);
        }

        private void btnBildschirm_Click(object sender, EventArgs e)
        {
            if (Auswahl != null)
                KassePelrivexFilePCOM.WriteKasseFile("BILDSCHIRM", Auswahl, ws);
        }
    }
}
