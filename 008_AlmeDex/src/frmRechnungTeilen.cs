/*
 * Runs the bill-splitting dialog. A KasseTischSplittPosition built from the order list and till
 * data pages the table and performs the moves. The form keeps, in neu, the latest line returned
 * for each position it has moved. Every move or page change redraws both lists and the sums
 * through Anzeigen, which shows the stored neu line in place of the table line. OK writes splitt's
 * rebooking list with OK, and Abbrechen writes C.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// Splits the bill (the back end's "RECHNUNGTEILEN"): the table's positions, which came before
    /// with "REFRESH-SPLITT1" (clsBonierfenster.BonierListe: position|sign|quantity|article|text|
    /// price in cents|printed|total sign|total), eight at a time on the left; "-->" moves one piece
    /// of the position chosen to the new bill on the right, "<--" one back (KasseTischSplittPosition),
    /// both sums below. OK answers "OK" and a line "position|quantity" for each position of the new
    /// bill; Abbrechen answers "C".
    /// </summary>
    public class frmRechnungTeilen : Form
    {
        private readonly PelrivexKasseDevice _MKD;
        private readonly KasseTischSplittPosition splitt;
        /// <summary>
        /// This is keyed by position number, the trimmed first field of a line. The value is the
        /// whole line last returned by SplittToRight or SplittToLeft, so repeated moves of one
        /// position overwrite its entry instead of adding one.
        /// </summary>
        private readonly Dictionary<string, string> neu = new Dictionary<string, string>();
        private readonly ListView lstTisch = DboxEingabe.TouchList("lstTisch", new Rectangle(12, 12, 380, 420), "Menge", "Artikel", "Preis");
        private readonly ListView lstNeu = DboxEingabe.TouchList("lstNeu", new Rectangle(488, 12, 380, 420), "Menge", "Artikel", "Preis");
        private readonly Label lblSummen = new Label();

        public frmRechnungTeilen(PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
            // A missing order list becomes an empty one, so splitt then starts with no positions.
            splitt = new KasseTischSplittPosition(mkd.GetBonierfenster.BonierListe ?? new List<string>(), mkd.KasseDaten);
            DboxEingabe.InitDialog(this, "Rechnung teilen", 880, 560);
            lblSummen.Name = "lblSummen";
            lblSummen.Font = DboxEingabe.TouchFont;
            lblSummen.TextAlign = ContentAlignment.MiddleCenter;
            lblSummen.Bounds = new Rectangle(12, 436, 856, 36);
            Controls.AddRange(new Control[] { lstTisch, lstNeu, lblSummen,
                Taste("btnRechts", "-->", new Rectangle(400, 60, 80, 66), (o, e) => Verschieben(lstTisch, true)),
                Taste("btnLinks", "<--", new Rectangle(400, 140, 80, 66), (o, e) => Verschieben(lstNeu, false)),
                Taste("btnAuf", "Auf", new Rectangle(400, 260, 80, 66), (o, e) => { if (splitt.PageUp()) Anzeigen(); }),
                Taste("btnAb", "Ab", new Rectangle(400, 340, 80, 66), (o, e) => { if (splitt.PageDown()) Anzeigen(); }),
                Taste("btnOK", "OK", new Rectangle(12, 480, 422, 66), (o, e) => Antwort(true)),
                Taste("btnCancel", "Abbrechen", new Rectangle(446, 480, 422, 66), (o, e) => Antwort(false)) });
            // This fills both lists and the sums before the form is shown; without it the dialog
            // opens empty until a key is pressed.
            Anzeigen();
        }

        private static Button Taste(string name, string text, Rectangle bounds, EventHandler click)
        {
            Button b = DboxEingabe.TouchButton(name, text, bounds);
            b.Click += click;
            return b;
        }

        private void Verschieben(ListView liste, bool nachRechts)
        {
            // With no row selected, the arrow key does nothing.
            if (liste.SelectedItems.Count == 0)
                return;
            // The row's Tag holds the position number that Zeile set, so the same key works for
            // rows from either list.
            string pos = liste.SelectedItems[0].Tag.ToString();
            neu[pos] = nachRechts ? splitt.SplittToRight(pos, 0) : splitt.SplittToLeft(pos);
            Anzeigen();
        }

        /// <summary>Shows the page of the table, the new bill and the sums.</summary>
        private void Anzeigen()
        {
            lstTisch.Items.Clear();
            foreach (string zeile in splitt.BlaetterList)
            {
                // This key is trimmed the same way as in Verschieben, so a moved position finds
                // its neu entry.
                string pos = zeile.Split('|')[0].Trim();
                lstTisch.Items.Add(Zeile(neu.ContainsKey(pos) ? neu[pos] : zeile, false));
            }
            lstNeu.Items.Clear();
            foreach (string zeile in neu.Values)
                if (int.Parse(zeile.Split('|')[9]) != 0)
                    lstNeu.Items.Add(Zeile(zeile, true));
            // GetSumme gives two fields split at |, the table's sum first and the new bill's sum
            // second.
            string[] summen = splitt.GetSumme().Split('|');
            lblSummen.Text = "Tisch " + summen[0] + "      Neue Rechnung " + summen[1];
        }

        private static ListViewItem Zeile(string zeile, bool neueRechnung)
        {
            // Both lists parse lines the same way, but the new bill shows FMenge2 instead of
            // FMenge as the quantity.
            KasseTischPosition p = new KasseTischPosition(zeile, true);
            ListViewItem lvi = new ListViewItem(neueRechnung ? p.FMenge2 : p.FMenge);
            lvi.SubItems.Add(p.FArbez);
            lvi.SubItems.Add(p.FPreis);
            lvi.Tag = p.TiPos;
            return lvi;
        }

        private void Antwort(bool ok)
        {
            if (ok)
            {
                splitt.GetSumme();
                KassePelrivexFilePCOM.WriteKasseFile("OK", splitt.ListTischPosUmbuchen(), _MKD.WS);
            }
            else
                KassePelrivexFilePCOM.WriteKasseFile("C", _MKD.WS);
            // The form closes only after one answer has been written on either path.
            Close();
        }
    }
}
