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
            for (int r = first; r < Rows.Length; r++, y++)
                for (int i = 0; i < Rows[r].Length; i++)
                {
                    string c = Rows[r][i].ToString();
                    Add(shift ? c : c.ToLower(), null, i + (r - first) % 2 * 0.5f, y, 1);
                }
            Add("Shift", "", 0, y, 2);
            Add("", " ", 2, y, 6);
            Add("<-", "{BACKSPACE}", 8, y, 2);
            Add("Enter", "{ENTER}", 10, y, 2);
            PerformLayout();
        }

        // key: the SendKeys text (null: the caption itself; "": the Shift key); x, row and width in
        // keys of a grid 12 keys wide (set out by OnLayout).
        void Add(string caption, string key, float x, int row, float width)
        {
            var b = new Key { Text = caption, Tag = new RectangleF(x, row, width, 1), TabStop = false, BackColor = SystemColors.Window };
            b.Click += delegate
            {
                if (key == "") { shift = !shift; Build(); }
                else if (UserKeyPressed != null) UserKeyPressed(this, new KeyboardEventArgs(key ?? caption));
            };
            Controls.Add(b);
        }

        // The keys fill the size that the host gives the control, also after a host scaled them with it.
        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            float w = Math.Max(Width / 12f, 20), h = Math.Max(Height / (Rows.Length - (type == BoW.Standard ? 0 : 1) + 1f), 20);
            foreach (Control b in Controls)
            {
                RectangleF k = (RectangleF)b.Tag;
                b.Bounds = new Rectangle((int)(k.X * w), (int)(k.Y * h), (int)(k.Width * w) - 2, (int)h - 2);
                if (Math.Abs(b.Font.Size - Math.Max(8f, h / 4)) > 0.1) b.Font = new Font(FontFamily.GenericSansSerif, Math.Max(8f, h / 4));
            }
        }

        // A key pressed with the mouse takes no focus from the text box that the host types into.
        class Key : Button
        {
            // A font that a host scaled with its window gives way to the keyboard's own again.
            protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); if (Parent != null) Parent.PerformLayout(); }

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
