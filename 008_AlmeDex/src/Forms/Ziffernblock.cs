using System;
using System.Drawing;
using System.Windows.Forms;

namespace AlmeDex.Forms
{
    /// <summary>
    /// The touch keypad of the entry dialogs: digit keys append to the target box, "C" clears it.
    /// </summary>
    public class Ziffernblock : Panel
    {
        private readonly TextBox target;

        public Ziffernblock(TextBox target, int x, int y)
        {
            this.target = target;
            Location = new Point(x, y);
            Size = new Size(3 * 72, 4 * 62);
            string[] keys = { "7", "8", "9", "4", "5", "6", "1", "2", "3", "C", "0" };
            for (int i = 0; i < keys.Length; i++)
            {
                Button b = DboxEingabe.TouchButton("btn" + keys[i], keys[i], new Rectangle(i % 3 * 72, i / 3 * 62, 66, 56));
                b.Click += new EventHandler(Key_Click);
                Controls.Add(b);
            }
        }

        private void Key_Click(object sender, EventArgs e)
        {
            string key = ((Button)sender).Text;
            target.Text = key == "C" ? string.Empty : target.Text + key;
            target.Focus();
            target.SelectionStart = target.Text.Length;
        }
    }
}
