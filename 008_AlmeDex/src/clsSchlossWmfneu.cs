/*
 * A serial key reader whose HandleIncomingData always returns an empty string. HandleOutgoingData
 * clears the port buffers when the port is open, then sends { 0x0D } converted by
 * clsHelpFunc.ConvToString.
 */
using System;

namespace AlmeDex
{
	internal class clsSchlossWmfneu : InterfaceSchloss
	{	
		private System.IO.Ports.SerialPort serialPort;
		
		public clsSchlossWmfneu(System.IO.Ports.SerialPort port)
		{
			serialPort = port;
		}

		#region "Implementation Interface InterfaceSchloss"
		public string HandleIncomingData()
		{
            return string.Empty;
		}
			
		public string HandleOutgoingData()
		{
			try
			{
                if(serialPort.IsOpen)
                {
                    serialPort.DiscardInBuffer();
                    serialPort.DiscardOutBuffer();
                }
                // On a closed port Write throws, and the catch returns "Fehler".
                serialPort.Write(clsHelpFunc.ConvToString(new byte[] { 0x0d }));  // Bestätigen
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
