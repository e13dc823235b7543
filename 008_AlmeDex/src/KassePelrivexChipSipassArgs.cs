using System;

namespace AlmeDex
{
    /// <summary>
    /// Event data of a chip read by clsChipSipass: the reader status (1 = chip read), the user
    /// number and the record handed on to the till (CHIPSTATUS).
    /// </summary>
    public class KassePelrivexChipSipassArgs : EventArgs
    {
        public readonly int _status;
        public readonly string _benutzerNr;
        public readonly string _uebergabe;

        public KassePelrivexChipSipassArgs(int status, string benutzerNr, string uebergabe)
        {
            _status = status;
            _benutzerNr = benutzerNr;
            _uebergabe = uebergabe;
        }
    }
}
