namespace MobileInventurPPC{
    partial class FormMenuPasswort{
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing){
            if (disposing && (components != null)){
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent(){
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMenuPasswort));
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.labelPW = new System.Windows.Forms.Label();
            this.textBoxPW = new System.Windows.Forms.TextBox();
            this.btnPW_Ziffer1 = new System.Windows.Forms.Button();
            this.btnPW_Ziffer2 = new System.Windows.Forms.Button();
            this.btnPW_Ziffer3 = new System.Windows.Forms.Button();
            this.btnPW_Ziffer4 = new System.Windows.Forms.Button();
            this.btnPW_Ziffer5 = new System.Windows.Forms.Button();
            this.btnPW_Ziffer6 = new System.Windows.Forms.Button();
            this.btnPW_Ziffer7 = new System.Windows.Forms.Button();
            this.btnPW_Ziffer8 = new System.Windows.Forms.Button();
            this.btnPW_Ziffer9 = new System.Windows.Forms.Button();
            this.btnPW_Ziffer0 = new System.Windows.Forms.Button();
            this.btnPW_Clear = new System.Windows.Forms.Button();
            this.btnPW_OK = new System.Windows.Forms.Button();
            this.btnPW_Abbrechen = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // labelPW
            // 
            this.labelPW.Location = new System.Drawing.Point(77, 16);
            this.labelPW.Name = "labelPW";
            this.labelPW.Size = new System.Drawing.Size(85, 24);
            this.labelPW.Text = "Passwort:";
            // 
            // textBoxPW
            // 
            this.textBoxPW.Location = new System.Drawing.Point(77, 37);
            this.textBoxPW.Name = "textBoxPW";
            this.textBoxPW.Size = new System.Drawing.Size(87, 21);
            this.textBoxPW.TabIndex = 1;
            this.textBoxPW.GotFocus += new System.EventHandler(this.textBox_Enter);
            this.textBoxPW.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_KeyPress);
            // 
            // btnPW_Ziffer1
            // 
            this.btnPW_Ziffer1.Location = new System.Drawing.Point(77, 68);
            this.btnPW_Ziffer1.Name = "btnPW_Ziffer1";
            this.btnPW_Ziffer1.Size = new System.Drawing.Size(25, 25);
            this.btnPW_Ziffer1.TabIndex = 3;
            this.btnPW_Ziffer1.Text = "1";
            this.btnPW_Ziffer1.Click += new System.EventHandler(this.btnZiffer_Click_1);
            // 
            // btnPW_Ziffer2
            // 
            this.btnPW_Ziffer2.Location = new System.Drawing.Point(108, 68);
            this.btnPW_Ziffer2.Name = "btnPW_Ziffer2";
            this.btnPW_Ziffer2.Size = new System.Drawing.Size(25, 25);
            this.btnPW_Ziffer2.TabIndex = 4;
            this.btnPW_Ziffer2.Text = "2";
            this.btnPW_Ziffer2.Click += new System.EventHandler(this.btnZiffer_Click_1);
            // 
            // btnPW_Ziffer3
            // 
            this.btnPW_Ziffer3.Location = new System.Drawing.Point(139, 68);
            this.btnPW_Ziffer3.Name = "btnPW_Ziffer3";
            this.btnPW_Ziffer3.Size = new System.Drawing.Size(25, 25);
            this.btnPW_Ziffer3.TabIndex = 5;
            this.btnPW_Ziffer3.Text = "3";
            this.btnPW_Ziffer3.Click += new System.EventHandler(this.btnZiffer_Click_1);
            // 
            // btnPW_Ziffer4
            // 
            this.btnPW_Ziffer4.Location = new System.Drawing.Point(77, 99);
            this.btnPW_Ziffer4.Name = "btnPW_Ziffer4";
            this.btnPW_Ziffer4.Size = new System.Drawing.Size(25, 25);
            this.btnPW_Ziffer4.TabIndex = 6;
            this.btnPW_Ziffer4.Text = "4";
            this.btnPW_Ziffer4.Click += new System.EventHandler(this.btnZiffer_Click_1);
            // 
            // btnPW_Ziffer5
            // 
            this.btnPW_Ziffer5.Location = new System.Drawing.Point(108, 99);
            this.btnPW_Ziffer5.Name = "btnPW_Ziffer5";
            this.btnPW_Ziffer5.Size = new System.Drawing.Size(25, 25);
            this.btnPW_Ziffer5.TabIndex = 7;
            this.btnPW_Ziffer5.Text = "5";
            this.btnPW_Ziffer5.Click += new System.EventHandler(this.btnZiffer_Click_1);
            // 
            // btnPW_Ziffer6
            // 
            this.btnPW_Ziffer6.Location = new System.Drawing.Point(139, 99);
            this.btnPW_Ziffer6.Name = "btnPW_Ziffer6";
            this.btnPW_Ziffer6.Size = new System.Drawing.Size(25, 25);
            this.btnPW_Ziffer6.TabIndex = 8;
            this.btnPW_Ziffer6.Text = "6";
            this.btnPW_Ziffer6.Click += new System.EventHandler(this.btnZiffer_Click_1);
            // 
            // btnPW_Ziffer7
            // 
            this.btnPW_Ziffer7.Location = new System.Drawing.Point(77, 130);
            this.btnPW_Ziffer7.Name = "btnPW_Ziffer7";
            this.btnPW_Ziffer7.Size = new System.Drawing.Size(25, 25);
            this.btnPW_Ziffer7.TabIndex = 9;
            this.btnPW_Ziffer7.Text = "7";
            this.btnPW_Ziffer7.Click += new System.EventHandler(this.btnZiffer_Click_1);
            // 
            // btnPW_Ziffer8
            // 
            this.btnPW_Ziffer8.Location = new System.Drawing.Point(108, 130);
            this.btnPW_Ziffer8.Name = "btnPW_Ziffer8";
            this.btnPW_Ziffer8.Size = new System.Drawing.Size(25, 25);
            this.btnPW_Ziffer8.TabIndex = 10;
            this.btnPW_Ziffer8.Text = "8";
            this.btnPW_Ziffer8.Click += new System.EventHandler(this.btnZiffer_Click_1);
            // 
            // btnPW_Ziffer9
            // 
            this.btnPW_Ziffer9.Location = new System.Drawing.Point(139, 130);
            this.btnPW_Ziffer9.Name = "btnPW_Ziffer9";
            this.btnPW_Ziffer9.Size = new System.Drawing.Size(25, 25);
            this.btnPW_Ziffer9.TabIndex = 11;
            this.btnPW_Ziffer9.Text = "9";
            this.btnPW_Ziffer9.Click += new System.EventHandler(this.btnZiffer_Click_1);
            // 
            // btnPW_Ziffer0
            // 
            this.btnPW_Ziffer0.Location = new System.Drawing.Point(108, 161);
            this.btnPW_Ziffer0.Name = "btnPW_Ziffer0";
            this.btnPW_Ziffer0.Size = new System.Drawing.Size(25, 25);
            this.btnPW_Ziffer0.TabIndex = 12;
            this.btnPW_Ziffer0.Text = "0";
            this.btnPW_Ziffer0.Click += new System.EventHandler(this.btnZiffer_Click_1);
            // 
            // btnPW_Clear
            // 
            this.btnPW_Clear.Location = new System.Drawing.Point(139, 161);
            this.btnPW_Clear.Name = "btnPW_Clear";
            this.btnPW_Clear.Size = new System.Drawing.Size(25, 25);
            this.btnPW_Clear.TabIndex = 13;
            this.btnPW_Clear.Text = "C";
            this.btnPW_Clear.Click += new System.EventHandler(this.btnZiffer_Click_1);
            // 
            // btnPW_OK
            // 
            this.btnPW_OK.Location = new System.Drawing.Point(77, 193);
            this.btnPW_OK.Name = "btnPW_OK";
            this.btnPW_OK.Size = new System.Drawing.Size(87, 25);
            this.btnPW_OK.TabIndex = 14;
            this.btnPW_OK.Text = "OK";
            this.btnPW_OK.Click += new System.EventHandler(this.btnPW_OK_Click);
            // 
            // btnPW_Abbrechen
            // 
            this.btnPW_Abbrechen.Location = new System.Drawing.Point(77, 240);
            this.btnPW_Abbrechen.Name = "btnPW_Abbrechen";
            this.btnPW_Abbrechen.Size = new System.Drawing.Size(87, 25);
            this.btnPW_Abbrechen.TabIndex = 16;
            this.btnPW_Abbrechen.Text = "Abbrechen";
            this.btnPW_Abbrechen.Click += new System.EventHandler(this.btnPW_Abbrechen_Click);
            // 
            // FormMenuPasswort
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.Controls.Add(this.btnPW_Abbrechen);
            this.Controls.Add(this.btnPW_OK);
            this.Controls.Add(this.btnPW_Clear);
            this.Controls.Add(this.btnPW_Ziffer0);
            this.Controls.Add(this.btnPW_Ziffer9);
            this.Controls.Add(this.btnPW_Ziffer8);
            this.Controls.Add(this.btnPW_Ziffer7);
            this.Controls.Add(this.btnPW_Ziffer6);
            this.Controls.Add(this.btnPW_Ziffer5);
            this.Controls.Add(this.btnPW_Ziffer4);
            this.Controls.Add(this.btnPW_Ziffer3);
            this.Controls.Add(this.btnPW_Ziffer2);
            this.Controls.Add(this.btnPW_Ziffer1);
            this.Controls.Add(this.textBoxPW);
            this.Controls.Add(this.labelPW);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Menu = this.mainMenu1;
            this.Name = "FormMenuPasswort";
            this.Text = "Passwort ändern";
            this.Load += new System.EventHandler(this.FormMenuPasswort_Load);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.MainMenu mainMenu1;
        private System.Windows.Forms.Label labelPW;
        private System.Windows.Forms.TextBox textBoxPW;
        private System.Windows.Forms.Button btnPW_Ziffer1;
        private System.Windows.Forms.Button btnPW_Ziffer2;
        private System.Windows.Forms.Button btnPW_Ziffer3;
        private System.Windows.Forms.Button btnPW_Ziffer4;
        private System.Windows.Forms.Button btnPW_Ziffer5;
        private System.Windows.Forms.Button btnPW_Ziffer6;
        private System.Windows.Forms.Button btnPW_Ziffer7;
        private System.Windows.Forms.Button btnPW_Ziffer8;
        private System.Windows.Forms.Button btnPW_Ziffer9;
        private System.Windows.Forms.Button btnPW_Ziffer0;
        private System.Windows.Forms.Button btnPW_Clear;
        private System.Windows.Forms.Button btnPW_OK;
        private System.Windows.Forms.Button btnPW_Abbrechen;
        private System.Windows.Forms.TextBox tBox;
    }
}
