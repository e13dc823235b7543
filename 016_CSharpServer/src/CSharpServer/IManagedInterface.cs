/*
 * Declares the COM-visible contract that InterfaceImplementation fulfils. Callers open, show,
 * query and close a table-plan form, then use the other methods for process checks, file listing,
 * deletion and attribute changes, pings and starting programs. Most methods return a long status
 * code whose meanings are set by the implementation.
 */
using System;
using System.Runtime.InteropServices;

namespace CSharpServer
{
  
  /// <summary>
  /// The fixed GUID gives the interface a stable COM identity, so changing it breaks clients built
  /// against it.
  /// </summary>
  [Guid("DBE0E8C4-1C61-41f3-B6A4-4E2F353D3D05")]
  public interface IManagedInterface
  {   
    /// <summary>
    /// The int and long flag parameters count as on only when they equal 1. Any other value means
    /// off.
    /// </summary>
    long ShowTischPlan(string bediener,long Tiges,long Rages, long Zi, long Wk,long Tiver, int Raum, long stZi,string bedkurz,string bedkurz2,
      int showti ,int showzi,int startstga,string erlRaum,string pfad,int zizuordnung, int tibelegung,int screenshot,int autozuord,
      string text1,string text2,string text3,int bonst,int rekorr,int TiBedG,int vollbild,int xpos,int ypos);
      long Bonsteuerung(string text);
    long GetTischNummer();
    string GetTischName();

    long GetTischNummer2();
    int GetRaumNummer();
   
    int CloseTischplan();
    long NurShow();
    long ShowHauptmaske(long ShowIntro);
    int GetRetr();
    long TischnummerNull();
    void GetPckuechePfad();
    void SetTischNameNull();
    long UpdateDatabase();
    long fSAPAbbuchen(long persnummer, long funktion, long betrag,string clnr,string sUser,
                                 string sPwd,string sLang,string sHost,string sName,string sDev,string sPersnr);
    long GetProcess(string proc);
    long GetOrdermanProcess(string proc);
    long GetMaskeProcess();
    long GetProcessFtp();
    string GetPrinterFileName(long auswahl,string wsnr);
    string GetFileNames(long auswahl,string filter);
    int GetTischBedienerAnzeigen();
    long SetKeyCode(string KeyCode);
    string GetTime();
    long StartOrdermanExe(string filename,string args);
    void SetBelegteTischeNull();
    void SetBelegteTische99999();
    long DeleteFilename(long option,string search);
    void GetFileListe(string search);
    void SleepThread(int sec);
    long SetAttribPlusR(string filename);
    long SetAttribMinusR(string filename);
    long GetAttrib(string filename);
    string GetHostNameFromClient();
    long PingHost(string host);
    long IsFileExisting(string filepath);
    /// <summary>
    /// Reads the date stored by the last IsFileExisting call.
    /// </summary>
    string GetFileDate();

    
  }



}
