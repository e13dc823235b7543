/*
 * Carries an exit code through a process-wide static event. The arguments start with ExitCode
 * "T-KE" and subscribers may replace it. Handlers run synchronously inside
 * OnKassePelrivexFormEvent, so the raiser sees any change once the call returns.
 */
using System;
using System.Windows.Forms;

namespace AlmeDex
{
	public class KassePelrivexFormsEventArgs : System.EventArgs
	{
		string exitCode;
		public KassePelrivexFormsEventArgs()
		{
			exitCode = "T-KE";
		}
		public string ExitCode
		{
			get
			{
				return exitCode;
			}
			set
			{
				exitCode = value;
			}
		}
	}

	internal class KassePelrivexFormsClass
	{
		public static event KassePelrivexFormEvent KassePelrivexFormsEventHandler = null;
		public static void OnKassePelrivexFormEvent(object o, KassePelrivexFormsEventArgs e)
		{
			if(KassePelrivexFormsEventHandler != null)
				KassePelrivexFormsEventHandler(o, e);
		}
	}	
}
