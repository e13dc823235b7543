/*
 * Holds application-wide state as public static fields: separator and formatting strings, shared
 * DataTables and hashtables, card reader instances, UI colours, scale factors and flags. No
 * instance is needed, and every caller reads and changes the same values. Besides the fields, it
 * offers an operating-system check and path builders that derive folders from Path or curExePath.
 * Both fields must be set before those helpers are called.
 */
using System;
using System.Collections;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Collections.Generic;

namespace AlmeDex
{

    public class clsVariablen
    {
        #region general variables
        /// <summary>
        /// Field separator, the same "|" that clsChipSipass uses in its handover string.
        /// </summary>
        public static string strDelimit = "|";

        public static string AccKey;
        public static string AccCode;

        public static string Path;
        public static string curExePath;
        public static bool writeToAnotherFile = false;

        public static string Workstation;

        public static bool DoNotCheckKasseStart = false;

        public static bool tabZimmerChanged = false;
        public static bool schweiz = false;
        public static DateTime gaFilenameDatum;
        public static Button BonierSparteButton;

        public static DataTable tabArtikel;
        public static DataTable tabArtikelSuche;
        public static DataTable tabKarten;
        public static DataTable tabSubSparten;
        public static Hashtable hashFarben;
        public static DataTable tabZimmer;

        public static DataTable tabChipDetails;
        public static DataTable tabGastDetails;

        public static Image KasseBitmap;
        public static bool bNoPollingKey;
        public static bool forceRefreshBonierungen;

        public static Hashtable hashArtikelPanel = null;

        /// <summary>
        /// Shared card reader instances, null until assigned.
        /// </summary>
        public static clsMprChipMicrotronic m_mprChipLeser = null;
        public static clsChipEvis m_ChipEvis = null;
        public static clsChipSipass m_ChipSipass = null;

        public static float FontSizeListView = 0;
        /// <summary>
        /// Zero with a comma as decimal separator, with two and with three decimal places.
        /// </summary>
        public static string SetToNull2NachKomma = "0,00";
        public static string SetToNull3NachKomma = "0,000";

        public static Color FormBackColor = Color.FromArgb(231, 235, 239);
        public static Color littleFormsColor = Color.FromArgb(251, 252, 192);

        public static bool ShowAltTab = false;
        public static bool is120dpi = false;
        public static bool isDebug = false;
        public static bool isKeyOnSchloss = false;
        public static bool isButtonAktiv = false;
        public static double XScale = 0;
        public static double YScale = 0;

        public static bool isTischuebergabeMA = false;
        public static bool isManuelleAnmeldung = false;

        public static bool isArtikelChanged = false;

        public static bool isWeakProcessor = false;


        public static bool IsPsqlData = false; //psql
        public static string PsqlServer = string.Empty; //psql
        public static string PsqlDatabase = string.Empty; //psql

        public static bool LogWaiterKey = false;

        public static int lagerTbox = 0;
        public static bool UseOldAddimatVersion = false;

        public static int ColorKarten = 0;

        /// <summary>
        /// Backing field for IsChipStatusAktiv; the property adds no logic.
        /// </summary>
        private static bool isChipStatusAktiv = false;

        public static bool IsChipStatusAktiv
        {
            get { return isChipStatusAktiv; }
            set { isChipStatusAktiv = value; }
        }
        /// <summary>
        /// True for any Win32NT platform with major version 6 or 7, so 6.0 and 6.1 qualify while
        /// 5.1 and 10.0 do not. Win32Windows, other platforms and any exception give false, and the
        /// strings set for older systems are never returned.
        /// </summary>
        public static bool IsWin7Version()
        {

            try
            {
                System.OperatingSystem osInfo = System.Environment.OSVersion;
                String s = String.Empty;
                switch (osInfo.Platform)
                {
                    case System.PlatformID.Win32Windows:
                        {
                            if (osInfo.Version.Minor == 10)
                                s = "Windows 98";
                            if (osInfo.Version.Minor == 90)
                                s = "Windows Me";
                            break;

                        }
                    case System.PlatformID.Win32NT:
                        {
                            if (osInfo.Version.Major == 4)
                            { } //s=winnt
                            if (osInfo.Version.Major == 5)
                            {
                                switch (osInfo.Version.Minor)
                                {
                                    case 0: break; //Windows 2000
                                    case 1: break; //Windows XP
                                    case 2: break;
                                }
                            }
                            if (osInfo.Version.Major == 6)
                            {
                                if (osInfo.Version.Minor == 0)
                                { }//s = Vista
                                return true;
                            }
                            if (osInfo.Version.Major == 7)
                            {
                                if (osInfo.Version.Minor == 0)
                                { }
                                return true;
                            }
                            break;
                        }
                    default:
                        
                        break;
                }

                return false;

            }
            catch
            {
                return false;
            }
        }
        public static List<string> HeaderList;
        public static bool isNotToWrite = false;
        
        #endregion

        #region PfadFunktionen
        /// <summary>
        /// Path must not be null, since its Length is read without a check; a non-empty Path gets a
        /// trailing backslash, and an empty one falls back to the current directory.
        /// </summary>
        public static string GetPath
        {
            get
            {
                if (Path.Length > 0)
                {
                    return Path + "\\";
                }
                else
                {
                    return System.Environment.CurrentDirectory + "\\";
                }

            }
        }

        /// <summary>
        /// Takes curExePath up to its last backslash and adds a workstation folder:
        /// "C:\Prog\run.exe" with ws "3" gives "C:\Prog\WS3\". Without any backslash the prefix is
        /// empty, giving "WS3\".
        /// </summary>
        public static string GetPathOfWS(string ws)
        {
            return curExePath.Substring(0, curExePath.LastIndexOf("\\") + 1) + "WS" + ws + "\\";
        }

        /// <summary>
        /// Same construction on Path: its last segment is cut, so "D:\Data\Main" with ws "3" gives
        /// "D:\Data\WS3\".
        /// </summary>
        public static string GetPathOfWsFromLocalHardDrive(string ws)
        {
            return Path.Substring(0, Path.LastIndexOf("\\") + 1) + "WS" + ws + "\\";
        }

        /// <summary>
        /// True strips the trailing backslash except at a drive root: "C:\Prog\run.exe" gives
        /// "C:\Prog", while "C:\run.exe" gives "C:" and then "C:\". False keeps the backslash,
        /// giving "C:\Prog\".
        /// </summary>
        public static string GetPathOfKasse(bool withoutDirDelimiter)
        {
            string s = String.Empty;
            if (withoutDirDelimiter)
            {
                s = curExePath.Substring(0, curExePath.LastIndexOf("\\"));
                if (s.EndsWith(":"))
                    s += "\\";
                return s;
            }
            else
            {
                s = curExePath.Substring(0, curExePath.LastIndexOf("\\") + 1);
                return s;

            }
        }

        /// <summary>
        /// BITMAPS folder in the directory of curExePath.
        /// </summary>
        public static string GetPathOfKasseBitmaps()
        {
            return curExePath.Substring(0, curExePath.LastIndexOf("\\") + 1) + "BITMAPS\\";

        }

        /// <summary>
        /// SIGN folder beside the last segment of Path, e.g. "D:\Data\Main" gives "D:\Data\SIGN\".
        /// </summary>
        public static string GetPathOfSign()
        {
            return Path.Substring(0, Path.LastIndexOf("\\") + 1) + "SIGN\\";

        }
        #endregion
    
    }

  

}
