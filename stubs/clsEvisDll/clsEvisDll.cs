// Stand-in for clsEvisDll, the wrapper of the Evis chip reader's Windows DLL (Third*/TXRX_* calls).
// A device can't be had here: this plain stand-in is one reader that opens on any port. The chip lying
// on it (status 10) is the line "user number|balance in cents" of chipleser.txt in the current folder
// (the till folder), which the user writes (no file or an empty one: no chip); each call reads it and
// a new balance is written back. Its categories live in memory. Calls answer 0 (done) as the DLL does.
using System.IO;

public static class clsEvisDll
{
    private static bool open;
    private static byte department, userCategory, priceCategory;
    private static uint maxBalance = 65535;

    // The chip on the reader: user number and balance, or null when none lies there.
    private static uint[] Chip()
    {
        string line = File.Exists("chipleser.txt") ? File.ReadAllText("chipleser.txt").Trim() : string.Empty;
        return line.Length == 0 ? null : System.Array.ConvertAll(line.Split('|'), uint.Parse);
    }

    public static bool ThirdInitObj(ref short obj) { obj = 1; return true; }

    public static bool ThirdOpenRS232Mode(short obj, byte com, ushort baud, byte dataBits) { open = obj == 1; return open; }

    public static void ThirdSetTimeout(short obj, int milliseconds) { }

    public static void ThirdGetErrorcode(short obj, ref byte error) { error = (byte)(open ? 0 : 1); }

    public static void ThirdClose(short obj) { open = false; }

    public static void ThirdDestroyObj(short obj) { }

    public static short TXRX_StatusLesen(short obj, ref byte status, ref byte region)
    {
        status = (byte)(open && Chip() != null ? 10 : 0); region = 0;
        return (short)(open ? 0 : 1);
    }

    public static short TXRX_KategorieLesen(short obj, ref byte dep, ref byte userCat, ref byte priceCat, ref uint user)
    {
        uint[] chip = Chip();
        dep = department; userCat = userCategory; priceCat = priceCategory; user = chip == null ? 0 : chip[0];
        return (short)(open && chip != null ? 0 : 1);
    }

    public static short TXRX_Synchronisieren(short obj, ref int parameter) { return (short)(open ? 0 : 1); }

    public static short TXRX_BetragLesen(short obj, ref uint value, ref uint max)
    {
        uint[] chip = Chip();
        value = chip == null ? 0 : chip[1]; max = maxBalance;
        return (short)(open && chip != null ? 0 : 1);
    }

    public static short TXRX_BetragSchreiben(short obj, ushort max, uint value)
    {
        uint[] chip = Chip();
        if (!open || chip == null) return 1;
        maxBalance = max;
        File.WriteAllText("chipleser.txt", chip[0] + "|" + value);
        return 0;
    }
}
