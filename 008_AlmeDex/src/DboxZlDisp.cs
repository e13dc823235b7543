/*
 * Shows one list dialog in one of four modes, picked by the constructor: a sales view whose rows
 * come later through FillListViewZlDisp, or a card, storage or payment-type overview that is
 * filled at construction. The three constructors that take a device register the form as the
 * device's FormBringToFront and, when the lock is active, close its serial port and stop its
 * timer. button1_Click and btnCancel_Click report the outcome. In card mode they set selectedKarte
 * and ClosingResult; in the other modes they write the result through
 * KassePelrivexFilePCOM.WriteKasseFile. On FormClosed, card mode reopens the lock port and
 * restarts its timer.
 */
using System;
using System.Windows.Forms;
using System.Data;
using Pervasive.Data.SqlClient;

namespace AlmeDex
{
    public partial class DboxZlDisp : Form
    {
        /// <summary>
        /// Stays null in the parameterless constructor; DboxZlDisp_FormClosed reads it only when
        /// isKarten is true, and only the card constructor sets both.
        /// </summary>
        private PelrivexKasseDevice _MKD = null;
        /// <summary>
        /// Set only by the parameterless constructor; keyboardhook_KeyDown then maps Escape to the
        /// confirm handler instead of cancel.
        /// </summary>
        bool isUmsatz = false;
        /// <summary>
        /// All three device constructors set this to true; while false, confirming writes the
        /// cancel code "C" instead of a selection.
        /// </summary>
        bool bnLager = false;
        bool isZaDisp;
        /// <summary>
        /// Receives the first-column text (kkurz) of the selected row when a card is confirmed;
        /// otherwise it stays empty.
        /// </summary>
        public string selectedKarte = string.Empty;
        /// <summary>
        /// Changed only in card mode, to OK or Cancel; in every other mode it stays None, so
        /// callers must read selectedKarte only after OK.
        /// </summary>
        public DialogResult ClosingResult = DialogResult.None;
        bool isKarten = false;
        /// <summary>
        /// Chooses which card rows are listed: true keeps rows with art "E", false keeps rows with
        /// art "V".
        /// </summary>
        bool isFassung = false;
        clsLagerDisplayDaten lagerdisp;
        clsZaDisplayDaten zadisp;

        /// <summary>
        /// The controls start disabled and stay so until FillListViewZlDisp supplies rows, which
        /// keeps confirm from firing on an empty list.
        /// </summary>
        public DboxZlDisp()
        {
            InitializeComponent();
            
            clsHelpFunc.ResizeForms(this);

            EnDisControls(false);
            isUmsatz = true;
            this.BackColor = clsVariablen.littleFormsColor;
        }

        public void SwitchSchlossOff(PelrivexKasseDaten mkd)
        {
            if (mkd.SchlossAktiviert)
            {
                if (mkd.SerialPortSchloss != null)
                {
                    if (mkd.SerialPortSchloss.IsOpen)
                    {
                        mkd.SerialPortSchloss.Close();
                        mkd.TmSchlossTimer.Enabled = false;
                    }
                }
            }
        }
        
        // in diesem Konstruktor wird die Karten-Übersicht angezeigt
        public DboxZlDisp(PelrivexKasseDevice mkd, int fassung)
        {
            // A fassung of 1 selects art "E" cards; any other value, including 0 or negative,
            // selects art "V".
            if (fassung == 1)
                isFassung = true;
            else
                isFassung = false;

            InitializeComponent();

            _MKD = mkd;
            _MKD.KasseDaten.FormBringToFront = this;
            isKarten = true;
            // The port is closed whenever it exists, without checking IsOpen;
            // DboxZlDisp_FormClosed reopens it in this mode.
            if (_MKD.KasseDaten.SchlossAktiviert)
            {
                if (_MKD.KasseDaten.SerialPortSchloss != null)
                {
                    _MKD.KasseDaten.SerialPortSchloss.Close();
                    _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
                }
            }
            FillKartenListView(lstZlDisp);
            clsHelpFunc.ResizeForms(this);
            
            // Keeping the selection visible and single makes SelectedItems[0] the one row the user
            // confirms.
            lstZlDisp.HideSelection = false;
            lstZlDisp.MultiSelect = false;
            lstZlDisp.FullRowSelect = true;
            // The designer sets a wait cursor on the form; each device constructor resets it once
            // the list is filled.
            this.Cursor = Cursors.Default;
            lstZlDisp.Cursor = Cursors.Default;
            // Also set in card mode, but button1_Click tests isKarten first, so the storage branch
            // is never reached here.
            bnLager = true;
            this.Text = "Karten-Übersicht";
            // The designer hides Cancel; the overview modes show it and relabel the close button
            // as OK.
            btnCancel.Visible = true;
            btnClose.Text = "OK";

            this.BackColor = clsVariablen.littleFormsColor;
        }

        // in diesem Konstruktor wird die Lager-Übersicht angezeigt
        public DboxZlDisp(PelrivexKasseDevice mkd)
        {
            InitializeComponent();

            _MKD = mkd;
            _MKD.KasseDaten.FormBringToFront = this;
            if (_MKD.KasseDaten.SchlossAktiviert)
            {
                if (_MKD.KasseDaten.SerialPortSchloss != null)
                {
                    _MKD.KasseDaten.SerialPortSchloss.Close();
                    _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
                }
            }
            lagerdisp = new clsLagerDisplayDaten();
            // The filler returns the ListView, and that return value replaces the field, so any
            // later code uses whatever it hands back.
            lstZlDisp = lagerdisp.FillLagerListView(lstZlDisp, mkd.WS);
            clsHelpFunc.ResizeForms(this);
            
            lstZlDisp.HideSelection = false;
            lstZlDisp.MultiSelect = false;
            lstZlDisp.FullRowSelect = true;
            this.Cursor = Cursors.Default;
            lstZlDisp.Cursor = Cursors.Default;
            bnLager = true;
            this.Text = "Lager-Übersicht";
            btnCancel.Visible = true;
            btnClose.Text = "OK";

            this.BackColor = clsVariablen.littleFormsColor;
        }

        // in diesem Konstruktor wird die Zahlungsarten-Übersicht angezeigt
        public DboxZlDisp(PelrivexKasseDevice mkd, bool bzadisp)
        {
            InitializeComponent();
            isZaDisp = bzadisp;

            _MKD = mkd;
            _MKD.KasseDaten.FormBringToFront = this;
            if (_MKD.KasseDaten.SchlossAktiviert)
            {
                if (_MKD.KasseDaten.SerialPortSchloss != null)
                {
                    if (_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                    {
                        _MKD.KasseDaten.SerialPortSchloss.Close();
                        _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
                    }
                }
            }
            zadisp = new clsZaDisplayDaten();
            lstZlDisp = zadisp.FillZaListView(lstZlDisp, mkd.WS);
            clsHelpFunc.ResizeForms(this);
            
            lstZlDisp.HideSelection = false;
            lstZlDisp.MultiSelect = false;
            lstZlDisp.FullRowSelect = true;
            this.Cursor = Cursors.Default;
            lstZlDisp.Cursor = Cursors.Default;
            // Needed only so the cancel-code branch is skipped; isZaDisp is tested before bnLager,
            // so the storage branch is never reached.
            bnLager = true;
            this.Text = "Zahlungsarten-Übersicht";
            btnCancel.Visible = true;
            btnClose.Text = "OK";

            this.BackColor = clsVariablen.littleFormsColor;
        }

        /// <summary>
        /// Escape cancels, except in the parameterless mode, where it runs the confirm handler,
        /// which there writes "C" anyway. Return always confirms.
        /// </summary>
        private void keyboardhook_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                if (!isUmsatz)
                    btnCancel_Click(sender, new EventArgs());
                else
                    button1_Click(sender, new EventArgs());
            }
            if (e.KeyCode == Keys.Return)
            {
                button1_Click(sender, new EventArgs());
            }
        }

        /// <summary>
        /// btnCancel is left untouched, since it is hidden in the mode that disables controls.
        /// </summary>
        private void EnDisControls(bool flag)
        {
            lstZlDisp.Enabled = flag;
            btnClose.Enabled = flag;
        }

        /// <summary>
        /// Does nothing if the list is null; otherwise it loads the rows, enables the list and
        /// close button, and clears the wait cursor.
        /// </summary>
        public void FillListViewZlDisp(clsZldispDaten daten)
        {
            if (lstZlDisp != null)
            {
                lstZlDisp = daten.FillZlListView(lstZlDisp);
                EnDisControls(true);
                this.Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// The order of the tests matters: card mode, then payment types, then the parameterless
        /// mode, and finally storage. Without a selection, a message is shown and the form stays
        /// open.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            if (isKarten)
            {
                if (lstZlDisp.SelectedItems.Count > 0)
                {
                    selectedKarte = lstZlDisp.SelectedItems[0].Text;
                    ClosingResult = DialogResult.OK;
                    this.Close();
                }
                else
                {
                    frmShowMessageBox m = new frmShowMessageBox("Es wurde keine Karte ausgewählt!");
                    m.ShowDialog();
                    // Selecting a row here lets the next confirm go through without another
                    // message.
                    SetFocusToFirstElement();
                }
            }
            else if (isZaDisp)
            {
                if (lstZlDisp.SelectedItems.Count > 0)
                {
                    KassePelrivexFilePCOM.WriteKasseFile("OK", lstZlDisp.SelectedItems[0].Text, clsVariablen.Workstation);
                    this.Close();
                }
                else
                {
                    frmShowMessageBox m = new frmShowMessageBox("Es wurde kein Element ausgewählt, bitte auswäheln!");
                    m.ShowDialog();
                    SetFocusToFirstElement();
                }
            }
            else if (!bnLager)
            {
                // In the parameterless mode, confirming sends the same "C" code that cancel sends.
                KassePelrivexFilePCOM.WriteKasseFile("C", clsVariablen.Workstation);
                this.Close();
            }
            else
            {
                if (lstZlDisp.SelectedItems.Count > 0)
                {
                    // The storage text must parse as an integer; it is padded to two digits, so
                    // "7" becomes "07" and "12" stays "12".
                    int result = Int32.Parse(lstZlDisp.SelectedItems[0].Text);
                    KassePelrivexFilePCOM.WriteKasseFile("OK", String.Format("{0:D2}", result), clsVariablen.Workstation);
                    this.Close();
                }
                else
                {
                    frmShowMessageBox m = new frmShowMessageBox("Es wurde kein Lager ausgewählt, bitte auswäheln!");
                    m.ShowDialog();
                    SetFocusToFirstElement();
                }
            }
        }

        /// <summary>
        /// TopItem is the first visible row, so after scrolling this selects the top of the view
        /// rather than index 0.
        /// </summary>
        private void SetFocusToFirstElement()
        {
            if (lstZlDisp.Items.Count > 0)
            {
                lstZlDisp.TopItem.Selected = true;
            }
        }

        private void DboxZlDisp_Load(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// The button also carries DialogResult.Cancel, so a modal caller gets Cancel besides this
        /// handler's own result.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            if (isKarten)
            {
                ClosingResult = DialogResult.Cancel;
                this.Close();
            }
            else
            {
                KassePelrivexFilePCOM.WriteKasseFile("C", clsVariablen.Workstation);
                this.Close();
            }
        }

        /// <summary>
        /// Only consecutive duplicates of kkurz are skipped, because just the previous key is kept:
        /// keys A, A, B, A produce the rows A, B, A. The description joins kname and kname2 with no
        /// separator.
        /// </summary>
        private void FillKartenListView(ListView lsv)
        {
            string prevKkurz = String.Empty;

            lsv.Columns[0].Text = "Karte-Kurz";
            lsv.Columns[1].Text = "Kartenbez.";
            lsv.Columns[0].Width = 100;
            lsv.Columns[1].Width = 150;
            lsv.Items.Clear();
            
            try
            {
                ListViewItem row;
                foreach (DataRow dr in clsVariablen.tabKarten.Rows)
                {
                    if (isFassung)
                    {
                        if (dr["art"].ToString() == "E")
                        {
                            if (prevKkurz != dr["kkurz"].ToString())
                            {
                                prevKkurz = dr["kkurz"].ToString();
                                row = new ListViewItem(dr["kkurz"].ToString());
                                string a = String.Empty;
                                a = dr["kname"].ToString() + dr["kname2"].ToString();
                                row.SubItems.Add(a);
                                lsv.Items.Add(row);
                            }
                        }
                    }
                    else
                    {
                        if (dr["art"].ToString() == "V")
                        {
                            if (prevKkurz != dr["kkurz"].ToString())
                            {
                                prevKkurz = dr["kkurz"].ToString();
                                row = new ListViewItem(dr["kkurz"].ToString());
                                string a = String.Empty;
                                a = dr["kname"].ToString() + dr["kname2"].ToString();
                                row.SubItems.Add(a);
                                lsv.Items.Add(row);
                            }
                        }
                    }
                }
                // With no matching rows TopItem is null, and the exception is caught and logged
                // below, so the column auto-sizing is skipped.
                lsv.Focus();
                lsv.TopItem.Selected = true;
                // Column 0 is sized to its header and column 1 to its longest description.
                lsv.Columns[0].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
                lsv.Columns[1].AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent);
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "FillKartenUebersicht", ex.Message, "Kartenuebersicht-programm"));
            }
        }

        
        /// <summary>
        /// Undoes the card constructor's port close, but only if the port is currently closed, so
        /// an already open port is not opened twice.
        /// </summary>
        private void DboxZlDisp_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (isKarten && _MKD.KasseDaten.SchlossAktiviert)
            {
                if (_MKD.KasseDaten.SerialPortSchloss != null)
                {
                    if (!_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                    {
                        _MKD.KasseDaten.SerialPortSchloss.Open();
                        _MKD.KasseDaten.TmSchlossTimer.Enabled = true;
                    }
                }
            }
        }

        private void DboxZlDisp_Activated(object sender, EventArgs e)
        {
        }

        private void DboxZlDisp_Deactivate(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// A double-click behaves like pressing OK, selection checks included.
        /// </summary>
        private void lstZlDisp_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            this.button1_Click(sender, new EventArgs());
        }

        private void lstZlDisp_SelectedIndexChanged(object sender, EventArgs e)
        {
            
        }
        
    }
}
