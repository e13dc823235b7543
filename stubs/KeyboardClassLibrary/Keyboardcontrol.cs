// Stand-in for the outside on-screen keyboard control KeyboardClassLibrary (used by 001's frmName and
// 008's DboxMessageSenden): a panel of key buttons; a click raises UserKeyPressed with the key in
// SendKeys form ("A", "{BACKSPACE}", "{ENTER}", " "), which the host sends to its text box.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace KeyboardClassLibrary
{
    /// <summary>Buchstaben: letters only; Standard: a row of digits above the letters.</summary>
    public enum BoW { Standard, Buchstaben }

    public class KeyboardEventArgs : EventArgs
    {
        public readonly string KeyboardKeyPressed;
        public KeyboardEventArgs(string key) { KeyboardKeyPressed = key; }
    }

    public delegate void KeyboardDelegate(object sender, KeyboardEventArgs e);

    public class Keyboardcontrol : UserControl
    {
        static readonly string[] Rows = { "1234567890", "QWERTZUIOPÜ", "ASDFGHJKLÖÄ", "YXCVBNM,.-" };
        BoW type = BoW.Standard;
        bool shift;

        public event KeyboardDelegate UserKeyPressed;

        public Keyboardcontrol() { Build(); }

        public BoW KeyboardType
        {
            get { return type; }
            set { type = value; Build(); }
        }

        void Build()
        {
            while (Controls.Count > 0) Controls[0].Dispose();
            int first = type == BoW.Standard ? 0 : 1, y = 0;
            int w = Math.Max(Width / 12, 20), h = Math.Max(Height / (Rows.Length - first + 1), 20);
            for (int r = first; r < Rows.Length; r++, y += h)
                for (int i = 0; i < Rows[r].Length; i++)
                {
                    string c = Rows[r][i].ToString();
                    Add(shift ? c : c.ToLower(), null, (int)((i + (r - first) % 2 * 0.5) * w), y, w, h);
                }
            Add("Shift", "", 0, y, 2 * w, h);
            Add("", " ", 2 * w, y, 6 * w, h);
            Add("<-", "{BACKSPACE}", 8 * w, y, 2 * w, h);
            Add("Enter", "{ENTER}", 10 * w, y, 2 * w, h);
        }

        // key: the SendKeys text (null: the caption itself; "": the Shift key).
        void Add(string caption, string key, int x, int y, int w, int h)
        {
            var b = new Key { Text = caption, Bounds = new Rectangle(x, y, w - 2, h - 2), TabStop = false,
                BackColor = SystemColors.Window, Font = new Font(FontFamily.GenericSansSerif, Math.Max(8f, h / 4f)) };
            b.Click += delegate
            {
                if (key == "") { shift = !shift; Build(); }
                else if (UserKeyPressed != null) UserKeyPressed(this, new KeyboardEventArgs(key ?? caption));
            };
            Controls.Add(b);
        }

        protected override void OnResize(EventArgs e) { base.OnResize(e); Build(); }

        // A key pressed with the mouse takes no focus from the text box that the host types into.
        class Key : Button
        {
            protected override void WndProc(ref Message m)
            {
                bool press = m.Msg == 0x201 || m.Msg == 0x203; // WM_LBUTTONDOWN, WM_LBUTTONDBLCLK
                if (press) SetStyle(ControlStyles.Selectable, false);
                base.WndProc(ref m);
                if (press) SetStyle(ControlStyles.Selectable, true);
            }
        }
    }
}
