namespace AlmeDex
{
  /// <summary>
  /// Handler signature for events carrying KassePelrivexChipSipassArgs.
  /// </summary>
  public delegate void KassePelrivexChipSipassHandler(object o, KassePelrivexChipSipassArgs e);
}
