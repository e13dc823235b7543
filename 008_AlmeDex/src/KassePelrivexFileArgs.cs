/*
 * Event data with three read-only strings; ReadKasseFile fills Text with the file's first line,
 * Direction with "PC" and WS with its ws argument.
 */
using System;

using System.Runtime.CompilerServices;

namespace AlmeDex
{
    #region Eventargs

    public class KassePelrivexFileArgs : EventArgs
    {
        
        public readonly string Text;
        public readonly string Direction;
        public readonly string WS;

        public KassePelrivexFileArgs(string s, string dir, string ws)
        {
            Text = s;
            this.Direction = dir;
            this.WS = ws;
        }
    }

    #endregion
}
