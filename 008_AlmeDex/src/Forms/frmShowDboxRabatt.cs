namespace AlmeDex.Forms
{
    /// <summary>
    /// Discount on the position chosen in the order window (the back end's "RABATT" after the
    /// Rabatt key; Daten2 names the position): OK answers "OK" with the percentage, Abbrechen "C".
    /// </summary>
    public class frmShowDboxRabatt : DboxEingabe
    {
        public frmShowDboxRabatt(PelrivexKasseDevice mkd)
            : base("Rabatt", mkd.WS)
        {
            lblTitel.Text = "Rabatt in Prozent";
            lblInfo.Text = (mkd.KasseDaten.Daten2 ?? string.Empty).Trim();
            ziffernblock.AddKey(",");
        }
    }
}
