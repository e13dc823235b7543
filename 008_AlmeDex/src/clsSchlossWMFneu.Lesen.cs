/*
 * Extracts a key number framed as STX, three digits, EOT from a serial reader and returns it as
 * three digits. Input without STX returns "0", and a frame cut short after STX returns "KE";
 * neither path clears the port. The buffer is cleared only right before a number is returned.
 * HandleOutgoingData sends nothing.
 */
using System;

namespace AlmeDex
{
	internal class clsSchlossWMFneu : InterfaceSchloss
	{
        const string stx = "\x02";
        const string eot = "\x04";
		
		private System.IO.Ports.SerialPort serialPort;
		
		public clsSchlossWMFneu(System.IO.Ports.SerialPort port)
		{
			serialPort = port;
		}

		#region "Implementation Interface InterfaceSchloss"
		public string HandleIncomingData()
		{
            string s = string.Empty;
            string w = string.Empty;
            int anzahl = serialPort.BytesToRead;
            string Buffer = serialPort.ReadExisting();
            string searchstring = string.Empty;
            if (Buffer.Contains(stx))
            {
                // Takes at most five characters from the first STX, so earlier bytes and later
                // frames are ignored.
                searchstring = Buffer.Substring(Buffer.IndexOf(stx), Math.Min(5, Buffer.Length - Buffer.IndexOf(stx)));
            }
            char[] ch = Buffer.ToCharArray();
            if (searchstring.Length != 5)
            {
                if (searchstring.Length > 0)
                    return "KE";
                else
                    return "0";
            }

            try
            {
                // If the first character is not STX or the fifth is not EOT, w stays empty and the
                // result is "0".
                if (searchstring.Substring(0, 1) == stx && searchstring.Substring(4, 1) == eot)
                {
                    w = searchstring.Substring(1, 3);
                }
                if (string.IsNullOrEmpty(w) || w == "000")
                    return "0";
                int tablenr = 0;
                if (!int.TryParse(w, out tablenr))
                {
                    tablenr = 0;
                }
                if (serialPort.IsOpen)
                    serialPort.DiscardInBuffer();
                // Example: STX, '0', '4', '2', EOT parses to 42 and returns "042"; a non-numeric
                // field parses to 0 and returns "000".
                return string.Format("{0:D3}", tablenr); //ohne Bestätigung ist die slesung beendet

            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "HandleIncomingData", ex.Message, "clsSchlossAustromat"));
                return "Fehler";
            }
		}
			
		public string HandleOutgoingData()
		{
			try
			{
				return string.Empty;
			}					
			catch (Exception ex)
			{
				WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "HandleOutgoingData", ex.Message, "clsSchlossWmfneu"));
				return "Fehler";
			}
		}
		
		#endregion
	}
}
