using System.Data;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// The article list (the back end's "ARDISP"): the articles of the article file
    /// (clsVariablen.tabArtikelSuche) with the price of level arParz + 1. OK answers "OK" with the
    /// number of the article chosen and marks the order window's booking as running, so that the
    /// list that the back end sends next is shown; Abbrechen answers "C".
    /// </summary>
    public class DboxArDisp : DboxSuche
    {
        private readonly DboxBonieren bonieren;
        private readonly int arParz;

        public DboxArDisp(PelrivexKasseDevice mkd, DboxBonieren bonieren, int arParz)
            : base(mkd, "Artikel", "lstArtikel", "arnr", "arbez", "Nummer", "Artikel", "Preis")
        {
            this.bonieren = bonieren;
            this.arParz = arParz;
            Anzeigen();
        }

        protected override DataTable Tabelle
        {
            get { return clsVariablen.tabArtikelSuche; }
        }

        protected override ListViewItem Zeile(DataRow r)
        {
            return new ListViewItem(new string[] { r["arnr"].ToString(), r["arbez"].ToString(), r["preis" + (arParz + 1)].ToString() });
        }

        protected override void AnswerOK(ListViewItem zeile)
        {
            bonieren.isBonierungAktiv = true;
            KassePelrivexFilePCOM.WriteKasseFile("OK", zeile.Text, _MKD.WS);
        }
    }
}
