/*
 * Reads a key code from a serial reader that sends 8 code characters followed by an XOR checksum
 * byte, and answers with "?\r". HandleIncomingData returns the code, "0" for an accepted all-zero
 * code, "KE0" for short or corrupt input and "Fehler" on an exception. The scounter field persists
 * across calls, so an all-zero code is reported as "0" only if it is not the first full frame
 * since the counter was last reset.
 */
using System;

namespace AlmeDex.Schloesser
{	
	internal class clsSchlossDialock: InterfaceSchloss
	{
		private System.IO.Ports.SerialPort serialPort;

		/// <summary>
		/// Counts reads of at least 10 bytes. It is reset to 0 only when "0" is returned.
		/// </summary>
		private int scounter = 0;
		public clsSchlossDialock(System.IO.Ports.SerialPort adsport)
		{
			serialPort = adsport;
		}

        /// <summary>
        /// XOR over all bytes, so "12" gives 0x31 ^ 0x32 = 0x03. The result always fits in 0..255,
        /// like b[8].
        /// </summary>
        private int GetChecksum(byte[] buffer)
        {
            int checksum = 0;
            for (int i = 0; i < buffer.Length; i++)
            {
                checksum = checksum ^ buffer[i];
            }
            return checksum;
        }

		#region "Implementation Interface InterfaceSchloss"
		public string HandleIncomingData()
		{
			string s = string.Empty;
			string w = string.Empty;
            // Under 10 bytes the frame is incomplete; nothing is read or discarded, so the bytes
            // stay buffered for the next call.
            if (serialPort.BytesToRead < 10)
            {
                WriteLog.WriteLogFile("Weniger als 10 Zeichen im Buffer ");
                return "KE0";
            }
			scounter++;
            
            byte[] b = new byte[serialPort.BytesToRead];
            serialPort.Read(b, 0, b.Length);
            // Code page 1252 maps each byte to one character, so character positions match byte
            // positions.
            char[] ch = System.Text.Encoding.GetEncoding(1252).GetString(b).ToCharArray();

            string Buffer = new string(ch);
            WriteLog.WriteLogFile("Buffer received: " + Buffer);

            try
            {
                w = Buffer.Substring(0, 8);
                // b[8] is the received checksum byte. It is compared with the XOR of the 8 code
                // characters re-encoded from w.
                int chk = b[8];
                if (chk == GetChecksum(System.Text.Encoding.GetEncoding(1252).GetBytes(w)))
                {
                    

                    if (w == "00000000")
                    {
                        // Example: with scounter at 0, the first all-zero frame raises it to 1 and
                        // gets "KE0". The next full frame raises it to 2; if that frame is also
                        // zero, the call returns "0" and resets the counter.
                        if (scounter < 2)
                        {
                            WriteLog.WriteLogFile("Scounter kleiner und code ist null or empty  " + w);
                            if( serialPort.IsOpen)
                                serialPort.DiscardInBuffer();
                            return "KE0";
                        }
                        else
                        {
                            scounter = 0;
                            return "0";
                        }
                    }
                    else
                    {
                        WriteLog.WriteLogFile("Return Code  " + w + " chk: " + chk);
                        return w; //ohne Bestätigung ist die slesung beendet
                    }
                }
                else
                {
                    // On a mismatch the remaining input is dropped, so the next read starts with
                    // fresh bytes.
                    WriteLog.WriteLogFile("Checksum passt nicht  " + w );
                    if (serialPort.IsOpen)
                        serialPort.DiscardInBuffer();
                    return "KE0";
                }

            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "HandleIncomingData", ex.Message, "clsSchlossAddimatAssi"));
                return "Fehler";
            }		
		}
		/// <summary>
		/// Clears both buffers before writing "?\r", so stale bytes do not mix with the reader's
		/// next frame. Returns an empty string on success.
		/// </summary>
		public string HandleOutgoingData()
		{
			try
			{
				serialPort.DiscardInBuffer();
				serialPort.DiscardOutBuffer();
				string cmd = "?\r";
				serialPort.Write(cmd);  // Bestätigen							
				return string.Empty;
			}
			catch (Exception ex)
			{
				WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "HandleOutgoingData", ex.Message, "clsSchlossAddimatAssi"));
				return "Fehler";
			}
		}	
		#endregion

	}
}
