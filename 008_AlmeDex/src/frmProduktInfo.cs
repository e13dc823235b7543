/*
 * Builds a read-only dialog for one article. It splits Daten2 at its separator and looks the first
 * field up in the article table. It then stacks the article's name, unit and non-zero prices above
 * the remaining fields in one label. The Schließen button writes the answer file before the form
 * closes.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// Product information (the back end's "PRODUKTINFO" after the Produktinfo key; Daten2:
    /// "article number|information"): the article's name, unit and prices from the article file and
    /// the back end's information. Schließen answers "OK".
    /// </summary>
    public class frmProduktInfo : Form
    {
        public frmProduktInfo(PelrivexKasseDevice mkd)
        {
            string[] daten = clsHelpFunc.SplittStringData(mkd.KasseDaten.Daten2 ?? string.Empty);
            string arnr = daten[0].Trim();
            string text = "Artikel " + arnr;
            // Quotes in the article number are doubled so the filter stays one string literal;
            // 12'3 becomes '12''3'. With no article table loaded, no rows come back and only the
            // number heads the text.
            DataRow[] artikel = clsVariablen.tabArtikel == null ? new DataRow[0] : clsVariablen.tabArtikel.Select("arnr = '" + arnr.Replace("'", "''") + "'");
            if (artikel.Length > 0)
            {
                text += " " + artikel[0]["arbez"] + Environment.NewLine + "Einheit: " + artikel[0]["einheit"];
                // Only prices 1 to 9 that are not zero get a line, and each cell is cast to
                // double.
                for (int i = 1; i <= 9; i++)
                    if ((double)artikel[0]["preis" + i] != 0)
                        text += Environment.NewLine + "Preis " + i + ": " + clsHelpFunc.FormatDouble2((double)artikel[0]["preis" + i]);
            }
            // This loop starts at 1 because field 0 is the article number, which is already in the
            // heading.
            for (int i = 1; i < daten.Length; i++)
                text += Environment.NewLine + daten[i].Trim();
            DboxEingabe.InitDialog(this, "Produktinfo", 500, 460);
            Label lblInfo = new Label();
            lblInfo.Name = "lblInfo";
            lblInfo.Text = text;
            lblInfo.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Bold);
            lblInfo.Bounds = new Rectangle(12, 12, 476, 356);
            Button btnClose = DboxEingabe.TouchButton("btnClose", "Schließen", new Rectangle(12, 380, 476, 66));
            // Closing always answers OK, whatever the back end sent.
            btnClose.Click += (o, e) => { KassePelrivexFilePCOM.WriteKasseFile("OK", mkd.WS); Close(); };
            Controls.AddRange(new Control[] { lblInfo, btnClose });
        }
    }
}
