namespace AlmeDex.Forms
{
    partial class frmShowDboxZDat
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private System.Windows.Forms.Button CreateKeypadButton(string name, string text, int x, int y, int width, int tabIndex)
        {
            System.Windows.Forms.Button button = new System.Windows.Forms.Button();
            button.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            button.BackColor = System.Drawing.Color.LightSteelBlue;
            button.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            button.Location = new System.Drawing.Point(x, y);
            button.Name = name;
            button.Size = new System.Drawing.Size(width, 51);
            button.TabIndex = tabIndex;
            button.Text = text;
            button.UseVisualStyleBackColor = false;
            return button;
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.dtDatum2 = new System.Windows.Forms.DateTimePicker();
            this.dtDatum = new System.Windows.Forms.DateTimePicker();
            this.mskDatum2 = new System.Windows.Forms.MaskedTextBox();
            this.lbltgDatum = new System.Windows.Forms.Label();
            this.lblDatum = new System.Windows.Forms.Label();
            this.mskDatum = new System.Windows.Forms.MaskedTextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.button1 = CreateKeypadButton("button1", "C", 261, 422, 65, 3);
            this.btn0 = CreateKeypadButton("btn0", "0", 189, 422, 66, 2);
            this.btn8 = CreateKeypadButton("btn8", "8", 189, 236, 65, 12);
            this.btn6 = CreateKeypadButton("btn6", "6", 260, 298, 65, 10);
            this.btn5 = CreateKeypadButton("btn5", "5", 189, 298, 65, 9);
            this.btn9 = CreateKeypadButton("btn9", "9", 260, 236, 65, 13);
            this.btn1 = CreateKeypadButton("btn1", "1", 118, 360, 65, 5);
            this.btn7 = CreateKeypadButton("btn7", "7", 117, 236, 65, 11);
            this.btn2 = CreateKeypadButton("btn2", "2", 189, 360, 65, 6);
            this.btn4 = CreateKeypadButton("btn4", "4", 118, 298, 65, 8);
            this.btn3 = CreateKeypadButton("btn3", "3", 260, 360, 65, 7);
            this.slResizer1 = new Klik.Windows.Forms.SizeLib.v3.SLResizer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.slResizer1)).BeginInit();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.BackColor = System.Drawing.Color.LightSteelBlue;
            this.btnOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOK.Location = new System.Drawing.Point(230, 504);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(192, 60);
            this.btnOK.TabIndex = 51;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = false;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.BackColor = System.Drawing.Color.LightSteelBlue;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(32, 504);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(192, 60);
            this.btnCancel.TabIndex = 50;
            this.btnCancel.Text = "Abbrechen";
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // dtDatum2
            // 
            this.dtDatum2.CalendarFont = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.dtDatum2.CalendarMonthBackground = System.Drawing.Color.White;
            this.dtDatum2.CustomFormat = "##.##.####";
            this.dtDatum2.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.dtDatum2.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtDatum2.Location = new System.Drawing.Point(244, 91);
            this.dtDatum2.Name = "dtDatum2";
            this.dtDatum2.Size = new System.Drawing.Size(119, 26);
            this.dtDatum2.TabIndex = 24;
            this.dtDatum2.Visible = false;
            // 
            // dtDatum
            // 
            this.dtDatum.CalendarFont = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.dtDatum.CalendarMonthBackground = System.Drawing.Color.White;
            this.dtDatum.CustomFormat = "##.##.####";
            this.dtDatum.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.dtDatum.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtDatum.Location = new System.Drawing.Point(107, 91);
            this.dtDatum.Name = "dtDatum";
            this.dtDatum.Size = new System.Drawing.Size(119, 26);
            this.dtDatum.TabIndex = 23;
            this.dtDatum.Visible = false;
            this.dtDatum.Enter += new System.EventHandler(this.dtDatum_Enter);
            // 
            // mskDatum2
            // 
            this.mskDatum2.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mskDatum2.HideSelection = false;
            this.mskDatum2.InsertKeyMode = System.Windows.Forms.InsertKeyMode.Overwrite;
            this.mskDatum2.Location = new System.Drawing.Point(222, 183);
            this.mskDatum2.Mask = "00/00/0000";
            this.mskDatum2.Name = "mskDatum2";
            this.mskDatum2.Size = new System.Drawing.Size(130, 31);
            this.mskDatum2.TabIndex = 1;
            this.mskDatum2.ValidatingType = typeof(System.DateTime);
            this.mskDatum2.Visible = false;
            this.mskDatum2.MouseClick += new System.Windows.Forms.MouseEventHandler(this.mskDatum2_MouseClick);
            this.mskDatum2.Enter += new System.EventHandler(this.mskDatum_Enter);
            // 
            // lbltgDatum
            // 
            this.lbltgDatum.AutoSize = true;
            this.lbltgDatum.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbltgDatum.Location = new System.Drawing.Point(152, 20);
            this.lbltgDatum.Name = "lbltgDatum";
            this.lbltgDatum.Size = new System.Drawing.Size(57, 20);
            this.lbltgDatum.TabIndex = 22;
            this.lbltgDatum.Text = "label2";
            this.lbltgDatum.Visible = false;
            // 
            // lblDatum
            // 
            this.lblDatum.AutoSize = true;
            this.lblDatum.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDatum.Location = new System.Drawing.Point(28, 20);
            this.lblDatum.Name = "lblDatum";
            this.lblDatum.Size = new System.Drawing.Size(113, 20);
            this.lblDatum.TabIndex = 21;
            this.lblDatum.Text = "Tagesdatum:";
            this.lblDatum.Visible = false;
            // 
            // mskDatum
            // 
            this.mskDatum.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mskDatum.HideSelection = false;
            this.mskDatum.InsertKeyMode = System.Windows.Forms.InsertKeyMode.Overwrite;
            this.mskDatum.Location = new System.Drawing.Point(73, 183);
            this.mskDatum.Mask = "00/00/0000";
            this.mskDatum.Name = "mskDatum";
            this.mskDatum.Size = new System.Drawing.Size(136, 31);
            this.mskDatum.TabIndex = 0;
            this.mskDatum.ValidatingType = typeof(System.DateTime);
            this.mskDatum.MouseClick += new System.Windows.Forms.MouseEventHandler(this.mskDatum_MouseClick);
            this.mskDatum.Enter += new System.EventHandler(this.mskDatum_Enter);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(69, 143);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(120, 20);
            this.label1.TabIndex = 17;
            this.label1.Text = "Zahlungsdatum";
            // 
            // keypad
            // 
            this.button1.Click += new System.EventHandler(this.button1_Click);
            this.btn0.Click += new System.EventHandler(this.btn1_Click);
            this.btn8.Click += new System.EventHandler(this.btn1_Click);
            this.btn6.Click += new System.EventHandler(this.btn1_Click);
            this.btn5.Click += new System.EventHandler(this.btn1_Click);
            this.btn9.Click += new System.EventHandler(this.btn1_Click);
            this.btn1.Click += new System.EventHandler(this.btn1_Click);
            this.btn7.Click += new System.EventHandler(this.btn1_Click);
            this.btn2.Click += new System.EventHandler(this.btn1_Click);
            this.btn4.Click += new System.EventHandler(this.btn1_Click);
            this.btn3.Click += new System.EventHandler(this.btn1_Click);
            // 
            // slResizer1
            // 
            this.slResizer1.MainContainer = this;
            this.slResizer1.MainContainerStartSize = new System.Drawing.Size(446, 595);
            // 
            // frmShowDboxZDat
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(251)))), ((int)(((byte)(252)))), ((int)(((byte)(192)))));
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(446, 595);
            this.ControlBox = false;
            this.Controls.Add(this.dtDatum2);
            this.Controls.Add(this.dtDatum);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.mskDatum2);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.mskDatum);
            this.Controls.Add(this.lbltgDatum);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lblDatum);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.btn5);
            this.Controls.Add(this.btn0);
            this.Controls.Add(this.btn3);
            this.Controls.Add(this.btn8);
            this.Controls.Add(this.btn4);
            this.Controls.Add(this.btn6);
            this.Controls.Add(this.btn2);
            this.Controls.Add(this.btn7);
            this.Controls.Add(this.btn9);
            this.Controls.Add(this.btn1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Name = "frmShowDboxZDat";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Deactivate += new System.EventHandler(this.frmShowDboxZDat_Deactivate);
            this.Load += new System.EventHandler(this.frmShowDboxZDat_Load);
            this.Shown += new System.EventHandler(this.frmShowDboxZDat_Shown);
            this.Activated += new System.EventHandler(this.frmShowDboxZDat_Activated);
            ((System.ComponentModel.ISupportInitialize)(this.slResizer1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.Button btn0;
        private System.Windows.Forms.Button btn8;
        private System.Windows.Forms.Button btn6;
        private System.Windows.Forms.Button btn5;
        private System.Windows.Forms.Button btn9;
        private System.Windows.Forms.Button btn1;
        private System.Windows.Forms.Button btn7;
        private System.Windows.Forms.Button btn2;
        private System.Windows.Forms.Button btn4;
        private System.Windows.Forms.Button btn3;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.MaskedTextBox mskDatum;
        private System.Windows.Forms.MaskedTextBox mskDatum2;
        private System.Windows.Forms.Label lbltgDatum;
        private System.Windows.Forms.Label lblDatum;
        private System.Windows.Forms.DateTimePicker dtDatum2;
        private System.Windows.Forms.DateTimePicker dtDatum;
        private Klik.Windows.Forms.SizeLib.v3.SLResizer slResizer1;
    }
}
