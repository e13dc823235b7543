namespace AlmeDex.Forms
{
    /// <summary>
    /// The back end's choice list of the invoice (clsRechnungsDruck, "SHOW-DBOXHKS"), for example the
    /// card types after "ZLG": its list lines "number|text|..."; OK answers "OK" with the chosen
    /// line's number, Abbrechen "C".
    /// </summary>
    public class frmShowDboxHks : DboxAuswahl
    {
        public frmShowDboxHks(PelrivexKasseDevice mkd)
            : base("Bitte auswählen", mkd.WS, "Nr.", "Bezeichnung", "", "")
        {
            mkd.KasseDaten.FormBringToFront = this;
            Fill(mkd.KasseDaten.KasseList);
        }
    }
}
