namespace AlmeDex.Forms
{
    /// <summary>
    /// Entry of a counter reading ("ZAEHLERSTAND") or of the stock counted ("ISTBESTAND") of the
    /// article that Daten2 names: OK answers "OK" with the number, Abbrechen "C".
    /// </summary>
    public class frmShowDboxZaehler : DboxEingabe
    {
        public frmShowDboxZaehler(PelrivexKasseDevice mkd, bool zaehlerstand, bool istbestand)
            : base(istbestand ? "Istbestand" : "Zählerstand", mkd.WS)
        {
            lblTitel.Text = istbestand ? "Bitte Istbestand eingeben" : "Bitte Zählerstand eingeben";
            lblInfo.Text = (mkd.KasseDaten.Daten2 ?? string.Empty).Trim();
            ziffernblock.AddKey(",");
        }
    }
}
