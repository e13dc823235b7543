using System;
using System.Data;
using System.Windows.Forms;
using WeldeRix;

// Opens the layout editor on a small article table for the sparte given as the first argument
// (SPEI when none). Columns 3 and 4 make a button's text and column 2 its tag; the layout is kept
// in buttons.xml in the working folder.
static class Example
{
    [STAThread]
    static void Main(string[] args)
    {
        string sparte = args.Length > 0 ? args[0] : "SPEI";
        DataTable artikel = new DataTable("Artikel");
        foreach (string c in new[] { "sparte", "warengruppe", "artnr", "bez1", "bez2" })
            artikel.Columns.Add(c);
        artikel.Rows.Add(sparte, "1", "101", "Suppe ", "klein");
        artikel.Rows.Add(sparte, "1", "102", "Schnitzel ", "Wiener Art");
        artikel.Rows.Add(sparte, "2", "201", "Apfelstrudel ", "mit Sahne");
        Application.Run(new frmLayout(artikel, sparte));
    }
}
