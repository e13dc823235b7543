/*
 * Dialog that turns two quantities, each in a unit picked from a list, into the share of stock
 * still present. The unit file fills both combo boxes, and each selected index maps to a numeric
 * factor. A keypad writes into whichever quantity box last got focus (tBox). It keeps that box as
 * text with a comma and nachkommaMax decimals, and tracks per box whether the comma was pressed
 * and which decimal comes next. OK scales both values by their factors and divides remaining by
 * total, then either rejects a share above one or stores it as text in Form1.teilmenge and closes.
 */
using System;
using System.Drawing;
using Symbol.Barcode;
using System.Windows.Forms;
using System.IO;

namespace MobileInventurPPC {
	/// <summary>
	/// Zusammenfassung für Bestandsrechner.
	/// </summary>
	public class Bestandsrechner : System.Windows.Forms.Form {

		#region Declarations
		#region Windows Form Designer generated code
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.TextBox textBoxArtBez;
		private System.Windows.Forms.Label labelArtBezeichnung;
		private System.Windows.Forms.ComboBox comboBoxME1;
		private System.Windows.Forms.ComboBox comboBoxME2;
		private System.Windows.Forms.TextBox textBoxLagerartikel;
		private System.Windows.Forms.TextBox textBoxNochVorhanden;
		private System.Windows.Forms.Label labelNochVorhanden;
		private System.Windows.Forms.Label labelLagerartikel;
		private System.Windows.Forms.Button btnZiffer1;
		private System.Windows.Forms.Button btnZiffer4;
		private System.Windows.Forms.Button btnZiffer7;
		private System.Windows.Forms.Button btnKomma;
		private System.Windows.Forms.Button btnZiffer0;
		private System.Windows.Forms.Button btnZiffer8;
		private System.Windows.Forms.Button btnZiffer5;
		private System.Windows.Forms.Button btnZiffer2;
		private System.Windows.Forms.Button btnZiffer9;
		private System.Windows.Forms.Button btnZiffer6;
		private System.Windows.Forms.Button btnZiffer3;
		private System.Windows.Forms.Button buttonClear;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnAbbrechen;
		/// <summary>
		/// The path comes from the static value in Master.
		/// </summary>
		private string fileMengeneinheiten = Master.fileMengeneinheiten;
		/// <summary>
		/// Keypad target, replaced by textBox_GotFocus with the quantity box that last received
		/// focus.
		/// </summary>
		private TextBox tBox = new TextBox();
		/// <summary>
		/// Factor for the unit in comboBoxME1, applied to the total quantity; it stays 0 until a
		/// selection is made.
		/// </summary>
		private double multiplikator1;
		private double multiplikator2; 
		/// <summary>
		/// Set when the comma key is pressed for the matching box; after that, digits fill decimals
		/// instead of the integer part.
		/// </summary>
		private bool kommaLager = false;
		private bool kommaRest = false;
		/// <summary>
		/// One-based position of the next decimal to fill in the matching box; a value above
		/// nachkommaMax means every decimal is filled.
		/// </summary>
		private int dezimalstelleLager = 1;
		private int dezimalstelleRest = 1;
		/// <summary>
		/// Digit limits; nachkommaMax also sets how many zeros an empty box gets and how the result
		/// is rounded.
		/// </summary>
		private int vorkommaMax = 6;
		private int nachkommaMax = 3;
		
		private System.ComponentModel.IContainer components = null;
		
		#endregion Windows Form Designer generated code

		#endregion Declarations
		public Bestandsrechner(string s)
		{
			InitializeComponent();
			textBoxArtBez.Text = s;
		}

		private void Bestandsrechner_Load(object sender, System.EventArgs e) 
		{
			// Each line becomes one item in both combo boxes in the same order, so equal indices
			// in the two boxes mean the same line.
			StreamReader SR = new StreamReader (fileMengeneinheiten,System.Text.Encoding.GetEncoding(1252));
			string Z;

			while ((Z = SR.ReadLine()) != null)
			{
				comboBoxME1.Items.Add(Z);
				comboBoxME2.Items.Add(Z);
			}

			textBoxLagerartikel.Focus();
		}

		private void textBoxArtBez_GotFocus(object sender, System.EventArgs e)
		{
			// Focus is passed on at once, so the designation box can't be edited.
			textBoxLagerartikel.Focus();
		}

		private void comboBoxME1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The factor depends only on position, not on the item text, so reordering the unit
			// file changes which line gets which factor; index 5 gives 125. Index -1 (nothing
			// selected) or 10 and above reach the message.
			switch (comboBoxME1.SelectedIndex)
			{
				case 0:					// Stk
					 multiplikator1 = 1; 
					 break;
				case 1:					// Pa
					 multiplikator1 = 10;
					 break;
				case 2:					// Kt
					 multiplikator1 = 1000;
					 break;
				case 3:					// Zg
					 multiplikator1 = 10;
					 break;
				case 4:					// Btl
					 multiplikator1 = 100;
					 break;
				case 5:					// Bnd
					 multiplikator1 = 125;
					 break;
				case 6:					// Bnd
					 multiplikator1 = 250;
					 break;
				case 7:					// Rl
					 multiplikator1 = 333;
					 break;
				case 8:					// Kt
					 multiplikator1 = 1000;
					 break;
				case 9:					// Kg
					 multiplikator1 = 1;
					 break;
				default:
					 MessageBox.Show("nicht möglich!");
					 break;
			}
			// Moving focus here also makes this box the keypad target through textBox_GotFocus.
			textBoxNochVorhanden.Focus();
		}

		private void comboBoxME2_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			switch (comboBoxME2.SelectedIndex)
			{
				case 0:					// Stk
					multiplikator2 = 1; 
					break;
				case 1:					// Pa
					multiplikator2 = 10;
					break;
				case 2:					// Kt
					multiplikator2 = 1000;
					break;
				case 3:					// Zg
					multiplikator2 = 10;
					break;
				case 4:					// Btl
					multiplikator2 = 100;
					break;
				case 5:					// Bnd
					 multiplikator2 = 125;
					break;
				case 6:					// Bnd
					 multiplikator2 = 250;
					break;
				case 7:					// Rl
					 multiplikator2 = 333;
					break;
				case 8:					// Kt
					 multiplikator2 = 1000;
					break;
				case 9:					// Kg
					multiplikator2 = 1;
					break;
				default:
					MessageBox.Show("nicht möglich!");
					break;
			}
		}
		private void btnZiffer_Click(object sender, System.EventArgs e)
		{
			// neu bzw. Clear 
			Button b = new Button();
			b = null;
			b = (Button) sender;

			if (b.Text == "C")
			{
				// C resets only the target box to zero with nachkommaMax decimals, e.g. "0,000",
				// and clears that box's comma state.
				tBox.Text = "0,";
				for (int i = 0;i < nachkommaMax;i++)
				{
					tBox.Text = tBox.Text+"0";
				}
				if (tBox == textBoxLagerartikel)
				{
					kommaLager = false;
					dezimalstelleLager = 1;
				}
				if (tBox == textBoxNochVorhanden)
				{
					kommaRest  = false;
					dezimalstelleRest = 1;
				}
			}
			else
			{
				tBox.Focus();
				int IndexKomma = tBox.Text.LastIndexOf(",");
				int length = tBox.Text.Length;
				// The text is split at the comma, and Vorkomma's length is what vorkommaMax
				// limits.
				string Vorkomma = tBox.Text.Substring(0,IndexKomma);
				string Nachkomma = tBox.Text.Substring(IndexKomma+1,length-(IndexKomma+1));
				
				// The comma key only switches to decimal mode; the text is unchanged because it
				// always holds a comma.
				if (b.Text == ",")
				{
					if (tBox == textBoxLagerartikel) 
					{
						kommaLager = true;
					}
					if (tBox == textBoxNochVorhanden) 
					{
						kommaRest = true;
					}
				}
				else
				{
					if (tBox == textBoxLagerartikel) 
					{
						if (kommaLager == false)
						{
							if (Vorkomma.Length == vorkommaMax)
							{
								return;
							}
							else
							{
								// A leading zero is replaced: "0,000" plus 5 gives "5,000"; then 2
								// is inserted before the comma, giving "52,000". Pressing 0 on
								// "0,000" leaves it as it is.
								if (tBox.Text.StartsWith("0"))		
								{
									tBox.Text = b.Text + tBox.Text.Substring(1,tBox.Text.Length-1);
								}
								else
								{
									tBox.Text = tBox.Text.Insert(IndexKomma,b.Text);
								}
							}
						}
						else
						{
							if (dezimalstelleLager > nachkommaMax)
							{
								return;
							}
							else
							{
								int berechneteStelle = nachkommaMax - dezimalstelleLager;
								// Overwrites the decimal at position dezimalstelleLager and keeps
								// the zeros after it. With "52,000" and 7: keep "52,", add 7,
								// append the last 2 characters "00", giving "52,700"; a following
								// 3 gives "52,730".
								tBox.Text = tBox.Text.Substring(0,IndexKomma+dezimalstelleLager)+b.Text+tBox.Text.Substring(tBox.Text.Length-nachkommaMax+dezimalstelleLager,nachkommaMax-dezimalstelleLager);
								dezimalstelleLager++;
							}
						}
					}
					// Same rules as for the total box, using this box's own comma flag and decimal
					// counter.
					if (tBox == textBoxNochVorhanden) 
					{
						if (kommaRest == false)
						{
							if (Vorkomma.Length == vorkommaMax)
							{
								return;
							}
							else
							{
								if (tBox.Text.StartsWith("0"))		
								{
									tBox.Text = b.Text + tBox.Text.Substring(1,tBox.Text.Length-1);
								}
								else
								{
									tBox.Text = tBox.Text.Insert(IndexKomma,b.Text);
								}
							}
						}
						else
						{
							if (dezimalstelleRest > nachkommaMax)
							{
								return;
							}
							else
							{
								int berechneteStelle = nachkommaMax - dezimalstelleRest;
								tBox.Text = tBox.Text.Substring(0,IndexKomma+dezimalstelleRest)+b.Text+tBox.Text.Substring(tBox.Text.Length-nachkommaMax+dezimalstelleRest,nachkommaMax-dezimalstelleRest);
								dezimalstelleRest++;
							}
						}
					}
				}
			}
		}

		private void textBox_GotFocus(object sender, System.EventArgs e)
		{
			// initialisierung für neue Werte
			tBox = (TextBox) sender;

			// An empty box, at start or after OK rejected the input, gets zero with nachkommaMax
			// decimals so the keypad always finds a comma.
			if (tBox.Text == String.Empty)
			{
				tBox.Text = "0,";
				for (int i = 0;i < nachkommaMax;i++)
				{
					tBox.Text = tBox.Text+"0";
				}
			}
			
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Checks stop at the first problem and move focus there: both units first, then each
			// quantity non-zero.
			if (comboBoxME1.Text == String.Empty)
			{
				comboBoxME1.Focus();
				return;
			}
			if (comboBoxME2.Text == String.Empty)
			{
				comboBoxME2.Focus();
				return;
			}
			if (Convert.ToDouble(textBoxLagerartikel.Text) == 0)
			{
				textBoxLagerartikel.Focus();
				return;
			}
			if (textBoxNochVorhanden.Text == String.Empty || Convert.ToDouble(textBoxNochVorhanden.Text) == 0)
			{
				textBoxNochVorhanden.Focus();
				return;
			}
	
			double Lagerartikel = Convert.ToDouble(textBoxLagerartikel.Text) * multiplikator1;
			double NochVorhanden = Convert.ToDouble(textBoxNochVorhanden.Text) * multiplikator2;

			// Example: total 2 with factor 10 is 20, remaining 5 with factor 1 is 5, share 0.25.
			// Rounding comes before the check, so 1.0004 counts as 1.
			double teil = Math.Round((NochVorhanden / Lagerartikel),nachkommaMax);
			if (teil > 1)  // Fehlermeldung!!
			{
				MessageBox.Show("Teilmenge größer als Lagerartikel");
				// With both boxes emptied, textBox_GotFocus refills the total box with zero as it
				// takes focus.
				textBoxLagerartikel.Text = String.Empty;
				textBoxNochVorhanden.Text = String.Empty;
				kommaLager = false;
				kommaRest = false;
				dezimalstelleLager = 1;
				dezimalstelleRest = 1;
				textBoxLagerartikel.Focus();
			}
			else
			{
				Form1.teilmenge = String.Format("{0:0.000}",teil);
				// The stored text uses a comma as the keypad boxes do, so 0.25 becomes "0,250".
				Form1.teilmenge = Form1.teilmenge.Replace(".",",");

				Close();
			}

		}

		private void btnAbbrechen_Click(object sender, System.EventArgs e)
		{
			Close();
		}

		private void textBox_KeyPress(object sender, KeyPressEventArgs e)
		{
			// Every typed character is swallowed, so the quantity boxes change only through the
			// keypad.
			e.Handled = true;
		}

		#region Windows Form Designer generated code

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Bestandsrechner));
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.textBoxArtBez = new System.Windows.Forms.TextBox();
            this.labelArtBezeichnung = new System.Windows.Forms.Label();
            this.comboBoxME1 = new System.Windows.Forms.ComboBox();
            this.comboBoxME2 = new System.Windows.Forms.ComboBox();
            this.textBoxLagerartikel = new System.Windows.Forms.TextBox();
            this.textBoxNochVorhanden = new System.Windows.Forms.TextBox();
            this.labelNochVorhanden = new System.Windows.Forms.Label();
            this.labelLagerartikel = new System.Windows.Forms.Label();
            this.btnZiffer1 = new System.Windows.Forms.Button();
            this.btnZiffer4 = new System.Windows.Forms.Button();
            this.btnZiffer7 = new System.Windows.Forms.Button();
            this.btnKomma = new System.Windows.Forms.Button();
            this.btnZiffer0 = new System.Windows.Forms.Button();
            this.btnZiffer8 = new System.Windows.Forms.Button();
            this.btnZiffer5 = new System.Windows.Forms.Button();
            this.btnZiffer2 = new System.Windows.Forms.Button();
            this.btnZiffer9 = new System.Windows.Forms.Button();
            this.btnZiffer6 = new System.Windows.Forms.Button();
            this.btnZiffer3 = new System.Windows.Forms.Button();
            this.buttonClear = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnAbbrechen = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // textBoxArtBez
            // 
            this.textBoxArtBez.Location = new System.Drawing.Point(88, 3);
            this.textBoxArtBez.Name = "textBoxArtBez";
            this.textBoxArtBez.Size = new System.Drawing.Size(149, 21);
            this.textBoxArtBez.TabIndex = 1;
            this.textBoxArtBez.GotFocus += new System.EventHandler(this.textBoxArtBez_GotFocus);
            // 
            // labelArtBezeichnung
            // 
            this.labelArtBezeichnung.Location = new System.Drawing.Point(9, 3);
            this.labelArtBezeichnung.Name = "labelArtBezeichnung";
            this.labelArtBezeichnung.Size = new System.Drawing.Size(73, 21);
            this.labelArtBezeichnung.Text = "Bezeichnung";
            // 
            // comboBoxME1
            // 
            this.comboBoxME1.Location = new System.Drawing.Point(122, 55);
            this.comboBoxME1.Name = "comboBoxME1";
            this.comboBoxME1.Size = new System.Drawing.Size(114, 22);
            this.comboBoxME1.TabIndex = 3;
            this.comboBoxME1.SelectedIndexChanged += new System.EventHandler(this.comboBoxME1_SelectedIndexChanged);
            // 
            // comboBoxME2
            // 
            this.comboBoxME2.Location = new System.Drawing.Point(122, 103);
            this.comboBoxME2.Name = "comboBoxME2";
            this.comboBoxME2.Size = new System.Drawing.Size(114, 22);
            this.comboBoxME2.TabIndex = 4;
            this.comboBoxME2.SelectedIndexChanged += new System.EventHandler(this.comboBoxME2_SelectedIndexChanged);
            // 
            // textBoxLagerartikel
            // 
            this.textBoxLagerartikel.Location = new System.Drawing.Point(10, 55);
            this.textBoxLagerartikel.Name = "textBoxLagerartikel";
            this.textBoxLagerartikel.Size = new System.Drawing.Size(106, 21);
            this.textBoxLagerartikel.TabIndex = 5;
            this.textBoxLagerartikel.GotFocus += new System.EventHandler(this.textBox_GotFocus);
            this.textBoxLagerartikel.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_KeyPress);
            // 
            // textBoxNochVorhanden
            // 
            this.textBoxNochVorhanden.Location = new System.Drawing.Point(10, 103);
            this.textBoxNochVorhanden.Name = "textBoxNochVorhanden";
            this.textBoxNochVorhanden.Size = new System.Drawing.Size(106, 21);
            this.textBoxNochVorhanden.TabIndex = 6;
            this.textBoxNochVorhanden.GotFocus += new System.EventHandler(this.textBox_GotFocus);
            this.textBoxNochVorhanden.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_KeyPress);
            // 
            // labelNochVorhanden
            // 
            this.labelNochVorhanden.Location = new System.Drawing.Point(10, 82);
            this.labelNochVorhanden.Name = "labelNochVorhanden";
            this.labelNochVorhanden.Size = new System.Drawing.Size(150, 21);
            this.labelNochVorhanden.Text = "noch vorhanden";
            // 
            // labelLagerartikel
            // 
            this.labelLagerartikel.Location = new System.Drawing.Point(10, 34);
            this.labelLagerartikel.Name = "labelLagerartikel";
            this.labelLagerartikel.Size = new System.Drawing.Size(73, 21);
            this.labelLagerartikel.Text = "Lagerartikel";
            // 
            // btnZiffer1
            // 
            this.btnZiffer1.Location = new System.Drawing.Point(70, 131);
            this.btnZiffer1.Name = "btnZiffer1";
            this.btnZiffer1.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer1.TabIndex = 11;
            this.btnZiffer1.Text = "1";
            this.btnZiffer1.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer4
            // 
            this.btnZiffer4.Location = new System.Drawing.Point(70, 158);
            this.btnZiffer4.Name = "btnZiffer4";
            this.btnZiffer4.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer4.TabIndex = 12;
            this.btnZiffer4.Text = "4";
            this.btnZiffer4.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer7
            // 
            this.btnZiffer7.Location = new System.Drawing.Point(70, 185);
            this.btnZiffer7.Name = "btnZiffer7";
            this.btnZiffer7.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer7.TabIndex = 13;
            this.btnZiffer7.Text = "7";
            this.btnZiffer7.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnKomma
            // 
            this.btnKomma.Location = new System.Drawing.Point(70, 212);
            this.btnKomma.Name = "btnKomma";
            this.btnKomma.Size = new System.Drawing.Size(25, 25);
            this.btnKomma.TabIndex = 14;
            this.btnKomma.Text = ",";
            this.btnKomma.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer0
            // 
            this.btnZiffer0.Location = new System.Drawing.Point(97, 212);
            this.btnZiffer0.Name = "btnZiffer0";
            this.btnZiffer0.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer0.TabIndex = 15;
            this.btnZiffer0.Text = "0";
            this.btnZiffer0.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer8
            // 
            this.btnZiffer8.Location = new System.Drawing.Point(97, 185);
            this.btnZiffer8.Name = "btnZiffer8";
            this.btnZiffer8.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer8.TabIndex = 16;
            this.btnZiffer8.Text = "8";
            this.btnZiffer8.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer5
            // 
            this.btnZiffer5.Location = new System.Drawing.Point(97, 158);
            this.btnZiffer5.Name = "btnZiffer5";
            this.btnZiffer5.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer5.TabIndex = 17;
            this.btnZiffer5.Text = "5";
            this.btnZiffer5.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer2
            // 
            this.btnZiffer2.Location = new System.Drawing.Point(97, 131);
            this.btnZiffer2.Name = "btnZiffer2";
            this.btnZiffer2.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer2.TabIndex = 18;
            this.btnZiffer2.Text = "2";
            this.btnZiffer2.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer9
            // 
            this.btnZiffer9.Location = new System.Drawing.Point(124, 185);
            this.btnZiffer9.Name = "btnZiffer9";
            this.btnZiffer9.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer9.TabIndex = 19;
            this.btnZiffer9.Text = "9";
            this.btnZiffer9.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer6
            // 
            this.btnZiffer6.Location = new System.Drawing.Point(124, 158);
            this.btnZiffer6.Name = "btnZiffer6";
            this.btnZiffer6.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer6.TabIndex = 20;
            this.btnZiffer6.Text = "6";
            this.btnZiffer6.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnZiffer3
            // 
            this.btnZiffer3.Location = new System.Drawing.Point(124, 131);
            this.btnZiffer3.Name = "btnZiffer3";
            this.btnZiffer3.Size = new System.Drawing.Size(25, 25);
            this.btnZiffer3.TabIndex = 21;
            this.btnZiffer3.Text = "3";
            this.btnZiffer3.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // buttonClear
            // 
            this.buttonClear.Location = new System.Drawing.Point(124, 212);
            this.buttonClear.Name = "buttonClear";
            this.buttonClear.Size = new System.Drawing.Size(25, 25);
            this.buttonClear.TabIndex = 22;
            this.buttonClear.Text = "C";
            this.buttonClear.Click += new System.EventHandler(this.btnZiffer_Click);
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(70, 239);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(79, 25);
            this.btnOK.TabIndex = 26;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnAbbrechen
            // 
            this.btnAbbrechen.Location = new System.Drawing.Point(157, 239);
            this.btnAbbrechen.Name = "btnAbbrechen";
            this.btnAbbrechen.Size = new System.Drawing.Size(79, 25);
            this.btnAbbrechen.TabIndex = 30;
            this.btnAbbrechen.Text = "Abbrechen";
            this.btnAbbrechen.Click += new System.EventHandler(this.btnAbbrechen_Click);
            // 
            // Bestandsrechner
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.Controls.Add(this.btnAbbrechen);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.buttonClear);
            this.Controls.Add(this.btnZiffer3);
            this.Controls.Add(this.btnZiffer6);
            this.Controls.Add(this.btnZiffer9);
            this.Controls.Add(this.btnZiffer2);
            this.Controls.Add(this.btnZiffer5);
            this.Controls.Add(this.btnZiffer8);
            this.Controls.Add(this.btnZiffer0);
            this.Controls.Add(this.btnKomma);
            this.Controls.Add(this.btnZiffer7);
            this.Controls.Add(this.btnZiffer4);
            this.Controls.Add(this.btnZiffer1);
            this.Controls.Add(this.labelLagerartikel);
            this.Controls.Add(this.labelNochVorhanden);
            this.Controls.Add(this.textBoxNochVorhanden);
            this.Controls.Add(this.textBoxLagerartikel);
            this.Controls.Add(this.comboBoxME2);
            this.Controls.Add(this.comboBoxME1);
            this.Controls.Add(this.labelArtBezeichnung);
            this.Controls.Add(this.textBoxArtBez);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Menu = this.mainMenu1;
            this.Name = "Bestandsrechner";
            this.Text = "Bestandsrechner";
            this.Load += new System.EventHandler(this.Bestandsrechner_Load);
            this.ResumeLayout(false);

		}
		#endregion

	}
}
