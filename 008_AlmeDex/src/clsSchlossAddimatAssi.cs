/*
 * Reads a six-character code from a serial lock device and turns it into a ten-digit number
 * string. HandleIncomingData waits for at least 9 bytes and takes the 8 bytes after the first STX.
 * It accepts them only when the seventh is ETX and the eighth equals the XOR of the first six;
 * CalculateAddimatAssiCode then weights each code byte by a power of ten. scounter, shared by both
 * methods, counts reads, so an all-NUL code is reported as "0" only from the second such read in a
 * row, while rejected input gives "KE0". HandleOutgoingData flushes the port and writes a single
 * request byte.
 */
using System;
using System.IO.Ports;
using System.Text;

namespace AlmeDex
{
    class clsSchlossAddimatAssi : InterfaceSchloss
    {

        #region Member

        const string stx = "\u0002";
        const string etx = "\u0003";

        const byte bstx = 0x02; 
        const byte betx = 0x03;

        

        private SerialPort AddimatPort;
        /// <summary>
        /// Incremented by each HandleIncomingData call that finds 9 or more bytes; reset on a
        /// non-empty code, on a "0" result and on frames without ETX.
        /// </summary>
        private int scounter = 0;

        #endregion



        public clsSchlossAddimatAssi(SerialPort port)
        {
            // The caller owns the port; this class only sets RTS and DTR on it and never opens or
            // closes it.
            AddimatPort = port;
            AddimatPort.RtsEnable = true;
            AddimatPort.DtrEnable = true;
        }

        /// <summary>
        /// XOR of all bytes, computed over the six code bytes and compared with the byte after ETX.
        /// </summary>
        private int GetChecksum(byte[] buffer)
        {
            int iXor = 0;
            for (int i = 0; i < buffer.Length; i++)
            {
                iXor ^= buffer[i];
            }
            return iXor;

        }

        /// <summary>
        /// Sum of the bytes, used to test whether all are zero; with 8 bytes it cannot overflow.
        /// </summary>
        private int CheckIfCodeIsNull(byte[] buffer)
        {
            int summe = 0;
            for (int i = 0; i < buffer.Length; i++)
            {
                summe += buffer[i];
                
            }
            return summe;
        }
        
        /// <summary>
        /// vglcode holds the six code characters; NUL characters are dropped first, so NUL padding
        /// reduces how many characters are weighted.
        /// </summary>
        private string CalculateAddimatAssiCode(string vglcode)
        {
            string strTmpBuffer = string.Empty;
            char[] chars = vglcode.ToCharArray();
            int calcCode = 0;
            try
            {


                foreach (char c in chars)
                {
                    if (c != 0) //000000 beim einschalten
                        strTmpBuffer += c;
                }
                // An all-NUL code gives "KE0" while scounter is below 2, and "0" from the second
                // consecutive such read, which also resets the counter.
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
                // Each remaining character's Windows-1252 byte value, not its digit value, is
                // weighted: "123456" gives 49*100000 + 50*10000 + 51*1000 + 52*100 + 53*10 + 54 =
                // 5456784. Six bytes of at most 255 stay at or below 28333305, so int does not
                // overflow.
                byte[] valueBuffer = Encoding.GetEncoding(1252).GetBytes(strTmpBuffer);
                int valueBufferCounter = valueBuffer.Length; //counter to decrease
                foreach (byte num in valueBuffer)
                {
                    valueBufferCounter--;
                    calcCode += (Convert.ToInt32(num) * (int)(Math.Pow(10, valueBufferCounter)));
                }


                // D10 pads to ten digits, so 5456784 becomes "0005456784".
                return string.Format("{0:D10}", calcCode);

            }
            catch
            {
                WriteLog.WriteLogFile("Fehler beim Berechnen (CalculateAddimatAssi) " + vglcode);
                return "KE0";
            }

        }
        public string HandleIncomingData()
        {
            string strTmpBuffer = string.Empty;
            string AddimatAssiCode = string.Empty;

            // Fewer than 9 waiting bytes are left in the buffer and reported as "KE0", so a
            // partial frame can complete before the next call.
            if (AddimatPort.BytesToRead < 9)
            {
                return "KE0";
            }
            // Counted before parsing, so every attempted read advances the empty-code counter.
            scounter++;
            // Everything waiting is read at once; bytes after the first frame are lost with this
            // call.
            byte[] inData = new byte[AddimatPort.BytesToRead];
            AddimatPort.Read(inData, 0, inData.Length);
            byte[] buffer = new byte[8];

            bool bStartRecording = false;

            try
            {
                if (inData.GetLength(0) > 8)
                {
                    int c = 0;

                    foreach (byte b in inData)
                    {
                        // Recording starts at the first STX and bytes before it are skipped; a
                        // later STX byte is copied like any other, and only 8 bytes are kept.
                        if (b == bstx && bStartRecording == false)
                        {
                            bStartRecording = true;
                        }
                        else
                        {
                            if (bStartRecording)
                            {
                                if (c < 8)
                                {
                                    buffer[c] = b;
                                    c++;
                                }
                            }
                        }
                    }
                    // Expected layout after STX: six code bytes, ETX, checksum. If no STX was
                    // seen, the buffer stays all zero and the else branch returns "0".
                    if (buffer[6] == betx)
                    {
                        byte[] bCodeBuffer = new byte[(buffer.Length - 2)];
                        for (int i = 0; i < 6; i++)
                        {
                            bCodeBuffer[i] = buffer[i];
                        }
                        // buffer[7] is a byte and GetChecksum returns an int below 256, so the two
                        // are compared by numeric value.
                        if (buffer[7] == GetChecksum(bCodeBuffer))
                        {
                            return CalculateAddimatAssiCode(Encoding.GetEncoding(1252).GetString(bCodeBuffer));
                        }
                        else
                        {
                            if (AddimatPort.IsOpen)
                                AddimatPort.DiscardInBuffer();
                            WriteLog.WriteLogFile("Checksumme nicht in Ordnung: " + Encoding.GetEncoding(1252).GetString(inData));
                            return "KE0";
                        }
                    }
                    else
                    {
                        // A zeroed buffer, from a missing STX or a frame of NULs, counts as an
                        // empty code and returns "0" at once, without the two-read rule in
                        // CalculateAddimatAssiCode.
                        if (CheckIfCodeIsNull(buffer) == 0)
                        {
                            scounter = 0;
                            return "0";

                        }
                        else
                        {
                            if (AddimatPort.IsOpen)
                                AddimatPort.DiscardInBuffer();
                            scounter = 0;
                            return "KE0";
                        }

                    }

                }
                else
                {
                    if (AddimatPort.IsOpen)
                        AddimatPort.DiscardInBuffer();
                    WriteLog.WriteLogFile("AddimatAssi weniger als 9 Zeichen im Buffer" + Encoding.GetEncoding(1252).GetString(inData));
                    return "KE0";
                }

            }
            catch (Exception ex)
            {
                // Logs the message and the raw bytes; the caller still gets "KE0".
                WriteLog.WriteLogFile("Allgemeiner Fehler AddimatAssi" + ex.Message);               
                WriteLog.WriteLogFile("AddimatCode: " + Encoding.GetEncoding(1252).GetString(inData));
                return "KE0";
            }

        }
        /// <summary>
        /// Flushes both buffers so the reply is not mixed with older bytes, then writes the byte
        /// 0x31 as returned by clsHelpFunc.ConvToString. Returns an empty string on success, and
        /// "Fehler" after logging an exception.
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
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "HandleOutgoingData", ex.Message, this.GetType().Name));
                return "Fehler";                
            }
        }
    }
}
