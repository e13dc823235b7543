/*
 * Decodes five-character frames from a serial key reader: g, two code characters, then CR LF.
 * Reads are confirmed with "I\r\n". The constructor switches on DTR and RTS on the port it
 * receives. The reply "gFF\r\n" gives "0", and a single character gives "KE" with the buffer kept.
 */
using System;

namespace AlmeDex
{
	internal class clsSchlossTagKey : InterfaceSchloss
	{
		private System.IO.Ports.SerialPort serialPort;
		
		public clsSchlossTagKey(System.IO.Ports.SerialPort port)
		{
			serialPort = port;
			serialPort.DtrEnable = true;
			serialPort.RtsEnable = true;
		}

		#region "Implementation Interface InterfaceSchloss"
		public string HandleIncomingData()
		{
			string s = string.Empty;
			string w = string.Empty;
			int anzahl = serialPort.BytesToRead;
			string Buffer = serialPort.ReadExisting();
            if (Buffer == "gFF\r\n") //= negativer Code, weil der zugehörige Tisch nicht geöffnet ist.
            {
                if (serialPort.IsOpen)
                    serialPort.DiscardInBuffer();
                return "0";
            }
			if (Buffer.Length == 5)
			{
				try
				{
					// A five-character input without the g prefix or trailing CR LF clears the
					// buffer and returns an empty string, since w keeps its initial value.
					if (Buffer.Substring(0, 1) == "g" && Buffer.Substring(3, 2) == "\r\n")
					{
						w = Buffer.Substring(1, 2);
					}
					else
					{
						if(serialPort.IsOpen)
							serialPort.DiscardInBuffer();
					}
					return w; //ohne Bestätigung ist die slesung beendet
				}
				catch (Exception ex)
				{
					WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "HandleIncomingData", ex.Message, "clsSchlossTagKeyZennolia"));
					return "Fehler";
				}
			}
            else if (Buffer.Length == 1)
                return "KE";
            else
            {
                // Any length other than 1 or 5 drops the remaining input.
                if(serialPort.IsOpen)
                    serialPort.DiscardInBuffer();
                return "KE0";
            }
		}
			
		public string HandleOutgoingData()
		{
			try
			{
				serialPort.DiscardInBuffer();
				serialPort.DiscardOutBuffer();
				string strOut = "I\r\n";
				serialPort.Write(strOut);  // Bestätigen					
				return string.Empty;
			}					
			catch (Exception ex)
			{
				WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "HandleOutgoingData", ex.Message, "clsSchlossTagKeyZennolia"));
				return "Fehler";
			}
		}
		
		#endregion
	}
}
