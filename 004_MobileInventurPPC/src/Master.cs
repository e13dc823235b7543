/*
 * Start form that checks the data files, lists the warehouses and opens the inventory form for the
 * chosen one. Load ends the application if any of four required files is missing. It then fills
 * comboBoxLager from the warehouse file and reads the stored password from the password file. OK
 * and the menu stay disabled until the static passwort_eingabe equals that password. The check
 * reruns on each activation, so a value set while another form is open takes effect on return.
 */
using System;
using System.Drawing;
using Symbol.Barcode;
using System.Windows.Forms;
using System.IO;

namespace MobileInventurPPC {
	/// <summary>
	/// Zusammenfassung für Master.
	/// </summary>
	public class Master : System.Windows.Forms.Form {
	
		#region Declarations
		#region Windows Form Designer generated code

		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.Button btnBeenden;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.ComboBox comboBoxLager;
		private System.Windows.Forms.Button btnPasswort;
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MainMenu mainMenu2;
		private System.Windows.Forms.MenuItem menuItem2;

		private System.ComponentModel.IContainer components = null;

		
		/// <summary>
		/// All data files are resolved against this folder: the setting INVENTUR_PFAD (ending in a
		/// separator), else the fixed device folder.
		/// </summary>
		private static string pfad = Environment.GetEnvironmentVariable("INVENTUR_PFAD") ?? @"\Application\MobileInventur\";

		/// <summary>
		/// Paths are built once when the class is initialized, so a later change of INVENTUR_PFAD
		/// has no effect.
		/// </summary>
		public static string fileArtikel = pfad + "invPocketPCArtikel.txt";
		public static string fileLager   = pfad + "invPocketPCLager.txt";
		public static string filePasswort   = pfad + "invPocketPCPasswort.txt";
		public static string fileMengeneinheiten   = pfad + "invPocketPCME.txt";
		public static string fileInventur = pfad + "invPocketPCInventur.txt";
		public static string fileInventur1 = pfad + "invPocketPCInventur1.txt";

		/// <summary>
		/// Both are public and static, so other forms can read or set them; access is granted only
		/// when they are equal.
		/// </summary>
		public static string passwort;
		public static string passwort_eingabe;
	
		#endregion  Declarations	

		protected override void Dispose( bool disposing ) {
			if( disposing ) {if (components != null) {components.Dispose();}}
			base.Dispose( disposing );
		}
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung.
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>


		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Master));
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.btnBeenden = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.comboBoxLager = new System.Windows.Forms.ComboBox();
			this.btnPasswort = new System.Windows.Forms.Button();
			this.mainMenu2 = new System.Windows.Forms.MainMenu();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.menuItem1);
			// 
			// menuItem1
			// 
			this.menuItem1.MenuItems.Add(this.menuItem2);
			this.menuItem1.Text = "Menü";
			this.menuItem1.Click += new System.EventHandler(this.menuItem1_Click);
			// 
			// menuItem2
			// 
			this.menuItem2.Text = "Passwort";
			this.menuItem2.Click += new System.EventHandler(this.menuItem2_Click);
			// 
			// btnBeenden
			// 
			this.btnBeenden.Location = new System.Drawing.Point(62, 217);
			this.btnBeenden.Name = "btnBeenden";
			this.btnBeenden.Size = new System.Drawing.Size(117, 48);
			this.btnBeenden.TabIndex = 0;
			this.btnBeenden.Text = "Beenden";
			this.btnBeenden.Click += new System.EventHandler(this.btnBeenden_Click);
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(62, 77);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(117, 48);
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// comboBoxLager
			// 
			this.comboBoxLager.Location = new System.Drawing.Point(33, 49);
			this.comboBoxLager.Name = "comboBoxLager";
			this.comboBoxLager.Size = new System.Drawing.Size(174, 22);
			this.comboBoxLager.TabIndex = 2;
			// 
			// btnPasswort
			// 
			this.btnPasswort.Location = new System.Drawing.Point(62, 154);
			this.btnPasswort.Name = "btnPasswort";
			this.btnPasswort.Size = new System.Drawing.Size(117, 48);
			this.btnPasswort.TabIndex = 3;
			this.btnPasswort.Text = "Passwort";
			this.btnPasswort.Click += new System.EventHandler(this.btnPasswort_Click);
			// 
			// Master
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.btnPasswort);
			this.Controls.Add(this.comboBoxLager);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnBeenden);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Menu = this.mainMenu1;
			this.Name = "Master";
			this.Text = "GARVOVAN 3000 - Mobile Inventur";
			this.Load += new System.EventHandler(this.Master_Load);
			this.Activated += new System.EventHandler(this.Master_Activated);
			this.ResumeLayout(false);

		}
		#endregion

		public Master()
		{	
			InitializeComponent();
		}

		private void Master_Load(object sender, System.EventArgs e) 
		{
			bool fileExists;
			fileExists = File.Exists(fileArtikel);
			if (!fileExists)
			{
				MessageBox.Show("Datei nicht vorhanden: " + fileArtikel);
				// Application.Exit doesn't end this handler by itself, so each check returns right
				// after it.
				Application.Exit();
				return;
			}

			fileExists = File.Exists(fileLager);
			if (!fileExists)
			{
				MessageBox.Show("Datei nicht vorhanden: " + fileLager);
				Application.Exit();
				return;
			}

			fileExists = File.Exists(filePasswort);
			if (!fileExists)
			{
				MessageBox.Show("Datei nicht vorhanden: " + filePasswort);
				Application.Exit();
				return;
			}
			fileExists = File.Exists(fileMengeneinheiten);
			if (!fileExists)
			{
				MessageBox.Show("Datei nicht vorhanden: " + fileMengeneinheiten);
				Application.Exit();
				return;
			}

			btnOK.Enabled = false;
			menuItem1.Enabled = false;
			// inputfile mit Lagerdaten 
			StreamReader SR1 = new StreamReader(fileLager,System.Text.Encoding.GetEncoding(1252));

			string Z;
			string Stand;

			while ((Z = SR1.ReadLine()) != null)
			{
				// Lines shorter than three characters are skipped; the first two are kept, the
				// third is replaced by a space and the rest is appended.
				if (Z.Length < 3) continue;
				// Example: a line "01;Nord" becomes "01 Nord".
				Stand = Z.Substring(0,2)+" "+Z.Substring(3);
				comboBoxLager.Items.Add(Stand);
			}
			SR1.Close();

			// The warehouse file needs at least one line of three or more characters for there to
			// be an entry to select.
			comboBoxLager.SelectedIndex = 0;

			StreamReader SR2 = new StreamReader(filePasswort,System.Text.Encoding.GetEncoding(1252));

			// Only the first line is used as the password.
			passwort = SR2.ReadLine();

			SR2.Close();

		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			string lager;

			lager = comboBoxLager.Text;

			// Passes the reformatted line shown in the combo, not an index; ShowDialog blocks
			// until that form closes.
			Form1 f1 = new Form1(lager);
			f1.ShowDialog();
		}

		private void menuItem1_Click(object sender, System.EventArgs e)
		{
		}

		private void Master_Activated(object sender, System.EventArgs e)
		{
			if (passwort_eingabe == passwort)
			{
				btnOK.Enabled = true;
				menuItem1.Enabled = true;
			}
			else
			{
				btnOK.Enabled = false;
				menuItem1.Enabled = false;
			}
			
		}


		private void btnBeenden_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void btnPasswort_Click(object sender, System.EventArgs e)
		{
			FormPasswort fp = new FormPasswort();
			fp.ShowDialog();
		}

		private void menuItem2_Click(object sender, System.EventArgs e)
		{
			FormMenuPasswort fmp = new FormMenuPasswort();
			fmp.ShowDialog();
		}

		
	}
}
