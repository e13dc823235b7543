/*
 * Drives a serial card reader: it opens the port with 7 data bits and even parity, polls the
 * reader every 300 ms from a Windows Forms timer, and turns each reply into either a no-card
 * notice or a user number. StartReader opens the port and starts the timer. On its first call it
 * also starts a background thread that feeds serialPort_DataReceived whenever three or more bytes
 * are waiting; the port's own DataReceived event is wired to the same handler. A card frame whose
 * checksum matches sets _benutzerNr and sets _status to 1, sends the byte 0x06 back, and raises
 * ChipSipassEvent with the pipe-separated string from GetUebergabeString. CloseAndDestroyObj stops
 * the timer and releases the port, which also ends the background loop.
 */
using System;
using System.Data;
using System.IO.Ports;
using System.Text;
using System.Windows.Forms;

namespace AlmeDex
{
    public class clsChipSipass
    {
        #region Events
        // Event
        public event KassePelrivexChipSipassHandler ChipSipassEvent;
        /// <summary>
        /// Raised when the reader answers with the ret code, unless StopPolling was called since
        /// the last StartReader.
        /// </summary>
        public event EventHandler ChipSipassNoChipEvent;
        // Methods

        public void OnChipSipassEvent(object o, KassePelrivexChipSipassArgs e)
        {
            if (ChipSipassEvent != null)
            {
                ChipSipassEvent(o, e);
            }
        }

        public void OnChipSipassNoChipEvent(object o, EventArgs e)
        {
            if (ChipSipassNoChipEvent != null)
            {
                ChipSipassNoChipEvent(o, e);
            }
        }
        #endregion

        /// <summary>
        /// Texts stored in fehlermeldung when a status frame's second character equals err1 through
        /// err6, in that order.
        /// </summary>
        private string fehler71 = "Paritätsbit der Ausweisdaten ist falsch.";
        private string fehler73 = "Ausweisdaten nicht lesbar, OEM Ausweis.";
        private string fehler74 = "Zu große Rüchwärtsbewegung des Ausweises beim Lesen.";
        private string fehler76 = "Zeitüberschreiben beim Lesen der Ausweisdaten.";
        private string fehler77 = "Kartenleser defekt.";
        private string fehler78 = "Karte zu schnell durch den Leser gezogen.";

        // Member
        private const string stx = "\u0002";
        private const string etx = "\u0003";
        /// <summary>
        /// Second character of the status frame that resets _status, flushes the input and raises
        /// the no-chip event.
        /// </summary>
        private const string ret = "\u0018";
        /// <summary>
        /// Second character that marks a card frame; the same character also encodes the digit 0 in
        /// the user number.
        /// </summary>
        private const string vor = "\u0060";
        private const string err1 = "\u0071";
        private const string err2 = "\u0073";
        private const string err3 = "\u0074";
        private const string err4 = "\u0076";
        private const string err5 = "\u0077";
        private const string err6 = "\u0078";

        /// <summary>
        /// Only read and written through ErrorStatus; nothing in this class sets it.
        /// </summary>
        private short errorStatus = 0;
        private string dl = "|";
        /// <summary>
        /// 0 after construction, after SetValuesToNull or after a ret frame; 1 after a card frame
        /// whose checksum matched.
        /// </summary>
        private int _status = 0;
        private PelrivexKasseDevice _MKD;
        private byte _abteilung = 0;
        private byte _benutzerKat = 0;
        private byte _preisKat = 0;
        private long _benutzerNr = 0;
        private String fehlermeldung;
        /// <summary>
        /// Like _abteilung and the two categories, these are only ever set to zero in this class,
        /// so they appear as zero-padded zeros in the handover string.
        /// </summary>
        private uint _snr = 0;
        private uint _value = 0;
        private uint _maxvalue = 0;

        private String _com;
        private int _baud;
        SerialPort serialPort;
        private System.Windows.Forms.Timer tmPoll = null;
        /// <summary>
        /// Set by StopPolling and cleared by StartReader; it does not stop tmPoll, so poll bytes
        /// keep going out, and it only makes serialPort_DataReceived ignore card frames and skip
        /// the no-chip event.
        /// </summary>
        bool isPollingStopped = false;

      

        public long BenutzerNr
        {
            get { return _benutzerNr; }
            set { _benutzerNr = value; }
        }


        public short ErrorStatus
        {
            get { return errorStatus; }
            set { errorStatus = value; }
        }
        public int Status
        {
            get { return _status; }
            set { _status = value; }
        }

        public String Fehlermeldung
        {
            get { return fehlermeldung; }
            set { fehlermeldung = value; }
        }

        public void StopPolling()
        {
            isPollingStopped = true;
        }

        
        /// <summary>
        /// Nothing is opened here; only the port object and the timer are set up, and StartReader
        /// must be called before any data flows. Exceptions are logged and swallowed, which can
        /// leave serialPort null, so later calls then fail inside their own catch blocks.
        /// </summary>
        public clsChipSipass(String com, int baud, int datenbit, PelrivexKasseDevice mkd)
        {
            try
            {
                SetValuesToNull();
                _MKD = mkd;
                _MKD.KasseDaten.MidiForm.SetLabelMessage("Chip wird initialisiert");
                System.Threading.Thread.Sleep(100);
                // com is the port number only, e.g. "3" becomes "COM3".
                _com = "COM";
                _com += com;

                _baud = baud;
                // A requested 9600 baud is replaced with 1200; every other rate is used as given.
                if (_baud == 9600)
                    _baud = 1200;
                _status = 0;
                tmPoll = new System.Windows.Forms.Timer();
                // Disabled until StartReader; each tick calls DoPoll on the thread whose message
                // loop runs the timer.
                tmPoll.Interval = 300;
                tmPoll.Enabled = false;
                tmPoll.Tick += new System.EventHandler(tmPoll_Tick);

                // 7 data bits, even parity and one stop bit are fixed here, together with the
                // computed port name and rate.
                serialPort = new SerialPort(_com, _baud, Parity.Even, 7, StopBits.One);
                serialPort.RtsEnable = true;
                serialPort.DtrEnable = true;
                serialPort.ReadTimeout = 200;
                // DataReceived fires only once at least 3 bytes are waiting, which is the length
                // of a short status reply. Mono's SerialPort has no ReceivedBytesThreshold and
                // raises no DataReceived: StartReader's thread (Empfangen) raises it so.
                serialPort.DataReceived += new SerialDataReceivedEventHandler(serialPort_DataReceived);

            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("ChipSipass-Konstruktor: " + ex.Message);
            }


        }
        private void tmPoll_Tick(object sender, EventArgs e)
        {
            DoPoll();

        }	// void tmPoll_Tick(object sender, EventArgs e)
        /// <summary>
        /// A read of fewer than 3 characters is ignored. A 3-character status frame is STX, code,
        /// ETX. A card frame starts with STX and 0x60, and the rest is then read up to ETX.
        /// </summary>
        private void serialPort_DataReceived(object sender, SerialDataReceivedEventArgs e)
        {
            // ReadExisting takes everything buffered, so a status frame and a card frame arriving
            // together form one string, and only the first frame's type is acted on.
            string inStr = serialPort.ReadExisting();

            char[] chArray = inStr.ToCharArray();
            try
            {
                // Shorter reads are dropped, and their bytes are not kept for the next call.
                if (chArray.GetLength(0) >= 3)
                {
                    if (chArray[0].ToString() == stx)
                    {

                        // Only the second character is checked; an error code just stores its text
                        // in fehlermeldung, without changing _status or raising an event.
                        switch (chArray[1].ToString())
                        {
                            case err1: fehlermeldung = fehler71; break;
                            case err2: fehlermeldung = fehler73; break;
                            case err3: fehlermeldung = fehler74; break;
                            case err4: fehlermeldung = fehler76; break;
                            case err5: fehlermeldung = fehler77; break;
                            case err6: fehlermeldung = fehler78; break;
                            case ret:
                                _status = 0;
                                // Flushes anything left after the status frame so stale bytes do
                                // not reach the next read.
                                serialPort.DiscardInBuffer();
                                if (!isPollingStopped)
                                    OnChipSipassNoChipEvent(this, new EventArgs());
                                break;
                            default:
                                break;
                        }
                    }

                    // Checked separately from the switch above; a card frame's second character
                    // falls to the default case there.
                    if (chArray[0].ToString() == stx && chArray[1].ToString() == vor)
                    {
                        // While polling is stopped, card frames are ignored, and the bytes already
                        // taken by ReadExisting are lost.
                        if (isPollingStopped)
                            return;
                        // ReadTo blocks for at most ReadTimeout (200 ms). On timeout the exception
                        // is caught below and the frame is dropped.
                        // A frame that arrived whole is cut at its ETX; otherwise the rest is read.
                        int ende = inStr.IndexOf(etx);
                        string s_daten = ende >= 0 ? inStr.Substring(0, ende) : inStr + serialPort.ReadTo(etx);//BenutzerNummer auslesen
                        // s_daten holds STX, the marker, the data and, as its last character, the
                        // checksum; ETX is never included.
                        String inString = s_daten.Substring((s_daten.Length - 1));
                        String s_checksum = s_daten.Substring(0, (s_daten.Length) - 1);
                        // The checksum is the XOR of every character before it, STX and the marker
                        // included.
                        String _strChecksum = GetChecksum(s_checksum).ToString();
                        // Characters 6 to 13 carry the user number, one digit per character; a
                        // frame shorter than 14 characters makes Substring throw, and the frame is
                        // only logged.
                        String encodeBenutzerNr = s_daten.Substring(6, 8);

                        if (_strChecksum == inString)
                        {
                            StringBuilder strBenutzerNr = new StringBuilder();
                            // Characters 0x60 to 0x69 map to the digits 0 to 9 and any other
                            // character is skipped; for example 0x60 0x60 0x60 0x60 0x61 0x62 0x63
                            // 0x64 gives "00001234".
                            foreach (char c in encodeBenutzerNr)
                            {
                                switch (c.ToString())
                                {
                                    case "\u0060": strBenutzerNr.Append("0"); break;
                                    case "\u0061": strBenutzerNr.Append("1"); break;
                                    case "\u0062": strBenutzerNr.Append("2"); break;
                                    case "\u0063": strBenutzerNr.Append("3"); break;
                                    case "\u0064": strBenutzerNr.Append("4"); break;
                                    case "\u0065": strBenutzerNr.Append("5"); break;
                                    case "\u0066": strBenutzerNr.Append("6"); break;
                                    case "\u0067": strBenutzerNr.Append("7"); break;
                                    case "\u0068": strBenutzerNr.Append("8"); break;
                                    case "\u0069": strBenutzerNr.Append("9"); break;
                                    default: break;
                                }

                            }
                            // Leading zeros vanish here, so "00001234" becomes 1234; if no
                            // character was a digit code, the empty string makes Parse throw and
                            // the frame is only logged.
                            _benutzerNr = long.Parse(strBenutzerNr.ToString());
                            // Answers the reader with the byte 0x06 after a successful read.
                            if (serialPort.IsOpen)
                                serialPort.Write(ConvToString(new byte[] { 0x06 }));

                            _status = 1;
                            OnChipSipassEvent(this, new KassePelrivexChipSipassArgs(_status, _benutzerNr.ToString(), GetUebergabeString()));
                        }


                    }
                }
            }
            catch (Exception ex)
            {
                // Every parse or port error ends here; no event is raised and _status keeps its
                // previous value.
                WriteLog.WriteLogFile("ChipSipass Fehler: StartReader " + ex.Message, _MKD.GetState());
            }
        }

        /// <summary>
        /// XOR of every character's code, e.g. 0x02 ^ 0x60 ^ 0x61 = 0x03; Convert.ToByte throws for
        /// a character above 255.
        /// </summary>
        private char GetChecksum(String s)
        {
            int iXor = 0;

            foreach (char c in s)
                iXor ^= Convert.ToByte(c);
            return Convert.ToChar(iXor);
        }

        /// <summary>
        /// Returns false if anything throws, for example on a second call after tmPoll was set to
        /// null. Setting serialPort to null makes the Empfangen loop exit on its next pass.
        /// </summary>
        public bool CloseAndDestroyObj()
        {
            try
            {
                tmPoll.Stop();
                tmPoll = null;

                serialPort.Close();
                serialPort = null;

                return true;
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("ChipSipass-Init: " + ex.Message);
                return false;
            }
        }


        /// <summary>
        /// Opens the port if needed, flushes both buffers, clears isPollingStopped and starts the
        /// timer; the receive thread is created only while empfang is still null.
        /// </summary>
        public void StartReader()
        {
            try
            {
                if (!serialPort.IsOpen)
                    serialPort.Open();
                if (serialPort.IsOpen)
                {
                   

                    serialPort.DiscardInBuffer();
                    serialPort.DiscardOutBuffer();

                }
                

                isPollingStopped = false;
                tmPoll.Enabled = true;
                tmPoll.Start();
                if (empfang == null)
                {
                    empfang = new System.Threading.Thread(Empfangen);
                    // A background thread does not keep the process alive at exit.
                    empfang.IsBackground = true;
                    empfang.Start();
                }
                  
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("ChipSipass Fehler: StartReader " + ex.Message, _MKD.GetState());
            }


        }

        /// <summary>
        /// Created once by StartReader and never reset in this class.
        /// </summary>
        private System.Threading.Thread empfang;

        /// <summary>
        /// Raises DataReceived as Windows does, once 3 bytes are waiting, until the port is gone.
        /// </summary>
        private void Empfangen()
        {
            // Checks every 10 ms and ends only when CloseAndDestroyObj sets serialPort to null;
            // exceptions inside are ignored, so a closed or failing port does not end the loop.
            while (serialPort != null)
            {
                try
                {
                    // Three bytes is the length of the shortest frame the handler accepts.
                    if (serialPort.IsOpen && serialPort.BytesToRead >= 3)
                        serialPort_DataReceived(serialPort, null);
                }
                catch (Exception)
                {
                }
                System.Threading.Thread.Sleep(10);
            }
        }

        /// <summary>
        /// Ten pipe-separated fields, the ninth empty and the tenth always "0"; with _status 1 and
        /// user number 1234 the result is "1|0|000|000|000|0000001234|000000000|000000000||0".
        /// </summary>
        public string GetUebergabeString()
        {
            return _status + dl + _snr + dl + String.Format("{0:D3}", _abteilung) + dl + String.Format("{0:D3}", _benutzerKat) + dl + String.Format("{0:D3}", _preisKat) + dl + String.Format("{0:D10}", _benutzerNr) + dl + String.Format("{0:D9}", _value) + dl + String.Format("{0:D9}", _maxvalue) + dl + string.Empty + dl + "0";
        }

        /// <summary>
        /// Called from the constructor, so GetUebergabeString starts from zeros.
        /// </summary>
        public void SetValuesToNull()
        {
            _status = 0;
            _preisKat = 0;
            _benutzerKat = 0;
            _benutzerNr = 0;
            _abteilung = (byte)0;
            _preisKat = 0;
            _snr = 0;
            _value = 0;
            _maxvalue = 0;
        }

        /// <summary>
        /// Maps a communication code to a fixed log text; a code not listed is logged with its
        /// number.
        /// </summary>
        private void WriteErrorToLog(short errNr)
        {
            switch (errNr)
            {
                case -5: WriteLog.WriteLogFile("ChipSipass COM_BEF_NOT_DEF ", _MKD.GetState()); break;
                case -2: WriteLog.WriteLogFile("ChipSipass COM_CHKS_ERR", _MKD.GetState()); break;
                case -6: WriteLog.WriteLogFile("ChipSipass COM_DEMO_MODE ", _MKD.GetState()); break;
                case -7: WriteLog.WriteLogFile("ChipSipass COM_NO_OBJ ", _MKD.GetState()); break;
                case -1: WriteLog.WriteLogFile("ChipSipass COM_NOT_OPEN ", _MKD.GetState()); break;
                case -3: WriteLog.WriteLogFile("ChipSipass COM_OVERFLOW_ERR ", _MKD.GetState()); break;
                case 0: WriteLog.WriteLogFile("ChipSipass COM_READY ", _MKD.GetState()); break;
                case -10: WriteLog.WriteLogFile("ChipSipass COM_SLAVE_CHKS_ERR ", _MKD.GetState()); break;
                case -12: WriteLog.WriteLogFile("ChipSipass COM_SLAVE_LOGIC_ERR ", _MKD.GetState()); break;
                case -4: WriteLog.WriteLogFile("ChipSipass COM_TIMEOUT ", _MKD.GetState()); break;
                case 1: WriteLog.WriteLogFile("ChipSipass COM_WAIT ", _MKD.GetState()); break;
                default: WriteLog.WriteLogFile("ChipSipass Keine Fehlerzuordnung möglich für Fehler:  " + errNr.ToString(), _MKD.GetState()); break;
            }
        }



        /// <summary>
        /// On every timer tick, sends the byte 0x15 if the port is open; the reply is handled by
        /// serialPort_DataReceived. Always returns false, and write errors are only logged.
        /// </summary>
        public bool DoPoll()
        {

            try
            {
                if (serialPort.IsOpen)
                    serialPort.Write(ConvToString(new byte[] { 0x15 }));

              
            }
            catch (Exception ex)
            {
                WriteLog.WriteLogFile("ChipSipass Fehler: DoPoll " + ex.Message, _MKD.GetState());
            }
            return false;  

        }

        


        /// <summary>
        /// Code page 850 turns raw bytes into a string for SerialPort.Write(string).
        /// </summary>
        public String ConvToString(params byte[] data)
        {
            return Encoding.GetEncoding(850).GetString(data);
        }

    }
}
