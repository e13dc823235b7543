/*
 * Shows a small date-entry dialog with an on-screen numeric keypad and reports the result through
 * KassePelrivexFilePCOM.WriteKasseFile: "OK" with the encoded date text, or "C" on cancel. The
 * constructor that is used picks the mode. One mode is general date entry driven by a data string
 * (isDatumEingabe), one is a two-date range (bnLoeDat), and the rest take a single date seeded
 * from KasseDaten.Daten2. Each constructor closes the lock serial port when the lock is enabled
 * and the port is open, and the Load handler then fills the masked boxes for the chosen mode.
 * Keypad digits go as keystrokes to tBox, the masked box last entered, and OK validates the text,
 * encodes each date as yymmdd and closes the form.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace AlmeDex.Forms
{
    public partial class frmShowDboxZDat : Form
    {
        /// <summary>
        /// Shared device whose KasseDaten supplies the seed dates and the lock port, and whose WS
        /// is passed with every result written.
        /// </summary>
        private PelrivexKasseDevice _MKD;
        /// <summary>
        /// Set to true in Load, so keypad presses after loading take the branch that only refocuses
        /// the box.
        /// </summary>
        private bool firstInput = false;
        /// <summary>
        /// Masked box that receives keypad digits and the clear key. mskDatum_Enter keeps it
        /// pointing at whichever of the two boxes was entered last.
        /// </summary>
        private MaskedTextBox tBox = null;
        /// <summary>
        /// Two-date range mode, set only by the (mkd, loedat) constructor.
        /// </summary>
        private bool bnLoeDat = false;
        /// <summary>
        /// Fields of the data string. [0] "1" turns on the second date, [1] is the label date, [2]
        /// and [3] are the starting dates, and [4] is the caption of label1.
        /// </summary>
        private string[] vgldat;
        private DateTimePicker dtBox = null;
        /// <summary>
        /// General entry mode. Only the (mkd, daten) constructor sets it, and btnOK_Click and Load
        /// check it before bnLoeDat.
        /// </summary>
        private bool isDatumEingabe = false;
        private string sDatValue = string.Empty;
        private bool showDatum2 = false;
        /// <summary>
        /// General entry mode: the second box is shown only when the first field of daten is "1".
        /// </summary>
        public frmShowDboxZDat(PelrivexKasseDevice mkd, string daten)
        {
            InitializeComponent();
            _MKD = mkd;
            _MKD.KasseDaten.FormBringToFront = this;
            vgldat = clsHelpFunc.SplittStringData(daten);
            isDatumEingabe = true;
            if (vgldat[0].Trim() == "1")
                showDatum2 = true;
            else
                showDatum2 = false;

            // The lock port is closed and its timer stopped only when the port is open, so a
            // closed port is left alone.
            if (_MKD.KasseDaten.SchlossAktiviert)
            {
                if (_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                {
                    _MKD.KasseDaten.SerialPortSchloss.Close();
                    _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
                }
            }
            // With a single box, mskDatum and its label move right from their designer positions
            // (73 to 119) to sit centred.
            if (!showDatum2)
            {
                mskDatum.Location = new System.Drawing.Point(119, 183);
                label1.Location = new System.Drawing.Point(115, 142);
            }
            mskDatum2.Visible = showDatum2;
            lblDatum.Visible = true;
            lbltgDatum.Visible = true;
            BackColor = clsVariablen.littleFormsColor;
            // tBox must be set before any keypad press, because btn1_Click and button1_Click use
            // it without a null check.
            tBox = mskDatum;
            clsHelpFunc.ResizeForms(this);
        }
        /// <summary>
        /// Single-date mode. The label shows Daten2 decoded as a yymmdd code, and Load fills the
        /// box.
        /// </summary>
        public frmShowDboxZDat(PelrivexKasseDevice mkd)
        {
            InitializeComponent();
            _MKD = mkd;
            _MKD.KasseDaten.FormBringToFront = this;
            if (_MKD.KasseDaten.SchlossAktiviert)
            {
                if (_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                {
                    _MKD.KasseDaten.SerialPortSchloss.Close();
                    _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
                }
            }
            mskDatum.Location = new System.Drawing.Point(119, 183);
            label1.Location = new System.Drawing.Point(115, 142);
            lbltgDatum.Text = GetDateFromCodeRaw(mkd.KasseDaten.Daten2).ToShortDateString();
            mskDatum2.Visible = false;
            lblDatum.Visible = true;
            lbltgDatum.Visible = true;
            BackColor = clsVariablen.littleFormsColor;
            tBox = mskDatum;
            clsHelpFunc.ResizeForms(this);
        }
        /// <summary>
        /// Two-date range mode. tBox stays null here until Load or mskDatum_Enter assigns it, and
        /// both boxes are seeded in Load from the split Daten2.
        /// </summary>
        public frmShowDboxZDat(PelrivexKasseDevice mkd,bool loedat)
        {
         
            InitializeComponent();
            _MKD = mkd;
            _MKD.KasseDaten.FormBringToFront = this;
            if (_MKD.KasseDaten.SchlossAktiviert)
            {
                if (_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                {
                    _MKD.KasseDaten.SerialPortSchloss.Close();
                    _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
                }
                
            }
            bnLoeDat = loedat;
            mskDatum2.Visible = true;
            lblDatum.Visible = true;
            lbltgDatum.Visible = true;
            lbltgDatum.Text = mkd.KasseDaten.Tagedatum.ToShortDateString();
            label1.Text = "Datum";
            label1.Visible = false;
            BackColor = clsVariablen.littleFormsColor;
            clsHelpFunc.ResizeForms(this);
        }
        /// <summary>
        /// Single-date mode with the caption for a pro forma invoice date. neither bnLoeDat nor
        /// isDatumEingabe is set, so OK and Load take the single-date path. Load later overwrites
        /// the mskDatum text set here.
        /// </summary>
        public frmShowDboxZDat(PelrivexKasseDevice mkd, bool loedat,bool redat)
        {
            InitializeComponent();
            dtDatum.Value = clsHelpFunc.GetDateFromString(mkd.KasseDaten.Daten2);
            mskDatum.Text = GetDateFromCodeRaw(mkd.KasseDaten.Daten2).ToShortDateString();
            _MKD = mkd;
            _MKD.KasseDaten.FormBringToFront = this;
            if (_MKD.KasseDaten.SchlossAktiviert)
            {
                if (_MKD.KasseDaten.SerialPortSchloss.IsOpen)
                {
                    _MKD.KasseDaten.SerialPortSchloss.Close();
                    _MKD.KasseDaten.TmSchlossTimer.Enabled = false;
                }
            }
            mskDatum.Location = new System.Drawing.Point(119, 183);
            label1.Location = new System.Drawing.Point(115, 142);
            lbltgDatum.Text = GetDateFromCodeRaw(mkd.KasseDaten.Daten2).ToShortDateString();
            label1.Text = "Rechnungsdatum für Proformarechnung:";
            label1.Visible = true;
            tBox = mskDatum;
            BackColor = clsVariablen.littleFormsColor;
            clsHelpFunc.ResizeForms(this);
        }


        /// <summary>
        /// Shared Click handler for all ten digit buttons. It focuses or selects the target box and
        /// then sends the button's caption as a keystroke, so the digit lands in whichever control
        /// has focus.
        /// </summary>
        private void btn1_Click(object sender, EventArgs e)
        {
            try
            {
                if (bnLoeDat || isDatumEingabe)
                {
                    // On the first press the whole text is selected, so the Overwrite insert mode
                    // replaces the date from its first digit.
                    if (!firstInput)
                    {
                        firstInput = true;
                        tBox.SelectionStart = 0;

                        tBox.Select(0, tBox.Text.Length);
                    }
                    else
                    {
                        tBox.Focus();
                    }
                 
                }
                else
                {
                    if (!firstInput)
                    {
                        firstInput = true;
                        mskDatum.Focus();
                        mskDatum.SelectionStart = 0;
                        mskDatum.Select(0, tBox.Text.Length);
                    }
                    else
                    {
                        mskDatum.Focus();
                    }
                }
                // Trimmed caption, e.g. "7"; SendKeys.Send queues it to the focused control as if
                // it had been typed.
                string ziffer = ((Button)sender).Text.Trim();
                SendKeys.Send(ziffer);

            }
            catch (Exception)
            {
                // Any failure ends the dialog the same way Cancel does, by writing "C" and
                // closing.
                KassePelrivexFilePCOM.WriteKasseFile("C", _MKD.WS);
               
                this.Close();
            }
            
        }

        private void keyboardhook_KeyDown(object sender, KeyEventArgs e)
        {
           
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
           
            KassePelrivexFilePCOM.WriteKasseFile("C", _MKD.WS);
            this.Close();
        }

        /// <summary>
        /// Validates and reports depending on the mode. On failure, general entry sets dataind and
        /// handles it at the end. Range mode shows a message and restores both dates from Daten2.
        /// Single mode restores quietly from Daten2 read as a yymmdd code.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            bool dataind = false;
            string dat;
            if (isDatumEingabe)
            {
                dat = string.Empty;
                if (showDatum2)
                {
                    if (CheckDate(mskDatum.Text) && CheckDate(mskDatum2.Text))
                    {
                        // Both dates go out as yymmdd joined by "|". For example, 05.03.2024 and
                        // 31.03.2024 give "240305|240331".
                        dat = GetDate(GetDateFromString(mskDatum.Text)) + "|" + GetDate(GetDateFromString(mskDatum2.Text));
                        KassePelrivexFilePCOM.WriteKasseFile("OK", dat, _MKD.WS);
                        this.Close();
                    }
                    else
                        dataind = true;
                }
                else
                {
                    if (CheckDate(mskDatum.Text))
                    {
                        // With one box, the second part of the result is the fixed text "999999".
                        dat = GetDate(GetDateFromString(mskDatum.Text)) + "|" + "999999";
                        KassePelrivexFilePCOM.WriteKasseFile("OK", dat, _MKD.WS);
                        this.Close();
                    }
                    else
                        dataind = true;
                }
            }
            else
            {
                if (bnLoeDat)
                {
                    if (CheckDate(mskDatum.Text) && CheckDate(mskDatum2.Text))
                    {
                        dat = GetDate(GetDateFromString(mskDatum.Text)) + "|" + GetDate(GetDateFromString(mskDatum2.Text));
                        KassePelrivexFilePCOM.WriteKasseFile("OK", dat, _MKD.WS);
                        this.Close();
                    }
                    else
                    {
                        MessageBox.Show("Sie haben ein falsches Datum eingegeben");
                        string[] data = clsHelpFunc.SplittStringData(_MKD.KasseDaten.Daten2);
                        mskDatum.Text = clsHelpFunc.GetDateFromString(data[0]).ToShortDateString();
                        mskDatum2.Text = clsHelpFunc.GetDateFromString(data[1]).ToShortDateString();
                        dtDatum.Value = clsHelpFunc.GetDateFromString(data[0]);
                        dtDatum2.Value = clsHelpFunc.GetDateFromString(data[1]);
                    }
                }
                else
                {
                    if (CheckDate(mskDatum.Text))
                    {
                        KassePelrivexFilePCOM.WriteKasseFile("OK", GetDate(GetDateFromString(mskDatum.Text)), _MKD.WS);
                        this.Close();
                    }
                    else
                    {
                        mskDatum.Text = GetDateFromCodeRaw(_MKD.KasseDaten.Daten2).ToShortDateString();
                        mskDatum.Focus();
                        mskDatum.SelectionStart = 0;
                        mskDatum.Select(0, tBox.Text.Length);
                    }
                }
            }
            // Restores the starting dates from vgldat so the user sees valid text again after the
            // message.
            if (isDatumEingabe && dataind)
            {
                MessageBox.Show("Sie haben ein falsches Datum eingegeben");
                mskDatum.Text = clsHelpFunc.GetDateFromString(vgldat[2]).ToShortDateString();
                if (showDatum2)
                    mskDatum2.Text = clsHelpFunc.GetDateFromString(vgldat[3]).ToShortDateString();
            }
        }

       
       
        /// <summary>
        /// Encodes as two-digit year offset from 2000, month and day. For example, 2024-03-05 gives
        /// 24, 3 and 5, formatted "240305".
        /// </summary>
        private string GetDate(DateTime d)
        {
            int a;
            int m;
            int t;
            a = d.Year-2000;
            m = d.Month;
            t = d.Day;
            
            return string.Format("{0:d2}", a) + string.Format("{0:d2}", m) + string.Format("{0:d2}", t);
        }
        /// <summary>
        /// Reverse of GetDate for the first six characters. For example, "240305" gives 2024-03-05.
        /// A short, non-numeric or impossible code falls back to the current date and time.
        /// </summary>
        private DateTime GetDateFromCodeRaw(string data)
        {
            try
            {
                int a;
                int m;
                int t;
                a = int.Parse(data.Substring(0, 2))+2000;
                m = int.Parse(data.Substring(2,2));
                t = int.Parse(data.Substring(4,2));
                return new DateTime(a, m, t);
            }
            catch
            {
                return DateTime.Now;
            }
        }

        /// <summary>
        /// Parses with the current culture. Unparsable text yields DateTime.Now instead of an
        /// error, so callers must run CheckDate first.
        /// </summary>
        private DateTime GetDateFromString(string data)
        {
            try
            {
                return DateTime.Parse(data);
            }
            catch
            {
                return DateTime.Now;

            }

        }

        /// <summary>
        /// Accepts text only if it parses and literally contains the four-digit year. For example,
        /// "05.03.24" parses to 2024, but the text lacks "2024", so it is rejected.
        /// </summary>
        private bool CheckDate(string data)
        {
            try
            {
                DateTime d = DateTime.Parse(data);
                return data.Contains(d.Year.ToString("0000"));
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// Handler of the "C" keypad key. It clears the target box and puts the caret at the start
        /// for new digits.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            if (bnLoeDat || isDatumEingabe)
            {
                tBox.Focus();
                tBox.Text = String.Empty;
                tBox.SelectionStart = 0;
                tBox.Select(0, tBox.Text.Length + 4);
            }
            else
            {
                mskDatum.Focus();
                mskDatum.Text = String.Empty;
                mskDatum.SelectionStart = 0;
                mskDatum.Select(0, mskDatum.Text.Length + 4);
            }
        }

        /// <summary>
        /// Fills the boxes for the chosen mode once the form loads. Any exception is shown in a
        /// message box and the form stays open.
        /// </summary>
        private void frmShowDboxZDat_Load(object sender, EventArgs e)
        {
            try
            {
                firstInput = true;
                string[] data;
                if (isDatumEingabe)
                {
                    mskDatum.Text = clsHelpFunc.GetDateFromString(vgldat[2]).ToShortDateString();
                    if (showDatum2)
                        mskDatum2.Text = clsHelpFunc.GetDateFromString(vgldat[3]).ToShortDateString();
                    dtDatum.Value = clsHelpFunc.GetDateFromString(vgldat[2]);
                    if (showDatum2)
                        dtDatum2.Value = clsHelpFunc.GetDateFromString(vgldat[3]);
                    lbltgDatum.Text = clsHelpFunc.GetDateFromString(vgldat[1]).ToShortDateString();
                    label1.Text = vgldat[4].Trim();
                    // Focusing mskDatum right after dtDatum leaves mskDatum focused, and its Enter
                    // handler also sets tBox to it.
                    dtBox = dtDatum;
                    dtBox.Focus();
                    mskDatum.Focus();
                    tBox = mskDatum;
                    tBox.SelectionStart = 0;
                    tBox.Select(0, tBox.Text.Length);
                }
                else
                {
                    if (bnLoeDat)
                    {
                       
                        data = clsHelpFunc.SplittStringData(_MKD.KasseDaten.Daten2);
                        mskDatum.Text = clsHelpFunc.GetDateFromString(data[0]).ToShortDateString();
                        mskDatum2.Text = clsHelpFunc.GetDateFromString(data[1]).ToShortDateString();
                        dtDatum.Value = clsHelpFunc.GetDateFromString(data[0]);
                        dtDatum2.Value = clsHelpFunc.GetDateFromString(data[1]);
                        dtBox = dtDatum;
                        dtBox.Focus();
                        mskDatum.Focus();
                        tBox = mskDatum;
                        tBox.SelectionStart = 0;
                        tBox.Select(0, tBox.Text.Length);

                    }
                    else
                    {
                        tBox = mskDatum;
                        // Clears mskDatum through the clear key, then refills it from Daten2
                        // parsed as date text, not as a yymmdd code.
                        button1_Click(sender, e);
                        mskDatum.Text = clsHelpFunc.GetDateFromString(_MKD.KasseDaten.Daten2).ToShortDateString();
                        dtDatum.Value = clsHelpFunc.GetDateFromString(_MKD.KasseDaten.Daten2);
                        mskDatum.Focus();
                        mskDatum.SelectAll();
                        mskDatum.SelectionStart = 0;
                        mskDatum.Select(0, mskDatum.Text.Length);
                    }
                }

            }
            catch (Exception ex)
            {
                MessageBox.Show("Load LoeDatum: " + ex.Message);
            }
        }

        /// <summary>
        /// Both masked boxes use this Enter handler, so keypad input follows the box that last got
        /// focus.
        /// </summary>
        private void mskDatum_Enter(object sender, EventArgs e)
        {
            tBox = (MaskedTextBox)sender;
        }

        private void mskDatum_FontChanged(object sender, EventArgs e)
        {
           
        }

        /// <summary>
        /// Selects all of mskDatum after the form is visible, so the first digit overwrites the
        /// date.
        /// </summary>
        private void frmShowDboxZDat_Shown(object sender, EventArgs e)
        {
            mskDatum.Focus();
            mskDatum.SelectionStart = 0;
            mskDatum.Select(0, mskDatum.Text.Length);


        }

        /// <summary>
        /// Clears the selection in the other box and selects all of this one, so the next typed or
        /// keypad digit starts overwriting here.
        /// </summary>
        private void mskDatum_MouseClick(object sender, MouseEventArgs e)
        {
            mskDatum2.SelectionStart = 0;
            mskDatum2.SelectionLength = 0;
            mskDatum.SelectionStart = 0;
            mskDatum.Select(0, mskDatum.Text.Length);
        }

        private void mskDatum2_MouseClick(object sender, MouseEventArgs e)
        {
            mskDatum.SelectionStart = 0;
            mskDatum.SelectionLength = 0;
            mskDatum2.SelectionStart = 0;
            mskDatum2.Select(0, mskDatum2.Text.Length);
        }

        private void frmShowDboxZDat_Activated(object sender, EventArgs e)
        {
        }

        private void frmShowDboxZDat_Deactivate(object sender, EventArgs e)
        {
        }

        private void dtDatum_Enter(object sender, EventArgs e)
        {
        }
    }
}
