using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// The table that a corrected bill is booked back onto (clsRekorr.HandleMask, "SHOW-DBOXTIREKORR"),
    /// preset with Daten2: OK answers "OK" with the table, Abbrechen "C".
    /// </summary>
    public class DboxTiRekorr : DboxEingabe
    {
        public DboxTiRekorr(PelrivexKasseDevice mkd)
            : base("Tisch", mkd.WS)
        {
            lblTitel.Text = "Rechnung auf Tisch umbuchen";
            txtEingabe.Text = (mkd.KasseDaten.Daten2 ?? string.Empty).Trim();
        }
    }
}
