using System;
using System.Windows.Forms;

namespace KasseCopyFilFiles
{
    static class Program
    {
        /// <summary>
        /// The first argument is the branch number, 1 to 9; none or 0 starts head office. A second
        /// copy of the program ends at once.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            if (ReadIniFile.havePrevInstance())
                return;
            Application.Run(new frmCpyFiles(args.Length > 0 ? int.Parse(args[0]) : 0));
        }
    }
}
