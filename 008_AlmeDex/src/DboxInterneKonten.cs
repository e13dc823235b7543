/*
 * Shows the entries of KasseData.KasseList in a borderless three-column list, splitting each entry
 * on '|'. It then writes the user's choice back through KassePelrivexFilePCOM.WriteKasseFile. The
 * device-taking constructor first closes the lock serial port if it is open, fills and preselects
 * the list, and places the window from KasseDaten. The ItemSelectionChanged handler keeps
 * internesKonto in step with the selected row. The OK button, the Return key and a double-click
 * all go through btnOk_Click, which sends "OK" with that row. Cancel and Escape send "C" instead,
 * and both paths close the form.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;




namespace AlmeDex
{
    public class DboxInterneKonten : Form
    {
        /// <summary>
        /// Device that supplies the list, the lock port and the window geometry; only the second
        /// constructor sets it, so after the parameterless one it stays null.
        /// </summary>
        private PelrivexKasseDevice _MKD;
        /// <summary>
        /// Selected row as "code|text|type", with the last two fields trimmed; ItemSelectionChanged
        /// writes it and btnOk_Click sends it.
        /// </summary>
        string internesKonto = string.Empty;
        int vglindex = 0;
        #region Members

        private System.Windows.Forms.ListView lstIntern;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        #endregion Members
        private System.Windows.Forms.Button btnPageDown;
        private System.Windows.Forms.Button btnPageUp;
        private Klik.Windows.Forms.SizeLib.v3.SLResizer slResizer1;

        #region Constructor and Dispose

        public DboxInterneKonten()
        {
            InitializeComponent();
        }
        /// <summary>
        /// this() runs InitializeComponent first, so the list view exists before FillInterneKonten
        /// adds rows; any exception is logged and the form is still returned, possibly only partly
        /// set up.
        /// </summary>
        public DboxInterneKonten(PelrivexKasseDevice mkd)
            : this()
        {
            try
            {
                _MKD = mkd;
                _MKD.KasseDaten.FormBringToFront = this;
                this.BackColor = clsVariablen.FormBackColor;


                // The timer is disabled only in the same branch that closes the port, so if the
                // port is already closed the timer keeps its state.
                if (_MKD.KasseDaten.SchlossAktiviert)
                {
                    if (_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                    {
                        _MKD.KasseDaten.SerialPortSchloss.Close();
                        _MKD.KasseDaten.TmSchlossTimer.Enabled = false;                     
                        
                    }
                }

                // Must run after _MKD is assigned, because the fill reads
                // _MKD.KasseDaten.KasseList.
                FillInterneKonten();

                if (mkd.KasseDaten.Vollbild) WindowState = FormWindowState.Maximized;
                else WindowState = FormWindowState.Normal;
                // Takes effect because StartPosition is Manual; in maximized mode the position
                // applies once the window is restored.
                this.Location = new System.Drawing.Point(_MKD.KasseDaten.Xpos, _MKD.KasseDaten.Ypos);
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "DBoxInterneKonten", ex.Message, "DboxInterneKonten-Konstruktor"));
            }
        }

        #endregion Constructor and Dispose
        #region Event-Handling

        /// <summary>
        /// Prüfung auf Keystrokes an diese Maske
        /// </summary>
        private void keyboardhook_KeyDown(object sender, KeyEventArgs e)
        {
            // Escape answers "C" like the cancel button; Return reuses the OK path, including its
            // check for a selected row.
            if (e.KeyCode == Keys.Escape)
            {
                KassePelrivexFilePCOM.WriteKasseFile("C", clsVariablen.Workstation);
                Close();
            }
            if (e.KeyCode == Keys.Return)
            {
                btnOk_Click(sender, new EventArgs());
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("C", clsVariablen.Workstation);
            Close();
        }

        #endregion Event-Handling
        #region Methods
        /// <summary>
        /// Example: the entry "K1|Kasse|B" becomes the row K1 / Kasse / B, and only fields 0 to 2
        /// are used. An entry with fewer than three fields throws, and the catch logs it. Rows
        /// added before that entry stay, and later entries are skipped.
        /// </summary>
        private void FillInterneKonten()
        {
            try
            {
                foreach (string s in _MKD.KasseDaten.KasseList)
                {
                    string[] arrIntern = s.Split('|');
                    ListViewItem item = new ListViewItem(arrIntern[0]);
                    item.SubItems.Add(arrIntern[1]);
                    item.SubItems.Add(arrIntern[2]);
                    lstIntern.Items.Add(item);
                }
                if (lstIntern.Items.Count > 0)
                {
                    // Selecting the first row raises ItemSelectionChanged, so internesKonto is
                    // filled even if the user never clicks.
                    lstIntern.Items[0].Selected = true;
                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "FillInterneKonten", ex.Message, this.GetType().Name));
            }
        }
        #endregion Methods

        private void lstIntern_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            // Only selection events update the value; a deselection leaves the old text, which is
            // harmless because btnOk_Click checks SelectedItems first.
            if (e.IsSelected)
                internesKonto = e.Item.SubItems[0].Text + "|" + e.Item.SubItems[1].Text.Trim() + "|" + e.Item.SubItems[2].Text.Trim();

        }

        private void btnOk_Click(object sender, EventArgs e)
        {

            // With no selected row the dialog stays open and only a message box is shown;
            // MultiSelect is off, so at most one row is selected.
            if (lstIntern.SelectedItems.Count > 0)
            {
                KassePelrivexFilePCOM.WriteKasseFile("OK", internesKonto, clsVariablen.Workstation);
                Close();
            }
            else
            {
                frmShowMessageBox frm = new frmShowMessageBox("Sie haben kein Internes Konto ausgewählt");
                frm.ShowDialog();
            }


        }

   
        private void DboxInterneKonten_Load(object sender, EventArgs e)
        {

        }

        private void DboxInterneKonten_FormClosed(object sender, FormClosedEventArgs e)
        {
        }

        /// <summary>
        /// Double-clicking empty space with nothing selected does nothing.
        /// </summary>
        private void lstIntern_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            if (lstIntern.SelectedItems.Count > 0)
            {
                btnOk_Click(sender, new EventArgs());
            }
        }

        private void DboxInterneKonten_Activated(object sender, EventArgs e)
        {
        }

        private void DboxInterneKonten_Deactivate(object sender, EventArgs e)
        {
        }

        private void lstIntern_Click(object sender, EventArgs e)
        {
        }

        private void lstIntern_SelectedIndexChanged(object sender, EventArgs e)
        {
        }

        private void lstIntern_MouseClick(object sender, MouseEventArgs e)
        {
        }

        private void btnPageDown_Click(object sender, EventArgs e)
        {
            // Focus has to move to the list first, because SendKeys delivers the key to whichever
            // control has focus.
            lstIntern.Focus();
            SendKeys.Send("{PGDN}");

        }

        private void btnPageUp_Click(object sender, EventArgs e)
        {
            lstIntern.Focus();
            SendKeys.Send("{PGUP}");
        }



        #region Windows Form Designer generated code


        /// <summary>
        /// Dispose lokaler und geerbter Ressourcen
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// AcceptButton and CancelButton map Enter and Escape to btnOk and btnCancel, and
        /// slResizer1 scales the layout from a 1024x768 base size.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.lstIntern = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOk = new System.Windows.Forms.Button();
            this.btnPageDown = new System.Windows.Forms.Button();
            this.btnPageUp = new System.Windows.Forms.Button();
            this.slResizer1 = new Klik.Windows.Forms.SizeLib.v3.SLResizer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.slResizer1)).BeginInit();
            this.SuspendLayout();
            // 
            // lstIntern
            // 
            this.lstIntern.BackColor = System.Drawing.SystemColors.Info;
            this.lstIntern.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3});
            this.lstIntern.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lstIntern.FullRowSelect = true;
            this.lstIntern.GridLines = true;
            this.lstIntern.Location = new System.Drawing.Point(6, 12);
            this.lstIntern.MultiSelect = false;
            this.lstIntern.Name = "lstIntern";
            this.lstIntern.Size = new System.Drawing.Size(934, 555);
            this.lstIntern.TabIndex = 21;
            this.lstIntern.UseCompatibleStateImageBehavior = false;
            this.lstIntern.View = System.Windows.Forms.View.Details;
            this.lstIntern.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lstIntern_MouseDoubleClick);
            this.lstIntern.MouseClick += new System.Windows.Forms.MouseEventHandler(this.lstIntern_MouseClick);
            this.lstIntern.SelectedIndexChanged += new System.EventHandler(this.lstIntern_SelectedIndexChanged);
            this.lstIntern.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.lstIntern_ItemSelectionChanged);
            this.lstIntern.Click += new System.EventHandler(this.lstIntern_Click);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "KurzCode";
            this.columnHeader1.Width = 150;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Bezeichnung";
            this.columnHeader2.Width = 310;
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Verrechnungsart";
            this.columnHeader3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.columnHeader3.Width = 197;
            // 
            // btnCancel
            // 
            this.btnCancel.BackColor = System.Drawing.Color.LightSteelBlue;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCancel.Location = new System.Drawing.Point(414, 675);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(301, 81);
            this.btnCancel.TabIndex = 22;
            this.btnCancel.Text = "Abbrechen";
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnOk
            // 
            this.btnOk.BackColor = System.Drawing.Color.LightSteelBlue;
            this.btnOk.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOk.Location = new System.Drawing.Point(721, 675);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(301, 81);
            this.btnOk.TabIndex = 23;
            this.btnOk.Text = "OK";
            this.btnOk.UseVisualStyleBackColor = false;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // btnPageDown
            // 
            this.btnPageDown.BackgroundImage = global::AlmeDex.Resource1.page_down;
            this.btnPageDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.btnPageDown.Location = new System.Drawing.Point(946, 522);
            this.btnPageDown.Name = "btnPageDown";
            this.btnPageDown.Size = new System.Drawing.Size(58, 45);
            this.btnPageDown.TabIndex = 44;
            this.btnPageDown.UseVisualStyleBackColor = true;
            this.btnPageDown.Click += new System.EventHandler(this.btnPageDown_Click);
            // 
            // btnPageUp
            // 
            this.btnPageUp.BackgroundImage = global::AlmeDex.Resource1.page_up;
            this.btnPageUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.btnPageUp.Location = new System.Drawing.Point(946, 12);
            this.btnPageUp.Name = "btnPageUp";
            this.btnPageUp.Size = new System.Drawing.Size(58, 48);
            this.btnPageUp.TabIndex = 43;
            this.btnPageUp.UseVisualStyleBackColor = true;
            this.btnPageUp.Click += new System.EventHandler(this.btnPageUp_Click);
            // 
            // slResizer1
            // 
            this.slResizer1.MainContainer = this;
            this.slResizer1.MainContainerStartSize = new System.Drawing.Size(1024, 768);
            // 
            // DboxInterneKonten
            // 
            this.AcceptButton = this.btnOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.LightGray;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(1024, 768);
            this.ControlBox = false;
            this.Controls.Add(this.btnPageDown);
            this.Controls.Add(this.btnPageUp);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lstIntern);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "DboxInterneKonten";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Deactivate += new System.EventHandler(this.DboxInterneKonten_Deactivate);
            this.Load += new System.EventHandler(this.DboxInterneKonten_Load);
            this.Activated += new System.EventHandler(this.DboxInterneKonten_Activated);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.DboxInterneKonten_FormClosed);
            ((System.ComponentModel.ISupportInitialize)(this.slResizer1)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion Windows Form Designer generated code
    }
}
