using System.Collections.Generic;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// Chef login by code (clsAnmeldung, "CHEF"): OK answers "OK" with the code. The back end then
    /// sends the chef's list (ZLDISP), which FillZldipsWithData shows.
    /// </summary>
    public class DBoxCodeChef : DboxEingabe
    {
        /// <summary>
        /// Set while the chef's list is shown, so that the next "CHEF" reuses this dialog once.
        /// </summary>
        public bool noLoad = false;

        public DBoxCodeChef(PelrivexKasseDaten kasseDaten)
            : base("Chef-Anmeldung", clsVariablen.Workstation)
        {
            lblTitel.Text = "Bitte Chef-Code eingeben";
            lblInfo.Text = kasseDaten.Tagedatum.ToShortDateString();
            txtEingabe.PasswordChar = '*';
        }

        /// <summary>
        /// Shows the list lines (name|text|sign|amount in cents) in the turnover display, whose
        /// Schließen answers "C".
        /// </summary>
        public void FillZldipsWithData(List<string> list)
        {
            noLoad = true;
            DboxZlDisp umsatz = new DboxZlDisp();
            umsatz.FillListViewZlDisp(new clsZldispDaten(list));
            umsatz.ShowDialog();
        }
    }
}
