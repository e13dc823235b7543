// Opens the guest file and the table plan in the data path psql of the current folder (psql/database.txt
// names its PostgreSQL database), lists the plan of room 1, looks up a guest by each key, scans all
// guests (info.log) and closes.
using System;
using System.Data;
using System.IO;

class Beispiel
{
    static void Main()
    {
        var btrv = new BtrvAccessTipl.BtrvAccessTipl("");
        btrv.OpenGaesteKartei();
        Console.WriteLine("OpenGaesteKartei: " + btrv.ErrorCode + " " + btrv.ErrorStatusMeldung);
        foreach (DataTable dt in btrv.GetTiplanData(1))
            foreach (DataRow row in dt.Rows)
                Console.WriteLine(dt.TableName + ": " + row["ID"] + " " + row["Bezeichnung"] + " bei " + row["ButtonX"] + "," + row["ButtonY"]);
        btrv.GetGaesteGL(0, "MEIER", 0);
        Console.WriteLine("Gast MEIER (key0): " + btrv.ErrorCode);
        btrv.GetGaesteGL(1, "02", 1205);
        Console.WriteLine("Gast 02/1205 (key1): " + btrv.ErrorCode);
        btrv.GetGaesteGL(2, "4711", 0);
        Console.WriteLine("Gast Karte 4711 (key2): " + btrv.ErrorCode);
        btrv.GetGaesteGRGL(0, "", 0);
        Console.Write("info.log:\n" + File.ReadAllText("info.log"));
        btrv.CloseBtrieveDatabase();
    }
}
