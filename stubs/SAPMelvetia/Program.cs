// Stands in for the SAP booking program that 016's fSAPAbbuchen calls: an SAP system (reached by RFC with
// the logon data given) can't be had here, so each booking is recorded as one line of SAPBuchungen.txt in
// the current folder (the password left out). Answers 0 when the booking is recorded, -1 when it can't be.
using System;
using System.IO;

namespace SAPMelvetia
{
  public class Program
  {
    public long ExecuteSap(string kenn, long funktion, long betrag, string clnr, string user, string pwd,
      string lang, string host, string name, string dev, string persnr)
    {
      try
      {
        File.AppendAllText("SAPBuchungen.txt", string.Join("\t", DateTime.Now.ToString("s"), kenn, persnr,
          funktion, betrag, clnr, user, lang, host, name, dev) + Environment.NewLine);
        return 0;
      }
      catch (Exception)
      {
        return -1;
      }
    }
  }
}
