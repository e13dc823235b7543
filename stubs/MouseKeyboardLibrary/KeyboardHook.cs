// Stand-in for KeyboardHook of the outside library MouseKeyboardLibrary. The original hooks the
// keyboard of the whole Windows desktop; this one can only see the program's own key messages, which
// it takes from the message loop (IMessageFilter) while started and raises as KeyDown. A handler
// that sets Handled swallows the key.
using System.Windows.Forms;

namespace MouseKeyboardLibrary
{
    public class KeyboardHook : IMessageFilter
    {
        private const int WM_KEYDOWN = 0x100, WM_SYSKEYDOWN = 0x104;

        public event KeyEventHandler KeyDown;
        public bool IsStarted { get; private set; }

        public void Start()
        {
            if (IsStarted) return;
            Application.AddMessageFilter(this);
            IsStarted = true;
        }

        public void Stop()
        {
            if (!IsStarted) return;
            Application.RemoveMessageFilter(this);
            IsStarted = false;
        }

        public bool PreFilterMessage(ref Message m)
        {
            if ((m.Msg != WM_KEYDOWN && m.Msg != WM_SYSKEYDOWN) || KeyDown == null) return false;
            KeyEventArgs e = new KeyEventArgs((Keys)(int)(long)m.WParam | Control.ModifierKeys);
            KeyDown(this, e);
            return e.Handled;
        }
    }
}
