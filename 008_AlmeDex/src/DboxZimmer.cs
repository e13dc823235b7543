/*
 * Lists the rooms of clsVariablen.tabZimmer in four columns (room, guest, arrival, departure) and
 * answers the back end with the room of the chosen row or with "C". The rows are built when the
 * window becomes visible, not in the constructor, so a window shown again can pick up a changed
 * table. OK without a selection shows a message and keeps the window open.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// Choosing a room (clsZimmerList, "ZIMMER") from the room list clsVariablen.tabZimmer (the
    /// back end's ganamezi&lt;ws&gt;.txt, or REFRESH-GANAMEZI): OK answers "OK" with the room,
    /// Abbrechen "C". clsZimmerList keeps the window; it lists the rooms again when the list has
    /// changed (tabZimmerChanged).
    /// </summary>
    public class DboxZimmer : Form
    {
        private readonly PelrivexKasseDevice _MKD;
        private readonly ListView lstZimmer = new ListView();

        public DboxZimmer(PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
            DboxEingabe.InitDialog(this, "Zimmer", 640, 560);
            lstZimmer.Name = "lstZimmer";
            lstZimmer.View = View.Details;
            lstZimmer.FullRowSelect = true;
            lstZimmer.MultiSelect = false;
            lstZimmer.HideSelection = false;
            lstZimmer.Font = new Font("Microsoft Sans Serif", 14.25F);
            lstZimmer.Bounds = new Rectangle(12, 12, 616, 450);
            lstZimmer.Columns.Add("Zimmer", 100);
            lstZimmer.Columns.Add("Gast", 260);
            lstZimmer.Columns.Add("Anreise", 120);
            lstZimmer.Columns.Add("Abreise", 120);
            Button btnOK = DboxEingabe.TouchButton("btnOK", "OK", new Rectangle(196, 480, 210, 66));
            btnOK.Click += new EventHandler(btnOK_Click);
            Button btnCancel = DboxEingabe.TouchButton("btnCancel", "Abbrechen", new Rectangle(418, 480, 210, 66));
            btnCancel.Click += new EventHandler(btnCancel_Click);
            // Escape clicks this button, so Escape also answers "C" and closes.
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { lstZimmer, btnOK, btnCancel });
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            // Rows are rebuilt only when the table is flagged as changed or the list is still
            // empty; otherwise a window shown again keeps its rows. With tabZimmer null nothing
            // happens and the flag stays set, so the next showing tries again.
            if (Visible && (clsVariablen.tabZimmerChanged || lstZimmer.Items.Count == 0) && clsVariablen.tabZimmer != null)
            {
                clsVariablen.tabZimmerChanged = false;
                lstZimmer.Items.Clear();
                // DBNull fields show as empty text. The first column holds the room that OK sends.
                foreach (DataRow dr in clsVariablen.tabZimmer.Rows)
                    lstZimmer.Items.Add(new ListViewItem(new string[] { dr["zimmer"].ToString(), dr["ganame"].ToString(), dr["ankunft"].ToString(), dr["abreise"].ToString() }));
            }
            base.OnVisibleChanged(e);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Without a choice no answer is written, and the dialog stays open for one.
            if (lstZimmer.SelectedItems.Count == 0)
            {
                new frmShowMessageBox("Sie haben kein Zimmer ausgewählt").ShowDialog();
                return;
            }
            KassePelrivexFilePCOM.WriteKasseFile("OK", lstZimmer.SelectedItems[0].Text, _MKD.WS);
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("C", _MKD.WS);
            Close();
        }
    }
}
