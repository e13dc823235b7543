/*
 * Wraps a chip reader reached through clsEvisDll. The constructor creates the reader object and
 * stores the serial settings, and StartReader opens the port; the resulting _EvisOpen flag gates
 * every read and write. ReadVend and CheckSnr fill shared fields (department, user and price
 * category, user number, amount and maximum amount). GetUebergabeString turns these fields into a
 * pipe-delimited string, and StrValue and DblValue turn the amount from cents into euros. The
 * booleans do not share one meaning: ReadVend and SetVend return true on failure, CheckSnr and
 * DoPoll true on success.
 */
using System;
using System.Threading;

namespace AlmeDex
{
    /// <summary>
    /// bim rechnen beachten beim Auslesen der Daten wird der Wert in ct geliefert
    /// muß im rechnen bei in den Aktuellen Preis umgerechnet werden Faktor 100
    /// beim Schreiben wird der Wert in Euro geliefert muß mit 100 multipliziert werden.
    /// </summary>
    public class clsChipEvis
    {
        #region private Variablen
        private PelrivexKasseDevice _MKD;
        /// <summary>
        /// Handle filled in by ThirdInitObj and passed to every reader call.
        /// </summary>
        private short _objEvis = 0;
        private byte _abteilung = 0;
        private byte _benutzerKat = 0;
        private byte _preisKat = 0;
        private uint _benutzerNr = 0;


        /// <summary>
        /// Last return code from a read call; 0 means success.
        /// </summary>
        private short errorStatus = 0;
        private string fehlermeldung;
        /// <summary>
        /// Result of InitReader; StartReader opens the port only when it is true.
        /// </summary>
        private bool _objectCreated = false;


        /// <summary>
        /// Field separator used in GetUebergabeString.
        /// </summary>
        private string dl = "|";
        /// <summary>
        /// Set by StartReader; while false, ReadVend and SetVend return true and DoPoll and
        /// CheckSnr return false, without calling the reader.
        /// </summary>
        private bool _EvisOpen = false;
        private uint _snr = 0;
        /// <summary>
        /// Amount in cents, as read from the chip.
        /// </summary>
        private uint _value = 0;
        private uint _maxvalue = 0;
        private uint _status = 0;
        /// <summary>
        /// Port number, baud rate and data-bit flag handed to ThirdOpenRS232Mode.
        /// </summary>
        private byte _com = 0;
        private ushort _baud = 0;
        private byte _datenbit = 0;
        #endregion

        #region Properties
        public byte Abteilung
        {
            get { return _abteilung; }
            set { _abteilung = value; }
        }
        public byte BenutzerKat
        {
            get { return _benutzerKat; }
            set { _benutzerKat = value; }
        }
        public byte PreisKat
        {
            get { return _preisKat; }
            set { _preisKat = value; }
        }
        public uint BenutzerNr
        {
            get { return _benutzerNr; }
            set { _benutzerNr = value; }
        }
        public short ErrorStatus
        {
            get { return errorStatus; }
            set { errorStatus = value; }
        }
        public uint Value
        {
            get { return _value; }
            set { _value = value; }
        }

        public uint Status
        {
            get { return _status; }
            set { _status = value; }
        }
        public string Fehlermeldung
        {
            get { return fehlermeldung; }
            set { fehlermeldung = value; }
        }
        public string StrValue
        {
            get
            {
                // Converts cents to euros with two decimals, e.g. 1550 gives 15.50; the "F2"
                // format uses the current culture's decimal separator.
                double doValue = System.Math.Round((double)(_value) / 100, 2);
                return string.Format("{0:F2}", doValue);
            }
        }
        public double DblValue
        {
            get
            {
                return System.Math.Round((double)(_value) / 100, 2);
            }
        }

        #endregion

        #region Konstruktor
        public clsChipEvis(string com, int baud, int datenbit, PelrivexKasseDevice mkd)
        {
            try
            {
                _MKD = mkd;
                // The message is shown on the device's form before the reader object is created.
                _MKD.KasseDaten.MidiForm.SetLabelMessage("Chip wird initialisiert");
                Thread.Sleep(100);
                // The reader object is created before the port settings are parsed, so a parse
                // failure below still leaves a created object.
                _objectCreated = InitReader();
                // 7 data bits map to flag 0; any other value maps to 1.
                if (datenbit == 7)
                    _datenbit = 0;
                else
                    _datenbit = 1;
                // com must be a plain number such as "3"; otherwise byte.Parse throws, the error
                // is logged, and _com and _baud stay 0.
                _com = byte.Parse(com);
                _baud = (ushort)baud;
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("ChipEvis-Konstruktor: " + ex.Message);
            }
        } 
        #endregion

        #region Methoden

        public bool InitReader()
        {
            try
            {
                // ThirdInitObj stores the new handle in _objEvis through the ref argument.
                if (clsEvisDll.ThirdInitObj(ref _objEvis))
                    return true;
                else
                    return false;
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("ChipEvis-Init: " + ex.Message);
                return false;
            }
        }
        public bool CloseAndDestroyObj()
        {
            try
            {
                // The port is closed while the object still exists; the object is destroyed after
                // that.
                clsEvisDll.ThirdClose(_objEvis);
                clsEvisDll.ThirdDestroyObj(_objEvis);
                return true;
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("ChipEvis-Init: " + ex.Message);
                return false;
            }
        }

        public void StartReader()
        {
            try
            {
                // Without a created reader object the port stays closed and _EvisOpen stays false.
                if (_objectCreated)
                    _EvisOpen = clsEvisDll.ThirdOpenRS232Mode(_objEvis, _com, _baud, _datenbit);


            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("ChipEvis Fehler: StartReader " + ex.Message, _MKD.GetState());
            }
        }

        public string GetUebergabeString()
        {
            int erkannt = 0;
            // The first field is 1 when a user number has been read and 0 otherwise.
            if (_benutzerNr != 0)
                erkannt = 1;
            else
                erkannt = 0;


            // With user 12345, department 2, user category 3, price category 1, amount 1550 and
            // maximum 65535 this yields "1|12345
            // |002|003|001|0000012345|000001550|000065535||0": the number appears once padded
            // right to 10 and once zero-filled to 10 digits.
            return erkannt.ToString() + this.dl + this._benutzerNr.ToString().PadRight(10, ' ') + this.dl +
            string.Format("{0:D3}", _abteilung) + this.dl + string.Format("{0:D3}", _benutzerKat) + this.dl + string.Format("{0:D3}", _preisKat) + this.dl +
            string.Format("{0:D10}", long.Parse(_benutzerNr.ToString())) + this.dl + string.Format("{0:D9}", _value) + this.dl +
            string.Format("{0:D9}", _maxvalue) + this.dl + string.Empty + this.dl + "0";
            
        }
        public void SetValuesToNull()
        {
            // Clears the chip fields, so the next GetUebergabeString starts with "0|"; errorStatus
            // and Status keep their values.
            _preisKat = 0;
            _benutzerKat = 0;
            _benutzerNr = 0;
            _abteilung = 0;           
            _preisKat = 0;
            _snr = 0;
            _value = 0;
            _maxvalue = 0;
        }

        private void WriteErrorToLog(short errNr)
        {
            // Turns the reader's return code into its name in the log; codes not listed are logged
            // with their number.
            switch (errNr)
            {
                case -5:
                    WriteLog.WriteLogFile("ChipEvis COM_BEF_NOT_DEF ", _MKD.GetState());
                    break;
                case -2:
                    WriteLog.WriteLogFile("ChipEvis COM_CHKS_ERR", _MKD.GetState());
                    break;
                case -6:
                    WriteLog.WriteLogFile("ChipEvis COM_DEMO_MODE ", _MKD.GetState());
                    break;
                case -7:
                    WriteLog.WriteLogFile("ChipEvis COM_NO_OBJ ", _MKD.GetState());
                    break;
                case -1:
                    WriteLog.WriteLogFile("ChipEvis COM_NOT_OPEN ", _MKD.GetState());
                    break;
                case -3:
                    WriteLog.WriteLogFile("ChipEvis COM_OVERFLOW_ERR ", _MKD.GetState());
                    break;
                case 0:
                    WriteLog.WriteLogFile("ChipEvis COM_READY ", _MKD.GetState());
                    break;
                case -10:
                    WriteLog.WriteLogFile("ChipEvis COM_SLAVE_CHKS_ERR ", _MKD.GetState());
                    break;
                case -12:
                    WriteLog.WriteLogFile("ChipEvis COM_SLAVE_LOGIC_ERR ", _MKD.GetState());
                    break;
                case -4:
                    WriteLog.WriteLogFile("ChipEvis COM_TIMEOUT ", _MKD.GetState());
                    break;
                case 1:
                    WriteLog.WriteLogFile("ChipEvis COM_WAIT ", _MKD.GetState());
                    break;
                default:
                    WriteLog.WriteLogFile("ChipEvis Keine Fehlerzuordnung möglich für Fehler:  " + errNr.ToString(), _MKD.GetState());
                    break;
            }

        }
        /// <summary>
        /// Auslesen  der im Chip gespeicherten Daten
        /// </summary>
        /// <returns></returns>
        public bool ReadVend()
        {
            int par1 = 0;
            errorStatus = 0;
            short bRc = 0;
            int count = 0;
            // With the reader closed, true is returned, as after a failed read; a successful read returns false.
            if (!_EvisOpen)
                return true;
            try
            {
                // The timeout is set once, before the retry loop.
                clsEvisDll.ThirdSetTimeout(_objEvis, 1000);
                // One try reads the categories, synchronises and then reads the amount. count is
                // shared by both reads, so 100 retries in total are allowed; each retry starts
                // again with the category read.
                while (true)
                {
                    bRc = clsEvisDll.TXRX_KategorieLesen(_objEvis, ref _abteilung, ref _benutzerKat, ref _preisKat, ref _benutzerNr);
                    errorStatus = bRc;
                    if (bRc != 0)
                    {
                        byte errNr = 0;
                        clsEvisDll.ThirdGetErrorcode(_objEvis, ref errNr);
                        // A failure from the 1st to the 100th increments count and retries; the
                        // 101st failure is logged and ends the loop with errorStatus non-zero.
                        if (count < 100)
                        {
                            count++;
                            continue;
                        }
                        else
                        {
                            WriteErrorToLog(bRc);
                            break;
                        }
                    }
                    // The synchronise result is not checked; bRc is overwritten by the amount read
                    // right after it.
                    bRc = clsEvisDll.TXRX_Synchronisieren(_objEvis, ref par1);

                    bRc = clsEvisDll.TXRX_BetragLesen(_objEvis, ref _value, ref _maxvalue);
                    errorStatus = bRc;
                    // After the retries are used up, an amount failure is logged and falls through
                    // to the break, with errorStatus still non-zero.
                    if (bRc != 0)
                    {
                        if (count < 100)
                        {
                            count++;
                            continue;
                        }
                        else                            
                            WriteErrorToLog(bRc);
                    }
                    break;
                }                
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("ChipEvis Fehler: ReadVend " + ex.Message, _MKD.GetState());                
                // An exception counts as a failed read.
                return true;
            }

            // errorStatus keeps the last error code, so callers see it through ErrorStatus.
            return errorStatus != 0;
        }



        /// <summary>
        /// Ermitteln des Status des Evis readers
        /// </summary>
        /// <returns>bool (true/false)</returns>
        public bool DoPoll()
        {
            byte lSatus = 0;
            byte abRegion = 0;
            int par1 = 0;
            if (!_EvisOpen)
                return false;
            try
            {
                // The result code is not used; only the status byte decides the result.
                short erg = clsEvisDll.TXRX_StatusLesen(_objEvis, ref lSatus, ref abRegion);
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("ChipEvis Fehler: DoPoll " + ex.Message, _MKD.GetState());
            }

            // True only when the status byte is 10; after an exception it is still 0, so the
            // result is false.
            return lSatus == 10 ? true : false;
        }

        /// <summary>
        /// prüft die Chip SNR eines lesbaren Chips mit einer SNR im Programm
        /// </summary>
        /// <param name="vglsnr"></param>
        /// <returns></returns>
        public bool CheckSnr(uint vglsnr)
        {
            short erg = 0;
            int count = 0;
            if (!_EvisOpen)
                return false;
            try
            {
                // Up to 50 retries of the category read, which overwrites the stored category and
                // user fields, so a later GetUebergabeString reflects this chip.
                while (true)
                {
                    erg = clsEvisDll.TXRX_KategorieLesen(_objEvis, ref _abteilung, ref _benutzerKat, ref _preisKat, ref _benutzerNr);
                    errorStatus = erg;
                    if (erg == 0)
                        break;
                    else
                    {
                        byte errNr = 0;
                        clsEvisDll.ThirdGetErrorcode(_objEvis, ref errNr);
                        if (count < 50)
                        {
                            count++;
                            continue;
                        }
                        else
                        {
                            WriteErrorToLog(erg);
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("ChipEvis Fehler: CheckSnr " + ex.Message, _MKD.GetState());
            }

            // On a read error the result is false even if the numbers happen to match.
            if (erg != 0)
            {
                WriteErrorToLog(erg);
                return false;
            }
            else
            {
                // The result is true only when the chip's user number equals vglsnr, e.g. 12345
                // against 12345.
                if (vglsnr == _benutzerNr)
                    return true;
                else
                    return false;
            }
                       

        }


        /// <summary>
        /// Schreiben des Betrag auf den aktuellen Chip ohne Benutzerdaten zu lesen Max Betrag wird auf 65535 gesetzt
        /// somit bleibt der Max Betrag (nur zum Chip aufwerten geeignet)
        /// </summary>
        /// <param name="nNew"></param>
        /// <returns></returns>
        public bool SetVend(uint nNew)
        {
            // The maximum amount written is always 65535.
            ushort max = 65535;
            short erg = 0;
            int par1 = 0;
            if (!_EvisOpen)
                return true;
            try
            {
                clsEvisDll.ThirdSetTimeout(_objEvis, 1000);
                erg = clsEvisDll.TXRX_Synchronisieren(_objEvis, ref par1);
                
                // The current amount is read before writing, so Value and StrValue still show the
                // old balance after this call.
                erg = clsEvisDll.TXRX_BetragLesen(_objEvis, ref _value, ref _maxvalue);
                // Only this call's return code decides the result; the codes of the synchronise
                // and read steps are overwritten.
                erg = clsEvisDll.TXRX_BetragSchreiben(_objEvis, max, nNew);

            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("ChipEvis Fehler: SetVend " + ex.Message, _MKD.GetState());
            }

            // false means success, as in ReadVend; a closed reader returns true earlier.
            if (erg == 0)
                return false;
            else
                return true;

        }

        #endregion

    }

}
