/*
 * A Windows Forms dialog that lists occupied tables with their balances and reports the user's
 * choice back by writing a command to the cash register file: "OK" with the chosen table, "C" on
 * cancel, or "DRUCK" to print. The constructor loads the clsBelegteTischeDaten object. The Load
 * handler reads display flags and an operator value from _MKD.KasseDaten.Daten and then fills the
 * list. Each filter, sort or paging change goes through RefeshDisplay. RefeshDisplay refills the
 * list from the data object with the current iSalden and check box states, updates the total
 * balance label and selects the last row.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
namespace AlmeDex
{
    public class DboxBelegteTische : Form 
    {
        #region Private Fields
        private PelrivexKasseDevice _MKD;
        private clsBelegteTischeDaten belegteTische;
        /// <summary>
        /// Balance filter code passed to FillBelegteTische and sent in the print message: 0 for all
        /// (rbAlle), 1 for positive only (rbPositive), 2 for negative only (rbNegative).
        /// </summary>
        private int iSalden = 0;
        private ListView lstBelegteTische;
        private Button btnCancel;
        private Button btnOK;
        private Klik.Windows.Forms.SizeLib.v3.SLResizer slResizer1;
        private Button btnDruck;
        private GroupBox groupBox1;
        private RadioButton rbPositive;
        private RadioButton rbAlle;
        private RadioButton rbNegative;
        private CheckBox chkNurEigene;
        private Button btnPageDown;
        private Button btnPageUp;
        private Label lblSaldo;
        private Label label1;
        private ColumnHeader columnHeader1;
        private ColumnHeader columnHeader2;
        private ColumnHeader columnHeader3;
        private ColumnHeader columnHeader4;
        private CheckBox chkSortRetr;
        private ColumnHeader columnHeader5;
        public bool IsPrinted {
            get{return isPrinted;}
            set{isPrinted =value;}
        }
        private string belTisch = string.Empty; // Tischnummer gewählt
        private string vglke = string.Empty; // vom Kassenterminal 2
        private bool isPrinted = false;
        /// <summary>
        /// Holds the Tag text of the selected list row; btnOK_Click appends it after the table
        /// number.
        /// </summary>
        private string vgleroeffnetKe = string.Empty;
        /// <summary>
        /// Set from the third flag character in the Load handler and passed to FillBelegteTische.
        /// </summary>
        private bool showSpalteVonKe = false;
        private bool usePsqlData = false;
        private bool isUebungskellner = false;
        private bool isJederAufTisch = false;
        private bool alleBedienerAnzeigen = false;
        private long lNurTischNrAnzeigen = 0;
        private IContainer components = null;
        
        #endregion Private Fields

        #region Public Constructors
            public DboxBelegteTische(PelrivexKasseDevice mkd)
        {
            try
            {
                InitializeComponent();
                this.BackColor = clsVariablen.FormBackColor;

                string path = clsVariablen.GetPathOfKasse(false) + @"param.ini";
                // wenn die param.ini existiert der zweite KARMA aktiv ist
                if (System.IO.File.Exists(path))
                {
                    clsReadParamPsqlIni clsPsql = new clsReadParamPsqlIni(path);
                    usePsqlData = clsPsql.PsqlInUse;
                }

                _MKD = mkd;
                _MKD.KasseDaten.FormBringToFront = this;
                // If the lock is active and its serial port is open, the port is closed and its
                // timer is disabled before the data is loaded.
                if (_MKD.KasseDaten.SchlossAktiviert)
                {
                    if (_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                    {
                        _MKD.KasseDaten.SerialPortSchloss.Close();
                        _MKD.KasseDaten.TmSchlossTimer.Enabled = false;

                    }
                }

                // The data object is rebuilt until its load reports no IoError; after each IoError
                // the user decides whether to retry or to go on with the data as loaded.
                bool retryPervasiveCall = true;
                while (retryPervasiveCall)
                {
                    belegteTische = new clsBelegteTischeDaten( _MKD);
                    // Because of the short-circuit &&, the retry question appears only when the
                    // load set IoError.
                    retryPervasiveCall = belegteTische.IoError &&
                        MessageBox.Show("Fehler beim Lesen der Daten. Erneut versuchen?", "Achtung", MessageBoxButtons.RetryCancel, MessageBoxIcon.Warning) == DialogResult.Retry;
                }
                if (mkd.KasseDaten.Vollbild) this.WindowState = FormWindowState.Maximized;
                else this.WindowState = FormWindowState.Normal;


                // StartPosition is Manual, so this stored position is where the form appears.
                this.Location = new Point(_MKD.KasseDaten.Xpos, _MKD.KasseDaten.Ypos);

            }
            catch (Exception ex)
            {
                // Exceptions are logged and not rethrown, so the constructor still returns a form.
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "DboxBedienerÜbersicht", ex.Message, "DboxBedienerÜbersicht-Konstruktor"));
            }
        }
        #endregion Public Constructors

        #region Private method
        /// <summary>
        /// The table number is parsed as a decimal in the current culture, multiplied by 100 and
        /// zero-padded to 16 digits, then joined with the row's Tag. For example, "12" gives 1200
        /// and the message "0000000000001200|" followed by the Tag.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            if (lstBelegteTische.SelectedItems.Count > 0)
            {
                    if (string.IsNullOrEmpty(belTisch)) MessageBox.Show("Sie haben keinen Tisch ausgewählt");
                    else
                    {
                        string message;

                        long pageNrLong = (long)(decimal.Parse(belTisch) * 100);
                        message = string.Format("{0:D16}", pageNrLong) + "|" +

                            vgleroeffnetKe;
                        KassePelrivexFilePCOM.WriteKasseFile("OK", message, clsVariablen.Workstation);

                        this.Close();
                    }
            }
            else
            {
                frmShowMessageBox f = new frmShowMessageBox("Sie haben keinen Tisch ausgewählt");
                f.ShowDialog();
            }

        }
        /// <summary>
        /// OK is the only button, so the "OK" command is written whenever the box is closed with
        /// OK.
        /// </summary>
        public void SetMessageBox()
        {
            if (MessageBox.Show(_MKD.KasseDaten.Daten2, "Achtung", MessageBoxButtons.OK, MessageBoxIcon.Stop) == DialogResult.OK)
            {
                KassePelrivexFilePCOM.WriteKasseFile("OK", clsVariablen.Workstation);
            }
        }
        private void lstBediener_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// The handler fires for both selection and deselection, so belTisch and vgleroeffnetKe
        /// keep the values of the last row whose state changed. Column index 1 is read as the table
        /// number. Any exception only shows a message box.
        /// </summary>
        private void lstBediener_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            try
            {
                if (e.Item.SubItems.Count > 0)
                {
                    belTisch = e.Item.SubItems[1].Text;
                    vgleroeffnetKe = e.Item.Tag.ToString();
                }
            }
            catch
            {
                MessageBox.Show("lstBediener_ItemSelectionChanged");
            }
        }

        /// <summary>
        /// Writes the cancel command "C" with no payload before closing.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("C", clsVariablen.Workstation);
            this.Close();
        }

        private void chkNurEigene_CheckedChanged(object sender, EventArgs e)
        {
            RefeshDisplay();
        }

        /// <summary>
        /// Message format is "&lt;own-only flag&gt;|&lt;iSalden&gt;". For example, with own tables
        /// only checked and the negative filter active, the message is "1|2".
        /// </summary>
        private void btnDruck_Click(object sender, EventArgs e)
        {
            string upNur;
            if (chkNurEigene.Checked) upNur = "1";
            else upNur = "0";
            string message = upNur+ "|" +iSalden;
            IsPrinted = true;
            KassePelrivexFilePCOM.WriteKasseFile("DRUCK", message, clsVariablen.Workstation);
        }

        /// <summary>
        /// CheckedChanged fires on both check and uncheck, so switching between radio buttons can
        /// run RefeshDisplay more than once.
        /// </summary>
        private void rbAlle_CheckedChanged(object sender, EventArgs e)
        {
            iSalden = 0;
            RefeshDisplay();
        }

        /// <summary>
        /// After FillBelegteTische the field is re-pointed to the data object's OrDispListView. A
        /// total of zero or more is shown green, a negative total red. The balance label is moved
        /// to an x equal to the combined width of the first two columns.
        /// </summary>
        private void RefeshDisplay()
        {
            belegteTische.FillBelegteTische(lstBelegteTische, _MKD, vglke, chkNurEigene.Checked, iSalden, showSpalteVonKe, chkSortRetr.Checked);
            lstBelegteTische = belegteTische.OrDispListView;
            lblSaldo.Text = clsHelpFunc.FormatDouble2(belegteTische.TotalSaldo);
            if (belegteTische.TotalSaldo < 0) lblSaldo.ForeColor = Color.Red;
            else lblSaldo.ForeColor = Color.Green;
            ZeileSelection();
            int width1 = lstBelegteTische.Columns[0].Width +
                         lstBelegteTische.Columns[1].Width;
            lblSaldo.Location = new Point(width1, lblSaldo.Location.Y);
        }

        private void rbPositive_CheckedChanged(object sender, EventArgs e)
        {

            iSalden = 1;
            RefeshDisplay();
        }

        private void rbNegative_CheckedChanged(object sender, EventArgs e)
        {

            iSalden = 2;
            RefeshDisplay();
        }

        /// <summary>
        /// Wired to btnPageUp. RefeshDisplay selects the last row first, then RefeshTopItemSelect
        /// selects the top visible row; with MultiSelect off, the top row ends up selected.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            belegteTische.DecreaseCounter();
            RefeshDisplay();
            RefeshTopItemSelect();
        }

        /// <summary>
        /// Wired to btnPageDown; it moves the data object's counter forward and otherwise works
        /// like the page-up handler.
        /// </summary>
        private void btnDown_Click(object sender, EventArgs e)
        {
            belegteTische.IncreaseCounter();
            RefeshDisplay();
            RefeshTopItemSelect();
            
        }
        private void RefeshTopItemSelect()
        {
            if (lstBelegteTische.Items.Count > 0)
            {
                lstBelegteTische.TopItem.Selected = true;
                lstBelegteTische.TopItem.Focused = true;   
            }
        }
        /// <summary>
        /// Focus is set first so the selection of the last row is shown in the active list.
        /// </summary>
        private void ZeileSelection()
        {
            if (lstBelegteTische.Items.Count > 0)
            {
                lstBelegteTische.Focus();
                lstBelegteTische.Items[lstBelegteTische.Items.Count - 1].Selected = true;
            }
        }

        #endregion Private method

        /// <summary>
        /// Daten must hold at least two '|'-separated fields, the first with at least three flag
        /// characters. For "101|7": chkNurEigene is shown but unchecked, column 3 is shown, and
        /// vglke becomes "7". Setting chkNurEigene.Checked can fire its handler and refresh before
        /// the final RefeshDisplay.
        /// </summary>
        private void DboxBelegteTische_Load(object sender, EventArgs e)
        {
            string[] tag = _MKD.KasseDaten.Daten.Split('|');
            iSalden = 0;
            if (rbAlle != null)
            {
                // InitializeComponent already checks rbAlle; this only ensures that one radio
                // button is checked.
                if (!rbPositive.Checked && !rbNegative.Checked) rbAlle.Checked = true;

            }
            vglke = tag[1].Trim();

            char[] ch = tag[0].ToCharArray();
            if (ch[0] == '1')
            {
                chkNurEigene.Visible = true;
            }
            else
            {
                chkNurEigene.Visible = false;
            }
            if (ch[1] == '1')
            {
                if (chkNurEigene != null)
                {
                    chkNurEigene.Checked = true;
                }
            }
            else
            {
                if (chkNurEigene != null)
                {
                    chkNurEigene.Checked = false;
                }
            }

            if (ch[2] == '1')
            {
                // With the flag set, column 3 gets a fixed width and column 4 is sized to its
                // content; otherwise column 3 is hidden by giving it zero width and no header
                // text.
                lstBelegteTische.Columns[3].Width = 160;
                lstBelegteTische.Columns[4].AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent);
                showSpalteVonKe = true;
            }
            else
            {
                lstBelegteTische.Columns[3].Width = 0;
                lstBelegteTische.Columns[3].Text = string.Empty;
                showSpalteVonKe = false;
            }
            RefeshDisplay();
        }

        private void lstBelegteTische_KeyDown(object sender, KeyEventArgs e)
        {
        }

        /// <summary>
        /// A double-click behaves like pressing OK, including the check that a row is selected.
        /// </summary>
        private void lstBelegteTische_DoubleClick(object sender, EventArgs e)
        {
            btnOK_Click(sender, new EventArgs());
        }

        private void chkSortRetr_CheckedChanged(object sender, EventArgs e)
        {
            RefeshDisplay();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Through AcceptButton and CancelButton, Enter triggers OK and Escape triggers Abbrechen.
        /// slResizer1 scales its 13 registered controls relative to the 1022x766 start size;
        /// chkSortRetr is not among them. The form's and the list's KeyDown events both go to the
        /// same empty handler.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl1 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl2 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl3 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl4 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl5 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl6 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl7 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl8 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl9 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl10 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl11 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl12 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            Klik.Windows.Forms.SizeLib.v3.SLControl slControl13 = new Klik.Windows.Forms.SizeLib.v3.SLControl();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.lstBelegteTische = new ListView();
            this.columnHeader1 = new ColumnHeader();
            this.columnHeader2 = new ColumnHeader();
            this.columnHeader3 = new ColumnHeader();
            this.columnHeader4 = new ColumnHeader();
            this.lblSaldo = new Label();
            this.label1 = new Label();
            this.btnPageDown = new Button();
            this.btnPageUp = new Button();
            this.chkNurEigene = new CheckBox();
            this.groupBox1 = new GroupBox();
            this.rbNegative = new RadioButton();
            this.rbPositive = new RadioButton();
            this.rbAlle = new RadioButton();
            this.btnDruck = new Button();
            this.slResizer1 = new Klik.Windows.Forms.SizeLib.v3.SLResizer(this.components);
            this.chkSortRetr = new CheckBox();
            this.columnHeader5 = new ColumnHeader();
            this.groupBox1.SuspendLayout();
            ((ISupportInitialize)(this.slResizer1)).BeginInit();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.BackColor = Color.LightSteelBlue;
            this.btnOK.Font = new Font("Microsoft Sans Serif", 15.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.btnOK.Location = new Point(809, 682);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(210, 60);
            this.btnOK.TabIndex = 2;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = false;
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.BackColor = Color.LightSteelBlue;
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Font = new Font("Microsoft Sans Serif", 15.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.btnCancel.Location = new Point(652, 682);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(157, 60);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Abbrechen";
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            // 
            // lstBelegteTische
            // 
            this.lstBelegteTische.BackColor = SystemColors.Info;
            this.lstBelegteTische.Columns.AddRange(new ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3,
            this.columnHeader4,
            this.columnHeader5});
            this.lstBelegteTische.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.lstBelegteTische.FullRowSelect = true;
            this.lstBelegteTische.GridLines = true;
            this.lstBelegteTische.HeaderStyle = ColumnHeaderStyle.Nonclickable;
            this.lstBelegteTische.HideSelection = false;
            this.lstBelegteTische.Location = new Point(0, -1);
            this.lstBelegteTische.MultiSelect = false;
            this.lstBelegteTische.Name = "lstBelegteTische";
            this.lstBelegteTische.Size = new Size(941, 512);
            this.lstBelegteTische.TabIndex = 0;
            this.lstBelegteTische.UseCompatibleStateImageBehavior = false;
            this.lstBelegteTische.View = View.Details;
            this.lstBelegteTische.DoubleClick += new EventHandler(this.lstBelegteTische_DoubleClick);
            this.lstBelegteTische.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(this.lstBediener_ItemSelectionChanged);
            this.lstBelegteTische.KeyDown += new KeyEventHandler(this.lstBelegteTische_KeyDown);
            // 
            // lblSaldo
            // 
            this.lblSaldo.AutoSize = true;
            this.lblSaldo.Font = new Font("Microsoft Sans Serif", 18F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblSaldo.Location = new Point(263, 520);
            this.lblSaldo.Name = "lblSaldo";
            this.lblSaldo.Size = new Size(85, 29);
            this.lblSaldo.TabIndex = 42;
            this.lblSaldo.Text = "label2";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new Font("Microsoft Sans Serif", 18F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new Point(124, 520);
            this.label1.Name = "label1";
            this.label1.Size = new Size(88, 29);
            this.label1.TabIndex = 41;
            this.label1.Text = "Saldo:";
            // 
            // btnPageDown
            // 
            this.btnPageDown.BackgroundImage = Resource1.page_down;
            this.btnPageDown.BackgroundImageLayout = ImageLayout.Stretch;
            this.btnPageDown.Location = new Point(944, 459);
            this.btnPageDown.Name = "btnPageDown";
            this.btnPageDown.Size = new Size(67, 53);
            this.btnPageDown.TabIndex = 40;
            this.btnPageDown.UseVisualStyleBackColor = true;
            this.btnPageDown.Click += new EventHandler(this.btnDown_Click);
            // 
            // btnPageUp
            // 
            this.btnPageUp.BackgroundImage = Resource1.page_up;
            this.btnPageUp.BackgroundImageLayout = ImageLayout.Stretch;
            this.btnPageUp.Location = new Point(945, -1);
            this.btnPageUp.Name = "btnPageUp";
            this.btnPageUp.Size = new Size(67, 53);
            this.btnPageUp.TabIndex = 39;
            this.btnPageUp.UseVisualStyleBackColor = true;
            this.btnPageUp.Click += new EventHandler(this.button1_Click);
            // 
            // chkNurEigene
            // 
            this.chkNurEigene.AutoSize = true;
            this.chkNurEigene.Location = new Point(13, 662);
            this.chkNurEigene.Name = "chkNurEigene";
            this.chkNurEigene.Size = new Size(157, 17);
            this.chkNurEigene.TabIndex = 24;
            this.chkNurEigene.Text = "nur eigene Tische anzeigen";
            this.chkNurEigene.UseVisualStyleBackColor = true;
            this.chkNurEigene.CheckedChanged += new EventHandler(this.chkNurEigene_CheckedChanged);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.rbNegative);
            this.groupBox1.Controls.Add(this.rbPositive);
            this.groupBox1.Controls.Add(this.rbAlle);
            this.groupBox1.Location = new Point(13, 597);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new Size(477, 51);
            this.groupBox1.TabIndex = 21;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Salden";
            // 
            // rbNegative
            // 
            this.rbNegative.AutoSize = true;
            this.rbNegative.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.rbNegative.Location = new Point(281, 17);
            this.rbNegative.Name = "rbNegative";
            this.rbNegative.Size = new Size(128, 24);
            this.rbNegative.TabIndex = 2;
            this.rbNegative.Text = "nur Negative";
            this.rbNegative.UseVisualStyleBackColor = true;
            this.rbNegative.CheckedChanged += new EventHandler(this.rbNegative_CheckedChanged);
            // 
            // rbPositive
            // 
            this.rbPositive.AutoSize = true;
            this.rbPositive.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.rbPositive.Location = new Point(116, 17);
            this.rbPositive.Name = "rbPositive";
            this.rbPositive.Size = new Size(120, 24);
            this.rbPositive.TabIndex = 1;
            this.rbPositive.Text = "nur Positive";
            this.rbPositive.UseVisualStyleBackColor = true;
            this.rbPositive.CheckedChanged += new EventHandler(this.rbPositive_CheckedChanged);
            // 
            // rbAlle
            // 
            this.rbAlle.AutoSize = true;
            this.rbAlle.Checked = true;
            this.rbAlle.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.rbAlle.Location = new Point(16, 17);
            this.rbAlle.Name = "rbAlle";
            this.rbAlle.Size = new Size(62, 24);
            this.rbAlle.TabIndex = 0;
            this.rbAlle.TabStop = true;
            this.rbAlle.Text = "Alle ";
            this.rbAlle.UseVisualStyleBackColor = true;
            this.rbAlle.CheckedChanged += new EventHandler(this.rbAlle_CheckedChanged);
            // 
            // btnDruck
            // 
            this.btnDruck.BackColor = Color.LightSteelBlue;
            this.btnDruck.Font = new Font("Microsoft Sans Serif", 15.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.btnDruck.Location = new Point(493, 682);
            this.btnDruck.Name = "btnDruck";
            this.btnDruck.Size = new Size(157, 60);
            this.btnDruck.TabIndex = 20;
            this.btnDruck.Text = "Druck";
            this.btnDruck.UseVisualStyleBackColor = false;
            this.btnDruck.Click += new EventHandler(this.btnDruck_Click);
            // 
            // slResizer1
            // 
            slControl1.Control = this.btnOK;
            slControl2.Control = this.btnCancel;
            slControl3.Control = this.lstBelegteTische;
            slControl4.Control = this.lblSaldo;
            slControl5.Control = this.label1;
            slControl6.Control = this.btnPageDown;
            slControl7.Control = this.btnPageUp;
            slControl8.Control = this.chkNurEigene;
            slControl9.Control = this.groupBox1;
            slControl10.Control = this.rbNegative;
            slControl11.Control = this.rbPositive;
            slControl12.Control = this.rbAlle;
            slControl13.Control = this.btnDruck;
            this.slResizer1.Controls.Add(slControl1);
            this.slResizer1.Controls.Add(slControl2);
            this.slResizer1.Controls.Add(slControl3);
            this.slResizer1.Controls.Add(slControl4);
            this.slResizer1.Controls.Add(slControl5);
            this.slResizer1.Controls.Add(slControl6);
            this.slResizer1.Controls.Add(slControl7);
            this.slResizer1.Controls.Add(slControl8);
            this.slResizer1.Controls.Add(slControl9);
            this.slResizer1.Controls.Add(slControl10);
            this.slResizer1.Controls.Add(slControl11);
            this.slResizer1.Controls.Add(slControl12);
            this.slResizer1.Controls.Add(slControl13);
            this.slResizer1.MainContainer = this;
            this.slResizer1.MainContainerStartSize = new Size(1022, 766);
            // 
            // chkSortRetr
            // 
            this.chkSortRetr.AutoSize = true;
            this.chkSortRetr.Font = new Font("Microsoft Sans Serif", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.chkSortRetr.Location = new Point(13, 562);
            this.chkSortRetr.Name = "chkSortRetr";
            this.chkSortRetr.Size = new Size(224, 19);
            this.chkSortRetr.TabIndex = 43;
            this.chkSortRetr.Text = "nach Rechnunsträger sortieren";
            this.chkSortRetr.UseVisualStyleBackColor = true;
            this.chkSortRetr.CheckedChanged += new EventHandler(this.chkSortRetr_CheckedChanged);
            // 
            // DboxBelegteTische
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = Color.FromArgb(((int)(((byte)(159)))), ((int)(((byte)(169)))), ((int)(((byte)(181)))));
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(1022, 766);
            this.ControlBox = false;
            this.Controls.Add(this.chkSortRetr);
            this.Controls.Add(this.lblSaldo);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnPageDown);
            this.Controls.Add(this.btnPageUp);
            this.Controls.Add(this.chkNurEigene);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.btnDruck);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lstBelegteTische);
            this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
            this.Name = "DboxBelegteTische";
            this.ShowIcon = false;
            this.StartPosition = FormStartPosition.Manual;
            this.Load += new EventHandler(this.DboxBelegteTische_Load);
            this.KeyDown += new KeyEventHandler(this.lstBelegteTische_KeyDown);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            ((ISupportInitialize)(this.slResizer1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

    }
}
