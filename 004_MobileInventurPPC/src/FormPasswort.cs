/*
 * Shows a PIN dialog where up to four digits are typed only through on-screen keypad buttons,
 * because hardware key presses into the box are swallowed. On OK, the entered text is copied into
 * the static passwort_eingabe and into Master.passwort_eingabe, and the form closes. A mismatch
 * against Master.passwort only adds an error message first, so callers read the stored value to
 * decide.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Symbol.Barcode;

namespace MobileInventurPPC
{
	/// <summary>
	/// Summary description for FormPasswort.
	/// </summary>
	public class FormPasswort : System.Windows.Forms.Form
	{
		/// <summary>
		/// Set by the GotFocus handler, which only textBoxPasswort is wired to, so keypad clicks
		/// rely on that box having received focus first.
		/// </summary>
		private System.Windows.Forms.TextBox tBox;
		/// <summary>
		/// Static, so the last entry stays readable after the form is closed, whether it matched or
		/// not.
		/// </summary>
		public static string passwort_eingabe;

        private System.Windows.Forms.MainMenu mainMenu1;
        private System.Windows.Forms.Label labelPasswort;
        private System.Windows.Forms.TextBox textBoxPasswort;
        private System.Windows.Forms.Button btnZiffer1;
        private System.Windows.Forms.Button btnZiffer2;
        private System.Windows.Forms.Button btnZiffer3;
        private System.Windows.Forms.Button btnZiffer4;
        private System.Windows.Forms.Button btnZiffer5;
        private System.Windows.Forms.Button btnZiffer6;
        private System.Windows.Forms.Button btnZiffer7;
        private System.Windows.Forms.Button btnZiffer8;
        private System.Windows.Forms.Button btnZiffer9;
        private System.Windows.Forms.Button btnZiffer0;
        private System.Windows.Forms.Button btnClear;
        private System.Windows.Forms.Button btnOK;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

		public FormPasswort()
		{
			InitializeComponent();
		}

        private void FormPasswort_Load(object sender, EventArgs e)
        {

        }

        private void textBoxPasswort_Enter(object sender, EventArgs e)
        {
            tBox = (TextBox)sender;
        }

        /// <summary>
        /// Shared by all ten digit buttons and the clear button, told apart only by the button's
        /// Text.
        /// </summary>
        private void btnZiffer_Click(object sender, EventArgs e)
        {
            Button btn = null;
            btn = (Button)sender;
            if (btn.Text == "C")
            {
                tBox.Text = string.Empty;
                tBox.Focus();
            }
            else
            {
                // Caps input at four characters: with "123" a tap on 4 gives "1234", and any
                // further digit is ignored.
                if (tBox.Text.Length < 4)
                {
                    // Focus is taken before appending so the GotFocus handler keeps tBox
                    // pointing at the box the digit lands in.
                    tBox.Focus();
                    tBox.Text = tBox.Text + btn.Text;
                }
            }
        }
		private void btnOK_Click(object sender, System.EventArgs e)
		{			
			// An empty entry takes the accepting path too, closing without a message.
			if (textBoxPasswort.Text == "" || textBoxPasswort.Text == Master.passwort)
			{
				passwort_eingabe = textBoxPasswort.Text;
				Master.passwort_eingabe = passwort_eingabe;
				this.Close();
			}
			else
			{
				// The wrong entry is still stored, so Master.passwort_eingabe alone does not show
				// success.
				passwort_eingabe = textBoxPasswort.Text;
				Master.passwort_eingabe = passwort_eingabe;
				MessageBox.Show("Falsches Passwort!");
				this.Close();
			}		


		}

		private void textBox_KeyPress(object sender, KeyPressEventArgs e)
		{
            // Every key press is marked handled, leaving the keypad as the only way to change the
            // text.
            e.Handled = true;
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormPasswort));
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.labelPasswort = new System.Windows.Forms.Label();
            this.textBoxPasswort = new System.Windows.Forms.TextBox();
            this.btnZiffer1 = new System.Windows.Forms.Button();
            this.btnZiffer2 = new System.Windows.Forms.Button();
            this.btnZiffer3 = new System.Windows.Forms.Button();
            this.btnZiffer4 = new System.Windows.Forms.Button();
            this.btnZiffer5 = new System.Windows.Forms.Button();
            this.btnZiffer6 = new System.Windows.Forms.Button();
            this.btnZiffer7 = new System.Windows.Forms.Button();
            this.btnZiffer8 = new System.Windows.Forms.Button();
            this.btnZiffer9 = new System.Windows.Forms.Button();
            this.btnZiffer0 = new System.Windows.Forms.Button();
            this.btnClear = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // labelPasswort
            // 
            this.labelPasswort.Location = new System.Drawing.Point(73, 19);
            this.labelPasswort.Name = "labelPasswort";
            this.labelPasswort.Size = new System.Drawing.Size(98, 22);
            this.labelPasswort.Text = "Passwort:";
            // 
            // textBoxPasswort
            // 
            this.textBoxPasswort.Location = new System.Drawing.Point(73, 44);
            this.textBoxPasswort.Name = "textBoxPasswort";
            this.textBoxPasswort.Size = new System.Drawing.Size(94, 21);
            this.textBoxPasswort.TabIndex = 1;
            this.textBoxPasswort.GotFocus += new System.EventHandler(this.textBoxPasswort_Enter);
            this.textBoxPasswort.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_KeyPress);
            // 
            // btnZiffer1
            // 
            this.btnZiffer1.Location = new System.Drawing.Point(77, 86);
            this.btnZiffer1.Name = "btnZiffer1";
            this.btnZiffer1.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer1.TabIndex = 2;
            this.btnZiffer1.Text = "1";
            this.btnZiffer1.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer2
            // 
            this.btnZiffer2.Location = new System.Drawing.Point(108, 86);
            this.btnZiffer2.Name = "btnZiffer2";
            this.btnZiffer2.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer2.TabIndex = 3;
            this.btnZiffer2.Text = "2";
            this.btnZiffer2.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer3
            // 
            this.btnZiffer3.Location = new System.Drawing.Point(139, 86);
            this.btnZiffer3.Name = "btnZiffer3";
            this.btnZiffer3.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer3.TabIndex = 4;
            this.btnZiffer3.Text = "3";
            this.btnZiffer3.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer4
            // 
            this.btnZiffer4.Location = new System.Drawing.Point(77, 117);
            this.btnZiffer4.Name = "btnZiffer4";
            this.btnZiffer4.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer4.TabIndex = 5;
            this.btnZiffer4.Text = "4";
            this.btnZiffer4.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer5
            // 
            this.btnZiffer5.Location = new System.Drawing.Point(108, 117);
            this.btnZiffer5.Name = "btnZiffer5";
            this.btnZiffer5.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer5.TabIndex = 6;
            this.btnZiffer5.Text = "5";
            this.btnZiffer5.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer6
            // 
            this.btnZiffer6.Location = new System.Drawing.Point(139, 117);
            this.btnZiffer6.Name = "btnZiffer6";
            this.btnZiffer6.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer6.TabIndex = 7;
            this.btnZiffer6.Text = "6";
            this.btnZiffer6.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer7
            // 
            this.btnZiffer7.Location = new System.Drawing.Point(77, 148);
            this.btnZiffer7.Name = "btnZiffer7";
            this.btnZiffer7.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer7.TabIndex = 8;
            this.btnZiffer7.Text = "7";
            this.btnZiffer7.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer8
            // 
            this.btnZiffer8.Location = new System.Drawing.Point(108, 148);
            this.btnZiffer8.Name = "btnZiffer8";
            this.btnZiffer8.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer8.TabIndex = 9;
            this.btnZiffer8.Text = "8";
            this.btnZiffer8.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer9
            // 
            this.btnZiffer9.Location = new System.Drawing.Point(139, 148);
            this.btnZiffer9.Name = "btnZiffer9";
            this.btnZiffer9.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer9.TabIndex = 10;
            this.btnZiffer9.Text = "9";
            this.btnZiffer9.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer0
            // 
            this.btnZiffer0.Location = new System.Drawing.Point(108, 179);
            this.btnZiffer0.Name = "btnZiffer0";
            this.btnZiffer0.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer0.TabIndex = 11;
            this.btnZiffer0.Text = "0";
            this.btnZiffer0.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnClear
            // 
            this.btnClear.Location = new System.Drawing.Point(139, 179);
            this.btnClear.Name = "btnClear";
            this.btnClear.Size = new System.Drawing.Size(25, 25);
            this.btnClear.TabIndex = 12;
            this.btnClear.Text = "C";
            this.btnClear.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(77, 211);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(87, 25);
            this.btnOK.TabIndex = 13;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // FormPasswort
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnClear);
            this.Controls.Add(this.btnZiffer0);
            this.Controls.Add(this.btnZiffer9);
            this.Controls.Add(this.btnZiffer8);
            this.Controls.Add(this.btnZiffer7);
            this.Controls.Add(this.btnZiffer6);
            this.Controls.Add(this.btnZiffer5);
            this.Controls.Add(this.btnZiffer4);
            this.Controls.Add(this.btnZiffer3);
            this.Controls.Add(this.btnZiffer2);
            this.Controls.Add(this.btnZiffer1);
            this.Controls.Add(this.textBoxPasswort);
            this.Controls.Add(this.labelPasswort);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Menu = this.mainMenu1;
            this.Name = "FormPasswort";
            this.Text = "Passwort eingeben";
            this.Load += new System.EventHandler(this.FormPasswort_Load);
            this.ResumeLayout(false);

        }
		#endregion
	}
}
