using System;
using System.Drawing;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// Waiter login by key lock (clsAnmeldung, login data with a lock): it waits until
    /// frmMaskenMain's lock reading (sCode) holds a key other than the one last handed on
    /// (vglCode), answers "OK" with that key code and closes. Abbrechen answers "C".
    /// </summary>
    public class DboxSchluessel : Form
    {
        private readonly PelrivexKasseDevice _MKD;
        private readonly Timer tmSchluessel = new Timer();

        public DboxSchluessel(DataDboxAnmeldung addb, PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
            DboxEingabe.InitDialog(this, "Anmeldung", 400, 220);
            Label lblSchluessel = new Label();
            lblSchluessel.Text = "Bitte Schlüssel auflegen";
            lblSchluessel.Font = DboxEingabe.TouchFont;
            lblSchluessel.TextAlign = ContentAlignment.MiddleCenter;
            lblSchluessel.Bounds = new Rectangle(12, 12, 376, 110);
            Button btnCancel = DboxEingabe.TouchButton("btnCancel", "Abbrechen", new Rectangle(109, 140, 182, 66));
            btnCancel.Click += new EventHandler(btnCancel_Click);
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { lblSchluessel, btnCancel });

            tmSchluessel.Interval = 100;
            tmSchluessel.Tick += new EventHandler(tmSchluessel_Tick);
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            tmSchluessel.Enabled = Visible;
        }

        private void tmSchluessel_Tick(object sender, EventArgs e)
        {
            if (frmMaskenMain.sCode == "0" || frmMaskenMain.sCode == frmMaskenMain.vglCode)
                return;
            frmMaskenMain.vglCode = frmMaskenMain.sCode;
            KassePelrivexFilePCOM.WriteKasseFile("OK", frmMaskenMain.sCode, _MKD.WS);
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("C", _MKD.WS);
            Close();
        }
    }
}
