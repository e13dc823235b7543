/*
 * Fills a list view with processor details once, in the constructor, and writes "OK" to the back
 * end when its single button is pressed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace AlmeDex.Forms
{
    /// <summary>
    /// The system info ("SYSINFO"): the processor's properties that clsHelpFunc.GetSystemInfo reads
    /// (WMI), and whether it counts as weak. Schließen answers "OK".
    /// </summary>
    public class DboxSystemInfo : Form
    {
        private readonly PelrivexKasseDevice _MKD;

        public DboxSystemInfo(PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
            DboxEingabe.InitDialog(this, "System-Info", 600, 560);
            ListView lstInfo = new ListView();
            lstInfo.Name = "lstInfo";
            lstInfo.View = View.List;
            lstInfo.Bounds = new Rectangle(12, 12, 576, 450);
            Button btnClose = DboxEingabe.TouchButton("btnClose", "Schließen", new Rectangle(378, 480, 210, 66));
            btnClose.Click += new EventHandler(btnClose_Click);
            Controls.AddRange(new Control[] { lstInfo, btnClose });
            // InitDialog set the caption to "System-Info", so a true result makes it "System-Info
            // (schwacher Prozessor)".
            if (clsHelpFunc.GetSystemInfo(lstInfo))
                Text += " (schwacher Prozessor)";
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            // InitDialog hides the control box, so this button is the dialog's way to close and
            // answer.
            KassePelrivexFilePCOM.WriteKasseFile("OK", _MKD.WS);
            Close();
        }
    }
}
