using System.Drawing;

namespace AlmeDex
{
    /// <summary>
    /// The program's images (arrow buttons of the list dialogs). The art is missing, so each is a
    /// blank placeholder.
    /// </summary>
    internal static class Resource1
    {
        internal static Bitmap up { get { return new Bitmap(32, 32); } }
        internal static Bitmap down { get { return new Bitmap(32, 32); } }
        internal static Bitmap page_up { get { return new Bitmap(32, 32); } }
        internal static Bitmap page_down { get { return new Bitmap(32, 32); } }
    }
}
