/*
 * Lists open tables, each row built from a pipe-separated entry of the device's KasseList, and
 * reports the user's choice through KassePelrivexFilePCOM.WriteKasseFile for the current
 * workstation. The constructor fills the list, preselects the top row and places the form.
 * ItemSelectionChanged stores the chosen row's first column, which OK writes out; Cancel writes
 * "C". SetMessageBox shows the device's Daten2 text as an error and writes "OK" once acknowledged.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace AlmeDex
{
    public partial class DboxOffeneTische : Form
    {
        /// <summary>
        /// Supplies the rows, window settings and lock objects; set once in the constructor.
        /// </summary>
        private PelrivexKasseDevice _MKD;
        /// <summary>
        /// First column text of the row whose selection last changed; empty until any item changes
        /// state.
        /// </summary>
        private string bedSelection = string.Empty;

        public DboxOffeneTische(PelrivexKasseDevice mkd)
        {
            try
            {
                InitializeComponent();
                _MKD = mkd;
                // With the lock active, its serial port is closed and its timer stopped; nothing
                // in this form reopens or restarts them.
                if (_MKD.KasseDaten.SchlossAktiviert)
                {
                    _MKD.KasseDaten.SerialPortSchloss.Close();
                    _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
                }
                _MKD.KasseDaten.FormBringToFront = this;
                if (mkd.KasseDaten.Vollbild)
                    WindowState = FormWindowState.Maximized;
                else
                    WindowState = FormWindowState.Normal;

                lstOffeneTische.Items.Clear();
                this.FillListView();
                // Selecting the top row raises ItemSelectionChanged, so bedSelection is filled
                // whenever the list has a row.
                if (lstOffeneTische.TopItem != null)
                    lstOffeneTische.TopItem.Selected = true;
                this.BackColor = clsVariablen.FormBackColor;
                this.Location = new Point(_MKD.KasseDaten.Xpos, _MKD.KasseDaten.Ypos);

            }
            catch (Exception ex)
            {
                // Failures are only logged; the form is still created, possibly partly set up.
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "DboxBedienerÜbersicht",
                    ex.Message, "DboxBedienerÜbersicht-Konstruktor"));
            }
        }


        private void keyboardhook_KeyDown(object sender, KeyEventArgs e)
        {
        }
        private void btnOK_Click(object sender, EventArgs e)
        {
            if (lstOffeneTische.SelectedItems.Count > 0)
            {
                // Both branches close the form; the message appears only when no row text was
                // recorded.
                if (string.IsNullOrEmpty(bedSelection))
                    MessageBox.Show("Sie haben keinen Bediener ausgewählt");
                else
                    KassePelrivexFilePCOM.WriteKasseFile(bedSelection, clsVariablen.Workstation);
                Close();
            }
            else
            {
                frmShowMessageBox fs = new frmShowMessageBox("Sie haben keinen Bediener ausgewählt");
                fs.ShowDialog();
            }
        }
        public void SetMessageBox()
        {
            if (System.Windows.Forms.MessageBox.Show(_MKD.KasseDaten.Daten2, "Achtung",
                     System.Windows.Forms.MessageBoxButtons.OK,
                     System.Windows.Forms.MessageBoxIcon.Error)
                    == System.Windows.Forms.DialogResult.OK)
            {
                KassePelrivexFilePCOM.WriteKasseFile("OK", clsVariablen.Workstation);
            }
        }

        private void lstBediener_SelectedIndexChanged(object sender, EventArgs e)
        {
        }

        private void lstBediener_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            // Also fires on deselection, so an item that was just deselected also sets this text.
            bedSelection = e.Item.SubItems[0].Text;
        }

        private void lstBediener_SizeChanged(object sender, EventArgs e)
        {
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("C", clsVariablen.Workstation);
            Close();
        }

        private void FillListView()
        {
            try
            {
                foreach (string si in _MKD.KasseDaten.KasseList)
                {
                    // Each entry needs three '|' fields: name or room, table, amount; e.g. "Zimmer
                    // 4 | 12 | 23.5" becomes Zimmer 4, 12, 23.50, parsed and formatted with the
                    // current culture.
                    string[] row = si.Split('|');
                    ListViewItem lvi = new ListViewItem(row[0].Trim());
                    lvi.SubItems.Add(row[1].Trim());
                    double preis = double.Parse(row[2].Trim());
                    lvi.SubItems.Add(string.Format("{0:F}",preis));
                    lstOffeneTische.Items.Add(lvi);
                }
            }
            catch (Exception ex)
            {
                // A short entry or unparsable amount ends the loop; rows already added stay
                // listed.
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "DboxOffeneTische",
                    ex.Message, "FillListView"));
            }
            finally
            {
            }
        }
        private void DboxOffeneTische_Load(object sender, EventArgs e)
        {
        }

        private void DboxOffeneTische_FormClosed(object sender, FormClosedEventArgs e)
        {
        }

        private void DboxOffeneTische_Activated(object sender, EventArgs e)
        {
        }

        private void DboxOffeneTische_Deactivate(object sender, EventArgs e)
        {
        }

    }
}
