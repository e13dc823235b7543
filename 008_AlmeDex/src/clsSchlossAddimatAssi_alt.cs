/*
 * Reads a lock code from a serial port as one nine-character string and turns its six code
 * characters into a ten-digit number string. HandleIncomingData accepts only exactly nine
 * characters starting with STX. It drops NUL characters from positions 1 to 6 and weights each
 * remaining character's byte value by a power of ten. scounter makes an all-NUL code report "0"
 * only from the second read in a row, and two computed values are rejected as "KE0".
 * HandleOutgoingData flushes the port and writes a single request byte.
 */
using System;
using System.IO.Ports;
using System.Text;

namespace AlmeDex
{
    class clsSchlossAddimatAssi_alt : InterfaceSchloss
    {

        #region Member

        const string stx = "\u0002";
        const string eot = "\u0004";
        /// <summary>
        /// Owned by the caller; this class neither opens nor closes it.
        /// </summary>
        private SerialPort AddimatPort;
        private int scounter = 0;

        #endregion



        public clsSchlossAddimatAssi_alt(SerialPort port)
        {
            AddimatPort = port;
        }
        public string HandleIncomingData()
        {
            string strTmpBuffer = string.Empty;
            string AddimatAssiCode = string.Empty;
            // Incremented before any check, so even a short or rejected read advances the
            // empty-code counter.
            scounter++;
            int countAvail = AddimatPort.BytesToRead;
            // ReadExisting consumes everything buffered, so a frame split across two calls is not
            // joined back together.
            string inStr = AddimatPort.ReadExisting();

            // A single character returns "KE" without flushing; any length other than 1 or 9
            // flushes the port and returns "KE0".
            if (inStr.Length != 9)
            {
                if (inStr.Length == 1)
                {
                    return "KE";
                }
                else
                {
                    if (AddimatPort.IsOpen)
                        AddimatPort.DiscardInBuffer();
                    WriteLog.WriteLogFile("AddimatAssi weniger als 9 Zeichen im Buffer");
                    return "KE0";

                }
            }
            try
            {




                // Only the first character and positions 1 to 6 are examined; characters 7 and 8
                // are not checked.
                if (inStr.Substring(0, 1) != stx)
                {
                    AddimatPort.DiscardInBuffer();
                    return "KE0";
                }

                AddimatAssiCode = inStr.Substring(1, 6);

                char[] chArray = AddimatAssiCode.ToCharArray();

                foreach (char c in chArray)
                {
                    if (c != 0) //000000 beim einschalten
                        strTmpBuffer += c;
                }
                // The first all-NUL read gives "KE0"; the next one in a row gives "0" and resets
                // scounter.
                if (string.IsNullOrEmpty(strTmpBuffer))
                {
                    if (scounter < 2)
                    {
                        if (AddimatPort.IsOpen)
                            AddimatPort.DiscardInBuffer();
                        return "KE0";
                    }
                    scounter = 0;
                    return "0";
                }

                scounter = 0;
                // For example, "123456" gives 49*100000 + 50*10000 + 51*1000 + 52*100 + 53*10 + 54
                // = 5456784, returned as "0005456784".
                byte[] valueBuffer = Encoding.GetEncoding(1252).GetBytes(strTmpBuffer);
                int calcCode = 0;
                int valueBufferCounter = valueBuffer.Length; //counter to decrease
                foreach (byte num in valueBuffer)
                {
                    valueBufferCounter--;
                    calcCode += (Convert.ToInt32(num) * (int)(Math.Pow(10, valueBufferCounter)));
                }
                // These two computed values are turned into "KE0" instead of being returned as
                // codes.
                if (calcCode == 2) //sogenanntes Überschreibeprodukt
                {
                    if (AddimatPort.IsOpen)
                        AddimatPort.DiscardInBuffer();
                    return "KE0";
                }
                if (calcCode == 18888870) //Code wird falsch erkannt wenn man nicht den Assi 1 anklickt
                {
                    WriteLog.WriteLogFile("Falscher Code AddimatAssi: " + calcCode);
                    if (AddimatPort.IsOpen)
                        AddimatPort.DiscardInBuffer();
                    return "KE0";
                }
                


                return string.Format("{0:D10}", calcCode);

            }
            catch (Exception ex)
            {
                // Exceptions here return "Fehler" rather than "KE0" and are reported through
                // WriteLog.OnLogFileEvent with the class name given as text.
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "HandleIncomingData", ex.Message, "clsSchlossAddimatAssi"));
                return "Fehler";
            }

        }
        /// <summary>
        /// Flushes both buffers, then writes the byte 0x31 as returned by clsHelpFunc.ConvToString;
        /// returns an empty string, or "Fehler" after an exception.
        /// </summary>
        public string HandleOutgoingData()
        {
            try
            {
                AddimatPort.DiscardInBuffer();
                AddimatPort.DiscardOutBuffer();
                AddimatPort.Write(clsHelpFunc.ConvToString(new byte[] { 0x31 }));
                return string.Empty;
            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "HandleOutgoingData", ex.Message, "clsSchlossAddimatAssi"));
                return "Fehler";                
            }
        }
    }
}
