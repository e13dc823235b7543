using System;
using System.Drawing;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// Price entry of an article booked without a price (the back end's "PREIS"; Daten2 names the
    /// article): OK answers "OK" with the price in cents, seven digits as the position editor sends
    /// prices; Abbrechen answers "C". With artext (the back end's "ARTEXT") it offers the texts of
    /// Daten2 ("text|text|...") instead, and OK answers the number of the text chosen (from 1).
    /// </summary>
    public class DboxPreis : DboxEingabe
    {
        private readonly ListBox lstTexte;

        public DboxPreis(PelrivexKasseDevice mkd)
            : this(mkd, false)
        {
        }

        public DboxPreis(PelrivexKasseDevice mkd, bool artext)
            : base(artext ? "Text" : "Preis", mkd.WS)
        {
            string daten = (mkd.KasseDaten.Daten2 ?? string.Empty).Trim();
            if (!artext)
            {
                lblTitel.Text = "Bitte Preis eingeben";
                lblInfo.Text = daten;
                ziffernblock.AddKey(",");
                return;
            }
            lblTitel.Text = "Bitte Text wählen";
            lstTexte = new ListBox();
            lstTexte.Name = "lstTexte";
            lstTexte.Font = TouchFont;
            lstTexte.Bounds = new Rectangle(12, 52, 376, 330);
            lstTexte.Items.AddRange(clsHelpFunc.SplittStringData(daten));
            lstTexte.SelectedIndex = 0;
            Controls.Add(lstTexte);
            lstTexte.BringToFront();
        }

        protected override void AnswerOK()
        {
            if (lstTexte != null)
                KassePelrivexFilePCOM.WriteKasseFile("OK", (lstTexte.SelectedIndex + 1).ToString(), ws);
            else
                KassePelrivexFilePCOM.WriteKasseFile("OK", string.Format("{0:D7}", (int)Math.Round(decimal.Parse(txtEingabe.Text) * 100)), ws);
        }
    }
}
