/*
 * Constructs ReadParamIni without a folder and prints each of its properties on one labelled
 * console line, with the six HOGATEX codes on two lines of three values each.
 */
using System;
using KasseModulReadParamIni;

// Prints the [SYSTEM] and [HOGATEX] settings of param.ini in the working folder.
static class Example
{
    static void Main()
    {
        ReadParamIni ini = new ReadParamIni();
        Console.WriteLine("Programmname:      " + ini.ProgrammName);
        Console.WriteLine("Hogatex-Pfad:      " + ini.HogatexPath);
        Console.WriteLine("Buchungsdatei:     " + ini.HogatexChargeFile);
        Console.WriteLine("Gaestedatei:       " + ini.HogatexGuestFile);
        Console.WriteLine("Holedatei:         " + ini.FileHoleLim);
        Console.WriteLine("Kassenpfad:        " + ini.PfadKasse);
        // The codes are printed as the strings they are kept as, so a value such as 07 keeps its
        // leading zero.
        Console.WriteLine("WG / WS / WA:      " + ini.HogaWg + " / " + ini.HogaWs + " / " + ini.HogaWa);
        Console.WriteLine("PM / CC / TIP:     " + ini.HogaPm + " / " + ini.HogaCC + " / " + ini.HogaTip);
    }
}
