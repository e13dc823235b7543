using System;
using System.Drawing;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// The interim bill on the screen instead of the printer (the back end's "ZWRE"): the table's
    /// positions as the order window last got them (ListeBonierteArtikel) and the table total.
    /// Schließen answers "OK".
    /// </summary>
    public class DBoxZwRe : Form
    {
        public DBoxZwRe(PelrivexKasseDaten kasseDaten)
        {
            DboxEingabe.InitDialog(this, "Zwischenrechnung", 500, 560);
            ListView lstRechnung = DboxEingabe.TouchList("lstRechnung", new Rectangle(12, 12, 476, 410), "Menge", "Artikel", "Preis");
            Label lblSumme = new Label();
            lblSumme.Name = "lblSumme";
            lblSumme.Font = DboxEingabe.TouchFont;
            lblSumme.TextAlign = ContentAlignment.MiddleRight;
            lblSumme.Bounds = new Rectangle(12, 430, 476, 40);
            double summe = 0;
            foreach (string zeile in kasseDaten.ListeBonierteArtikel ?? new System.Collections.Generic.List<string>())
            {
                // The order window's position lines: text in field 1, sign in 2, quantity in
                // thousandths in 3, unit price in cents in 7, table total sign and cents in 11, 12.
                string[] pos = clsHelpFunc.SplittStringData(zeile);
                ListViewItem lvi = new ListViewItem((pos[2].Trim() == "-" ? "-" : string.Empty) + clsHelpFunc.GetFormatedDouble3(pos[3]));
                lvi.SubItems.Add(pos[1].Trim());
                lvi.SubItems.Add(clsHelpFunc.GetFormatedDouble2(pos[7]));
                lstRechnung.Items.Add(lvi);
                summe = double.Parse(pos[12]) / 100 * (pos[11].Trim() == "-" ? -1 : 1);
            }
            lblSumme.Text = "Summe " + clsHelpFunc.FormatDouble2(summe);
            Button btnClose = DboxEingabe.TouchButton("btnClose", "Schließen", new Rectangle(12, 480, 476, 66));
            btnClose.Click += (o, e) =>
            {
                KassePelrivexFilePCOM.WriteKasseFile("OK", clsVariablen.Workstation);
                Close();
            };
            Controls.AddRange(new Control[] { lstRechnung, lblSumme, btnClose });
        }
    }
}
