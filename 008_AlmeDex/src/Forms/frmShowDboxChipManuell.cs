using System;
using System.Data;

namespace AlmeDex.Forms
{
    /// <summary>
    /// Entry of a chip number by hand (the order window's key 29, for a chip the reader can't
    /// read): the holder of a chip of the chip list (clsVariablen.tabChipDetails) is shown while
    /// typing. It answers nothing itself: OK closes with DialogResult.OK and Uebergabe, the chip
    /// record in the readers' form (status|number|department|user category|price category|user
    /// number|value|maximum||0), which the order window hands on as CHIPSTATUS.
    /// </summary>
    public class frmShowDboxChipManuell : DboxEingabe
    {
        public frmShowDboxChipManuell(PelrivexKasseDevice mkd)
            : base("Chip", mkd.WS)
        {
            lblTitel.Text = "Bitte Chipnummer eingeben";
            txtEingabe.TextChanged += new EventHandler(txtEingabe_TextChanged);
        }

        public string Uebergabe { get; private set; }

        private void txtEingabe_TextChanged(object sender, EventArgs e)
        {
            long nummer;
            lblInfo.Text = string.Empty;
            if (clsVariablen.tabChipDetails == null || !long.TryParse(txtEingabe.Text, out nummer))
                return;
            DataRow[] chip = clsVariablen.tabChipDetails.Select("chipnr = " + nummer);
            if (chip.Length > 0)
                lblInfo.Text = chip[0]["name"].ToString();
        }

        protected override void AnswerOK()
        {
            long nummer = long.Parse(txtEingabe.Text);
            Uebergabe = "1|" + nummer + "|000|000|000|" + string.Format("{0:D10}", nummer) + "|000000000|000000000||0";
        }

        protected override void AnswerCancel()
        {
        }
    }
}
