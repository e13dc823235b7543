using System;
using System.Drawing;
using System.Windows.Forms;

namespace AlmeDex.Forms
{
    /// <summary>
    /// The touch keypad of the entry dialogs: digit keys (and a comma where one is added) type into
    /// the target box as keys do (over its selected text), "C" clears it.
    /// </summary>
    public class Ziffernblock : Panel
    {
        public Ziffernblock(TextBox target, int x, int y)
        {
            Target = target;
            Location = new Point(x, y);
            Size = new Size(3 * 72, 4 * 62);
            foreach (string key in new string[] { "7", "8", "9", "4", "5", "6", "1", "2", "3", "C", "0" })
                AddKey(key);
        }

        /// <summary>The box the keys type into (a dialog with two boxes switches it).</summary>
        public TextBox Target { get; set; }

        /// <summary>Adds a key in the next place of the 3 x 4 grid.</summary>
        public void AddKey(string key)
        {
            int i = Controls.Count;
            Button b = DboxEingabe.TouchButton(key == "," ? "btnKomma" : "btn" + key, key, new Rectangle(i % 3 * 72, i / 3 * 62, 66, 56));
            b.Click += new EventHandler(Key_Click);
            Controls.Add(b);
        }

        private void Key_Click(object sender, EventArgs e)
        {
            string key = ((Button)sender).Text;
            if (key == "C")
                Target.Text = string.Empty;
            else
                Target.SelectedText = key;
            Target.Focus();
            Target.SelectionStart = Target.Text.Length;
        }
    }
}
