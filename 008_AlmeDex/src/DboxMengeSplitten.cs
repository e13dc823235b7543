using System;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// Splits a quantity off the position chosen (the back end's "MENGESPLITTEN"; Daten2 names the
    /// position): OK answers "OK" with the quantity in thousandths, eight digits as the order window
    /// sends quantities; Abbrechen answers "C".
    /// </summary>
    public class DboxMengeSplitten : DboxEingabe
    {
        public DboxMengeSplitten(PelrivexKasseDevice mkd)
            : base("Menge splitten", mkd.WS)
        {
            lblTitel.Text = "Menge zum Abteilen";
            lblInfo.Text = (mkd.KasseDaten.Daten2 ?? string.Empty).Trim();
            ziffernblock.AddKey(",");
        }

        protected override void AnswerOK()
        {
            KassePelrivexFilePCOM.WriteKasseFile("OK", string.Format("{0:D8}", (int)Math.Round(decimal.Parse(txtEingabe.Text) * 1000)), ws);
        }
    }
}
