/*
 * Signature of WriteLog.LogFileHandler subscribers, which receive one LogFileArgs entry.
 */
namespace AlmeDex
{
  public delegate void KassePelrivexLogFileHandler(object o, LogFileArgs e);
}
