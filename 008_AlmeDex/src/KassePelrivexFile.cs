namespace AlmeDex
{
	/// <summary>
	/// Handler signature for events carrying KassePelrivexFileArgs.
	/// </summary>
	public delegate void KassePelrivexFileHandler(object o, KassePelrivexFileArgs e);
}
