// Stand-in for clsEvisDll, the wrapper of the Evis chip reader's Windows DLL (Third*/TXRX_* calls).
// A device can't be had here: this plain stand-in is one reader that opens on any port, with one chip
// lying on it (status 10) whose categories, user number and balance live in memory. Calls answer 0
// (done) as the DLL does. A test lays its chip by setting UserNumber and Balance.
public static class clsEvisDll
{
    private static bool open;
    private static byte department, userCategory, priceCategory;
    private static uint maxBalance = 65535;
    public static uint UserNumber, Balance;

    public static bool ThirdInitObj(ref short obj) { obj = 1; return true; }

    public static bool ThirdOpenRS232Mode(short obj, byte com, ushort baud, byte dataBits) { open = obj == 1; return open; }

    public static void ThirdSetTimeout(short obj, int milliseconds) { }

    public static void ThirdGetErrorcode(short obj, ref byte error) { error = (byte)(open ? 0 : 1); }

    public static void ThirdClose(short obj) { open = false; }

    public static void ThirdDestroyObj(short obj) { }

    public static short TXRX_StatusLesen(short obj, ref byte status, ref byte region)
    {
        status = (byte)(open ? 10 : 0); region = 0;
        return (short)(open ? 0 : 1);
    }

    public static short TXRX_KategorieLesen(short obj, ref byte dep, ref byte userCat, ref byte priceCat, ref uint user)
    {
        dep = department; userCat = userCategory; priceCat = priceCategory; user = UserNumber;
        return (short)(open ? 0 : 1);
    }

    public static short TXRX_Synchronisieren(short obj, ref int parameter) { return (short)(open ? 0 : 1); }

    public static short TXRX_BetragLesen(short obj, ref uint value, ref uint max)
    {
        value = Balance; max = maxBalance;
        return (short)(open ? 0 : 1);
    }

    public static short TXRX_BetragSchreiben(short obj, ushort max, uint value)
    {
        if (!open) return 1;
        maxBalance = max; Balance = value;
        return 0;
    }
}
