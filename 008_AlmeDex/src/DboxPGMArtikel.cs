using System;
using System.Drawing;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// Programs the article last pressed after the PGM key (the back end's "PGM"): Daten2 is the
    /// article as the back end holds it, "text|break 1|break 2|price 1|...|price 9|price level"
    /// (prices in cents, level 1 to 9). The waiter changes the text and the price of the level
    /// (prEbene, from 0); OK answers "OK" with the article in the same form without the level and
    /// keeps it in uebergabe, from which the order window relabels the article's key. Abbrechen
    /// answers "C" and leaves uebergabe empty.
    /// </summary>
    public class DboxPGMArtikel : DboxEingabe
    {
        public string uebergabe = string.Empty;
        public int prEbene;
        private readonly string[] artikel;
        private readonly TextBox txtText = new TextBox();

        public DboxPGMArtikel(PelrivexKasseDevice mkd)
            : base("Artikel programmieren", mkd.WS)
        {
            artikel = clsHelpFunc.SplittStringData(mkd.KasseDaten.Daten2 ?? string.Empty);
            prEbene = artikel.Length > 12 ? int.Parse(artikel[12]) - 1 : 0;
            lblTitel.Text = "Text und Preis " + (prEbene + 1);
            txtEingabe.Text = clsHelpFunc.GetFormatedDouble2(artikel.Length > prEbene + 3 ? artikel[prEbene + 3] : "0");
            txtText.Name = "txtText";
            txtText.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold);
            txtText.Bounds = new Rectangle(12, 94, 376, 30);
            txtText.Text = artikel[0].Trim();
            lblInfo.Visible = false;
            Controls.Add(txtText);
            ziffernblock.AddKey(",");
        }

        protected override void AnswerOK()
        {
            string[] neu = new string[12];
            for (int i = 0; i < neu.Length; i++)
                neu[i] = i < artikel.Length ? artikel[i].Trim() : "0";
            neu[0] = txtText.Text.Trim();
            neu[prEbene + 3] = ((int)Math.Round(decimal.Parse(txtEingabe.Text) * 100)).ToString();
            uebergabe = string.Join("|", neu);
            KassePelrivexFilePCOM.WriteKasseFile("OK", uebergabe, ws);
        }
    }
}
