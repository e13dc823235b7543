/*
 * Reads a 15-character frame from a serial key reader, returns its 12-character code, and confirms
 * with a carriage return. A one-character input returns "KE" and keeps the buffer. Any other wrong
 * length discards the buffer and returns "KE0". A wrong prefix or an all-zero code returns "0".
 */
using System;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace AlmeDex
{
	/// <summary>
	/// Reader with a fixed 15-character frame.
	/// </summary>
	internal class clsSchlossGarvovan : InterfaceSchloss
	{
		private System.IO.Ports.SerialPort serialPort;
		
		public clsSchlossGarvovan(System.IO.Ports.SerialPort adsport)
		{
			serialPort = adsport;
		}
				
		#region "Implementation Interface InterfaceSchloss"
		public string HandleIncomingData()
		{
			string s = string.Empty;
			string w = string.Empty;
			int anzahl = serialPort.BytesToRead;
			string Buffer = serialPort.ReadExisting();
            if (Buffer.Length == 15)
            {
                try
                {
                    string cmp = "\u001ba";
                    // The frame must start with ESC followed by 'a'. The character at index 2 is
                    // skipped, and the code is taken from indexes 3 to 14.
                    if (Buffer.Substring(0, 2) != cmp)
                    {
                        return "0";
                    }
                    w = Buffer.Substring(3, 12);
                    if (w == "000000000000")
                    {
                        return "0";
                    }
                    else
                    {
                        return w; //ohne Bestätigung ist die slesung beendet
                    }
                }
                catch (Exception ex)
                {
                    WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "HandleIncomingData", ex.Message, "clsSchlossAddimatAssi"));
                    return "Fehler";
                }
            }
            else if (Buffer.Length == 1)
                return "KE";
            else
            {
                if (serialPort.IsOpen)
                    serialPort.DiscardInBuffer();
                return "KE0";
            }			
		}	
		public string HandleOutgoingData()
		{
			try
			{
				// Clears both buffers, then writes { 0x0D } as converted by
				// clsHelpFunc.ConvToString. Returns an empty string on success.
				serialPort.DiscardInBuffer();
				serialPort.DiscardOutBuffer();
				serialPort.Write(clsHelpFunc.ConvToString(new byte[] { 0x0d }));  // Bestätigen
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
