using System.Drawing;
using System.Windows.Forms;
using AlmeDex.Forms;

namespace AlmeDex
{
    /// <summary>
    /// The program's own message box, in touch size: the message and one button for each answer
    /// that the MessageBoxButtons value offers; ShowDialog returns the answer.
    /// </summary>
    public class frmShowMessageBox : Form
    {
        /// <summary>
        /// A one-argument call gives an Info box with a single OK button.
        /// </summary>
        public frmShowMessageBox(string message)
            : this(message, "Info", MessageBoxButtons.OK)
        {
        }

        public frmShowMessageBox(string message, string caption, MessageBoxButtons buttons)
        {
            DboxEingabe.InitDialog(this, caption, 560, 260);
            Label lblMessage = new Label();
            lblMessage.Name = "lblMessage";
            lblMessage.Text = message;
            lblMessage.Font = new Font("Microsoft Sans Serif", 14.25F, FontStyle.Bold);
            lblMessage.TextAlign = ContentAlignment.MiddleCenter;
            lblMessage.Bounds = new Rectangle(12, 12, 536, 150);
            Controls.Add(lblMessage);

            switch (buttons)
            {
                case MessageBoxButtons.OKCancel:
                    AddButtons(new string[] { "OK", "Abbrechen" }, new DialogResult[] { DialogResult.OK, DialogResult.Cancel });
                    break;
                case MessageBoxButtons.AbortRetryIgnore:
                    AddButtons(new string[] { "Abbrechen", "Wiederholen", "Ignorieren" }, new DialogResult[] { DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore });
                    break;
                case MessageBoxButtons.YesNoCancel:
                    AddButtons(new string[] { "Ja", "Nein", "Abbrechen" }, new DialogResult[] { DialogResult.Yes, DialogResult.No, DialogResult.Cancel });
                    break;
                case MessageBoxButtons.YesNo:
                    AddButtons(new string[] { "Ja", "Nein" }, new DialogResult[] { DialogResult.Yes, DialogResult.No });
                    break;
                case MessageBoxButtons.RetryCancel:
                    AddButtons(new string[] { "Wiederholen", "Abbrechen" }, new DialogResult[] { DialogResult.Retry, DialogResult.Cancel });
                    break;
                // MessageBoxButtons.OK and any value not listed above get a single OK button.
                default:
                    AddButtons(new string[] { "OK" }, new DialogResult[] { DialogResult.OK });
                    break;
            }
        }

        private void AddButtons(string[] texts, DialogResult[] results)
        {
            // This splits the 536-pixel row among the buttons with 12-pixel gaps. For three
            // buttons, (536 - 24) / 3 = 170, placed at x 12, 194 and 376.
            int width = (536 - (texts.Length - 1) * 12) / texts.Length;
            for (int i = 0; i < texts.Length; i++)
            {
                // The name comes from the DialogResult, for example btnRetry or btnCancel.
                Button b = DboxEingabe.TouchButton("btn" + results[i], texts[i], new Rectangle(12 + i * (width + 12), 180, width, 66));
                b.DialogResult = results[i];
                Controls.Add(b);
                // Only the first button becomes AcceptButton; for the Abort/Retry/Ignore set that
                // is Abbrechen, which returns Abort.
                if (i == 0) AcceptButton = b;
            }
        }
    }
}
