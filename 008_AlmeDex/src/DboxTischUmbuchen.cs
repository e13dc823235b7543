using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// Moving a table's items to another table (clsSplitten, "SHOW-TISCH"): the entry of the table
    /// they go to, with Daten2 (the back end's note, e.g. the table they come from) below it. OK
    /// answers "OK" with the table, Abbrechen "C".
    /// </summary>
    public class DboxTischUmbuchen : DboxEingabe
    {
        public DboxTischUmbuchen(PelrivexKasseDevice mkd)
            : base("Tisch umbuchen", mkd.WS)
        {
            lblTitel.Text = "Bitte Tisch eingeben";
            lblInfo.Text = mkd.KasseDaten.Daten2;
        }
    }
}
