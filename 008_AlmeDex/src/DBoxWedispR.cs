using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// The list of clsRekorr's "SHOW-DBOXWEDISPR": filled by "REFRESH-DBOXWEDISPR" (its list lines,
    /// fields split by "|"), closed by the back end with "WEDISPRRETOUR". OK answers "OK" with the
    /// chosen line's first field, Abbrechen "C".
    /// </summary>
    public class DBoxWedispR : DboxAuswahl
    {
        public DBoxWedispR(PelrivexKasseDevice mkd)
            : base("Rechnungen", mkd.WS, "Nr.", "", "", "", "", "")
        {
            mkd.KasseDaten.FormBringToFront = this;
        }

        public void FillListWithData(PelrivexKasseDaten daten)
        {
            Fill(daten.KasseList);
        }

        /// <summary>The back end is done with the list: the dialog closes without an answer.</summary>
        public void Retour()
        {
            Close();
        }
    }
}
