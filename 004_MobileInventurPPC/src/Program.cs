/*
 * Runs the Master form as the application's main window.
 */
using System;
using System.Windows.Forms;

namespace MobileInventurPPC{
    static class Program{
        [STAThread]
        static void Main(){
            Application.Run(new Master());
        }
    }
}
