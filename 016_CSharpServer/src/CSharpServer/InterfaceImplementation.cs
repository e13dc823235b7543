/*
 * Implements the COM interface around one table-plan form held in the field tisch. ShowTischPlan
 * turns numeric flags into booleans and builds the form, or reuses it. After that, the query and
 * setter methods read or change that form's state, and CloseTischplan disposes it and resets the
 * static reuse state. The remaining methods stand alone: process lookups by name, sorted file
 * selection, pattern-based delete and listing, read-only attribute handling, host name and ping,
 * and starting external programs. Failures are mostly turned into numeric codes, message boxes or
 * lines in log files in the current directory.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Collections;
using System.Collections.Generic;
using System.Threading;
using Microsoft.Win32;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.IO;
using System.Net.NetworkInformation;
using LorreTec;
using CSharpServer;
using KasseUpdateDB;
using SAPMelvetia;
using Tiplan.Properties;

namespace CSharpServer
{
    /// <summary>
    /// Orders strings with the culture-sensitive string.Compare.
    /// </summary>
    public class IStringSort : IComparer<string>
    {
      int IComparer<string>.Compare(string x,string y)
      {
        return string.Compare(x, y);
      }


    }

  /// <summary>
  /// Same culture-sensitive ordering as IStringSort, but with a public Compare method.
  /// </summary>
  class compare:IComparer<string>
  {
    public int Compare(string obj1,string obj2)
    {
      return String.Compare(obj1,obj2);
    }

  }
  /// <summary>
  /// Fixed COM class identity for the implementation.
  /// </summary>
  [Guid("C6659361-1625-4746-931C-36014B146679")]
  public class InterfaceImplementation : IManagedInterface
  {
    /// <summary>
    /// The form used by every table-plan method. Those methods assume ShowTischPlan has already
    /// created it.
    /// </summary>
    private frmTischplan tisch ;
    /// <summary>
    /// Static, so it is shared by all instances, while tisch belongs to one instance. It is true
    /// while a modeless form may be reused.
    /// </summary>
    private static Boolean tischplanGeladen = false;
    private string fileDate = string.Empty;
    /// <summary>
    /// Waiter short name the current form was built for. It decides whether the next ShowTischPlan
    /// can reuse the form.
    /// </summary>
    private static string sKellnerKurz;

    public long ShowTischPlan(string bediener,long Tiges,long Rages, long Zi, long Wk,long Tiver, int Raum, long stZi,string bedkurz,string bedkurz2,
      int showti ,int showzi,int startstga,string erlRaum,string pfad,int zizuordnung, int tibelegung,int screenshot,int autozuord,string text1,
      string text2,string text3, int bonst,int rekorr,int TiBedG,int vollbild,int xpos,int ypos)
    {
      string bd=bediener;
      bool tiges =false;

      bool rages=false;
      bool zi=false;
      bool wk=false;
      bool tiver=false;

      bool iniZiWa=false;
      bool iniTiBel=false;
      bool iniSCreen=false;
      bool visZi=false;

      bool stnaAnzeigen=false;
      bool visSTGA=false;

      bool visTiNa=false;
      bool shTiBed = false;
      bool AutoZuordnung = false;

      bool BonST=false;
      bool rekoRR=false;
      bool TiBedG2 = false;

      // Each flag becomes true only for the value 1. For example, showzi = 2 leaves visZi false.
      if (rekorr==1)
      {
        rekoRR=true;
      }
      else
      {
        rekoRR=false;
      }

      if (Tiges==1)
      {
        tiges=true;
      }
      else
      {
        tiges=false;
      }
      if (showzi == 1)
      {
        visZi=true;
      }
      if (Rages==1)
      {
        rages=true;
      }
      if (Zi==1)
      {
        zi=true;
      }
      if (Wk==1)
      {
        wk=true;
      }

      if (Tiver==1)
      {
        tiver=true;
      }

      if (stZi==1)
      {
        stnaAnzeigen=true;
      }
      else
      {
        stnaAnzeigen=false;
      }

      if (startstga==1)
      {
        visSTGA=true;
      }
      else
      {
        visSTGA=false;
      }

      if (showti==1)
      {
        visTiNa=true;
      }
      else
      {
        visTiNa=false;
      }
      if (zizuordnung==1)
      {
        iniZiWa=true;
      }
      else
      {
        iniZiWa=false;
      }
      if (tibelegung==1)
      {
        iniTiBel=true;
      }
      else
      {
        iniTiBel=false;
      }
      if (screenshot==1)
      {
        iniSCreen=true;
      }
      else
      {
        iniSCreen=false;
      }

      if (autozuord == 1)
      {
        AutoZuordnung = true;
      }
      else
      {
        AutoZuordnung = false;
      }

      if (TiBedG == 1)
      {
        TiBedG2 = true;
      }
      else
      {
        TiBedG2 = false;
      }


      // The form is reused only if it is already loaded, is shown modeless, and belongs to the
      // same waiter. For example, a second call with the same bedkurz and showti = 1 skips the
      // rebuild.
      if(tischplanGeladen && showti==1 && sKellnerKurz==bedkurz && tisch != null)
      {
          sKellnerKurz=bedkurz;
          tischplanGeladen=true;
      }
      else
      {
          // A stale form is closed and disposed before the new one replaces it, so only one form
          // exists per instance.
          if (tisch != null)
          {
              tisch.Close();
              tisch.Dispose();
              tisch = null;
              GC.Collect();

          }

          sKellnerKurz=bedkurz;
          tisch = new frmTischplan(bd, bedkurz, bedkurz2, tiges, rages, zi, wk, tiver, Raum, stnaAnzeigen, visZi, visSTGA, visTiNa, erlRaum, pfad, iniZiWa, iniTiBel, iniSCreen, true, AutoZuordnung,text1,text2,text3,bonst,rekoRR,TiBedG2,vollbild,xpos,ypos,false,false);
          tischplanGeladen=true;
          tisch.timerBelegteTische.Enabled=true;
      }
      
      // With showti = 1 the form opens modeless and the call returns at once. Otherwise ShowDialog
      // blocks until the user closes it, and tischplanGeladen is cleared so the next call builds a
      // fresh form.
      if (showti==1)
      {
          tisch.timerBelegteTische.Enabled=true;
          tisch.Show();
          tisch.BringToFront();
        int i= tisch.vglbelegteTischeDT;
      }
      else
      {
          tischplanGeladen=false;
          tisch.ShowDialog();
      }

      // Returns whatever table number the form holds at this point. In modal mode, that is after
      // the dialog closed.
      return tisch.Tischnummer_GALRETOR_uebergeben();
    }

    public long Bonsteuerung(string text)
    {
      tisch.SetBonsteuerungText(text);
      return 0;
    }



    /// <summary>
    /// Once a table number above 0 has been chosen, the form's occupied-tables timer is switched
    /// off.
    /// </summary>
    public long GetTischNummer()
    {
      long ttisch;
      ttisch=tisch.Tischnummer_GALRETOR_uebergeben();
      if (ttisch > 0)
        tisch.timerBelegteTische.Enabled =false;

      return ttisch;
    }
    /// <summary>
    /// Returns the form's table name only while bnTischnameInsert is set, and an empty string
    /// otherwise.
    /// </summary>
    public string GetTischName()
    {
      string tischname;

      if (tisch.bnTischnameInsert)
        tischname =tisch.TischName ;
      else
        tischname ="";

      return tischname;
    }

    public void SetBelegteTischeNull()
    {
      tisch.vglbelegteTischeDT =0;
    }
    public void SetBelegteTische99999()
    {
      tisch.vglbelegteTischeDT =99999;
    }

    /// <summary>
    /// Clears both the name and its flag, so GetTischName returns an empty string until the form
    /// sets them again.
    /// </summary>
    public void SetTischNameNull()
    {
      tisch.TischName ="";
      tisch.bnTischnameInsert =false;
    }

    public long GetTischNummer2()
    {
      return tisch.Tischnummer_Fkt_GALRETOR;
    }

    public int GetRaumNummer()
    {
      return Convert.ToInt32(tisch.Raumnummer_GALRETOR_uebergeben());
    }

    public int GetTischBedienerAnzeigen()
    {
      return Convert.ToInt32(tisch.TischBedienerAnzeigen());
    }

    /// <summary>
    /// Resets the static reuse state, so the next ShowTischPlan always builds a new form. Any error
    /// is appended to TischplanError.log, and the method returns 0 in every case.
    /// </summary>
    public int CloseTischplan()
    {
      try
      {
        if (tisch !=null)
        {
          tisch.timerBelegteTische.Enabled=false;
          sKellnerKurz = "";
          tischplanGeladen=false;
          tisch.Close_Tischplan();
          tisch.Dispose();
          tisch = null;
          GC.Collect();
        }
      }
      catch(Exception fileEx)
      {
        StreamWriter tischEx = new StreamWriter("TischplanError.log",true);
        tischEx.WriteLine("Funktion: CloseTischplan "+ fileEx.Message);
        tischEx.Close();

      }
      return 0;

    }

    /// <summary>
    /// Shows the existing form again without rebuilding it and restarts its timer.
    /// </summary>
    public long NurShow()
    {
      
      tisch.Show();
      tisch.BringToFront();
      tisch.timerBelegteTische.Enabled=true;
      return 0;
    }

    /// <summary>
    /// Returns 0 whatever value ShowIntro has.
    /// </summary>
    public long ShowHauptmaske(long ShowIntro)
    {
      return 0;
    }
  

   
    /// <summary>
    /// Passes through a positive value and maps zero or negative values to 0.
    /// </summary>
    public int GetRetr()
    {
      if (Convert.ToInt32(tisch.Rechnungstraeger_GALRETOR)>0)
        return Convert.ToInt32(tisch.Rechnungstraeger_GALRETOR);
      else
        return 0;


    }

    public long TischnummerNull()
    {

      tisch.Tischnummer_GALRETOR_NullSetzten(); 
      return 0;
    }

    /// <summary>
    /// Reads the value "Pfad" from the HKLM registry key SOFTWARE, subkey TORVONOR-SOFTWARE, subkey
    /// PCKUECHE_KMG. It writes that value to Pfad.txt, then runs kbk_vzimp.exe from that folder and
    /// waits for it to exit.
    /// </summary>
    public void GetPckuechePfad()
    { 
      try
      {
        Process pcProc;
        
        // A missing key or value throws further down and ends in the message box in the catch.
        string mval=(string)Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE").OpenSubKey("TORVONOR-SOFTWARE").OpenSubKey("PCKUECHE_KMG").GetValue("Pfad");

        StreamWriter sw = new StreamWriter("Pfad.txt");
        sw.Write(mval);
        sw.Close();

        string file=null;
        // The executable name is joined with exactly one backslash. For example, "D:\\App" and
        // "D:\\App\\" both give "D:\\App\\kbk_vzimp.exe".
        if (mval.EndsWith("\\"))
        {
          file = mval+"kbk_vzimp.exe";
        }
        else
        {
          file =mval+"\\kbk_vzimp.exe";
        }
        
        pcProc = Process.Start(file);
        pcProc.WaitForExit();
        pcProc.Close();
      }
      catch(Exception mvalEx)
      {
        MessageBox.Show("File: "+ mvalEx.Message);
        return;
      }

    }

    /// <summary>
    /// Runs the update on a new thread and returns 0 at once. The caller gets no result or error
    /// from the update.
    /// </summary>
    public long UpdateDatabase()
    {
      Thread t = new Thread(new ThreadStart(StartUpdateDatabase));
      t.Start();
      return 0;
    }

    private void StartUpdateDatabase()
    {
      
      frmUpdateDB f = new frmUpdateDB();
      f.UpdateDatabase(false);
    }
    /// <summary>
    /// Converts persnummer to trimmed text and trims sPersnr, then forwards all values to
    /// Program.ExecuteSap and returns its result unchanged.
    /// </summary>
    public long fSAPAbbuchen(long persnummer, long funktion, long betrag,string clnr,string sUser,
                             string sPwd,string sLang,string sHost,string sName,string sDev,string sPersnr)
    {
          Program p = new Program();
          string kenn=persnummer.ToString().Trim();
          string pers_NR= sPersnr.Trim();
          return p.ExecuteSap( kenn,  funktion, betrag, clnr, sUser, sPwd, sLang, sHost, sName, sDev,pers_NR);

    }

    public void WriteSAP(string sSap)
    {
      // Appends to SAPMelvetia.log in the current directory.
      StreamWriter swsap = new StreamWriter("SAPMelvetia.log",true);
      swsap.WriteLine("Funktion: " + sSap.ToString());
      swsap.Close();
    }

    /// <summary>
    /// Returns 1 when at least one running process has the given name, and 0 otherwise.
    /// GetProcessesByName expects the name without ".exe". Errors show a message box and return 0.
    /// </summary>
    public long GetProcess(string proc)
    {
      try
      {
        Process[] p=Process.GetProcessesByName(proc);
        if (p.Length>0)
        {
          return 1;
        }

      }
      catch(Exception exx)
      {
        MessageBox.Show(exx.Message);
      }

      return 0;
    }
    /// <summary>
    /// Same check with the fixed process name "maske".
    /// </summary>
    public long GetMaskeProcess()
    {
      try
      {
        
        Process[] p=Process.GetProcessesByName("maske");
        if (p.Length>0)
          return 1;

      }
      catch(Exception exx)
      {
        MessageBox.Show(exx.Message);
      }

      return 0;
    }

    public long GetOrdermanProcess(string proc)
    {
      try
      {
        Process[] p=Process.GetProcessesByName(proc);
        if (p.Length>0)
          return 1;

      }
      catch(Exception exx)
      {
        MessageBox.Show(exx.Message);
      }

      return 0;
    }
    public long GetProcessFtp()
    {
      try
      {
        Process[] p=Process.GetProcessesByName("FilialverwaltungFTP");
        if (p.Length>0)
          return 1;

      }
      catch(Exception exx)
      {
        MessageBox.Show(exx.Message,"Tischplan - NET.Object");
      }

      return 0;
    }

    /// <summary>
    /// Lists the PA*.bew files in the subfolder "ws" plus wsnr of the current directory. It sorts
    /// their names and picks one by auswahl. For example, with PA002.bew and PA001.bew, auswahl 0
    /// or 1 gives PA001.bew and auswahl 2 gives PA002.bew. Any other auswahl gives an empty string.
    /// </summary>
    public string GetPrinterFileName(Int64 auswahl,string wsnr)
    {
      
      string valName=string.Empty;
      try
      {
       string pfad=Directory.GetCurrentDirectory()+"\\ws"+wsnr;

      string []fileListe = Directory.GetFiles(pfad,"PA*.bew");

      // "END" signals that no files exist. An exception, such as a missing folder, instead returns
      // an empty string after logging.
      if (fileListe.Length <=0)
        return "END";

      ArrayList al =new ArrayList();
      foreach(string fileName in fileListe)
      {
        string name = Path.GetFileName(fileName); 
        al.Add(name);
      }

      if (al.Count >0)
			{
				al.Sort();
				if (auswahl==1 || auswahl==0)
				{
					valName=(string)al[0];

				}
				   
				if (auswahl==2)
				{
					valName=(string)al[al.Count-1];
				}
				 
			}
			else
			{
				valName="END";
			}
      return valName;
      }
      catch(Exception exp)
      {
      StreamWriter sw= new StreamWriter("KassePrinterFile.log",true);
        sw.WriteLine(System.DateTime.Now.ToString()+ " Funktion - GetPrinterFileName "+exp.Message + " " + exp.TargetSite+" "+exp.Source); 
        sw.Close();   
        return string.Empty;
      }


    }
  /// <summary>
  /// Same selection rule as GetPrinterFileName, but it uses the caller's filter in the current
  /// directory and returns "EOF" when nothing matches.
  /// </summary>
  public string GetFileNames(Int64 auswahl,string filter)
    {
      
      string valName=string.Empty;
       try
       {
      string pfad=Directory.GetCurrentDirectory();

      string []fileListe = Directory.GetFiles(pfad,filter);

      if (fileListe.Length <=0)
        return "EOF";

      ArrayList al =new ArrayList();
      foreach(string fileName in fileListe)
      {
        string name = Path.GetFileName(fileName); 
        al.Add(name);
      }

      if (al.Count >0)
			{
				al.Sort();
				if (auswahl==1 || auswahl==0)
				{
					valName=(string)al[0];

				}
				   
				if (auswahl==2)
				{
					valName=(string)al[al.Count-1];
				}
				 
			}
			else
			{
				valName="END";
			}
      return valName;
       }
      catch(Exception exp)
      {
      StreamWriter sw= new StreamWriter("KassePrinterFile.log",true);
        sw.WriteLine(System.DateTime.Now.ToString()+ " Funktion - GetFileNames "+exp.Message + " " + exp.TargetSite+" "+exp.Source); 
        sw.Close();   
        return string.Empty;
      }
    

    }
   /// <summary>
   /// Return codes: 0 means every delete worked, -1 means at least one delete or the lookup threw,
   /// and -2 means the folder is missing. A single failed file does not stop the loop.
   /// </summary>
   public long DeleteFilename(long option, string search)
    {
       long retVal = 0;

      StreamWriter swErr = new StreamWriter("FileDelete.log");
      try
      {
        string filePattern=search;
        string dir =string.Empty;
        
        // A pattern with no backslash searches the current directory. Otherwise it is split at the
        // last backslash. For example, "C:\\tmp\\*.bew" gives the folder "C:\\tmp" and the pattern
        // "*.bew".
        if (filePattern.IndexOf("\\")== -1)
        {
          dir = System.Environment.CurrentDirectory;
        }
        else
        {
          dir= filePattern.Substring(0,filePattern.LastIndexOf("\\"));
          filePattern= filePattern.Substring(filePattern.LastIndexOf("\\")+1);
        }

        // Option 1 also deletes matches in each direct subfolder, one level deep only. The folder
        // itself is always processed afterwards.
        if (option==1)
        {
          if (Directory.Exists(dir))
          {
              
             foreach(string  dp in Directory.GetDirectories(dir))
             { 
              foreach(string  file in  Directory.GetFiles(dp,filePattern))
              {
                try 
                {
                  File.Delete(file);
                }
                catch (Exception exp)
                {
                  retVal= -1;
                }
              }
             }
          }
          else
            retVal = -2;
        }
        

        if (Directory.Exists(dir))
        {

            foreach(string  file in  Directory.GetFiles(dir,filePattern))
            {
              try 
              {
                File.Delete(file);
              }
              catch (Exception exp)
              {
                retVal= -1;
              }
            }
        }
        else
           retVal = -2;



      }
      catch(Exception exp)
      {
        retVal= -1;
      }
      finally
      {
        swErr.Close();
      }
      return retVal;
    }
    /// <summary>
    /// SendWait sends the keys to the active window and waits until they are processed.
    /// </summary>
    public long SetKeyCode(string KeyCode)
    {
      try
      {
        SendKeys.SendWait(KeyCode);
      }
      catch(Exception exx)
      {
        MessageBox.Show(exx.Message);
      }
      return 0;
    }

    /// <summary>
    /// The current time as a long time string in the current culture.
    /// </summary>
    public string GetTime()
    {
      return System.DateTime.Now.ToLongTimeString();
    }

    /// <summary>
    /// Writes the file names matching search, one per line, to fileliste.txt. The folder and
    /// pattern are split as in DeleteFilename. Both output files are overwritten on every call.
    /// </summary>
    public void GetFileListe(string search)
    {

      StreamWriter sw= new StreamWriter("KasseFileListeError.log");
      StreamWriter fileSW = new StreamWriter("fileliste.txt");
      try
      {
        string filePattern=search;
        string dir =string.Empty;
        
        if (filePattern.IndexOf("\\")== -1)
        {
          dir = System.Environment.CurrentDirectory;
        }
        else
        {
          dir= filePattern.Substring(0,filePattern.LastIndexOf("\\"));
          filePattern= filePattern.Substring(filePattern.LastIndexOf("\\")+1);
        }


        foreach(string fileEntry in Directory.GetFiles(dir,filePattern))
        {
           fileSW.WriteLine(Path.GetFileName(fileEntry));
         }




      }
      catch(Exception exx)
      {
        sw.WriteLine(System.DateTime.Now.ToString()+"Fehler FileListe "+exx.Message);
      }
      finally
      {
        sw.Close();
       fileSW.Close();
      }
    }

   /// <summary>
   /// Thread.Sleep treats the value as milliseconds, so 1000 waits one second.
   /// </summary>
   public void SleepThread(int sec)
    {
      try
      {
        Thread.Sleep(sec);

      }
      catch(Exception exx)
      {
       }

    }

  /// <summary>
  /// Returns the file size, or 0 for a missing file, an empty file or an error. Because 0 is
  /// ambiguous, the stored fileDate tells an empty existing file apart from a missing one.
  /// </summary>
  public long IsFileExisting(string filepath)
    {
      try
      {
        // Cleared first, so GetFileDate returns an empty string after a failed or negative check.
        fileDate = string.Empty;
        if (File.Exists(filepath))
        {
          FileInfo fi =new FileInfo(filepath);
          fileDate = fi.LastWriteTime.ToString();

          if (fi.Length>0)
          {
            return fi.Length;
          }
          else
          {
            return 0;
          }
        }
        else
          return 0;
          
      }
      catch(Exception ers)
      {
          MessageBox.Show("ISFileExisting: " + ers.Message);
       
        return 0;
        
      }

    }

  public string GetFileDate()
    {
      return fileDate;
    }

  /// <summary>
  /// Return codes: 0 on success, -2 when the file is missing, -3 when its folder is missing, and -1
  /// on an exception. A name without a backslash makes Substring(0, -1) throw, which gives -1.
  /// Setting ReadOnly alone replaces all other attributes.
  /// </summary>
  public long SetAttribPlusR(string filename)
    {
      try
      {
        string pfad=filename.Substring(0,filename.LastIndexOf("\\"));
        if (!Directory.Exists(pfad))
        {
          return -3;
        }
        
        if (File.Exists(filename))
        {
           File.SetAttributes(filename,FileAttributes.ReadOnly);
           return 0;
        }
        else
          return -2;
       
      }
      catch(Exception exr)
      {
        return -1;
      }
    }

  /// <summary>
  /// Same return codes as SetAttribPlusR. Normal clears every attribute, including ReadOnly.
  /// </summary>
  public long SetAttribMinusR(string filename)
    {
      try
      {
        string pfad=filename.Substring(0,filename.LastIndexOf("\\"));
        if (!Directory.Exists(pfad))
        {
          return -3;
        }

        if (File.Exists(filename))
        {
           File.SetAttributes(filename,FileAttributes.Normal);
           return 0;
        }
        else
          return -2;
       
      }
      catch(Exception exr)
      {
        return -1;
      }
    }

  /// <summary>
  /// Same path checks and codes as SetAttribPlusR for failures. Otherwise it returns 2 for
  /// ReadOnly, 1 for Normal or Archive, and 0 for anything else.
  /// </summary>
  public long GetAttrib(string filename)
    {
      try
      {
        string pfad=filename.Substring(0,filename.LastIndexOf("\\"));
        if (!Directory.Exists(pfad))
        {
          return -3;
        }
        FileAttributes att = new FileAttributes();
        att = FileAttributes.Normal;

        if (File.Exists(filename))
        {
          att = File.GetAttributes(filename);
          // The enum text lists every set flag, so only an exact single flag matches. For example,
          // ReadOnly together with Archive gives "ReadOnly, Archive", which returns 0.
          string val = att.ToString();

          if (val.ToUpper() == "READONLY")
          {
            return 2;
          }
          else if (val.ToUpper()=="NORMAL" || val.ToUpper()=="ARCHIVE")
           {
             return 1;
           }
           else 
             return 0;

        }
        else
        {
          FileInfo fi = new FileInfo(filename);
          return -2;
        }
       
      }
      catch(Exception exr)
      {
        return -1;
      }
    }

    /// <summary>
    /// Returns the local machine's host name. On failure it overwrites ipFailure.txt with the error
    /// and returns an empty string.
    /// </summary>
    public string GetHostNameFromClient()
    {
      try
      {
        return Dns.GetHostName();
      }
      catch(SocketException exs)
      {
          StreamWriter swip = new StreamWriter("ipFailure.txt");
          swip.WriteLine(System.DateTime.Now.ToString()+" Fehler: " +exs.Message);
          swip.Close();
        return string.Empty;
      }
      catch(Exception exp)
      {
          StreamWriter swip = new StreamWriter("ipFailure.txt");
          swip.WriteLine(System.DateTime.Now.ToString()+" Fehler: " +exp.Message);
          swip.Close();
        return string.Empty;
      }
    }
    /// <summary>
    /// Sends one ping with a 1000 ms timeout. The result is 1 for success and -2 to -6 for failure
    /// statuses. It is -1 after a PingException and -10 after any other exception; both cases are
    /// logged to ipFailure.txt.
    /// </summary>
    public long PingHost(string host)
    {
      long erg=-1;
      try
      {
      Ping p = new Ping();
      int timeout=1000;
      PingReply pr=p.Send(host,timeout);
      switch (pr.Status)
      {
        case IPStatus.Success:
          erg = 1;
          break;
        case IPStatus.TimedOut:
          erg = -2;
          break;
        case IPStatus.TimeExceeded:
          erg = -3;
          break;
        case IPStatus.DestinationHostUnreachable:
          erg = -4;
          break;
        case IPStatus.HardwareError:
          erg = -5;
          break;
        default:
          erg=-6;
          break;

      }
      return erg;
      }
      catch(PingException pe)
      {
          StreamWriter swip = new StreamWriter("ipFailure.txt");
          swip.WriteLine(System.DateTime.Now.ToString()+" Fehler: " +pe.Message);
          swip.Close();
        return erg;

      }
      catch(Exception exc)
      {
          StreamWriter swip = new StreamWriter("ipFailure.txt");
          swip.WriteLine(System.DateTime.Now.ToString()+" Fehler: " +exc.Message);
          swip.Close();
        return -10;

      }

    }

    /// <summary>
    /// Returns 1 once Process.Start returns and -1 on an exception. Reading StartTime or MainModule
    /// happens after ret is set to 1, so an exception there still changes the result to -1.
    /// ordermanstart.log is overwritten on each call.
    /// </summary>
    public long StartOrdermanExe(string filename,string args)
    {
      StreamWriter sw=new StreamWriter("ordermanstart.log");
      int ret=0;
      try
      {
        sw.WriteLine(System.DateTime.Now.ToString()+"1. "+filename+" "+args +" wurde gestartet");
        Process p=new Process();
        
        p=Process.Start(filename,args);
        ret=1;

        // Process.Start can return null when it starts no new process. In that case the second log
        // line is skipped, but the result stays 1.
        if (p!=null)
        {
          sw.WriteLine(System.DateTime.Now.ToString()+"2. "+p.StartTime.ToString() +" "+ p.MainModule.FileName);
        }
      }
      catch(Exception exs)
      {
      sw.WriteLine(System.DateTime.Now.ToString()+ "Fehler Start "+exs.Message);
        ret = -1;
      }
      finally
      {
        sw.Close();
      }
      return ret;

    }
   }

}
