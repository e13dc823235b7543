/*
 * Decodes key reads from a serial reader and returns the three-character key field as a number
 * padded to at least two digits. HandleIncomingData reads everything buffered and logs it when
 * clsVariablen.LogWaiterKey is set. It returns "KE0" for malformed input, "0" for an empty or zero
 * key, the number for a valid key and "Fehler" on an exception. HandleOutgoingData sends nothing.
 */
using System;

namespace AlmeDex
{
	/// <summary>
	/// The frame is "W" followed by three digits.
	/// </summary>
	internal class clsSchlossAustromat : InterfaceSchloss
	{	
		private System.IO.Ports.SerialPort serialPort;
		
		public clsSchlossAustromat(System.IO.Ports.SerialPort port)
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
                if (clsVariablen.LogWaiterKey) WriteLog.WriteSchlossLogFile(Buffer);
                string searchstring = string.Empty;
                try
                {
                    if (Buffer.Contains("W"))
                    {
                        if (Buffer.Length >= 4)
                        {
                            // Everything before the first W is ignored. At least three characters
                            // must follow it, otherwise the input is discarded and "KE0" returned.
                            searchstring = Buffer.Substring(Buffer.IndexOf("W"));
                            if (!searchstring.StartsWith("W") || searchstring.Length < 4)
                            {
                                if (clsVariablen.LogWaiterKey) WriteLog.WriteSchlossLogFile("Ke0 - 1");
                                serialPort.DiscardInBuffer();
                                return "KE0";
                            }
                        }
                        else
                        {
                            if (clsVariablen.LogWaiterKey) WriteLog.WriteSchlossLogFile("Ke0 - 2");
                            serialPort.DiscardInBuffer();
                            return "KE0";
                        }
                    }
                    else
                    {
                        if (clsVariablen.LogWaiterKey) WriteLog.WriteSchlossLogFile("Ke0 - 3");
                        serialPort.DiscardInBuffer();
                        return "KE0";
                    }

				    switch(searchstring.Substring(0, 1))
				    {
                        case "W":
						    {
							    // Takes the three characters after W; any characters beyond them
							    // are ignored.
							    w = searchstring.Substring(1, 3);
							    break;
						    }					
					    default:
						    {
							    serialPort.DiscardInBuffer();
							    break;
						    }
				    }
				    // The zero check compares the raw text before parsing. So "000" gives "0",
				    // while a non-numeric field such as "1a2" parses to 0 and returns "00".
				    if(string.IsNullOrEmpty(w) || w == "000")
                    {
                        if (clsVariablen.LogWaiterKey) WriteLog.WriteSchlossLogFile("kein Schlüssel - 0");
                        return "0";
                    }

				    int tablenr = 0;
                    if (!int.TryParse(w, out tablenr))
                    {
                        tablenr = 0;
                    }
                    if (clsVariablen.LogWaiterKey) WriteLog.WriteSchlossLogFile("Code: " + tablenr.ToString());
				    // D2 pads to two digits but never truncates: W007 gives "07" and W123 gives
				    // "123".
				    return string.Format("{0:D2}", tablenr); //ohne Bestätigung ist die slesung beendet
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
				// Nothing is written to the port, so the reader gets no confirmation.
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
