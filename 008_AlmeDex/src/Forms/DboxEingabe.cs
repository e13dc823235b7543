using System;
using System.Drawing;
using System.Windows.Forms;

namespace AlmeDex.Forms
{
    /// <summary>
    /// Base of the number-entry dialogs (waiter code, chef code, retro number or room): a title, an
    /// entry box with touch keypad, an info line, OK and Abbrechen. OK answers the back end "OK" with
    /// the entry, Abbrechen (also Escape) answers "C"; both close the dialog.
    /// </summary>
    public class DboxEingabe : Form
    {
        protected readonly Label lblTitel = new Label();
        protected readonly Label lblInfo = new Label();
        protected readonly TextBox txtEingabe = new TextBox();
        protected readonly Ziffernblock ziffernblock;
        protected readonly string ws;

        public DboxEingabe(string caption, string ws)
        {
            this.ws = ws;
            InitDialog(this, caption, 400, 480);
            lblTitel.Font = TouchFont;
            lblTitel.TextAlign = ContentAlignment.MiddleCenter;
            lblTitel.Bounds = new Rectangle(12, 12, 376, 32);
            txtEingabe.Name = "txtEingabe";
            txtEingabe.Font = new Font("Microsoft Sans Serif", 20.25F, FontStyle.Bold);
            txtEingabe.TextAlign = HorizontalAlignment.Center;
            txtEingabe.Bounds = new Rectangle(92, 52, 216, 38);
            lblInfo.Name = "lblInfo";
            lblInfo.TextAlign = ContentAlignment.MiddleCenter;
            lblInfo.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Bold);
            lblInfo.Bounds = new Rectangle(12, 94, 376, 26);

            Button btnOK = TouchButton("btnOK", "OK", new Rectangle(12, 400, 182, 66));
            btnOK.Click += new EventHandler(btnOK_Click);
            Button btnCancel = TouchButton("btnCancel", "Abbrechen", new Rectangle(206, 400, 182, 66));
            btnCancel.Click += new EventHandler(btnCancel_Click);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            ziffernblock = new Ziffernblock(txtEingabe, 92, 130);
            Controls.AddRange(new Control[] { lblTitel, txtEingabe, lblInfo, ziffernblock, btnOK, btnCancel });
        }

        internal static readonly Font TouchFont = new Font("Microsoft Sans Serif", 15.75F, FontStyle.Bold);

        /// <summary>The common frame of the program's touch dialogs.</summary>
        internal static void InitDialog(Form dialog, string caption, int width, int height)
        {
            dialog.Text = caption;
            dialog.ClientSize = new Size(width, height);
            dialog.FormBorderStyle = FormBorderStyle.FixedDialog;
            dialog.StartPosition = FormStartPosition.CenterScreen;
            dialog.ControlBox = false;
            dialog.BackColor = clsVariablen.littleFormsColor;
        }

        internal static Button TouchButton(string name, string text, Rectangle bounds)
        {
            Button b = new Button();
            b.Name = name;
            b.Text = text;
            b.Font = TouchFont;
            b.BackColor = Color.LightSteelBlue;
            b.Bounds = bounds;
            return b;
        }

        /// <summary>The lists of the program's touch dialogs: one row selected, whole rows.</summary>
        internal static ListView TouchList(string name, Rectangle bounds, params string[] columns)
        {
            ListView l = new ListView();
            l.Name = name;
            l.Bounds = bounds;
            l.View = View.Details;
            l.FullRowSelect = true;
            l.HideSelection = false;
            l.MultiSelect = false;
            l.Font = new Font("Microsoft Sans Serif", 12F);
            foreach (string c in columns)
                l.Columns.Add(c, (bounds.Width - 4) / columns.Length);
            return l;
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (Visible)
                txtEingabe.Focus();
        }

        /// <summary>The answer of OK: "OK" with the entry; a dialog that answers otherwise overrides it.</summary>
        protected virtual void AnswerOK()
        {
            KassePelrivexFilePCOM.WriteKasseFile("OK", txtEingabe.Text.Trim(), ws);
        }

        protected virtual void AnswerCancel()
        {
            KassePelrivexFilePCOM.WriteKasseFile("C", ws);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            try
            {
                AnswerOK();
            }
            catch (Exception ex) when (ex is FormatException || ex is OverflowException)
            {
                // An entry that is no number is refused as the order window refuses one: no answer,
                // the dialog stays open.
                MessageBox.Show("Fehler bei der Eingabe " + ex.Message);
                return;
            }
            txtEingabe.Text = string.Empty;
            DialogResult = DialogResult.OK;
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            AnswerCancel();
            txtEingabe.Text = string.Empty;
            DialogResult = DialogResult.Cancel;
            Close();
        }
    }
}
