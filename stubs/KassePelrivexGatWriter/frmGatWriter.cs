// Stand-in for frmGatWriter of the outside chip-card writer KassePelrivexGatWriter. A device can't be
// had here: this plain stand-in is the writer's window for the named port, ready when a port is named.
using System.Windows.Forms;

namespace KassePelrivexGatWriter
{
    public class frmGatWriter : Form
    {
        public frmGatWriter(string com)
        {
            Text = "Chipkarte " + com;
            IsReady = !string.IsNullOrEmpty(com);
        }

        public bool IsReady { get; private set; }
    }
}
