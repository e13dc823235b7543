using System;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// Waiter login by code (clsAnmeldung, login data without a key lock): OK answers "OK" with the
    /// code. The till's day date from the login data is shown below the entry.
    /// </summary>
    public class DBoxCode : DboxEingabe
    {
        private readonly PelrivexKasseDevice _MKD;

        public DBoxCode(DataDboxAnmeldung addb, PelrivexKasseDevice mkd)
            : base("Anmeldung", mkd.WS)
        {
            _MKD = mkd;
            lblTitel.Text = "Bitte Code eingeben";
            txtEingabe.PasswordChar = '*';
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            lblInfo.Text = _MKD.KasseDaten.Tagedatum.ToShortDateString();
            base.OnVisibleChanged(e);
        }

        /// <summary>
        /// Shows the back end's message box (Messageboxdaten), for example a wrong code, and answers
        /// the button chosen.
        /// </summary>
        public void SetMessageBox()
        {
            clsHelpFunc.ShowMessageBox(_MKD);
        }
    }
}
