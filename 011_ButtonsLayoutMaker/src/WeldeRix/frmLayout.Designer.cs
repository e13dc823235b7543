namespace WeldeRix
{
    using System;
    using System.ComponentModel;

    using System.Drawing;
    using System.Windows.Forms;
 
    partial class frmLayout
    {
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button btnAddButton;
        private System.Windows.Forms.Button btnSaveLayout;
        private System.Windows.Forms.DataGridView dgArtikel;
        private System.Windows.Forms.Button btnDelete;

        private System.ComponentModel.IContainer components = null;
 
        /// <summary>
        /// Bereinigung aller verwendeten Ressourcen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
 
        #region Vom Windows Form-Designer generierter Code
 
        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnAddButton = new System.Windows.Forms.Button();
            this.btnSaveLayout = new System.Windows.Forms.Button();
            this.dgArtikel = new System.Windows.Forms.DataGridView();
            this.btnDelete = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.dgArtikel)).BeginInit();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.AllowDrop = true;
            this.panel1.BackColor = System.Drawing.Color.Silver;
            this.panel1.Location = new System.Drawing.Point(460, 146);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(536, 577);
            this.panel1.TabIndex = 1;
            this.panel1.DragOver += new System.Windows.Forms.DragEventHandler(this.panel1_DragOver);
            this.panel1.DragDrop += new System.Windows.Forms.DragEventHandler(this.panel1_DragDrop);
            // 
            // btnAddButton
            // 
            this.btnAddButton.Location = new System.Drawing.Point(460, 9);
            this.btnAddButton.Name = "btnAddButton";
            this.btnAddButton.Size = new System.Drawing.Size(111, 36);
            this.btnAddButton.TabIndex = 2;
            this.btnAddButton.Text = "Add Button";
            this.btnAddButton.UseVisualStyleBackColor = true;
            this.btnAddButton.Click += new System.EventHandler(this.button2_Click);
            // 
            // btnSaveLayout
            // 
            this.btnSaveLayout.Location = new System.Drawing.Point(874, 9);
            this.btnSaveLayout.Name = "btnSaveLayout";
            this.btnSaveLayout.Size = new System.Drawing.Size(111, 36);
            this.btnSaveLayout.TabIndex = 3;
            this.btnSaveLayout.Text = "Save Layout";
            this.btnSaveLayout.UseVisualStyleBackColor = true;
            this.btnSaveLayout.Click += new System.EventHandler(this.button3_Click);
            // 
            // dgArtikel
            // 
            this.dgArtikel.AllowUserToAddRows = false;
            this.dgArtikel.AllowUserToDeleteRows = false;
            this.dgArtikel.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgArtikel.Location = new System.Drawing.Point(8, 146);
            this.dgArtikel.Name = "dgArtikel";
            this.dgArtikel.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgArtikel.Size = new System.Drawing.Size(439, 577);
            this.dgArtikel.TabIndex = 4;
            // 
            // btnDelete
            // 
            this.btnDelete.Location = new System.Drawing.Point(460, 51);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(111, 33);
            this.btnDelete.TabIndex = 5;
            this.btnDelete.Text = "Delete Button";
            this.btnDelete.UseVisualStyleBackColor = true;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // frmLayout
            // 
            this.AllowDrop = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(997, 723);
            this.Controls.Add(this.btnDelete);
            this.Controls.Add(this.dgArtikel);
            this.Controls.Add(this.btnSaveLayout);
            this.Controls.Add(this.btnAddButton);
            this.Controls.Add(this.panel1);
            this.Name = "frmLayout";
            this.Text = "LayoutMaker";
            this.DragDrop += new System.Windows.Forms.DragEventHandler(this.Form1_DragDrop);
            this.DragOver += new System.Windows.Forms.DragEventHandler(this.Form1_DragOver);
            ((System.ComponentModel.ISupportInitialize)(this.dgArtikel)).EndInit();
            this.ResumeLayout(false);

        }
 
        #endregion
    }
}
