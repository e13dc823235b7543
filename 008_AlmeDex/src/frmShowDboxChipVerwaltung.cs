using System.Data;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// Chip management (the back end's "CHIPVERWALTUNG"): the chips of the chip list
    /// (clsVariablen.tabChipDetails: number, holder, personnel number, locked). OK answers "OK"
    /// with "number|holder|personnel number|locked" of the chip chosen, for the back end to act on;
    /// Abbrechen answers "C".
    /// </summary>
    public class frmShowDboxChipVerwaltung : DboxSuche
    {
        public frmShowDboxChipVerwaltung(PelrivexKasseDevice mkd)
            : base(mkd, "Chipverwaltung", "lstChips", "chipnr", "name", "Chip", "Name", "Pers.-Nr.", "Gesperrt")
        {
            Anzeigen();
        }

        protected override DataTable Tabelle
        {
            get { return clsVariablen.tabChipDetails; }
        }

        protected override ListViewItem Zeile(DataRow r)
        {
            ListViewItem lvi = new ListViewItem(new string[] { r["chipnr"].ToString(), r["name"].ToString(), r["persnr"].ToString(), r["gesperrt"].ToString() == "1" ? "ja" : string.Empty });
            lvi.Tag = r["gesperrt"].ToString();
            return lvi;
        }

        protected override void AnswerOK(ListViewItem zeile)
        {
            KassePelrivexFilePCOM.WriteKasseFile("OK", zeile.Text + "|" + zeile.SubItems[1].Text + "|" + zeile.SubItems[2].Text + "|" + zeile.Tag, _MKD.WS);
        }
    }
}
