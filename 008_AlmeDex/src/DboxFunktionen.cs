using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// The table functions (clsDboxFunktionen, "TISCHFUNKTIONEN"): Daten2 is "title|function|function
    /// ...", one button a function, which answers "OK" with its number (1, 2 ...) and leaves the
    /// window open for what the back end sends next: the receipt status (SetBonstatus) or a list
    /// (FillZldipsWithData). Schließen answers "C".
    /// </summary>
    public class DboxFunktionen : Form
    {
        private readonly PelrivexKasseDevice _MKD;
        private readonly Label lblBonstatus = new Label();

        public DboxFunktionen(PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
            string[] data = clsHelpFunc.SplittStringData(mkd.KasseDaten.Daten2 ?? string.Empty);
            DboxEingabe.InitDialog(this, "Tischfunktionen", 600, 560);
            Label lblTitel = new Label();
            lblTitel.Text = data[0];
            lblTitel.Font = DboxEingabe.TouchFont;
            lblTitel.TextAlign = ContentAlignment.MiddleCenter;
            lblTitel.Bounds = new Rectangle(12, 12, 576, 32);
            lblBonstatus.Name = "lblBonstatus";
            lblBonstatus.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Bold);
            lblBonstatus.Bounds = new Rectangle(12, 340, 576, 120);
            Controls.AddRange(new Control[] { lblTitel, lblBonstatus });
            for (int i = 1; i < data.Length; i++)
            {
                if (data[i].Trim().Length == 0)
                    continue;
                Button b = DboxEingabe.TouchButton("btn" + i, data[i].Trim(), new Rectangle(12 + (i - 1) % 2 * 294, 56 + (i - 1) / 2 * 72, 282, 66));
                b.Tag = i.ToString();
                b.Click += new EventHandler(btnFunktion_Click);
                Controls.Add(b);
            }
            Button btnClose = DboxEingabe.TouchButton("btnClose", "Schließen", new Rectangle(306, 480, 282, 66));
            btnClose.Click += new EventHandler(btnClose_Click);
            Controls.Add(btnClose);
            CancelButton = btnClose;
        }

        /// <summary>Set once the window has closed, so that the next "TISCHFUNKTIONEN" opens a new one.</summary>
        public bool IsClosed { get; private set; }

        /// <summary>Set while a receipt status is shown.</summary>
        public bool IsBonst { get; private set; }

        /// <summary>Shows the receipt status ('|' starts a new line); an empty one clears it.</summary>
        public void SetBonstatus(string bonstatus)
        {
            lblBonstatus.Text = (bonstatus ?? string.Empty).Replace("|", Environment.NewLine);
            IsBonst = lblBonstatus.Text.Length > 0;
        }

        /// <summary>
        /// Shows the list lines (name|text|sign|amount in cents) in the list display, whose
        /// Schließen answers "C".
        /// </summary>
        public void FillZldipsWithData(List<string> list)
        {
            DboxZlDisp zlDisp = new DboxZlDisp();
            zlDisp.FillListViewZlDisp(new clsZldispDaten(list));
            zlDisp.ShowDialog();
        }

        private void btnFunktion_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("OK", ((Button)sender).Tag.ToString(), _MKD.WS);
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("C", _MKD.WS);
            Close();
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            IsClosed = true;
            base.OnFormClosed(e);
        }
    }
}
