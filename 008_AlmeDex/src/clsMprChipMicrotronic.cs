/*
 * Wraps the MProtocol Mpr API for a chip reader on a COM port. The constructor turns the
 * comma-separated access code into eight bytes, registers them with Mpr.PutAccs and finds the
 * reader for the port with InitReader. StartReader opens that device into mMpr; DoPoll, CheckSnr,
 * ReadVend and SetVend use mMpr without a null check, so StartReader has to succeed first. Polling
 * records the chip serial, ReadVend loads the user number, value, company and price list, and
 * SetVend writes a new value. GetUebergabeString packs these fields into a '|' string, and
 * SetValuesToNull clears them.
 */
using System;
using MProtocol;
using System.Windows.Forms;

namespace AlmeDex
{
    public class clsMprChipMicrotronic
    {
        /// <summary>
        /// Eight access-code bytes, filled from the constructor's code and passed to PutAccs,
        /// GetAccs and Open.
        /// </summary>
        private byte[] aAcc = new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 };

        public MProtocol.Mpr mMpr;
        /// <summary>
        /// Name under which aAcc is registered with PutAccs and read back with GetAccs.
        /// </summary>
        private string sAcc = "PelrivexKassen";
        private string dl = "|";
        //Übergabeparameter für Kaseer.exe
        private int status = 0;
        /// <summary>
        /// kost and kat appear in GetUebergabeString as three-digit fields; the shown code only
        /// ever sets them to 0.
        /// </summary>
        private long kost = 0;
        private long kat = 0;
        /// <summary>
        /// Index of the matching reader found in InitReader; StartReader opens it.
        /// </summary>
        private uint n_dev = 0;
        private string fehlermeldung;
        
        private long maxvalue;
        private PelrivexKasseDevice _MKD = null;        
        public string Fehlermeldung
        {
            get { return fehlermeldung; }
            set { this.fehlermeldung = value; }
        }

        public int Status { get { return status; } set { status = value; } }

        /// <summary>
        /// Raw fields from the last ReadVend, reset to 0 at its start and then copied into the
        /// fields below.
        /// </summary>
        private uint nUsr;
        private uint nVal;
        private uint nCmp;
        private uint nLst;

        private ulong _userNbr;
        private ulong _priceList;
        private uint _uIntValue;
        private ulong _value;
        private ulong _company;
        private long _snr;
        private string _com;

        private bool _chipPresent;
        private bool _chipOpen;
        private bool _chipImage;

        private bool _mprReaderFound;

        public string UserNbr
        {
            get { return _userNbr.ToString(); }
        }

        public string PriceList
        {
            get { return _priceList.ToString(); }
        }

        /// <summary>
        /// _value is in hundredths; e.g. 1234 becomes 12.34 and is printed as "12.34", using the
        /// current culture's decimal separator.
        /// </summary>
        public string StrValue
        {
            get
            {
                Double d = Math.Round((double)_value / 100, 2);
                return string.Format("{0:F2}", d);
            }
        }

        public double DblValue
        {
            get
            {
                return Math.Round((double)_value / 100, 2);
            }
        }

        public uint UIntValue
        {
            get { return _uIntValue; }
        }
        public bool MprReaderFound
        {
            get { return _mprReaderFound; }
            set { _mprReaderFound = value; }
        }

        /// <summary>
        /// Status is 1 only when a serial is present and the user number is non-zero. Example: snr
        /// 305419896, price list 2, user 42, value 1234 gives
        /// "1|305419896|000|000|002|0000000042|000001234|000000000||0".
        /// </summary>
        public string GetUebergabeString()
        {
            if (_snr > 0 && _userNbr != 0)
                status = 1;
            else
                status = 0;

            return status.ToString() + dl + _snr.ToString() + dl + string.Format("{0:D3}", kost) + dl
                + string.Format("{0:D3}", kat) + dl + string.Format("{0:D3}", _priceList) + dl
                + string.Format("{0:D10}", long.Parse(_userNbr.ToString())) + dl + string.Format("{0:D9}", _value) + dl + string.Format("{0:D9}", maxvalue) + dl
                + string.Empty + dl
                + "0";
        }

        /// <summary>
        /// Leaves _uIntValue, _company and the chip flags unchanged.
        /// </summary>
        public void SetValuesToNull()
        {
             status = 0;
             _snr = 0;
             kost =    0;
             kat =    0;
             _userNbr =    0;
             _value =    0;
             maxvalue =    0;
             _priceList =   0;
        }

        #region constructor




        public clsMprChipMicrotronic(string MprKeyplusCode, string com,PelrivexKasseDevice mkd)
        {
            try
            {
                _MKD = mkd;
                _MKD.KasseDaten.MidiForm.SetLabelMessage("Chip wird initialisiert");
                System.Threading.Thread.Sleep(100);
                // Example: com "3" gives "COM3:"; InitReader looks for this text in the device
                // names.
                _com = "COM" + com + ":";
               
                string mprkey = MprKeyplusCode;
                string[] arrMprKey = mprkey.Split(',');
                if (arrMprKey.GetLength(0) < 8)
                    WriteLog.WriteLogFile("AccessCode kleiner als 8 Stellen bitte param.ini kontrollieren: " + MprKeyplusCode);
                    

                WriteLog.WriteLogFile("AccessCode: " + MprKeyplusCode);
               
                // Fewer than eight parts are only logged above, so indexing here then throws. A
                // non-numeric part or one above 255 makes byte.Parse throw. Either way the catch
                // logs it, PutAccs and InitReader are skipped, and MprReaderFound stays false.
                for (int i = 0; i < 8; i++)
                    aAcc[i] = byte.Parse(arrMprKey[i]);

                MProtocol.Mpr.PutAccs(sAcc, aAcc);

               _mprReaderFound = InitReader();

            }

            catch (Exception ex)
            {
                WriteLog.WriteLogFile("Chip-Konstruktor: " + ex.Message);
            }
        }
        #endregion


        /// <summary>
        /// Formats the high byte and the low byte of nErr as two digits each; e.g. 0x0103 gives
        /// "Error 01.03".
        /// </summary>
        public void ShowError(uint nErr)
        {
            string str = string.Empty;
            if (nErr != 0)
                str = "Error " + (nErr >> 8).ToString("D2") + "." + (nErr & 0xff).ToString("D2");
            else
                str = string.Empty;
        }

        public bool InitReader()
        {
            bool found = false;            

            // Clearing mMpr lets a following StartReader open the device again.
            mMpr = null;
            try
            {

                if (Mpr.GetAccs(sAcc, aAcc)!= 0)
               {
               }

                uint nDev = Mpr.Init(_com);

                uint nMprMajor, nMprMinor, nMprBuild;
                string sMprName;

                Mpr.DllVers(out nMprMajor, out nMprMinor, out nMprBuild, out sMprName);
                WriteLog.WriteLogFile(sMprName + " v" + nMprMajor + "." + nMprMinor.ToString("D2") + "-" + nMprBuild);

                // Picks the first device whose name contains _com; the trailing colon keeps
                // "COM1:" from matching a device on COM10.
                for (uint i = 0; i < nDev; i++)
                {
                    Mpr.GetName(i, out sMprName);
                    if (sMprName.Contains(_com))
                    {
                        WriteLog.WriteLogFile(sMprName);
                        n_dev = i;
                        found = true;
                        break;
                    }
                }
               

                if (!found)
                {
                    return false;
                }
                else
                    return true;

            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("Chip-Init: " + ex.Message);
                return false;
            }

        }

        /// <summary>
        /// Returns at once if a device is already open. If Open fails, mMpr is set back to null and
        /// the methods that use it must not be called. The status label is cleared in both cases.
        /// </summary>
        public void StartReader()
        {
            string str = string.Empty;
            if (mMpr != null) return;

            mMpr = new Mpr();
            uint nDev = n_dev;
            uint nErr = mMpr.Open(nDev, aAcc);
            ShowError(nErr);
            if (nErr != 0)
                mMpr = null;

            else
            {
                uint nAreaMajor, nAreaMinor, nAreaBuild;
                string sAreaName;

                mMpr.AppVers(out nAreaMajor, out nAreaMinor, out nAreaBuild, out sAreaName);
                str = sAreaName + " v" + nAreaMajor + "." + nAreaMinor.ToString("D2") + "-" + nAreaBuild;
                mMpr.ReaderState(2);
                mMpr.Display(4, 0, "M-Protocol");
                mMpr.Display(4, 1, "Chip auflegen");
            }
            _MKD.KasseDaten.MidiForm.SetLabelMessage(string.Empty); 
        }

        /// <summary>
        /// Returns true on failure and false on success. It reads the user number from three bytes
        /// at offset 5 of block 0xC002, whose byte 0 must be 0. Block 1 must have type 1 in its low
        /// nibble, a non-zero BKA and fuse 0xff. Then the value comes from three bytes at 0, the
        /// price list from one byte at 3, and the company from two bytes at 4.
        /// </summary>
        public bool ReadVend()
        {
            byte[] buf = new byte[8];
            byte[] bTag = new byte[8];
            byte bAKA, bBKA, bBTy, bFuse;
            ushort nBSN, nBSL;
            uint nErr = 0;
            string sErr = null;
            bool bRetVal;
            string str;

            nUsr = 0;
            nVal = 0;
            nCmp = 0;
            nLst = 0;

            if ((nErr = mMpr.ReadBlock(0xC002, bTag, out bBKA, out bFuse)) == 0)
            {
                nUsr = Mpu.GetField(bTag, 5, 3);

                if (bTag[0] != 0)
                {
                    sErr = "Not an Application tag";
                }
                else if ((nErr = mMpr.GetBlockAttr(1, out bBTy, out bAKA, out bBKA, out bFuse, out nBSN, out nBSL)) == 0)
                {
                    if ((bBTy & 0x0F) != 0x01)
                    {
                        sErr = "No vend block on this tag";
                    }
                    else if (bBKA == 0 || bFuse != 0xff)
                    {
                        sErr = (bBKA != 0) ? "No Write access" : "No Read access";
                    }
                    else if ((nErr = mMpr.ReadBlock(1, buf, out bBKA, out bFuse)) == 0)
                    {
                        nVal = Mpu.GetField(buf, 0, 3);
                        nCmp = Mpu.GetField(buf, 4, 2);
                        nLst = Mpu.GetField(buf, 3, 1);
                    }
                }
            }

            bRetVal = nErr != 0 || sErr != null;
            // Copied even on failure, so a user number read before a later check fails is kept,
            // and the fields not yet read stay 0.
            _userNbr = nUsr;
            _value = nVal;
            _uIntValue = nVal;
            _company = nCmp;
            _priceList = nLst;
            

            mMpr.ReaderState((uint)((bRetVal) ? 0x05 : 0x06));
            if (nErr != 0)
                ShowError(nErr);
            else
                str = (sErr != null) ? sErr : string.Empty;

            return bRetVal;
        }

        public bool DoPoll()
        {
            byte bPST = 0, bTy = 0;
            uint nSNR = 0, nFstATQ = 0;


            mMpr.DoPoll(0xC0, 35, 34, ref bPST, ref bTy, ref nSNR, ref nFstATQ);
            // Bits 0 to 2 of bPST give the three flags; _snr is updated on every poll, even when
            // no chip answers.
            _chipPresent = ((bPST & 0x01) != 0);
            _chipOpen = ((bPST & 0x02) != 0);
            _chipImage = ((bPST & 0x04) != 0);
            _snr = nSNR;

            // True only when the low nibble is exactly 0111: bPST 0x17 gives true, 0x0F gives
            // false.
            return ((bPST & 0x0f) == 0x07);
        }

        /// <summary>
        /// Polls like DoPoll but changes no fields; true only when a chip is ready and its serial
        /// equals vglsnr.
        /// </summary>
        public bool CheckSnr(uint vglsnr)
        {
            byte bPST = 0, bTy = 0;
            uint nSNR = 0, nFstATQ = 0;
           
            bool p1, p2 = false;
            mMpr.DoPoll(0xC0, 35, 34, ref bPST, ref bTy, ref nSNR, ref nFstATQ);
            
            if ((bPST & 0x0f) == 0x07) p1 = true; else p1 = false;
            if (nSNR == vglsnr) p2 = true; else p2 = false;

            if (p1 && p2) return true; else return false;
                
        }

        /// <summary>
        /// Returns true on error, like ReadVend. It writes nNew as three bytes at offset 0 of block
        /// 1, with the Mpu.Mask(0, 3) mask that matches that field. On success only nVal changes,
        /// so StrValue and UIntValue keep the old value until the next ReadVend.
        /// </summary>
        public bool SetVend(uint nNew)
        {
            byte bAKA, bBKA;
            uint nErr;
            byte[] buf = new byte[8];
            mMpr.ReaderState(3);

           
            Mpu.SetField(buf, 0, 3, nNew);
            nErr = mMpr.WriteBlock(1, buf, (byte)Mpu.Mask(0, 3), out bAKA, out bBKA);
            
            if (nErr != 0)
            {
                ShowError(nErr);
                return true;
            }
            else 
            {
                nVal = nNew;
                mMpr.ReaderState((uint)((nErr != 0) ? 0x05 : 0x06));
                return false;
            }
        }

        /// <summary>
        /// Registers aAcc under sAcc again, the same call the constructor makes.
        /// </summary>
        public void PutAccess()
        {
            Mpr.PutAccs(sAcc, aAcc);
        }
    }
}
