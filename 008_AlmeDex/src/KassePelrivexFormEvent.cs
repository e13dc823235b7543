namespace AlmeDex
{
	/// <summary>
	/// Signature for KassePelrivexFormsClass handlers, which may set ExitCode on the arguments.
	/// </summary>
	public delegate void KassePelrivexFormEvent(object o, KassePelrivexFormsEventArgs e);
}
