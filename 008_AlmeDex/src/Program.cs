using System;
using System.Windows.Forms;

namespace AlmeDex
{
    static class Program
    {
        /// <summary>
        /// maske.exe [workstation [start line]]: the workstation (else the first WS of maske.ini)
        /// and the back end's start line for PelrivexKasseDaten.SetInitData.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.Run(new frmMaskenMain(args.Length > 0 ? args[0] : null, args.Length > 1 ? args[1] : null));
        }
    }
}
