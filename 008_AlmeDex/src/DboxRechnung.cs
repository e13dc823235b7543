/*
 * Shows a full-screen payment dialog for one bill and reports the chosen action back to the till
 * by writing a command file. The constructor takes a PelrivexKasseDevice, releases the lock's
 * serial port, positions the window and then calls Einstellungen_Laden. That method parses the
 * pipe-separated KasseDaten.Daten2 string to hide or disable controls, fill the labels and label
 * the four payment buttons. Each action button writes its command code, usually together with a
 * "form|MWST" string from GetUebergabeString, through KassePelrivexFilePCOM.WriteKasseFile and
 * then closes the form. The selected form number and MWST flag live in fields that the radio
 * buttons, the checkbox and GetUebergabeString share.
 */
using System;
using System.Windows.Forms;
using System.IO.Ports;
using System.Drawing;

using System.Management;

using System.Data.SqlClient;
using MProtocol;
using KassePelrivexGatWriter;

namespace AlmeDex
{
    public class DboxRechnung : Form
    {
        /// <summary>
        /// Holds the till data this dialog reads. It stays null with the parameterless constructor,
        /// so Einstellungen_Laden only works after the device constructor has set it.
        /// </summary>
        private PelrivexKasseDevice _MKD = null;
        private Button btnZ1;
        private Button btnZ2;
        private Button btnZ3;
        private Button btnZ4;
        private Button btnAndereZa;
        private Button btnSammelre;
        private Button btnZimmer;
        private Button btnRabatt;
        private Button btnCancel;
        private Panel pnFormular;
        private Label label1;
        private Panel pnZahlung;
        private Label lblBetrag;
        private Button btnIntern;
        /// <summary>
        /// Selected print form, 0 to 4, where 0 is "kein Ausdruck". It comes from field 6 of Daten2
        /// and later from the Tag of whichever radio button fires.
        /// </summary>
        private int sFormular = 0;
        /// <summary>
        /// 1 or 0. GetUebergabeString recomputes it from chkMwst, so the value set during loading
        /// only matters until the first write.
        /// </summary>
        private int isMwst = 0;
        private Panel panel3;
        private Button btnAdresse;
        private Label lblRetr;
        private Label lblTisch;
        private Button btnAlleReBar;
        private Label lblGaname;
        private CheckBox chkMwst;
        /// <summary>
        /// True between Load and FormClosed, so outside code can tell whether the dialog is open.
        /// </summary>
        public Boolean isWindowShown = false;
        private Label label2;
        private RadioButton rdkeinForm;
        private RadioButton rdForm4;
        private RadioButton rdForm3;
        private RadioButton rdForm2;
        private RadioButton rdForm1;
        private GroupBox groupBox1;
        private Klik.Windows.Forms.SizeLib.v3.SLResizer slResizer1;
        private Button btnChip;

        /// <summary>
        /// Created only when switch 12 is present and not '0'. It is disposed in FormClosed.
        /// </summary>
        private frmGatWriter _gatWriter = null;

        private System.ComponentModel.IContainer components = null;

        public DboxRechnung()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Runs InitializeComponent first through this(), so every control exists before the
        /// settings touch them. Any exception is logged and the form is still returned, showing
        /// designer defaults.
        /// </summary>
        public DboxRechnung(PelrivexKasseDevice mkd)
            : this()
        {
            try
            {
                _MKD = mkd;
                _MKD.KasseDaten.FormBringToFront = this;

                if (_MKD.KasseDaten.SchlossAktiviert == true)
                {
                    // The lock's serial port is closed and its polling timer stopped together, so
                    // the timer does not keep running against a closed port while this dialog is
                    // up.
                    if (_MKD.KasseDaten.SerialPortSchloss.IsOpen == true)
                    {
                        _MKD.KasseDaten.SerialPortSchloss.Close();
                        _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
                    }
                }

                if (mkd.KasseDaten.Vollbild == true)
                    this.WindowState = FormWindowState.Maximized;
                else
                    this.WindowState = FormWindowState.Normal;
                // Takes effect because the designer sets StartPosition to Manual.
                this.Location = new Point(_MKD.KasseDaten.Xpos, _MKD.KasseDaten.Ypos);
                this.BackColor = clsVariablen.FormBackColor;

                this.Einstellungen_Laden();
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "DboxRechnung-Konstruktor", ex.Message, "DboxRechnung"));
            }
        }

        /// <summary>
        /// Maps keys to the same actions as the buttons. Escape writes "C" and closes, Return runs
        /// the first payment button, the digits 1 to 4 on either keypad pick a form, and O picks no
        /// printout. Each test is separate, and checking a radio button updates sFormular through
        /// its CheckedChanged handler.
        /// </summary>
        private void keyboardhook_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                KassePelrivexFilePCOM.WriteKasseFile("C", clsVariablen.Workstation);
                this.Close();
            }
            if (e.KeyCode == Keys.Return)
            {
                this.btnZ1_Click(sender, new EventArgs());
            }
            if (e.KeyCode == Keys.NumPad1 || e.KeyCode == Keys.D1)
            {
                this.rdForm1.Checked = true;
            }
            if (e.KeyCode == Keys.NumPad2 || e.KeyCode == Keys.D2)
            {
                this.rdForm2.Checked = true;
            }
            if (e.KeyCode == Keys.NumPad3 || e.KeyCode == Keys.D3)
            {
                this.rdForm3.Checked = true;
            }
            if (e.KeyCode == Keys.NumPad4 || e.KeyCode == Keys.D4)
            {
                this.rdForm4.Checked = true;
            }
            if (e.KeyCode == Keys.O)
            {
                this.rdkeinForm.Checked = true;
            }
        }
        /// <summary>
        /// Daten2 fields by index: 0 switches, 1 and 2 label texts, 3 an amount in cents, 4 its
        /// sign, 5 the bill amount in cents, 6 the form number, 7 to 10 the payment button texts. A
        /// missing field or a switch string shorter than 12 characters throws. The exception is
        /// logged and the remaining steps are skipped.
        /// </summary>
        public void Einstellungen_Laden()
        {
            try
            {
                String[] split;
                char[] schalter;
                String chipComString;
                int chipComInt;
                String betVorzeichen = "+";
                Double ret;

                String data = _MKD.KasseDaten.Daten2;

                split = data.Split("|".ToCharArray());
                // Each character position is one switch. '0' hides or disables its control, and
                // any other character leaves the designer state unchanged.
                schalter = split[0].ToCharArray();
                if (schalter[0] == '0') { this.btnIntern.Visible = false; }
                if (schalter[1] == '0') { this.btnAdresse.Visible = false; }
                if (schalter[2] == '0') { this.btnRabatt.Visible = false; }
                if (schalter[3] == '0') { this.btnSammelre.Visible = false; }
                if (schalter[4] == '0') { this.btnZimmer.Visible = false; }
                if (schalter[5] == '0') { this.btnAlleReBar.Visible = false; }
                if (schalter[6] == '0') { this.rdForm1.Enabled = false; }
                if (schalter[7] == '0') { this.rdForm2.Enabled = false; }
                if (schalter[8] == '0') { this.rdForm3.Enabled = false; }
                if (schalter[9] == '0') { this.rdForm4.Enabled = false; }
                if (schalter[10] == '0') { this.rdkeinForm.Enabled = false; }
                // When switch 11 is '0' the checkbox is hidden but checked, so every transfer
                // string ends in "|1". Otherwise it starts unchecked and the user decides.
                if (schalter[11] == '0')
                {
                    this.chkMwst.Visible = false;
                    this.chkMwst.Checked = true;
                    isMwst = 1;
                }
                else
                {
                    isMwst = 0;
                    this.chkMwst.Checked = false;
                }
                if( schalter.GetLength(0) > 12)
                {
                    if (schalter[12] == '0') 
                    { 
                        this.btnChip.Visible = false;
                    }
                    else
                    {
                        chipComString = string.Empty;

                        // A numeric setting such as "3" becomes "COM3". An empty or non-numeric
                        // setting passes an empty port name to frmGatWriter.
                        if (!String.IsNullOrEmpty(_MKD.KasseDaten.ChipLeserCom) )
                        {
                            if (int.TryParse(_MKD.KasseDaten.ChipLeserCom, out chipComInt))
                            {
                                chipComString = "COM" + chipComInt.ToString();
                            }
                        }

                        this._gatWriter = new frmGatWriter(chipComString);

                        // The chip button is shown only when the writer reports ready. Otherwise
                        // the user gets a message and the button stays hidden.
                        if (this._gatWriter.IsReady)
                            this.btnChip.Visible = true;
                        else
                        { 
                            this.btnChip.Visible = false;
                            MessageBox.Show("Es ist kein Chipkartenleser angeschlossen oder nicht bereit");
                        }
                    }
                }

                // Without a 14th switch character, btnAndereZa keeps its designer visibility.
                if (schalter.GetLength(0) > 13)
                {
                    if (schalter[13] == '0') 
                    {
                        this.btnAndereZa.Visible = false;
                    }
                    else
                    {
                        this.btnAndereZa.Visible = true;
                    }
                }
                lblGaname.Text = split[1].Trim();
                lblRetr.Text = split[2].Trim();
                // Cents to display units, so "1250" shows as 12.50. Double.Parse and the F2 format
                // both follow the current culture.
                ret = ((Double)(Double.Parse(split[3]))) / 100;
                lblTisch.Text = String.Format("{0:F2}", ret);
                betVorzeichen = "+";
                // Only an exact "-" negates the amount. For example, "-" with "0990" shows -9.90.
                betVorzeichen = split[4].Trim();
                ret = Double.Parse(split[5].Trim()) / 100;
                if (betVorzeichen == "-") ret = ret * -1;
                lblBetrag.Text = String.Format("{0:F2}", ret);
                // Values outside 0 to 4 check no radio button, but sFormular keeps the parsed
                // number and it is still sent.
                sFormular = int.Parse(split[6].Trim());
                switch(sFormular)
                {
                    case 0:
                        this.rdkeinForm.Checked = true;
                        break;
                    case 1:
                        this.rdForm1.Checked = true;
                        break;
                    case 2:
                        this.rdForm2.Checked = true;
                        break;
                    case 3:
                        this.rdForm3.Checked = true;
                        break;
                    case 4:
                        this.rdForm4.Checked = true;
                        break;
                }
                // Fields 7 to 10 replace the designer text "Bar". An empty field disables that
                // button.
                SetButtonLayout(this.btnZ1, split[7].Trim());
                SetButtonLayout(this.btnZ2, split[8].Trim());
                SetButtonLayout(this.btnZ3, split[9].Trim());
                SetButtonLayout(this.btnZ4, split[10].Trim());

            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "Einstellungen_Laden", ex.Message, "DboxRechnung"));
            }
        }
        private void SetButtonLayout(Button b, string data)
        {
            if (String.IsNullOrEmpty(data))
            {
                b.Text = String.Empty;
                b.Enabled = false;
            }
            else
            {
                b.Text = data;
                b.Enabled = true;
            }
        }
        /// <summary>
        /// Syncs isMwst with the checkbox at the moment of the click. For form 2 with MWST checked
        /// it returns "2|1".
        /// </summary>
        private string GetUebergabeString()
        {
            if (this.chkMwst.Checked == true)
            { this.isMwst = 1; } else this.isMwst = 0;
            return sFormular.ToString() + "|" + isMwst.ToString();
        }
        private void btnCancel_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("C", clsVariablen.Workstation);
            this.Close();
        }

        /// <summary>
        /// Each payment button writes its own code (ZM1 to ZM4, BAR, SAMMEL, ZIMMER, KI, ZLG or
        /// CHIP) with the transfer string and then closes.
        /// </summary>
        private void btnZ1_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("ZM1", GetUebergabeString(), clsVariablen.Workstation);
            this.Close();
        }

        private void btnZ2_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("ZM2", GetUebergabeString(), clsVariablen.Workstation);
            this.Close();
        }

        private void btnZ3_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("ZM3", this.GetUebergabeString(), clsVariablen.Workstation);
            this.Close();
        }

        private void btnZ4_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("ZM4", GetUebergabeString(), clsVariablen.Workstation);
            this.Close();
        }
        
        private void btnAlleReBar_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("BAR", GetUebergabeString(), clsVariablen.Workstation);
            this.Close();
        }

        /// <summary>
        /// Shared by all five radio buttons, which carry Tags "0" to "4". It does not test Checked,
        /// so it also runs for the button that loses its check.
        /// </summary>
        private void rdForm1_CheckedChanged(object sender, EventArgs e)
        {
            this.sFormular = int.Parse((sender as RadioButton).Tag.ToString());
        }

        /// <summary>
        /// ADRESSE and RABATT use the overload without a transfer string, so form and MWST choices
        /// are not sent with them.
        /// </summary>
        private void btnAdresse_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("ADRESSE", clsVariablen.Workstation);
            this.Close();
        }

        private void btnSammelre_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("SAMMEL", GetUebergabeString(), clsVariablen.Workstation);
            this.Close();
        }        

        private void btnZimmer_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("ZIMMER", GetUebergabeString(), clsVariablen.Workstation);
            this.Close();
        }

        private void btnIntern_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("KI", GetUebergabeString(), clsVariablen.Workstation);
            this.Close();
        }

        private void btnRabatt_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("RABATT", clsVariablen.Workstation);
            this.Close();
        }

        private void btnAndereZa_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("ZLG", GetUebergabeString(), clsVariablen.Workstation);
            this.Close();
        }

        private void DboxRechnung_Load(object sender, EventArgs e)
        {
            this.isWindowShown = true;
        }

        /// <summary>
        /// btnChip only becomes visible after the IsReady check on a newly created writer, so the
        /// visibility test doubles as the condition for disposing it.
        /// </summary>
        private void DboxRechnung_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (this.btnChip.Visible)
            {                
                this._gatWriter.Dispose();
            }
            this.isWindowShown = false;
        }

        private void DboxRechnung_Activated(object sender, EventArgs e)
        {
            
        }

        private void DboxRechnung_Deactivate(object sender, EventArgs e)
        {
            
        }

        /// <summary>
        /// The button is disabled while the file is written, so it cannot be pressed again during
        /// the write. On an exception the message is shown and the form stays open. The finally
        /// block re-enables the button in both cases.
        /// </summary>
        private void btnChip_Click(object sender, EventArgs e)
        {
            try
            {
                this.btnChip.Enabled = false;
                KassePelrivexFilePCOM.WriteKasseFile("CHIP", GetUebergabeString(), clsVariablen.Workstation);
                this.Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            finally
            {
                this.btnChip.Enabled = true;
            }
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
        /// Lays out a borderless 1024x768 form with no control box. slResizer1 scales from that
        /// start size, and CancelButton makes Escape trigger "Abbrechen", which writes "C".
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.btnZ1 = new Button();
            this.btnZ2 = new Button();
            this.btnZ3 = new Button();
            this.btnZ4 = new Button();
            this.btnAndereZa = new Button();
            this.btnSammelre = new Button();
            this.btnZimmer = new Button();
            this.btnRabatt = new Button();
            this.btnCancel = new Button();
            this.pnFormular = new Panel();
            this.groupBox1 = new GroupBox();
            this.rdkeinForm = new RadioButton();
            this.rdForm4 = new RadioButton();
            this.rdForm3 = new RadioButton();
            this.rdForm2 = new RadioButton();
            this.rdForm1 = new RadioButton();
            this.label1 = new Label();
            this.pnZahlung = new Panel();
            this.btnChip = new Button();
            this.chkMwst = new CheckBox();
            this.label2 = new Label();
            this.btnIntern = new Button();
            this.lblBetrag = new Label();
            this.panel3 = new Panel();
            this.lblGaname = new Label();
            this.lblRetr = new Label();
            this.lblTisch = new Label();
            this.btnAdresse = new Button();
            this.btnAlleReBar = new Button();
            this.slResizer1 = new Klik.Windows.Forms.SizeLib.v3.SLResizer(this.components);
            this.pnFormular.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.pnZahlung.SuspendLayout();
            this.panel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.slResizer1)).BeginInit();
            this.SuspendLayout();
            // 
            // btnZ1
            // 
            this.btnZ1.BackColor = Color.LightSteelBlue;
            this.btnZ1.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.btnZ1.Location = new Point(35, 38);
            this.btnZ1.Name = "btnZ1";
            this.btnZ1.Size = new Size(246, 68);
            this.btnZ1.TabIndex = 0;
            this.btnZ1.Text = "Bar";
            this.btnZ1.UseVisualStyleBackColor = false;
            this.btnZ1.Click += new EventHandler(this.btnZ1_Click);
            // 
            // btnZ2
            // 
            this.btnZ2.BackColor = Color.LightSteelBlue;
            this.btnZ2.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.btnZ2.Location = new Point(287, 38);
            this.btnZ2.Name = "btnZ2";
            this.btnZ2.Size = new Size(246, 68);
            this.btnZ2.TabIndex = 21;
            this.btnZ2.Text = "Bar";
            this.btnZ2.UseVisualStyleBackColor = false;
            this.btnZ2.Click += new EventHandler(this.btnZ2_Click);
            // 
            // btnZ3
            // 
            this.btnZ3.BackColor = Color.LightSteelBlue;
            this.btnZ3.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.btnZ3.Location = new Point(35, 108);
            this.btnZ3.Name = "btnZ3";
            this.btnZ3.Size = new Size(246, 68);
            this.btnZ3.TabIndex = 22;
            this.btnZ3.Text = "Bar";
            this.btnZ3.UseVisualStyleBackColor = false;
            this.btnZ3.Click += new EventHandler(this.btnZ3_Click);
            // 
            // btnZ4
            // 
            this.btnZ4.BackColor = Color.LightSteelBlue;
            this.btnZ4.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.btnZ4.Location = new Point(287, 108);
            this.btnZ4.Name = "btnZ4";
            this.btnZ4.Size = new Size(246, 68);
            this.btnZ4.TabIndex = 23;
            this.btnZ4.Text = "Bar";
            this.btnZ4.UseVisualStyleBackColor = false;
            this.btnZ4.Click += new EventHandler(this.btnZ4_Click);
            // 
            // btnAndereZa
            // 
            this.btnAndereZa.BackColor = Color.Bisque;
            this.btnAndereZa.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.btnAndereZa.Location = new Point(35, 283);
            this.btnAndereZa.Name = "btnAndereZa";
            this.btnAndereZa.Size = new Size(498, 68);
            this.btnAndereZa.TabIndex = 24;
            this.btnAndereZa.Text = "Andere Zahlungsarten";
            this.btnAndereZa.UseVisualStyleBackColor = false;
            this.btnAndereZa.Click += new EventHandler(this.btnAndereZa_Click);
            // 
            // btnSammelre
            // 
            this.btnSammelre.BackColor = Color.Bisque;
            this.btnSammelre.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.btnSammelre.Location = new Point(35, 357);
            this.btnSammelre.Name = "btnSammelre";
            this.btnSammelre.Size = new Size(498, 68);
            this.btnSammelre.TabIndex = 25;
            this.btnSammelre.Text = "Sammelrechnung";
            this.btnSammelre.UseVisualStyleBackColor = false;
            this.btnSammelre.Click += new EventHandler(this.btnSammelre_Click);
            // 
            // btnZimmer
            // 
            this.btnZimmer.BackColor = Color.Bisque;
            this.btnZimmer.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.btnZimmer.Location = new Point(35, 430);
            this.btnZimmer.Name = "btnZimmer";
            this.btnZimmer.Size = new Size(498, 68);
            this.btnZimmer.TabIndex = 26;
            this.btnZimmer.Text = "Zimmer auswählen/entfernen";
            this.btnZimmer.UseVisualStyleBackColor = false;
            this.btnZimmer.Click += new EventHandler(this.btnZimmer_Click);
            // 
            // btnRabatt
            // 
            this.btnRabatt.BackColor = SystemColors.ControlLight;
            this.btnRabatt.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.btnRabatt.Location = new Point(19, 669);
            this.btnRabatt.Name = "btnRabatt";
            this.btnRabatt.Size = new Size(162, 68);
            this.btnRabatt.TabIndex = 27;
            this.btnRabatt.Text = "Rabatt";
            this.btnRabatt.UseVisualStyleBackColor = false;
            this.btnRabatt.Click += new EventHandler(this.btnRabatt_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.BackColor = SystemColors.ControlLight;
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.btnCancel.Location = new Point(801, 669);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(185, 68);
            this.btnCancel.TabIndex = 28;
            this.btnCancel.Text = "Abbrechen";
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            // 
            // pnFormular
            // 
            this.pnFormular.Controls.Add(this.groupBox1);
            this.pnFormular.Location = new Point(19, 60);
            this.pnFormular.Name = "pnFormular";
            this.pnFormular.Size = new Size(427, 246);
            this.pnFormular.TabIndex = 29;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.rdkeinForm);
            this.groupBox1.Controls.Add(this.rdForm4);
            this.groupBox1.Controls.Add(this.rdForm3);
            this.groupBox1.Controls.Add(this.rdForm2);
            this.groupBox1.Controls.Add(this.rdForm1);
            this.groupBox1.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.groupBox1.Location = new Point(10, 8);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new Size(295, 235);
            this.groupBox1.TabIndex = 5;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Formulare";
            // 
            // rdkeinForm
            // 
            this.rdkeinForm.AutoSize = true;
            this.rdkeinForm.Font = new Font("Microsoft Sans Serif", 15.75F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.rdkeinForm.Location = new Point(22, 177);
            this.rdkeinForm.Name = "rdkeinForm";
            this.rdkeinForm.Size = new Size(179, 29);
            this.rdkeinForm.TabIndex = 4;
            this.rdkeinForm.TabStop = true;
            this.rdkeinForm.Tag = "0";
            this.rdkeinForm.Text = "kein Ausdruck";
            this.rdkeinForm.UseVisualStyleBackColor = true;
            this.rdkeinForm.CheckedChanged += new EventHandler(this.rdForm1_CheckedChanged);
            // 
            // rdForm4
            // 
            this.rdForm4.AutoSize = true;
            this.rdForm4.Font = new Font("Microsoft Sans Serif", 15.75F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.rdForm4.Location = new Point(22, 139);
            this.rdForm4.Name = "rdForm4";
            this.rdForm4.Size = new Size(144, 29);
            this.rdForm4.TabIndex = 3;
            this.rdForm4.TabStop = true;
            this.rdForm4.Tag = "4";
            this.rdForm4.Text = "Formular-4";
            this.rdForm4.UseVisualStyleBackColor = true;
            this.rdForm4.CheckedChanged += new EventHandler(this.rdForm1_CheckedChanged);
            // 
            // rdForm3
            // 
            this.rdForm3.AutoSize = true;
            this.rdForm3.Font = new Font("Microsoft Sans Serif", 15.75F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.rdForm3.Location = new Point(22, 102);
            this.rdForm3.Name = "rdForm3";
            this.rdForm3.Size = new Size(144, 29);
            this.rdForm3.TabIndex = 2;
            this.rdForm3.TabStop = true;
            this.rdForm3.Tag = "3";
            this.rdForm3.Text = "Formular-3";
            this.rdForm3.UseVisualStyleBackColor = true;
            this.rdForm3.CheckedChanged += new EventHandler(this.rdForm1_CheckedChanged);
            // 
            // rdForm2
            // 
            this.rdForm2.AutoSize = true;
            this.rdForm2.Font = new Font("Microsoft Sans Serif", 15.75F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.rdForm2.Location = new Point(22, 69);
            this.rdForm2.Name = "rdForm2";
            this.rdForm2.Size = new Size(144, 29);
            this.rdForm2.TabIndex = 1;
            this.rdForm2.TabStop = true;
            this.rdForm2.Tag = "2";
            this.rdForm2.Text = "Formular-2";
            this.rdForm2.UseVisualStyleBackColor = true;
            this.rdForm2.CheckedChanged += new EventHandler(this.rdForm1_CheckedChanged);
            // 
            // rdForm1
            // 
            this.rdForm1.AutoSize = true;
            this.rdForm1.Font = new Font("Microsoft Sans Serif", 15.75F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.rdForm1.Location = new Point(22, 32);
            this.rdForm1.Name = "rdForm1";
            this.rdForm1.Size = new Size(144, 29);
            this.rdForm1.TabIndex = 0;
            this.rdForm1.TabStop = true;
            this.rdForm1.Tag = "1";
            this.rdForm1.Text = "Formular-1";
            this.rdForm1.UseVisualStyleBackColor = true;
            this.rdForm1.CheckedChanged += new EventHandler(this.rdForm1_CheckedChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new Point(467, 68);
            this.label1.Name = "label1";
            this.label1.Size = new Size(110, 20);
            this.label1.TabIndex = 30;
            this.label1.Text = "Zahlungsart:";
            // 
            // pnZahlung
            // 
            this.pnZahlung.Controls.Add(this.btnChip);
            this.pnZahlung.Controls.Add(this.chkMwst);
            this.pnZahlung.Controls.Add(this.label2);
            this.pnZahlung.Controls.Add(this.btnIntern);
            this.pnZahlung.Controls.Add(this.lblBetrag);
            this.pnZahlung.Controls.Add(this.btnZimmer);
            this.pnZahlung.Controls.Add(this.btnSammelre);
            this.pnZahlung.Controls.Add(this.btnAndereZa);
            this.pnZahlung.Controls.Add(this.btnZ4);
            this.pnZahlung.Controls.Add(this.btnZ3);
            this.pnZahlung.Controls.Add(this.btnZ2);
            this.pnZahlung.Controls.Add(this.btnZ1);
            this.pnZahlung.Location = new Point(453, 60);
            this.pnZahlung.Name = "pnZahlung";
            this.pnZahlung.Size = new Size(563, 583);
            this.pnZahlung.TabIndex = 31;
            // 
            // btnChip
            // 
            this.btnChip.BackColor = Color.LightSteelBlue;
            this.btnChip.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.btnChip.Location = new Point(287, 182);
            this.btnChip.Name = "btnChip";
            this.btnChip.Size = new Size(246, 68);
            this.btnChip.TabIndex = 32;
            this.btnChip.Text = "Chip";
            this.btnChip.UseVisualStyleBackColor = false;
            this.btnChip.Visible = false;
            this.btnChip.Click += new EventHandler(this.btnChip_Click);
            // 
            // chkMwst
            // 
            this.chkMwst.AutoSize = true;
            this.chkMwst.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.chkMwst.Location = new Point(35, 187);
            this.chkMwst.Name = "chkMwst";
            this.chkMwst.Size = new Size(195, 28);
            this.chkMwst.TabIndex = 31;
            this.chkMwst.Text = "MWST-Rechnung";
            this.chkMwst.UseVisualStyleBackColor = true;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new Font("Microsoft Sans Serif", 15.75F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.label2.ForeColor = Color.Green;
            this.label2.Location = new Point(39, 8);
            this.label2.Name = "label2";
            this.label2.Size = new Size(204, 25);
            this.label2.TabIndex = 30;
            this.label2.Text = "Rechnungsbetrag:";
            // 
            // btnIntern
            // 
            this.btnIntern.BackColor = Color.Bisque;
            this.btnIntern.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.btnIntern.Location = new Point(35, 504);
            this.btnIntern.Name = "btnIntern";
            this.btnIntern.Size = new Size(498, 68);
            this.btnIntern.TabIndex = 26;
            this.btnIntern.Text = "Umbuchen auf internes Konto";
            this.btnIntern.UseVisualStyleBackColor = false;
            this.btnIntern.Click += new EventHandler(this.btnIntern_Click);
            // 
            // lblBetrag
            // 
            this.lblBetrag.AutoSize = true;
            this.lblBetrag.Font = new Font("Microsoft Sans Serif", 15.75F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblBetrag.ForeColor = Color.Green;
            this.lblBetrag.Location = new Point(249, 8);
            this.lblBetrag.Name = "lblBetrag";
            this.lblBetrag.Size = new Size(76, 25);
            this.lblBetrag.TabIndex = 29;
            this.lblBetrag.Text = "label2";
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.lblGaname);
            this.panel3.Controls.Add(this.lblRetr);
            this.panel3.Controls.Add(this.lblTisch);
            this.panel3.Controls.Add(this.btnAdresse);
            this.panel3.Location = new Point(22, 312);
            this.panel3.Name = "panel3";
            this.panel3.Size = new Size(424, 331);
            this.panel3.TabIndex = 32;
            // 
            // lblGaname
            // 
            this.lblGaname.AutoSize = true;
            this.lblGaname.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblGaname.ForeColor = Color.Red;
            this.lblGaname.Location = new Point(15, 223);
            this.lblGaname.Name = "lblGaname";
            this.lblGaname.Size = new Size(94, 24);
            this.lblGaname.TabIndex = 35;
            this.lblGaname.Text = "Ganame:";
            // 
            // lblRetr
            // 
            this.lblRetr.AutoSize = true;
            this.lblRetr.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblRetr.ForeColor = Color.Red;
            this.lblRetr.Location = new Point(15, 186);
            this.lblRetr.Name = "lblRetr";
            this.lblRetr.Size = new Size(54, 24);
            this.lblRetr.TabIndex = 34;
            this.lblRetr.Text = "Retr:";
            // 
            // lblTisch
            // 
            this.lblTisch.AutoSize = true;
            this.lblTisch.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblTisch.ForeColor = Color.Red;
            this.lblTisch.Location = new Point(15, 149);
            this.lblTisch.Name = "lblTisch";
            this.lblTisch.Size = new Size(67, 24);
            this.lblTisch.TabIndex = 33;
            this.lblTisch.Text = "Tisch:";
            // 
            // btnAdresse
            // 
            this.btnAdresse.BackColor = Color.Bisque;
            this.btnAdresse.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.btnAdresse.Location = new Point(3, 31);
            this.btnAdresse.Name = "btnAdresse";
            this.btnAdresse.Size = new Size(418, 68);
            this.btnAdresse.TabIndex = 25;
            this.btnAdresse.Text = "Adresseingabe";
            this.btnAdresse.UseVisualStyleBackColor = false;
            this.btnAdresse.Click += new EventHandler(this.btnAdresse_Click);
            // 
            // btnAlleReBar
            // 
            this.btnAlleReBar.BackColor = Color.Bisque;
            this.btnAlleReBar.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.btnAlleReBar.Location = new Point(488, 669);
            this.btnAlleReBar.Name = "btnAlleReBar";
            this.btnAlleReBar.Size = new Size(307, 68);
            this.btnAlleReBar.TabIndex = 33;
            this.btnAlleReBar.Text = "Alle Rechnungen";
            this.btnAlleReBar.UseVisualStyleBackColor = false;
            this.btnAlleReBar.Click += new EventHandler(this.btnAlleReBar_Click);
            // 
            // slResizer1
            // 
            this.slResizer1.MainContainer = this;
            this.slResizer1.MainContainerStartSize = new Size(1024, 768);
            // 
            // DboxRechnung
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = Color.LightGray;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(1024, 768);
            this.ControlBox = false;
            this.Controls.Add(this.btnAlleReBar);
            this.Controls.Add(this.panel3);
            this.Controls.Add(this.pnZahlung);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.pnFormular);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnRabatt);
            this.FormBorderStyle = FormBorderStyle.None;
            this.Name = "DboxRechnung";
            this.StartPosition = FormStartPosition.Manual;
            this.Deactivate += new EventHandler(this.DboxRechnung_Deactivate);
            this.Load += new EventHandler(this.DboxRechnung_Load);
            this.Activated += new EventHandler(this.DboxRechnung_Activated);
            this.FormClosed += new FormClosedEventHandler(this.DboxRechnung_FormClosed);
            this.pnFormular.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.pnZahlung.ResumeLayout(false);
            this.pnZahlung.PerformLayout();
            this.panel3.ResumeLayout(false);
            this.panel3.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.slResizer1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
