using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace AlmeDex.Forms
{
    /// <summary>
    /// Base of the list dialogs (the back end's choice list, the bills to correct, WEDISPR): the back
    /// end's list lines, fields split by "|", one column each. OK answers "OK" with the first field of
    /// the chosen line (nothing without a choice), Abbrechen answers "C"; both close the dialog.
    /// </summary>
    public class DboxAuswahl : Form
    {
        protected readonly Label lblTitel = new Label();
        protected readonly ListView lstAuswahl = Liste("lstAuswahl", 14.25F, new Rectangle(12, 60, 776, 440));
        protected readonly Button btnOK;
        protected readonly Button btnCancel;
        protected readonly string ws;

        public DboxAuswahl(string caption, string ws, params string[] columns)
        {
            this.ws = ws;
            DboxEingabe.InitDialog(this, caption, 800, 600);
            lblTitel.Text = caption;
            lblTitel.Font = DboxEingabe.TouchFont;
            lblTitel.Bounds = new Rectangle(12, 16, 776, 30);
            foreach (string c in columns)
                lstAuswahl.Columns.Add(c, 120);
            btnOK = DboxEingabe.TouchButton("btnOK", "OK", new Rectangle(412, 520, 182, 66));
            btnOK.Click += new EventHandler(btnOK_Click);
            btnCancel = DboxEingabe.TouchButton("btnCancel", "Abbrechen", new Rectangle(606, 520, 182, 66));
            btnCancel.Click += new EventHandler(btnCancel_Click);
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { lblTitel, lstAuswahl, btnOK, btnCancel });
        }

        /// <summary>A list of whole lines, one to choose.</summary>
        internal static ListView Liste(string name, float fontSize, Rectangle bounds)
        {
            ListView l = new ListView();
            l.Name = name;
            l.View = View.Details;
            l.FullRowSelect = true;
            l.MultiSelect = false;
            l.HideSelection = false;
            l.Font = new Font("Microsoft Sans Serif", fontSize, FontStyle.Bold);
            l.Bounds = bounds;
            return l;
        }

        /// <summary>Replaces the list with the lines given.</summary>
        public void Fill(IEnumerable<string> lines)
        {
            lstAuswahl.BeginUpdate();
            lstAuswahl.Items.Clear();
            foreach (string line in lines)
                if (line.Trim().Length > 0)
                    lstAuswahl.Items.Add(new ListViewItem(Array.ConvertAll(clsHelpFunc.SplittStringData(line), s => s.Trim())));
            lstAuswahl.EndUpdate();
        }

        /// <summary>The first field of the chosen line, null without a choice.</summary>
        protected string Auswahl
        {
            get { return lstAuswahl.SelectedItems.Count > 0 ? lstAuswahl.SelectedItems[0].Text : null; }
        }

        protected virtual void btnOK_Click(object sender, EventArgs e)
        {
            if (Auswahl == null)
                return;
            KassePelrivexFilePCOM.WriteKasseFile("OK", Auswahl, ws);
            Close();
        }

        protected virtual void btnCancel_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("C", ws);
            Close();
        }
    }
}
