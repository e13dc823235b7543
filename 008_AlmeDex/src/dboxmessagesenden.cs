/*
 * Lets a user pick operators from a list and store a timestamped text message for each of them as
 * a line in files. The constructor takes the device object, reads the message directory, positions
 * the form, loads the operator list from the device's `KasseList` and loads preset texts into
 * `lstMessages`. Pressing Send goes through `btnSend_Click`, which picks the recipients, then
 * `WriteMessage`, which adds the time prefix, then `WriteMessageToFile`, which appends the line to
 * that operator's file and to a shared log. The two checkboxes exclude each other, and
 * `lstBediener_SelectedIndexChanged` turns a row selection into a check toggle in multi-select
 * mode. The on-screen keyboard passes its keys into `txtMessage` through `SendKeys`.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.Diagnostics;
using System.Text;
using MouseKeyboardLibrary;
using KeyboardClassLibrary;

namespace AlmeDex
{
    public class DboxMessageSenden : Form
    {
        #region fields

        /// <summary>
        /// Set only by the device constructor; its `KasseDaten` supplies the operator list,
        /// full-screen flag and window position.
        /// </summary>
        private PelrivexKasseDevice _MKD;
        /// <summary>
        /// Concatenated directly with file names, so when non-empty it must already end with a path
        /// separator; when null or empty, writing and the log viewer use the current directory
        /// instead.
        /// </summary>
        private string messagePath;
        private MouseKeyboardLibrary.KeyboardHook keyboardhook;
        private System.Windows.Forms.ListView lstBediener;
        private System.Windows.Forms.CheckBox chkSendMesToAll;
        private System.Windows.Forms.ListView lstMessages;
        private System.Windows.Forms.TextBox txtMessage;
        private Klik.Windows.Forms.SizeLib.v3.SLResizer slResizer1;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnSend;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.Button btnTastatur;
        private KeyboardClassLibrary.Keyboardcontrol keyboard;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.CheckBox chkMultiSelect;
        private System.Windows.Forms.Button btnMesLog;
        private string kekurz = string.Empty;
        private string message = string.Empty;
        private System.ComponentModel.IContainer components = null;

        #endregion
        #region constructor

        /// <summary>
        /// Builds the controls only; `_MKD` stays null and neither list is filled.
        /// </summary>
        public DboxMessageSenden()
        {

            InitializeComponent();
        }

        /// <summary>
        /// Chains to `this()` so the controls exist before they are filled and positioned.
        /// </summary>
        public DboxMessageSenden(PelrivexKasseDevice mkd): this()
        {
            _MKD = mkd;

            // Set the new form for bringing it to front
            // and get the form back from device, otherwise Extendor 
            // would bring the old 
            _MKD.KasseDaten.FormBringToFront = this;

            // Read once here; `WriteMessageToFile`, `ReadMessageFile` and `btnMesLog_Click` all
            // build their paths from this value.
            messagePath = clsVariablen.GetPathOfKasse(false);

            if (mkd.KasseDaten.Vollbild)
                WindowState = FormWindowState.Maximized;
            else
                WindowState = FormWindowState.Normal;

            // Takes effect because `InitializeComponent` sets `StartPosition` to `Manual`.
            this.Location = new Point(mkd.KasseDaten.Xpos, mkd.KasseDaten.Ypos);
                                   
            FillBedienerListView();
            ReadMessageFile();
            // Replaces the `LightGray` background set in `InitializeComponent`.
            this.BackColor = clsVariablen.FormBackColor;
        }

        #endregion
        #region delegates

        void keyboardhook_KeyDown(object sender, KeyEventArgs e)
        {
        }
        #endregion

        #region methods
        /// <summary>
        /// Each `KasseList` entry is split on '|': field 0 becomes the item text (`SubItems[0]`,
        /// the short code) and field 1 the Name column. For example, "K1 | Service" gives the item
        /// "K1" with the name "Service". An entry without '|' throws on `ka[1]`; the exception is
        /// logged and later entries are not added, while earlier ones stay in the list.
        /// </summary>
        private void FillBedienerListView()
        {
            try
            {
                lstBediener.Items.Clear();
                ListViewItem lvItem;                
                foreach (string line in _MKD.KasseDaten.KasseList)
                {
                    string[] ka = line.Split('|');
                    lvItem = new ListViewItem(ka[0].Trim());
                    lvItem.SubItems.Add(ka[1].Trim());                    
                    lstBediener.Items.Add(lvItem);
                }
                // Reached only when every entry was added; after an exception the label keeps its
                // previous text.
                label1.Text = "Noch kein Bediener ausgewählt";
               
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "FillBedienerListView", ex.Message, "DboxMessageSenden"));                
            }

        }
        /// <summary>
        /// Appends `text` as one line to message&lt;code&gt;.txt, where `ke` is trimmed, and to
        /// messages.log, both in Windows-1252. Append mode creates missing files. For example, `ke`
        /// " K1 " with an empty `messagePath` gives &lt;current directory&gt;\messageK1.txt.
        /// </summary>
        private void WriteMessageToFile(string text, string ke)
        {
            string messagefile = string.Empty;
            string messagesLog = string.Empty;

            // Den Pfad für das Meldungsverzeichnis abholen           

            if (string.IsNullOrEmpty(messagePath))
            {
                // The backslash is added here because the current directory has no trailing
                // separator, unlike `messagePath`.
                messagefile = System.Environment.CurrentDirectory + @"\message" + ke.Trim() + ".txt";
                messagesLog = System.Environment.CurrentDirectory + @"\messages.log";

            }
            else
            {
                messagefile = messagePath + "message" + ke.Trim() + ".txt";
                messagesLog = messagePath + "messages.log";
            }           

            // Both writers are opened inside the try, so a failure to open either file is logged
            // here like a write error.
            StreamWriter sw = null;
            StreamWriter swlog = null;

            try
            {                
                sw = new StreamWriter(messagefile, true, Encoding.GetEncoding(1252));
                swlog = new StreamWriter(messagesLog, true, Encoding.GetEncoding(1252));
                // Both files are opened before either write, so if the log cannot be opened,
                // neither file gets the line.
                sw.WriteLine(text);
                swlog.WriteLine(text);
            }
            // ioexp wenn die datei bereits offen ist
            catch (IOException ioexp)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ioexp,
                                        "WriteMessageToFile-IoExecption",  ioexp.Message, "DboxMessageSenden"));
               
            }
            
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex,"WriteMessageToFile", ex.Message, "DboxMessageSenden"));
                
            }

            finally
            { if (sw != null) sw.Close();
              // Closing flushes the appended text and runs on failure too, so neither file is left
              // open.
              if (swlog != null) swlog.Close();
            }
        }
        

        /// <summary>
        /// Builds "yyMMdd HH mm name text" and files it under the short code `kekurz`. D2 pads
        /// every part to two digits, so hour 9 and minute 5 give "09 05".
        /// </summary>
        private void WriteMessage(string kekurz, string kename)
        {

            // A year ending in 24, month 3 and day 7 give the prefix "240307".
            int jahr = DateTime.Now.Year - 2000;
            int monat = DateTime.Now.Month;
            int tag = DateTime.Now.Day;
            int stunde = DateTime.Now.Hour;
            int minute = DateTime.Now.Minute;


            string jj = string.Format("{0:D2}", jahr);
            string mon = string.Format("{0:D2}", monat);
            string tt = string.Format("{0:D2}", tag);
            string std = string.Format("{0:D2}", stunde );
            string mi = string.Format("{0:D2}", minute );

            string message = string.Empty;

            if (txtMessage.Text == string.Empty)
                message = jj + mon + tt + " " + std + " " + mi + " " +  kename + " " + "Küche: LEERE NACHRICHT";
            else
                message = jj + mon + tt + " " + std + " " + mi + " " + kename + " " + txtMessage.Text;

            
            WriteMessageToFile(message, kekurz);

        }

        /// <summary>
        /// Each line of message.txt becomes one preset text in `lstMessages`. A missing file leaves
        /// the list empty and is not logged.
        /// </summary>
        private void ReadMessageFile()
        {
            StreamReader reader = null;
            try

            {
                string messagefile = messagePath + @"message.txt";
                if (File.Exists(messagefile))
                {
                    reader = new StreamReader(
                                            messagefile, Encoding.GetEncoding(1252));
                    string line;
                    while ((line = reader.ReadLine()) != null)
                    {
                        lstMessages.Items.Add(line);
                    }
                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "ReadMessageFile", ex.Message, "DboxMessageSenden"));
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    
                }
            }
            
        }
        #endregion
        #region events

        /// <summary>
        /// Recipients come from the first mode that applies: all operators if `chkSendMesToAll` is
        /// checked, otherwise the checked rows, otherwise the selected rows. `mes_send` only
        /// records that recipients were found; write errors are logged inside `WriteMessageToFile`
        /// and not reported here. The text box is cleared only when a mode sent something.
        /// </summary>
        private void btnSend_Click(object sender, EventArgs e)
        {
            bool mes_send = false;

            if (txtMessage.Text == string.Empty)
                MessageBox.Show("Es wurde keine Nachricht eingegeben!");
            else
            {
                // Alle Bediener erhalten eine Message
                if (chkSendMesToAll.Checked)
                {
                    // An empty operator list still sets `mes_send`, so the text is cleared without
                    // any file being written.
                    foreach (object item in lstBediener.Items)
                    {
                        ListViewItem lvi = (ListViewItem)item;                        
                        WriteMessage(lvi.SubItems[0].Text, lvi.SubItems[1].Text);
                        label1.Text = "Nachricht wurde an alle Bediener gesendet.";

                    }
                    mes_send = true;

                }
                else
                {
                    // Alle mit Haken versehene Einträge bekommen die Message
                    if (lstBediener.CheckedItems.Count > 0)
                    {
                        string msg = "Nachricht wurde gesendet! ";                        
                        foreach (object item2 in lstBediener.CheckedItems)                        
                        {
                            ListViewItem lvi = (ListViewItem)item2;
                            // Unchecking each row fires `lstBediener_ItemChecked`, but `label1` is
                            // set after the loop, so `msg` is the text that remains.
                            WriteMessage(lvi.SubItems[0].Text, lvi.SubItems[1].Text);
                            lvi.Checked = false;
                        }

                        label1.Text = msg;
                        mes_send = true;



                    }
                    else
                    {
                        // Einzeiger Message - grüner oder blauer Pfeil
                        if (lstBediener.SelectedItems.Count > 0)
                        {
                            // With several rows selected, the label ends up naming the last
                            // recipient.
                            foreach (object item3 in lstBediener.SelectedItems)
                            {
                                ListViewItem lvi = (ListViewItem)item3;
                                label1.Text ="Nachricht wurde an Bediener " + lvi.SubItems[1].Text + " gesendet.";
                                 WriteMessage(lvi.SubItems[0].Text, lvi.SubItems[1].Text);
                            }
                             mes_send = true;
                        } 
                    }

                    
                } // end if(chkSendMesToAll.Checked
                // Nach der Überprüfung auf AlleBediener, nun wurde kein Expl. angch.
                if (!mes_send)
                    MessageBox.Show("Es wurde kein Bediener ausgewählt");
                else
                    txtMessage.Text = string.Empty;
            }
        }

        private void lstMessages_SelectedIndexChanged(object sender, EventArgs e)
        {
          txtMessage.Focus();
        }

        /// <summary>
        /// Writes "OK" via `KassePelrivexFilePCOM.WriteKasseFile` for `clsVariablen.Workstation`
        /// before closing. Because the button is also the form's `CancelButton`, Escape takes this
        /// path too.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            KassePelrivexFilePCOM.WriteKasseFile("OK", clsVariablen.Workstation);
            Close();
        }

        private void lstMessages_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            if (e.IsSelected)
            {
                // Choosing a preset replaces anything already typed rather than appending to it.
                txtMessage.Text = e.Item.Text;
               
            }
        }

        private void DboxMessageSenden_Activated(object sender, EventArgs e)
        {
            txtMessage.Focus();
        }

        /// <summary>
        /// Focus is moved first because `SendKeys` types into the focused control. "{ENTER}" is
        /// turned into a send instead of a newline in the multiline box.
        /// </summary>
        private void keyboardcontrol1_UserKeyPressed(object sender, KeyboardClassLibrary.KeyboardEventArgs e)
        {
            txtMessage.Focus();
            if (e.KeyboardKeyPressed == "{ENTER}")
                btnSend_Click(sender, new EventArgs());
            else
            // Send the keypressed to TextBox
            SendKeys.Send(e.KeyboardKeyPressed);

        }

        /// <summary>
        /// The keyboard's designer bounds overlap both lists, so the lists are hidden while it is
        /// shown.
        /// </summary>
        private void btnTastatur_Click(object sender, EventArgs e)
        {
            if (!keyboard.Visible)
            {
                keyboard.Visible = true;
                lstBediener.Visible = false;
                lstMessages.Visible = false;
                btnTastatur.Text = "Tastatur ausblenden";
            }
            else
            {
                keyboard.Visible = false;
                lstBediener.Visible = true;
                lstMessages.Visible = true;
                btnTastatur.Text = "Tastatur anzeigen";
            }
        }

        private void lstBediener_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
        }

        /// <summary>
        /// Unchecking `chkMultiSelect` here fires its handler, which removes the row checkboxes.
        /// The list is disabled because `btnSend_Click` ignores its state while this box is
        /// checked.
        /// </summary>
        private void chkSendMesToAll_CheckedChanged(object sender, EventArgs e)
        {
            if (chkSendMesToAll.Checked)
            {

                chkMultiSelect.Checked = false;
                label1.Text = "Alle Bediener wurden ausgewählt";
                lstBediener.Enabled = false;
            }
            else
            {
                label1.Text ="";
                lstBediener.Enabled = true;                
            }
            txtMessage.Focus();
        }

        private void DboxMessageSenden_Load(object sender, EventArgs e)
        {
           
        }

        private void DboxMessageSenden_FormClosed(object sender, FormClosedEventArgs e)
        {
        }

        private void DboxMessageSenden_Deactivate(object sender, EventArgs e)
        {
        }

        private void DboxMessageSenden_MouseClick(object sender, MouseEventArgs e)
        {
            txtMessage.Focus();
        }

        private void lstBediener_MouseClick(object sender, MouseEventArgs e)
        {

            txtMessage.Focus();
        }

        private void lstMessages_MouseClick(object sender, MouseEventArgs e)
        {
            txtMessage.Focus();
        }

        private void lstBediener_Click(object sender, EventArgs e)
        {
            txtMessage.Focus();
        }

        /// <summary>
        /// Clearing `chkSendMesToAll` fires its handler, which re-enables `lstBediener` and clears
        /// `label1`, so the two modes never stay on together.
        /// </summary>
        private void chkMultiSelect_CheckedChanged(object sender, EventArgs e)
        {
            if (chkMultiSelect.Checked)
            {
                lstBediener.CheckBoxes = true;
                
                chkSendMesToAll.Checked = false;                
            }
            else
                lstBediener.CheckBoxes = false;
        }

        /// <summary>
        /// Uses the same path rule as `WriteMessageToFile`, so it opens the log that sending
        /// appends to. The quotes keep a path with spaces as a single argument. If Notepad cannot
        /// be started, nothing is shown.
        /// </summary>
        private void btnMesLog_Click(object sender, EventArgs e)
        {
            string messages = string.Empty;
            // Den Pfad für das Meldungsverzeichnis abholen           

            if (string.IsNullOrEmpty(messagePath))
            {
                messages = System.Environment.CurrentDirectory + @"\messages.log";
                

            }
            else
            {
                messages = messagePath + "messages.log";
                
            }

            try
            {
                Process PROC = null;
                PROC = new Process();
                PROC.StartInfo.FileName = "notepad";
                PROC.StartInfo.Arguments = "\"" + messages + "\"";
                PROC.Start();

            }
            catch (Exception)
            {
                
                
            }


        }

        /// <summary>
        /// Shows the name from column 1 whenever a row's check changes, whether by the user, by
        /// `lstBediener_SelectedIndexChanged` or by the unchecking in `btnSend_Click`.
        /// </summary>
        private void lstBediener_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            label1.Text = "Bediener: " + e.Item.SubItems[1].Text + 
                        " wurde ausgewählt";
        }        

        /// <summary>
        /// Changing from one row to another raises this event once with no selection and once with
        /// the new row; the count check skips the empty pass.
        /// </summary>
        private void lstBediener_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Da die Vorgangsweise hier recht umständlich zu beschreiben ist,
            // anbei die Abfolge der richten Events:
            // 1) lstBediener_ItemSelectionChanged
            // 2) lstBediener_ItemChecked
            // 3) lstBediener_SelectedIndexChanged
           

            if (lstBediener.SelectedItems.Count > 0)
            {
                ListViewItem lvi = lstBediener.SelectedItems[0];
                label1.Text = "Bediener: " + lvi.SubItems[1].Text + " wurde ausgewählt";

                // falls man ins Focus MultiSelect aktiviert setzt man ein Häck, 
                // falls man das Häck vor der Aktivierung setzt funktioniert nur 
                // der erste mit dem Pfeil? richtig!???
                
                if (chkMultiSelect.Checked)
                {
                    // Toggling the check fires `lstBediener_ItemChecked`, which rewrites `label1`.
                    // The next lines then override it with "nicht ausgewählt" when the row ends up
                    // unchecked.
                    lvi.Checked = !lvi.Checked;
                    if (lvi.Checked != true)
                    { label1.Text = "Bediener: " + lvi.SubItems[1].Text + " nicht ausgewählt"; }
                    
                }
                txtMessage.Focus();
                 
            }      
            
        }
        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// `components` holds `slResizer1`, so it is released here along with the form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// `slResizer1` is given ten controls and a start size of 1024x768, equal to `ClientSize`;
        /// `chkMultiSelect` and `btnMesLog` are not among them. `AcceptButton` is `btnSend`, so
        /// Enter in the text box sends the message.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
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
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.btnTastatur = new System.Windows.Forms.Button();
            this.keyboard = new KeyboardClassLibrary.Keyboardcontrol();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnSend = new System.Windows.Forms.Button();
            this.txtMessage = new System.Windows.Forms.TextBox();
            this.lstMessages = new System.Windows.Forms.ListView();
            this.chkSendMesToAll = new System.Windows.Forms.CheckBox();
            this.lstBediener = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.slResizer1 = new Klik.Windows.Forms.SizeLib.v3.SLResizer(this.components);
            this.chkMultiSelect = new System.Windows.Forms.CheckBox();
            this.btnMesLog = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.slResizer1)).BeginInit();
            this.SuspendLayout();
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(12, 35);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(641, 13);
            this.label2.TabIndex = 31;
            this.label2.Text = "Wählen sie links einen Bediener aus und schreiben oder wählen sie einen Text. Drücken sie auf 'Senden' um die Nachricht zu senden!";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.ForeColor = System.Drawing.Color.Red;
            this.label1.Location = new System.Drawing.Point(11, 3);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(57, 20);
            this.label1.TabIndex = 30;
            this.label1.Text = "label1";
            // 
            // btnTastatur
            // 
            this.btnTastatur.BackColor = System.Drawing.Color.LightSteelBlue;
            this.btnTastatur.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnTastatur.Location = new System.Drawing.Point(655, 3);
            this.btnTastatur.Name = "btnTastatur";
            this.btnTastatur.Size = new System.Drawing.Size(357, 32);
            this.btnTastatur.TabIndex = 29;
            this.btnTastatur.Text = "Tastatur anzeigen";
            this.btnTastatur.UseVisualStyleBackColor = false;
            this.btnTastatur.Visible = false;
            this.btnTastatur.Click += new System.EventHandler(this.btnTastatur_Click);
            // 
            // keyboard
            // 
            this.keyboard.KeyboardType = KeyboardClassLibrary.BoW.Standard;
            this.keyboard.Location = new System.Drawing.Point(259, 317);
            this.keyboard.Name = "keyboard";
            this.keyboard.Size = new System.Drawing.Size(757, 362);
            this.keyboard.TabIndex = 28;
            this.keyboard.UserKeyPressed += new KeyboardClassLibrary.KeyboardDelegate(this.keyboardcontrol1_UserKeyPressed);
            // 
            // btnCancel
            // 
            this.btnCancel.BackColor = System.Drawing.Color.LightSteelBlue;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCancel.Location = new System.Drawing.Point(559, 685);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(210, 58);
            this.btnCancel.TabIndex = 27;
            this.btnCancel.Text = "Zurück";
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnSend
            // 
            this.btnSend.BackColor = System.Drawing.Color.LightSteelBlue;
            this.btnSend.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSend.Location = new System.Drawing.Point(805, 685);
            this.btnSend.Name = "btnSend";
            this.btnSend.Size = new System.Drawing.Size(210, 58);
            this.btnSend.TabIndex = 26;
            this.btnSend.Text = "Senden";
            this.btnSend.UseVisualStyleBackColor = false;
            this.btnSend.Click += new System.EventHandler(this.btnSend_Click);
            // 
            // txtMessage
            // 
            this.txtMessage.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtMessage.Location = new System.Drawing.Point(1, 51);
            this.txtMessage.MaxLength = 200;
            this.txtMessage.Multiline = true;
            this.txtMessage.Name = "txtMessage";
            this.txtMessage.Size = new System.Drawing.Size(1015, 60);
            this.txtMessage.TabIndex = 25;
            // 
            // lstMessages
            // 
            this.lstMessages.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lstMessages.Location = new System.Drawing.Point(259, 117);
            this.lstMessages.Name = "lstMessages";
            this.lstMessages.Size = new System.Drawing.Size(756, 210);
            this.lstMessages.TabIndex = 24;
            this.lstMessages.UseCompatibleStateImageBehavior = false;
            this.lstMessages.View = System.Windows.Forms.View.List;
            this.lstMessages.MouseClick += new System.Windows.Forms.MouseEventHandler(this.lstMessages_MouseClick);
            this.lstMessages.SelectedIndexChanged += new System.EventHandler(this.lstMessages_SelectedIndexChanged);
            this.lstMessages.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.lstMessages_ItemSelectionChanged);
            // 
            // chkSendMesToAll
            // 
            this.chkSendMesToAll.AutoSize = true;
            this.chkSendMesToAll.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkSendMesToAll.ForeColor = System.Drawing.Color.Green;
            this.chkSendMesToAll.Location = new System.Drawing.Point(1, 685);
            this.chkSendMesToAll.Name = "chkSendMesToAll";
            this.chkSendMesToAll.Size = new System.Drawing.Size(280, 28);
            this.chkSendMesToAll.TabIndex = 23;
            this.chkSendMesToAll.Text = "Message an ALLE senden!";
            this.chkSendMesToAll.UseVisualStyleBackColor = true;
            this.chkSendMesToAll.CheckedChanged += new System.EventHandler(this.chkSendMesToAll_CheckedChanged);
            // 
            // lstBediener
            // 
            this.lstBediener.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2});
            this.lstBediener.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lstBediener.FullRowSelect = true;
            this.lstBediener.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstBediener.HideSelection = false;
            this.lstBediener.Location = new System.Drawing.Point(-1, 117);
            this.lstBediener.Name = "lstBediener";
            this.lstBediener.Size = new System.Drawing.Size(261, 562);
            this.lstBediener.TabIndex = 22;
            this.lstBediener.UseCompatibleStateImageBehavior = false;
            this.lstBediener.View = System.Windows.Forms.View.Details;
            this.lstBediener.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.lstBediener_ItemChecked);
            this.lstBediener.MouseClick += new System.Windows.Forms.MouseEventHandler(this.lstBediener_MouseClick);
            this.lstBediener.SelectedIndexChanged += new System.EventHandler(this.lstBediener_SelectedIndexChanged);
            this.lstBediener.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.lstBediener_ItemSelectionChanged);
            this.lstBediener.Click += new System.EventHandler(this.lstBediener_Click);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Kurzbez.";
            this.columnHeader1.Width = 89;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Name";
            this.columnHeader2.Width = 170;
            // 
            // slResizer1
            // 
            slControl1.Control = this.label2;
            slControl2.Control = this.label1;
            slControl3.Control = this.btnTastatur;
            slControl4.Control = this.keyboard;
            slControl5.Control = this.btnCancel;
            slControl6.Control = this.btnSend;
            slControl7.Control = this.txtMessage;
            slControl8.Control = this.lstMessages;
            slControl9.Control = this.chkSendMesToAll;
            slControl10.Control = this.lstBediener;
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
            this.slResizer1.MainContainer = this;
            this.slResizer1.MainContainerStartSize = new System.Drawing.Size(1024, 768);
            // 
            // chkMultiSelect
            // 
            this.chkMultiSelect.AutoSize = true;
            this.chkMultiSelect.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkMultiSelect.ForeColor = System.Drawing.Color.Green;
            this.chkMultiSelect.Location = new System.Drawing.Point(1, 719);
            this.chkMultiSelect.Name = "chkMultiSelect";
            this.chkMultiSelect.Size = new System.Drawing.Size(243, 28);
            this.chkMultiSelect.TabIndex = 32;
            this.chkMultiSelect.Text = "Message div. Bediener";
            this.chkMultiSelect.UseVisualStyleBackColor = true;
            this.chkMultiSelect.CheckedChanged += new System.EventHandler(this.chkMultiSelect_CheckedChanged);
            // 
            // btnMesLog
            // 
            this.btnMesLog.BackColor = System.Drawing.Color.LightSteelBlue;
            this.btnMesLog.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnMesLog.Location = new System.Drawing.Point(322, 685);
            this.btnMesLog.Name = "btnMesLog";
            this.btnMesLog.Size = new System.Drawing.Size(210, 58);
            this.btnMesLog.TabIndex = 33;
            this.btnMesLog.Text = "Message Logbuch";
            this.btnMesLog.UseVisualStyleBackColor = false;
            this.btnMesLog.Click += new System.EventHandler(this.btnMesLog_Click);
            // 
            // DboxMessageSenden
            // 
            this.AcceptButton = this.btnSend;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.LightGray;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(1024, 768);
            this.ControlBox = false;
            this.Controls.Add(this.btnMesLog);
            this.Controls.Add(this.chkMultiSelect);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnTastatur);
            this.Controls.Add(this.keyboard);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnSend);
            this.Controls.Add(this.txtMessage);
            this.Controls.Add(this.lstMessages);
            this.Controls.Add(this.chkSendMesToAll);
            this.Controls.Add(this.lstBediener);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "DboxMessageSenden";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Deactivate += new System.EventHandler(this.DboxMessageSenden_Deactivate);
            this.Load += new System.EventHandler(this.DboxMessageSenden_Load);
            this.MouseClick += new System.Windows.Forms.MouseEventHandler(this.DboxMessageSenden_MouseClick);
            this.Activated += new System.EventHandler(this.DboxMessageSenden_Activated);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.DboxMessageSenden_FormClosed);
            ((System.ComponentModel.ISupportInitialize)(this.slResizer1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
