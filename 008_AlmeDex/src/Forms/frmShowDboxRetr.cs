using System;
using System.Data;

namespace AlmeDex.Forms
{
    /// <summary>
    /// Entry of a retro number (clsRetrZi, "RETR") or of a room ("RETRZI"), preset with Daten2. For
    /// a room the guest booked in it is shown from the room list (clsVariablen.tabZimmer). OK answers
    /// "OK" with the number.
    /// </summary>
    public class frmShowDboxRetr : DboxEingabe
    {
        private readonly bool zimmer;

        public frmShowDboxRetr(PelrivexKasseDevice mkd)
            : this(mkd, false)
        {
        }

        public frmShowDboxRetr(PelrivexKasseDevice mkd, bool zimmer)
            : base(zimmer ? "Zimmer" : "Retro-Nummer", mkd.WS)
        {
            this.zimmer = zimmer;
            lblTitel.Text = zimmer ? "Bitte Zimmer eingeben" : "Bitte Retro-Nummer eingeben";
            txtEingabe.TextChanged += new EventHandler(txtEingabe_TextChanged);
            txtEingabe.Text = (mkd.KasseDaten.Daten2 ?? string.Empty).Trim();
        }

        private void txtEingabe_TextChanged(object sender, EventArgs e)
        {
            double nummer;
            lblInfo.Text = string.Empty;
            if (!zimmer || clsVariablen.tabZimmer == null || !double.TryParse(txtEingabe.Text, out nummer))
                return;
            DataRow[] gast = clsVariablen.tabZimmer.Select("zimmer = " + nummer.ToString(System.Globalization.CultureInfo.InvariantCulture));
            if (gast.Length > 0)
                lblInfo.Text = gast[0]["ganame"].ToString();
        }
    }
}
