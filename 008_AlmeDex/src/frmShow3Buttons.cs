using System;
using System.Drawing;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// The back end's choice box (clsDbox2Buttons): Daten2 is "text|button 1|button 2|button 3"; a
    /// button with no text stays hidden, so two choices show two buttons. A button answers "OK" with
    /// its number (1 to 3).
    /// </summary>
    public class frmShow3Buttons : Form
    {
        private readonly PelrivexKasseDevice _MKD;

        public frmShow3Buttons(PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
            string[] data = clsHelpFunc.SplittStringData(mkd.KasseDaten.Daten2 ?? string.Empty);
            DboxEingabe.InitDialog(this, "Auswahl", 600, 260);

            Label lblText = new Label();
            lblText.Text = data[0];
            lblText.Font = DboxEingabe.TouchFont;
            lblText.TextAlign = ContentAlignment.MiddleCenter;
            lblText.Bounds = new Rectangle(12, 12, 576, 150);
            Controls.Add(lblText);
            for (int i = 1; i <= 3; i++)
            {
                Button b = DboxEingabe.TouchButton("btn" + i, i < data.Length ? data[i].Trim() : string.Empty, new Rectangle(12 + (i - 1) * 196, 180, 184, 66));
                b.Tag = i.ToString();
                b.Visible = b.Text.Length > 0;
                b.Click += new EventHandler(btn_Click);
                Controls.Add(b);
            }
        }

        private void btn_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("OK", ((Button)sender).Tag.ToString(), _MKD.WS);
            Close();
        }
    }
}
