using System;
using System.Drawing;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// The scale (the back end's "WAAGE"; Daten2 names the article): asks for the goods to be put
    /// on the scale. The back end's "WAAGESTATUS" shows it again with its message in Daten2
    /// (ShowDboxWaage), "WAAGEGELESEN" shows what the scale read (WaageGelesen; Daten2: weight in
    /// grams|price in cents). OK answers "OK", Abbrechen "C"; both close it.
    /// </summary>
    public class DboxWaage : Form
    {
        private readonly PelrivexKasseDevice _MKD;
        private readonly Label lblArtikel = new Label();
        private readonly Label lblStatus = new Label();

        public DboxWaage(PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
            DboxEingabe.InitDialog(this, "Waage", 500, 300);
            lblArtikel.Name = "lblArtikel";
            lblArtikel.Text = (mkd.KasseDaten.Daten2 ?? string.Empty).Trim();
            lblArtikel.Font = DboxEingabe.TouchFont;
            lblArtikel.TextAlign = ContentAlignment.MiddleCenter;
            lblArtikel.Bounds = new Rectangle(12, 12, 476, 60);
            lblStatus.Name = "lblStatus";
            lblStatus.Text = "Bitte Ware auf die Waage legen";
            lblStatus.Font = DboxEingabe.TouchFont;
            lblStatus.TextAlign = ContentAlignment.MiddleCenter;
            lblStatus.Bounds = new Rectangle(12, 80, 476, 120);
            Button btnOK = DboxEingabe.TouchButton("btnOK", "OK", new Rectangle(12, 220, 232, 66));
            btnOK.Click += (o, e) => Antwort("OK");
            Button btnCancel = DboxEingabe.TouchButton("btnCancel", "Abbrechen", new Rectangle(256, 220, 232, 66));
            btnCancel.Click += (o, e) => Antwort("C");
            Controls.AddRange(new Control[] { lblArtikel, lblStatus, btnOK, btnCancel });
        }

        public void ShowDboxWaage()
        {
            lblStatus.Text = (_MKD.KasseDaten.Daten2 ?? string.Empty).Trim();
            if (!Visible)
                ShowDialog();
        }

        public void WaageGelesen()
        {
            string[] waage = clsHelpFunc.SplittStringData(_MKD.KasseDaten.Daten2 ?? string.Empty);
            lblStatus.Text = string.Format("{0:F3} kg", double.Parse(waage[0]) / 1000)
                + (waage.Length > 1 ? Environment.NewLine + clsHelpFunc.GetFormatedDouble2(waage[1]) : string.Empty);
            if (!Visible)
                ShowDialog();
        }

        private void Antwort(string antwort)
        {
            KassePelrivexFilePCOM.WriteKasseFile(antwort, _MKD.WS);
            Close();
        }
    }
}
