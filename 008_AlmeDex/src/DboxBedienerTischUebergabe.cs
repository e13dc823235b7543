using System;
using System.Drawing;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// Hands a table to another waiter (clsDboxTischUebergabe, the back end's "TISCHUEBERGABE";
    /// Daten2 is the table preset): the new waiter's code and the table, OK answers
    /// "OK|waiter|table", Abbrechen "C". While it is open clsVariablen.isTischuebergabeMA is set, so
    /// that the back end's next "TISCHUEBERGABE" only puts the cursor in the field its line 2 names
    /// (SetFocusToTxtFeld: TISCH, else the waiter). As a deposit entry (anzahlung, the back end's
    /// "ANZAHLUNG") it takes one amount and OK answers "OK|amount".
    /// </summary>
    public class DboxBedienerTischUebergabe : DboxEingabe
    {
        private readonly TextBox txtTisch = new TextBox();
        private readonly bool anzahlung;

        public DboxBedienerTischUebergabe(PelrivexKasseDevice mkd)
            : this(mkd, false)
        {
        }

        public DboxBedienerTischUebergabe(PelrivexKasseDevice mkd, bool anzahlung)
            : base(anzahlung ? "Anzahlung" : "Tischübergabe", mkd.WS)
        {
            this.anzahlung = anzahlung;
            if (anzahlung)
            {
                lblTitel.Text = "Betrag der Anzahlung";
                ziffernblock.AddKey(",");
                return;
            }
            clsVariablen.isTischuebergabeMA = true;
            lblTitel.Text = "Neuer Kellner";
            lblInfo.Text = "Tisch";
            lblInfo.Bounds = new Rectangle(12, 94, 76, 30);
            txtTisch.Name = "txtTisch";
            txtTisch.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold);
            txtTisch.TextAlign = HorizontalAlignment.Center;
            txtTisch.Bounds = new Rectangle(92, 94, 216, 30);
            txtTisch.Text = (mkd.KasseDaten.Daten2 ?? string.Empty).Trim();
            txtTisch.Enter += new EventHandler(Feld_Enter);
            txtEingabe.Enter += new EventHandler(Feld_Enter);
            Controls.Add(txtTisch);
        }

        public void SetFocusToTxtFeld(string feld)
        {
            TextBox t = (feld ?? string.Empty).Trim().ToUpper() == "TISCH" ? txtTisch : txtEingabe;
            t.Focus();
            t.SelectAll();
            ziffernblock.Target = t;
        }

        private void Feld_Enter(object sender, EventArgs e)
        {
            ziffernblock.Target = (TextBox)sender;
        }

        protected override void AnswerOK()
        {
            KassePelrivexFilePCOM.WriteKasseFile("OK", txtEingabe.Text.Trim() + (anzahlung ? string.Empty : "|" + txtTisch.Text.Trim()), ws);
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            if (!anzahlung)
                clsVariablen.isTischuebergabeMA = false;
            base.OnFormClosed(e);
        }
    }
}
