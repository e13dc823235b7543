/*
 * Shows a dialog listing the entries of KasseDaten.KasseList and reports the chosen Bediener
 * through KassePelrivexFilePCOM.WriteKasseFile. The constructor closes the lock serial port and
 * stops its timer, fills the list through clsKedispDaten, selects the top row and places the form
 * using KasseDaten. Selecting a row stores its first-column text in bedSelection. OK or a
 * double-click writes "OK" with that value, and Cancel writes "C". The six arrow and page buttons
 * scroll the list by focusing it and sending navigation keystrokes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;


namespace AlmeDex
{
    #region classdef

    public class DboxBedienerUebersicht : Form
    {
        #region privatedeclarations

        private PelrivexKasseDevice _MKD;

        private ListView lstBediener;
        private Button btnCancel;
        private Button btnOK;
        private ColumnHeader columnHeader1;
        private ColumnHeader columnHeader2;
        private ColumnHeader columnHeader3;
        private ColumnHeader columnHeader4;
        private ColumnHeader columnHeader5;
        private Klik.Windows.Forms.SizeLib.v3.SLResizer slResizer1;
        private Button btnMoveNext;
        private Button btnMovePrev;
        private Button btnPageDown;
        private Button btnPageUp;
        private Button btnUp;
        private Button btnDwn;
        /// <summary>
        /// Starts empty and is overwritten on every ItemSelectionChanged, deselection included, so
        /// it keeps the last touched row's text even after that row is deselected.
        /// </summary>
        private string bedSelection = string.Empty;
        #endregion

        
        #region Konstruktor
        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="mkd"></param>
        public DboxBedienerUebersicht(PelrivexKasseDevice mkd)
        {
            try
            {
                InitializeComponent();
                 _MKD = mkd;
                _MKD.KasseDaten.FormBringToFront = this;

                if (_MKD.KasseDaten.SchlossAktiviert)
                {
                    // The timer is disabled only when the port was open, so a closed port leaves
                    // TmSchlossTimer as it was.
                    if (_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                    {
                        _MKD.KasseDaten.SerialPortSchloss.Close();
                        _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
                    }
                }

                //Hintergrundfarbe
                BackColor = clsVariablen.FormBackColor;
                lstBediener.BackColor = clsVariablen.littleFormsColor;

                //Bedienerliste löschen
                lstBediener.Items.Clear();

                clsKedispDaten kedisp = new clsKedispDaten(lstBediener, mkd.KasseDaten.KasseList);
                // Later handlers use the list view exposed by clsKedispDaten, not necessarily the
                // instance the designer created.
                lstBediener = kedisp.KeDispListView;

                // TopItem is null for an empty list. Selecting it raises ItemSelectionChanged,
                // which fills bedSelection, so OK works without a touch.
                if (lstBediener.TopItem != null)
                    lstBediener.TopItem.Selected = true;
                
                if (mkd.KasseDaten.Vollbild)
                    this.WindowState = FormWindowState.Maximized;
                else
                    this.WindowState = FormWindowState.Normal;

                // This takes effect because StartPosition is Manual.
                this.Location = new Point(_MKD.KasseDaten.Xpos, _MKD.KasseDaten.Ypos);

            }
            catch (Exception ex)
            {
                // Any exception is only logged, so the form can still be shown partly initialised.
                WriteLog.OnLogFileEvent(new System.Object(),
                            new LogFileArgs(ex, "DboxBedienerÜbersicht", ex.Message, "DboxBedienerÜbersicht-Konstruktor"));
            }

        }
        #endregion

        #region eventhandling

        private void btnOK_Click(object sender, EventArgs e)
        {
            // With no selected row, a frmShowMessageBox appears and the form stays open. With a
            // selected row but an empty bedSelection, a MessageBox appears and the form closes
            // without writing a file.
            if (lstBediener.SelectedItems.Count > 0)
            {
                if (string.IsNullOrEmpty(bedSelection))
                {
                    MessageBox.Show("Sie haben keinen Bediener ausgewählt");
                }
                else
                    KassePelrivexFilePCOM.WriteKasseFile("OK", bedSelection, clsVariablen.Workstation);

                Close();
            }
            else
            {
                frmShowMessageBox msg = new frmShowMessageBox("Sie haben keinen Bediener ausgewählt");
                msg.ShowDialog();
            }

        }

        /// <summary>
        /// The dialog has only an OK button, so "OK" and the workstation are written once it is
        /// dismissed.
        /// </summary>
        public void SetMessageBox()
        {
            if (MessageBox.Show(_MKD.KasseDaten.Daten2, "Achtung",
                    MessageBoxButtons.OK, MessageBoxIcon.Hand) == DialogResult.OK)
            {
                KassePelrivexFilePCOM.WriteKasseFile("OK", clsVariablen.Workstation);
            }
        }


        private void lstBediener_SelectedIndexChanged(object sender, EventArgs e)
        {
        }

        private void lstBediener_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            // SubItems[0] is the item's own text, the "Bediener" column.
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

        private void lstBediener_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            // Unlike btnOK_Click, this writes bedSelection without checking whether it is empty.
            KassePelrivexFilePCOM.WriteKasseFile("OK", bedSelection, clsVariablen.Workstation);
            Close();
        }

        private void lstBediener_KeyDown(object sender, KeyEventArgs e)
        {
            
        }

        private void btnPageUp_Click(object sender, EventArgs e)
        {
            lstBediener.Focus();
            // SendKeys targets the focused control, so Focus must come first for the list view to
            // receive PGUP.
            SendKeys.Send("{PGUP}");
        }

        private void btnPageDown_Click(object sender, EventArgs e)
        {
            lstBediener.Focus();
            SendKeys.Send("{PGDN}");
        }

        private void btnMoveNext_Click(object sender, EventArgs e)
        {
            lstBediener.Focus();
            SendKeys.Send("{DOWN}");
        }

        private void btnMovePrev_Click(object sender, EventArgs e)
        {
            lstBediener.Focus();
            SendKeys.Send("{UP}");
        }

        private void btnUp_Click(object sender, EventArgs e)
        {
            lstBediener.Focus();
            SendKeys.Send("{HOME}");
        }

        private void btnDwn_Click(object sender, EventArgs e)
        {
            lstBediener.Focus();
            SendKeys.Send("{END}");
        }
        #endregion

        IContainer components;
        /// <summary>
        /// The components container owns slResizer1, so it is disposed here.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// slResizer1 scales only btnOK, btnCancel and lstBediener (without resizing its font)
        /// against a 1022x766 start size. AcceptButton and CancelButton map Enter and Escape to OK
        /// and Cancel.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl1 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl2 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl3 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl4 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DboxBedienerUebersicht));
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lstBediener = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.slResizer1 = new Klik.Windows.Forms.SizeLib.v3.SLResizer(this.components);
            this.btnMoveNext = new System.Windows.Forms.Button();
            this.btnMovePrev = new System.Windows.Forms.Button();
            this.btnPageDown = new System.Windows.Forms.Button();
            this.btnPageUp = new System.Windows.Forms.Button();
            this.btnUp = new System.Windows.Forms.Button();
            this.btnDwn = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.slResizer1)).BeginInit();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.BackColor = System.Drawing.Color.LightSteelBlue;
            this.btnOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOK.Location = new System.Drawing.Point(730, 651);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(249, 60);
            this.btnOK.TabIndex = 2;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = false;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.BackColor = System.Drawing.Color.LightSteelBlue;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCancel.Location = new System.Drawing.Point(469, 651);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(249, 60);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Abbrechen";
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lstBediener
            // 
            this.lstBediener.BackColor = System.Drawing.SystemColors.Info;
            this.lstBediener.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3,
            this.columnHeader4,
            this.columnHeader5});
            this.lstBediener.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lstBediener.FullRowSelect = true;
            this.lstBediener.GridLines = true;
            this.lstBediener.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstBediener.Location = new System.Drawing.Point(0, 0);
            this.lstBediener.MultiSelect = false;
            this.lstBediener.Name = "lstBediener";
            this.lstBediener.Size = new System.Drawing.Size(909, 584);
            this.lstBediener.TabIndex = 0;
            this.lstBediener.UseCompatibleStateImageBehavior = false;
            this.lstBediener.View = System.Windows.Forms.View.Details;
            this.lstBediener.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lstBediener_MouseDoubleClick);
            this.lstBediener.SelectedIndexChanged += new System.EventHandler(this.lstBediener_SelectedIndexChanged);
            this.lstBediener.SizeChanged += new System.EventHandler(this.lstBediener_SizeChanged);
            this.lstBediener.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.lstBediener_ItemSelectionChanged);
            this.lstBediener.KeyDown += new System.Windows.Forms.KeyEventHandler(this.lstBediener_KeyDown);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Bediener";
            this.columnHeader1.Width = 100;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Name";
            this.columnHeader2.Width = 252;
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Bediener-2";
            this.columnHeader3.Width = 120;
            // 
            // columnHeader4
            // 
            this.columnHeader4.Text = "Lager";
            this.columnHeader4.Width = 115;
            // 
            // columnHeader5
            // 
            this.columnHeader5.Text = "Abgerechnet";
            this.columnHeader5.Width = 159;
            // 
            // slControl2
            // 
            slControl2.Control = this.btnOK;
            // 
            // slControl3
            // 
            slControl3.Control = this.btnCancel;
            // 
            // slControl4
            // 
            slControl4.Control = this.lstBediener;
            slControl4.ResizeFont = false;
            // 
            // slResizer1
            // 
            this.slResizer1.Controls.Add(slControl1);
            this.slResizer1.Controls.Add(slControl2);
            this.slResizer1.Controls.Add(slControl3);
            this.slResizer1.Controls.Add(slControl4);

            this.slResizer1.MainContainer = this;
            this.slResizer1.MainContainerStartSize = new System.Drawing.Size(1022, 766);
            // 
            // btnMoveNext
            // 
            this.btnMoveNext.BackgroundImage = Resource1.down;
            this.btnMoveNext.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.btnMoveNext.Location = new System.Drawing.Point(926, 435);
            this.btnMoveNext.Name = "btnMoveNext";
            this.btnMoveNext.Size = new System.Drawing.Size(54, 47);
            this.btnMoveNext.TabIndex = 44;
            this.btnMoveNext.UseVisualStyleBackColor = true;
            this.btnMoveNext.Click += new System.EventHandler(this.btnMoveNext_Click);
            // 
            // btnMovePrev
            // 
            this.btnMovePrev.BackgroundImage = Resource1.up;
            this.btnMovePrev.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.btnMovePrev.Location = new System.Drawing.Point(926, 107);
            this.btnMovePrev.Name = "btnMovePrev";
            this.btnMovePrev.Size = new System.Drawing.Size(54, 47);
            this.btnMovePrev.TabIndex = 43;
            this.btnMovePrev.UseVisualStyleBackColor = true;
            this.btnMovePrev.Click += new System.EventHandler(this.btnMovePrev_Click);
            // 
            // btnPageDown
            // 
            this.btnPageDown.BackgroundImage = Resource1.page_down;
            this.btnPageDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.btnPageDown.Location = new System.Drawing.Point(926, 488);
            this.btnPageDown.Name = "btnPageDown";
            this.btnPageDown.Size = new System.Drawing.Size(54, 44);
            this.btnPageDown.TabIndex = 42;
            this.btnPageDown.UseVisualStyleBackColor = true;
            this.btnPageDown.Click += new System.EventHandler(this.btnPageDown_Click);
            // 
            // btnPageUp
            // 
            this.btnPageUp.BackgroundImage = Resource1.page_up;
            this.btnPageUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.btnPageUp.Location = new System.Drawing.Point(926, 54);
            this.btnPageUp.Name = "btnPageUp";
            this.btnPageUp.Size = new System.Drawing.Size(54, 47);
            this.btnPageUp.TabIndex = 41;
            this.btnPageUp.UseVisualStyleBackColor = true;
            this.btnPageUp.Click += new System.EventHandler(this.btnPageUp_Click);
            // 
            // btnUp
            // 
            this.btnUp.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnUp.BackgroundImage")));
            this.btnUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.btnUp.Location = new System.Drawing.Point(926, 1);
            this.btnUp.Name = "btnUp";
            this.btnUp.Size = new System.Drawing.Size(54, 47);
            this.btnUp.TabIndex = 40;
            this.btnUp.UseVisualStyleBackColor = true;
            this.btnUp.Click += new System.EventHandler(this.btnUp_Click);
            // 
            // btnDwn
            // 
            this.btnDwn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnDwn.BackgroundImage")));
            this.btnDwn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.btnDwn.Location = new System.Drawing.Point(926, 538);
            this.btnDwn.Name = "btnDwn";
            this.btnDwn.Size = new System.Drawing.Size(54, 44);
            this.btnDwn.TabIndex = 39;
            this.btnDwn.UseVisualStyleBackColor = true;
            this.btnDwn.Click += new System.EventHandler(this.btnDwn_Click);
            // 
            // DboxBedienerUebersicht
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(159)))), ((int)(((byte)(169)))), ((int)(((byte)(181)))));
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(1022, 766);
            this.ControlBox = false;
            this.Controls.Add(this.btnMoveNext);
            this.Controls.Add(this.btnMovePrev);
            this.Controls.Add(this.btnPageDown);
            this.Controls.Add(this.btnPageUp);
            this.Controls.Add(this.btnUp);
            this.Controls.Add(this.btnDwn);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lstBediener);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "DboxBedienerUebersicht";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.lstBediener_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.slResizer1)).EndInit();
            this.ResumeLayout(false);

        }
    }
    #endregion
}
