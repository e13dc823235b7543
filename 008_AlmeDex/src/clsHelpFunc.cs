/*
 * Static helpers for a cash-register front end. They bring another process's main window forward
 * through user32 calls and convert code-page 850/1252 bytes and six-digit date strings. They also
 * load pipe-delimited text files into DataTables and a colour Hashtable, which are then published
 * through clsVariablen fields. Each loader fills a fresh table line by line and assigns it to the
 * shared field only at the end, so other code sees either the old table or the new one;
 * LoadZimmerToDataTable and LoadChipDetails publish from finally, keeping rows read before an
 * error. ShowMessageBox turns a dialog result into a short code written through
 * KassePelrivexFilePCOM.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using System.Text;
using System.Management;
using System.Data;
using System.Drawing;


namespace AlmeDex
{
    /// <summary>
    /// Nearly all members are static; an instance only holds a device reference and a layout file
    /// path.
    /// </summary>
    public class clsHelpFunc
    {
        // to set window foreground
        [DllImport("User32.dll")]
        private static extern IntPtr SetForegroundWindow(IntPtr hWnd); // 'sets keyboard focus to the specified window

        [DllImport("User32.dll")]
        private static extern IntPtr ShowWindow(IntPtr hWnd, Int32 nCmdShow);

        [DllImport("User32.dll")]
        private static extern IntPtr ShowWindowAsync(IntPtr hWnd, Int32 nCmdShow);

        [DllImport("User32.dll")]
        private static extern IntPtr SetActiveWindow(IntPtr hWnd);

        /// <summary>
        /// Used with HWND_TOP (0) and SWP_* flags, so only the z-order and visibility change and
        /// the coordinates passed are ignored.
        /// </summary>
        [DllImport("user32.dll")]
        public static extern IntPtr SetWindowPos(IntPtr hWnd, //Window handle
                                        int hWndInsertAfter,
                                        int x,
                                        int Y,
                                        int cx,
                                        int cy,
                                        int wFlags);

        /// <summary>
        /// allows setting the foreground window.
        /// </summary>
        [DllImport("user32.dll")]
        public static extern long AllowSetForegroundWindow(IntPtr hWnd);

        /// <summary>
        /// disables calls to SetForegroundWindow. 
        /// </summary>
        [DllImport("user32.dll")]
        public static extern long LockSetForegroundWindow(long param);

        /// <summary>
        /// Switches to the specified window 
        /// </summary>
        [DllImport("user32.dll")]
        public static extern void SwitchToThisWindow(IntPtr hWnd, bool flag);

        [DllImport("user32.dll")]
        private static extern IntPtr FindWindow(string classname, string windowname);

        /// <summary>
        /// Returns a short whose high bit means the key is down and whose low bit means it is
        /// toggled on.
        /// </summary>
        [DllImport("user32.dll", CharSet = CharSet.Auto, ExactSpelling = true)]
        internal static extern short GetKeyState(int keyCode);



        /// <summary>
        /// Looks through processes of the first name for a main window whose title contains "WSNR:
        /// " plus ws and not the excluded marker. It raises the first match, restores it and gives
        /// it focus. Only when no process of the first name exists does it try the fallback name,
        /// where it takes the first non-excluded window whatever its workstation number.
        /// </summary>
        public static void BringExternWindowToFront(string ws)
        {
            // Example: ws "3" gives "WSNR: 3"; Contains also matches a title with "WSNR: 31", so
            // the first match in process order wins.
            string wsnr = "WSNR: " + ws;

            try
            {
                System.Diagnostics.Process[] p;
                p = System.Diagnostics.Process.GetProcessesByName("kassa");

                // If processes of the first name exist but none matches, the method ends without
                // trying the fallback name.
                if (p.Length > 0)
                {
                    for (int i = 0; i < p.Length; i++)
                    {
                        if (!p[i].MainWindowTitle.Trim().Contains("Orderman"))
                        {
                            string s = p[i].MainWindowTitle;
                            if (s.Contains(wsnr))
                            {
                                WriteLog.WriteLogFile(s);
                                WriteLog.WriteLogFile(wsnr);
                                object c = Control.FromHandle(p[i].MainWindowHandle);
                                // Flags SWP_NOSIZE, SWP_NOMOVE and SWP_SHOWWINDOW keep position
                                // and size and only bring the window to the top and show it.
                                IntPtr x = SetWindowPos(
                                                p[i].MainWindowHandle,
                                                0,
                                                0,
                                                0,
                                                0,
                                                0,
                                                0x0001 |
                                                0x0002 |
                                                0x0040);
                                // 1 is SW_SHOWNORMAL, which restores a minimised window before
                                // focus is requested.
                                ShowWindow(p[i].MainWindowHandle, 1);
                                SetForegroundWindow(p[i].MainWindowHandle);
                                return;
                            }
                        }
                    }
                }
                else
                {
                    p = System.Diagnostics.Process.GetProcessesByName("kas");
                    if (p.Length > 0)
                    {
                        for (int i = 0; i < p.Length; i++)
                        {
                            if (!p[i].MainWindowTitle.Trim().Contains("Orderman"))
                            {
                                string s = p[i].MainWindowTitle;
                                WriteLog.WriteLogFile(s);
                                // This call adds SWP_NOZORDER, so the fallback window is only
                                // shown, not raised, and no focus call follows.
                                SetWindowPos(
                                               p[i].MainWindowHandle,
                                               0,
                                               0,
                                               0,
                                               0,
                                               0,
                                               0x0001 |
                                               0x0002 |
                                               0x0008 |
                                               0x0040);
                                return;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Failures are shown to the user in a message box rather than written to the log.
                MessageBox.Show(ex.Message);
            }

        }

        /// <summary>
        /// Field initialisers run at construction, so the path reflects clsVariablen.GetPath at the
        /// moment the instance is created.
        /// </summary>
        private string MenuCardFilename = clsVariablen.GetPath + @"OrdermanLayoutDemo.bly";

        private PelrivexKasseDevice _OD;

        public clsHelpFunc(PelrivexKasseDevice OD)
        {
            _OD = OD;
        }

        /// <summary>
        /// 0x14 is the virtual-key code for Caps Lock; any non-zero state returns true, so a held
        /// key counts as well as a toggled one.
        /// </summary>
        public static bool GetCAPSLockStatus()
        {
            try
            {
                return !(GetKeyState(0x14) == 0);
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("GetCapsLockStatus: " +ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Code page 850 maps each byte to exactly one character, so the string length equals the
        /// byte count.
        /// </summary>
        public static string ConvToString(params byte[] data)
        {
            return Encoding.GetEncoding(850).GetString(data);
        }

        /// <summary>
        /// Only the low 8 bits survive the byte cast, so 65 gives the character for byte 65 and 300
        /// becomes byte 44.
        /// </summary>
        public static string Conv(int isize)
        {
            return Encoding.GetEncoding(850).GetString(new[] { (byte)isize });
        }

        /// <summary>
        /// Day, month, then two-digit year: "181007" gives 18 October 2007. Short input, non-digits
        /// or an impossible date such as "310207" return DateTime.Now instead of throwing.
        /// </summary>
        public static DateTime GetDateFromStringTTMMYY(string data)
        {// 181007
            try
            {
                int mytag = Int32.Parse(data.Substring(0, 2));
                int mymon = Int32.Parse(data.Substring(2, 2));
                int myyear = Int32.Parse(data.Substring(4, 2)) + 2000;

                return new DateTime(myyear, mymon, mytag);
            }
            catch
            {
                return DateTime.Now;
            }
        }

        /// <summary>
        /// Year, month, day order: "070918" gives 18 September 2007. Any parse or range error
        /// returns the current date.
        /// </summary>
        public static DateTime GetDateFromString(string data)
        {// 070918
            try
            {
                int myyear = Int32.Parse(data.Substring(0, 2)) + 2000;
                int mymon = Int32.Parse(data.Substring(2, 2));
                int mytag = Int32.Parse(data.Substring(4, 2));
                return new DateTime(myyear, mymon, mytag);
            }
            catch
            {
                return DateTime.Now;
            }
        }

        /// <summary>
        /// Same parsing as GetDateFromString, then formatted with the current culture's short date
        /// pattern. On failure it returns an empty string rather than today's date, so
        /// LoadZimmerToDataTable stores blank dates for bad fields.
        /// </summary>
        public static string GetDateFromStringConToString(string data)
        {// 070918
            try
            {
                int myyear = Int32.Parse(data.Substring(0, 2)) + 2000;
                int mymon = Int32.Parse(data.Substring(2, 2));
                int mytag = Int32.Parse(data.Substring(4, 2));
                DateTime retd = new DateTime(myyear, mymon, mytag);
                return retd.ToShortDateString();
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Reverse of GetDateFromString: 18 September 2007 gives "070918". A year before 2000 gives
        /// a negative part, for example 1999 yields "-01".
        /// </summary>
        public static string GetDate(DateTime d)
        {
            int myyear = d.Year -2000;
            int mymon = d.Month;
            int mytag = d.Day;
            return string.Format("{0:d2}", myyear) + string.Format("{0:d2}", mymon) + string.Format("{0:d2}", mytag);

        }

        /// <summary>
        /// Code page 1252 is the Windows Western European page, the same one the file loaders read
        /// with.
        /// </summary>
        public static string ConvToString2(params byte[] data)
        {
            return Encoding.GetEncoding(1252).GetString(data);
        }

        /// <summary>
        /// Serialises the object into a memory stream with BinaryFormatter and returns the bytes. A
        /// SerializationException, such as a type not marked serializable, returns null; other
        /// exceptions reach the caller after finally closes the stream.
        /// </summary>
        public static byte[] ObjectToByteArray(Object obj)
        {
            MemoryStream fs = new MemoryStream();
            System.Runtime.Serialization.Formatters.Binary.BinaryFormatter formatter =
                new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();

            System.Runtime.Serialization.FormatterConverter conv = new System.Runtime.Serialization.FormatterConverter();
            try
            {
                formatter.Serialize(fs, obj);
                return fs.ToArray();
            }
            catch (System.Runtime.Serialization.SerializationException)
            {
                return null;
            }
            finally
            {
                fs.Close();
            }
        }

        /// <summary>
        /// Queries every Win32_Processor instance through WMI and adds each non-null property to
        /// the list as "Name value". Each processor overwrites the speed and core count, so the
        /// last one decides the result. Returns true only for a single-core reading at or below
        /// 3000 MHz; errors show a message box and return false.
        /// </summary>
        public static bool GetSystemInfo(ListView lst)
        {
            string query = "Win32_OperatingSystem";
            int iSpeed = 0, iCores = 0;
            query = "Win32_Processor";
            int iCount = 0;
            try
            {
                ManagementObjectSearcher mboS = new ManagementObjectSearcher("SELECT * FROM " + query);



                foreach (ManagementObject mbo in mboS.Get())
                {
                    iCount++;
                    System.Management.PropertyDataCollection pdc = mbo.Properties;

                    foreach (PropertyData pd in pdc)
                    {
                        if (pd.Name.ToLower() == "currentclockspeed")
                        {
                            // A null value makes ToString throw here; that ends in the catch below
                            // and returns false.
                            iSpeed = int.Parse(pd.Value.ToString());
                        }
                        if (pd.Name.ToLower() == "numberofcores")
                        {
                            iCores = int.Parse(pd.Value.ToString());
                        }
                        if (pd.Value != null)
                            lst.Items.Add(pd.Name + " " + pd.Value.ToString());
                    }
                }

                // Example: 1400 MHz single-core matches here, 2800 MHz single-core matches the
                // next test, and any reading with two or more cores fails both.
                if (iSpeed <= 1600 && iCores == 1)
                {
                    WriteLog.WriteLogFile("isWeakProcessor: " + iSpeed.ToString() + " " + iCores.ToString());
                    return true;
                }

                if (iSpeed <= 3000 && iCores == 1)
                {
                    WriteLog.WriteLogFile("isWeakProcessor: " + iSpeed.ToString() + " " + iCores.ToString());
                    return true;
                }

            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }
            return false;
        }

        /// <summary>
        /// Shows the message box stored in the device data and writes the answer for the device's
        /// workstation. OK and Ignore both write "OK", Cancel and Abort both write "C", No and None
        /// both write "N", Retry writes "R" and Yes writes "Y".
        /// </summary>
        public static void ShowMessageBox(PelrivexKasseDevice mkd)
        {
            switch (mkd.KasseDaten.Messageboxdaten.ShowMessageBox())
            {
                case DialogResult.OK:
                    KassePelrivexFilePCOM.WriteKasseFile("OK", mkd.WS);
                    break;
                case DialogResult.Cancel:
                    KassePelrivexFilePCOM.WriteKasseFile("C", mkd.WS);
                    break;
                case DialogResult.Abort:
                    KassePelrivexFilePCOM.WriteKasseFile("C", mkd.WS);
                    break;
                case DialogResult.Ignore:
                    KassePelrivexFilePCOM.WriteKasseFile("OK", mkd.WS);
                    break;
                case DialogResult.No:
                    KassePelrivexFilePCOM.WriteKasseFile("N", mkd.WS);
                    break;
                case DialogResult.None:
                    KassePelrivexFilePCOM.WriteKasseFile("N", mkd.WS);
                    break;
                case DialogResult.Retry:
                    KassePelrivexFilePCOM.WriteKasseFile("R", mkd.WS);
                    break;
                case DialogResult.Yes:
                    KassePelrivexFilePCOM.WriteKasseFile("Y", mkd.WS);
                    break;
            }
        }

        /// <summary>
        /// Builds the Zimmer table from lines with exactly five pipe-separated fields and silently
        /// skips any other line. The early return for a missing file sits inside try, so finally
        /// still publishes an empty table and sets tabZimmerChanged. After a read error, the rows
        /// read so far are published.
        /// </summary>
        public static void LoadZimmerToDataTable(string filename)
        {
            DataTable tab = new DataTable("Zimmer");
            tab.Columns.Add("ganame", typeof(string));
            tab.Columns.Add("zimmer", typeof(double));
            tab.Columns.Add("ankunft", typeof(string));
            tab.Columns.Add("abreise", typeof(string));
            tab.Columns.Add("tinr", typeof(string));

            StreamReader sr = null;
            try
            {
                if(!File.Exists(filename))
                    return;

                sr = new StreamReader(filename, Encoding.GetEncoding(1252));

                string line;

                while ((line = sr.ReadLine()) != null)
                {

                    string[] data = line.Split('|');
                    if (data.Length != 5)
                        continue;

                    string ganame = data[0].Trim();

                    // With clsVariablen.schweiz set, a decimal comma becomes a point before
                    // parsing, so "12,5" turns into "12.5"; TryParse still uses the current
                    // culture.
                    if (clsVariablen.schweiz)
                    {
                        if (data[1].Contains(","))
                        {
                            data[1] = data[1].Replace(",", ".");
                        }
                    }

                    double zimmer = 0;
                    // A value that cannot be parsed stores 0 rather than dropping the row.
                    if (!double.TryParse(data[1].Trim(), out zimmer))
                    {
                        zimmer = 0;
                    }

                    string ankunft =  GetDateFromStringConToString(data[2].Trim());
                    string abreise =  GetDateFromStringConToString(data[3].Trim());
                    string tinr = string.Empty;

                   

                    int intTinr = 0;
                    // Leading zeros are removed only if the field parses as an integer: "0042"
                    // gives "42", "000" gives an empty string, and "A12" leaves tinr empty.
                    if (Int32.TryParse(data[4].Trim(), out intTinr))
                    {
                        tinr = data[4].TrimStart(new char[] { '0' });
                    }


                    DataRow dr = tab.NewRow();
                    dr["ganame"] = ganame;
                    dr["zimmer"] = zimmer;
                    dr["ankunft"] = ankunft;
                    dr["abreise"] = abreise;
                    dr["tinr"] = tinr;
                    tab.Rows.Add(dr);

                }
                sr.Close();
            }
            catch (IOException)
            {
                if (sr != null)
                    sr.Close();
            }
            catch (Exception ex)
            {
                if (sr != null)
                    sr.Close();

                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "LoadZimmerToData", ex.Message, "clsHelpFunc"));
            }
            finally
            {
                if (sr != null)
                    sr.Close();

                clsVariablen.tabZimmer = tab;
                clsVariablen.tabZimmerChanged = true;
            }
        }

        /// <summary>
        /// Reads pipe-delimited lines that need at least 18 fields into two tables. tabArtikel
        /// keeps every line, with prices divided by 100 and a running index. The search table keeps
        /// one row per article number, with prices as two-decimal strings that are blank for zero.
        /// isArtikelChanged is set before the file check, so it is true even when the file is
        /// missing. Any bad line aborts the load and leaves the previous clsVariablen tables in
        /// place.
        /// </summary>
        public static void LoadArtikel(string filename)
        {

            StreamReader sr = null;
            clsVariablen.isArtikelChanged = true;
            Hashtable htable = new Hashtable();

            int Index = 0;

            DataTable tabSave = new DataTable("Artikel");
            DataTable tab = new DataTable("Artikel");

            tab.Columns.Add("art", typeof(string));
            tab.Columns.Add("sparte", typeof(string));
            tab.Columns.Add("arnr", typeof(string));
            tab.Columns.Add("arbez", typeof(string));
            tab.Columns.Add("arzeile2", typeof(int));
            tab.Columns.Add("arzeile3", typeof(int));
            tab.Columns.Add("farbe", typeof(int));
            tab.Columns.Add("preis1", typeof(double));
            tab.Columns.Add("preis2", typeof(double));
            tab.Columns.Add("preis3", typeof(double));
            tab.Columns.Add("preis4", typeof(double));
            tab.Columns.Add("preis5", typeof(double));
            tab.Columns.Add("preis6", typeof(double));
            tab.Columns.Add("preis7", typeof(double));
            tab.Columns.Add("preis8", typeof(double));
            tab.Columns.Add("preis9", typeof(double));
            tab.Columns.Add("einheit", typeof(string));

            tab.Columns.Add("aranz", typeof(int));
            tab.Columns.Add("index", typeof(int));


            tabSave.Columns.Add("art", typeof(string));
            tabSave.Columns.Add("arnr", typeof(int));
            tabSave.Columns.Add("arbez", typeof(string));
            tabSave.Columns.Add("preis1", typeof(string));
            tabSave.Columns.Add("preis2", typeof(string));
            tabSave.Columns.Add("preis3", typeof(string));
            tabSave.Columns.Add("preis4", typeof(string));
            tabSave.Columns.Add("preis5", typeof(string));
            tabSave.Columns.Add("preis6", typeof(string));
            tabSave.Columns.Add("preis7", typeof(string));
            tabSave.Columns.Add("preis8", typeof(string));
            tabSave.Columns.Add("preis9", typeof(string));
            tabSave.Columns.Add("aranz", typeof(int));


            string filenamePreise = filename;

            if (!File.Exists(filenamePreise))
                return;

            try
            {
                sr = new StreamReader(filenamePreise, Encoding.GetEncoding(1252));

                string line;

                while ((line = sr.ReadLine()) != null)
                {

                    string[] data = line.Split('|');
                    DataRow dr = tab.NewRow();

                    dr["art"] = data[0].Trim();
                    dr["sparte"] = data[1].Trim();
                    dr["arnr"] = data[2].Trim();
                    dr["arbez"] = data[3].Trim();
                    // A blank field becomes 0; any other text that is not an integer throws and
                    // aborts the whole load.
                    if(!string.IsNullOrEmpty(data[4].Trim()))
                        dr["arzeile2"] = Int32.Parse(data[4].Trim());
                    else
                        dr["arzeile2"] = 0;
                    if(!string.IsNullOrEmpty(data[5].Trim()))
                        dr["arzeile3"] = Int32.Parse(data[5].Trim());
                    else
                        dr["arzeile3"] = 0;

                    dr["farbe"] = Int32.Parse(data[6].Trim());
                    // Prices are stored in hundredths: "1250" becomes 12.5.
                    dr["preis1"] = double.Parse(data[7].Trim()) / 100;
                    dr["preis2"] = double.Parse(data[8].Trim()) / 100;
                    dr["preis3"] = double.Parse(data[9].Trim()) / 100;
                    dr["preis4"] = double.Parse(data[10].Trim()) / 100;
                    dr["preis5"] = double.Parse(data[11].Trim()) / 100;
                    dr["preis6"] = double.Parse(data[12].Trim()) / 100;
                    dr["preis7"] = double.Parse(data[13].Trim()) / 100;
                    dr["preis8"] = double.Parse(data[14].Trim()) / 100;
                    dr["preis9"] = double.Parse(data[15].Trim()) / 100;
                    dr["einheit"] = data[16].Trim();
                    dr["aranz"] = Int32.Parse(data[17].Trim());


                    DataRow drSave = tabSave.NewRow();

                    // The hashtable works as a set of trimmed article numbers, so only the first
                    // line per number reaches the search table; later duplicates appear only in
                    // tabArtikel.
                    if (!htable.Contains(data[2].Trim()))
                    {
                        drSave["art"] = data[0].Trim();
                        // arnr is an int in the search table but a string in tabArtikel, so a
                        // non-numeric article number throws here and aborts the load.
                        drSave["arnr"] = Int32.Parse(data[2].Trim());
                        drSave["arbez"] = data[3].Trim();

                        htable.Add(data[2].Trim(), "");
                        // "1250" becomes "12.50", with the current culture's decimal separator,
                        // and "0" becomes an empty string. A field that does not parse throws and
                        // aborts the load.
                        drSave["preis1"] = GetFormatedDouble2OrEmptyString(data[7]);
                        drSave["preis2"] = GetFormatedDouble2OrEmptyString(data[8]);
                        drSave["preis3"] = GetFormatedDouble2OrEmptyString(data[9]);
                        drSave["preis4"] = GetFormatedDouble2OrEmptyString(data[10]);
                        drSave["preis5"] = GetFormatedDouble2OrEmptyString(data[11]);
                        drSave["preis6"] = GetFormatedDouble2OrEmptyString(data[12]);
                        drSave["preis7"] = GetFormatedDouble2OrEmptyString(data[13]);
                        drSave["preis8"] = GetFormatedDouble2OrEmptyString(data[14]);
                        drSave["preis9"] = GetFormatedDouble2OrEmptyString(data[15]);
                        drSave["aranz"] = Int32.Parse(data[17].Trim());

                        tabSave.Rows.Add(drSave);
                    }
                    // Index counts every line read, so it equals the row's position in tabArtikel.
                    dr["index"] = Index;
                    tab.Rows.Add(dr);
                    Index++;
                }



                clsVariablen.tabArtikel = tab;
                clsVariablen.tabArtikelSuche = tabSave;

            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "LoadKarten", ex.Message, "clsHelpFunc"));
            }
            finally
            {
                if (sr != null)
                    sr.Close();
            }
        }

        public void Test()
        {
        }

        /// <summary>
        /// Reads the per-workstation file "color." plus clsVariablen.Workstation under GetPath. For
        /// each line containing "Main=" or "Little=", the text after the last '=' is parsed as a
        /// 32-bit ARGB value and stored in clsVariablen.FormBackColor, so the last matching line
        /// wins. Returns true whenever the file exists, even if no line matches, and false on any
        /// error.
        /// </summary>
        public static bool GetColorFromFile()
        {
            try
            {

            
            string filecol = clsVariablen.GetPath + "color." + clsVariablen.Workstation;

            if (File.Exists(filecol))
            {
                string line;
                StreamReader sr = new StreamReader(filecol);
                while ((line = sr.ReadLine()) != null)
                {
                    if (line.Contains("Main="))
                    {
                        int ltmp = int.Parse(line.Substring(line.LastIndexOf('=') + 1));
                        // FromArgb takes alpha from the top byte: -16777216 gives opaque black,
                        // while 255 gives a fully transparent blue.
                        Color c = Color.FromArgb(ltmp);
                        clsVariablen.FormBackColor = c;
                    }
                    if (line.Contains("Little="))
                    {
                        int ltmp = int.Parse(line.Substring(line.LastIndexOf('=') + 1));
                        Color c = Color.FromArgb(ltmp);
                        clsVariablen.FormBackColor = c;
                    }
                }
                sr.Close();
                return true;
            }
            return false;
            }
                catch (Exception ex)
                {
                    WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "LoadKarten", ex.Message, "clsHelpFunc"));
                    return false;
                }
                
        }

        /// <summary>
        /// The missing-file check comes before try, so that case returns without publishing and
        /// leaves the old tabChipDetails. Otherwise finally publishes the table, so a bad line
        /// stops reading but keeps the rows read before it.
        /// </summary>
        public static void LoadChipDetails(string filename)
        {
            StreamReader sr = null;

            DataTable tab = new DataTable("Chipdetails");
            tab.Columns.Add("chipnr", typeof(Int64));
            tab.Columns.Add("name", typeof(string));
            tab.Columns.Add("persnr", typeof(string));
            tab.Columns.Add("gesperrt", typeof(string));
            tab.Columns.Add("abbuchen", typeof(string));

            if (!File.Exists(filename))
                return;

            try
            {
                sr = new StreamReader(filename, Encoding.GetEncoding(1252));

                string line;

                while ((line = sr.ReadLine()) != null)
                {
                    DataRow dr = tab.NewRow();

                    string[] data = line.Split('|');
                    // The chip number must parse as Int64, and each line needs at least five
                    // fields, or reading stops here.
                    dr["chipnr"] = Int64.Parse(data[0].Trim());
                    dr["name"] = data[1].Trim();
                    dr["persnr"] = data[2].Trim();
                    dr["gesperrt"] = data[3].Trim();
                    dr["abbuchen"] = data[4].Trim();
                    tab.Rows.Add(dr);

                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "ChipDetails", ex.Message, "clsHelpFunc"));
            }
            finally
            {
                clsVariablen.tabChipDetails = tab;
                if (sr != null)
                    sr.Close();
            }
        }


        /// <summary>
        /// Each line has eight fixed fields followed by groups of three: code, name and second
        /// name. A group with a non-blank code becomes a Subsparten row keyed by the line's trimmed
        /// kkurz and spkurz. subsp in the main row is 1 if at least one group was added and 0
        /// otherwise.
        /// </summary>
        public static void LoadKarten(string filename)
        {
            StreamReader sr = null;

            DataTable tab = new DataTable("Karte");
            DataTable tabSub = new DataTable("Subsparten");

            bool addSubTable = false;

            tab.Columns.Add("art", typeof(string));
            tab.Columns.Add("kkurz", typeof(string));
            tab.Columns.Add("kname", typeof(string));
            tab.Columns.Add("kname2", typeof(string));
            tab.Columns.Add("spkurz", typeof(string));
            tab.Columns.Add("spname", typeof(string));
            tab.Columns.Add("spname2", typeof(string));
            tab.Columns.Add("beilpsp", typeof(string));
            tab.Columns.Add("subsp", typeof(int));

            tabSub.Columns.Add("kkurz", typeof(string));
            tabSub.Columns.Add("sparte", typeof(string));
            tabSub.Columns.Add("subsp", typeof(string));
            tabSub.Columns.Add("subname", typeof(string));
            tabSub.Columns.Add("subname2", typeof(string));
            
            string filenameKarten = filename;

            if (!File.Exists(filenameKarten))
                return;

            try
            {
                sr = new StreamReader(filenameKarten, Encoding.GetEncoding(1252));

                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    DataRow dr = tab.NewRow();

                    string[] data = line.Split('|');
                    dr["art"] = data[0].Trim();
                    // The main table keeps kkurz untrimmed, while Subsparten rows store the
                    // trimmed value.
                    dr["kkurz"] = data[1];
                    dr["kname"] = data[2].Trim();
                    dr["kname2"] = data[3].Trim();
                    dr["spkurz"] = data[4].Trim();
                    dr["spname"] = data[5].Trim();
                    dr["spname2"] = data[6].Trim();
                    dr["beilpsp"] = data[7].Trim();

                    addSubTable = false;

                    // The loop moves by three fields each time (i += 2 plus i++), so fields 8–10
                    // form the first group and 11–13 the second. A group with a blank code is
                    // skipped whole. A non-blank code with fewer than two fields after it throws
                    // and aborts the load.
                    for (int i = 8; i < data.Length; i++)
                    {
                        if (!string.IsNullOrEmpty(data[i].Trim()))
                        {
                            DataRow drSub = tabSub.NewRow();
                            addSubTable = true;
                            drSub["kkurz"] = data[1].Trim();
                            drSub["sparte"] = data[4].Trim();
                            drSub["subsp"] = data[i].Trim();
                            drSub["subname"] = data[i + 1].Trim();
                            drSub["subname2"] = data[i + 2].Trim();
                            tabSub.Rows.Add(drSub);
                            i += 2;
                        }
                        else
                        {
                            i += 2;
                        }
                    }
                    if (addSubTable)
                    {
                        dr["subsp"] = 1;
                    }
                    else
                    {
                        dr["subsp"] = 0;
                    }
                    tab.Rows.Add(dr);
                }
              
                // The tables are published only after the whole file has been read; any exception
                // keeps the previous tables.
                clsVariablen.tabKarten = tab;
                clsVariablen.tabSubSparten = tabSub;
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "LoadKarten", ex.Message, "clsHelpFunc"));
            }
            finally
            {
                if (sr != null)
                    sr.Close();
            }
        }

        /// <summary>
        /// Maps the integer in field 0 to a KassePelrivexFarben built from the colour names in
        /// fields 1 and 2. A repeated key makes Hashtable.Add throw, which stops the load and keeps
        /// the previous hashFarben.
        /// </summary>
        public static void LoadFarben(string filename)
        {
            StreamReader sr = null;

            Hashtable htable = new Hashtable();

            string filenameFarben = filename;

            if (!File.Exists(filenameFarben))
                return;

            try
            {
                sr = new StreamReader(filenameFarben, Encoding.GetEncoding(1252));

                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    Color cBack = System.Drawing.Color.White;
                    Color cFore = System.Drawing.Color.Black;
                    string[] data = SplittStringData(line);
                    cBack = GetColorFromString(data[1]);
                    cFore = GetColorFromString(data[2]);

                    KassePelrivexFarben kmFarben = new KassePelrivexFarben(cBack, cFore);
                    htable.Add(Int32.Parse(data[0]), kmFarben);
                }

                clsVariablen.hashFarben = htable;
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "LoadKarten", ex.Message, "clsHelpFunc"));
            }
            finally
            {
                if (sr != null)
                    sr.Close();
            }
        }

        /// <summary>
        /// Matching ignores case and surrounding spaces. Unknown names fall back to Cyan, the same
        /// result as "CYAN". Several names map to other shades: "BLUE" gives DarkBlue, "RED" gives
        /// DarkRed and "LIGHT MAGENTA" gives Magenta.
        /// </summary>
        public static Color GetColorFromString(string color)
        {
            switch (color.ToUpper().Trim())
            {
                case "BLUE":
                    return System.Drawing.Color.DarkBlue;
                case "CYAN":
                    return System.Drawing.Color.Cyan;
                case "GRAY":
                    return System.Drawing.Color.Gray;
                case "GREEN":
                    return System.Drawing.Color.Green;
                case "MAGENTA":
                    return System.Drawing.Color.DarkViolet;
                case "RED":
                    return System.Drawing.Color.DarkRed;
                case "YELLOW":
                    return System.Drawing.Color.Yellow;
                case "BLACK":
                    return System.Drawing.Color.Black;
                case "BROWN":
                    return System.Drawing.Color.Brown;
                case "LIGHT BLUE":
                    return System.Drawing.Color.LightBlue;
                case "LIGHT CYAN":
                    return System.Drawing.Color.LightCyan;
                case "LIGHT GRAY":
                    return System.Drawing.Color.LightGray;
                case "LIGHT GREEN":
                    return System.Drawing.Color.LightGreen;
                case "LIGHT MAGENTA":
                    return System.Drawing.Color.Magenta;
                case "LIGHT RED":
                    return System.Drawing.Color.LightCoral;
                case "WHITE":
                    return System.Drawing.Color.White;
                default:
                    return System.Drawing.Color.Cyan;
            }
        }

        /// <summary>
        /// Multiplies the form's current size by XScale and YScale and truncates: 800x600 with
        /// XScale 1.25 and YScale 1.5 becomes 1000x900. A zero or negative scale leaves the form
        /// unchanged. Each call scales the current size again, so repeated calls compound.
        /// </summary>
        public static void ResizeForms(Form frm)
        {
            try
            {
                if (clsVariablen.YScale > 0 && clsVariablen.XScale > 0)
                {
                    int Y = (int)((double)frm.Size.Height * clsVariablen.YScale);
                    int X = (int)((double)frm.Size.Width * clsVariablen.XScale);
                    frm.Size = new Size(new Point(X, Y));
                }
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "ResizeForms", ex.Message, "clsHelpFunc"));
            }
        }

        /// <summary>
        /// Empty fields are kept, so "a||b" gives three elements and an empty string gives one
        /// empty element.
        /// </summary>
        public static string[] SplittStringData(string data)
        {

            return data.Split(new char[] { '|' });
        }

        /// <summary>
        /// Two decimals in the current culture: 3.14159 gives "3.14" and 2 gives "2.00".
        /// </summary>
        public static string FormatDouble2(double d)
        {
            try
            {
                return String.Format("{0:F2}", d);
            }
            catch
            {
                return String.Format("{0:F2]", 0);
            }
        }

        public static string FormatDecimal2(decimal d)
        {
            return String.Format("{0:F2}", d);
        }

        /// <summary>
        /// Input is in hundredths: "1999" gives "19.99". Text that does not parse returns "0" with
        /// no decimals.
        /// </summary>
        public static string GetFormatedDouble2(string s)
        {
            try
            {
                double d = Math.Round(double.Parse(s) / 100, 2);
                return FormatDouble2(d);
            }
            catch
            {
                return "0";
            }
        }

        /// <summary>
        /// Values that round to zero give an empty string: "0.4" becomes 0.004, which rounds to 0.
        /// Unlike GetFormatedDouble2, a parse error is thrown to the caller.
        /// </summary>
        public static string GetFormatedDouble2OrEmptyString(string s)
        {
            double d = Math.Round(double.Parse(s) / 100, 2);
            if (d == 0)
                return string.Empty;

            return FormatDouble2(d);
        }

        /// <summary>
        /// Input is in thousandths: "1500" gives "1.500". A parse error reaches the caller.
        /// </summary>
        public static string GetFormatedDouble3(string s)
        {
            double d = Math.Round(double.Parse(s) / 1000, 3);
            return FormatDouble3(d);
        }

        public static string FormatDouble3(double d)
        {
            return String.Format("{0:F3}", d);
        }
    }

   
}
