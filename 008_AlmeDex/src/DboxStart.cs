using System;
using System.Drawing;
using System.Windows.Forms;

namespace AlmeDex
{
    /// <summary>
    /// The start screen inside frmMaskenMain, behind the dialogs: the header lines of the settings
    /// (HEADER=) and a message line that SetLabelMessage sets (e.g. while a chip reader starts).
    /// </summary>
    public class DboxStart : Form
    {
        private readonly Label lblMessage = new Label();

        public DboxStart()
        {
            BackColor = clsVariablen.FormBackColor;
            Label lblHeader = new Label();
            lblHeader.Name = "lblHeader";
            lblHeader.Text = string.Join(Environment.NewLine, clsVariablen.HeaderList.ToArray());
            lblHeader.Font = new Font("Microsoft Sans Serif", 20.25F, FontStyle.Bold);
            lblHeader.TextAlign = ContentAlignment.MiddleCenter;
            lblHeader.Dock = DockStyle.Fill;
            lblMessage.Name = "lblMessage";
            lblMessage.Font = new Font("Microsoft Sans Serif", 15.75F, FontStyle.Bold);
            lblMessage.TextAlign = ContentAlignment.MiddleCenter;
            lblMessage.Dock = DockStyle.Bottom;
            lblMessage.Height = 60;
            Controls.Add(lblHeader);
            Controls.Add(lblMessage);
        }

        public void SetLabelMessage(string message)
        {
            lblMessage.Text = message;
            lblMessage.Refresh();
        }
    }
}
