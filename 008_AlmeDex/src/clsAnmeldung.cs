/*
 * Acts as the login state of the register device: CreateMask picks and shows a modal dialog from
 * the request data in KasseDaten. A "CHEF" request opens the chef dialog. Any other request parses
 * the login data. With the lock active it shows the key dialog and prepares the serial lock;
 * otherwise it shows the code dialog. The dialog instances live in fields, so later calls
 * (KasseSetMBOX, HandleDaten) reach the dialog that CreateMask created. Replies to the register
 * are written through KassePelrivexFilePCOM for the device's workstation.
 */
using System;
using System.Windows.Forms;

using AlmeDex.Forms;


namespace AlmeDex
{
    public class clsAnmeldung:IKassePelrivexState
    {
        #region private Variablen
        /// <summary>
        /// Device passed to the constructor; the interface methods use the mkd argument instead.
        /// </summary>
        private PelrivexKasseDevice _mkd;
        /// <summary>
        /// Code dialog, created on the first non-lock login and reused afterwards; KasseSetMBOX
        /// forwards to it.
        /// </summary>
        private DBoxCode DBoxCode;
        /// <summary>
        /// Key dialog for lock logins, rebuilt when missing or disposed.
        /// </summary>
        private DboxSchluessel dboxSchluessel;
        /// <summary>
        /// Chef dialog; HandleDaten fills it, so a "CHEF" CreateMask must have run first.
        /// </summary>
        private DBoxCodeChef dboxchef;
        #endregion

        #region Konstruktor
        /// <summary>
        /// The dialogs are not built here but on demand in CreateMask.
        /// </summary>
        public clsAnmeldung(PelrivexKasseDevice mkd)
        {
            _mkd = mkd;
            DBoxCode = null;


        } 
        #endregion

        #region IKassePelrivexState Member

        public void PowerOn(PelrivexKasseDevice mkd)
        {
            
        }

        public void CreateMask(PelrivexKasseDevice mkd)
        {
            try
            {
                // The request keyword arrives in KasseDaten.Daten; any value other than "CHEF" is
                // treated as a login.
                if (mkd.KasseDaten.Daten == "CHEF")
                {
                    // Clearing the keyword means a repeated CreateMask without new data takes the
                    // login branch.
                    mkd.KasseDaten.Daten = string.Empty;
                    if (dboxchef != null)
                    {
                        // With noLoad set, the existing chef dialog is shown again once and the
                        // flag is cleared, so the next "CHEF" request builds a fresh dialog.
                        if (dboxchef.noLoad)
                        {
                            dboxchef.noLoad = false;
                        }
                        else
                        {
                            dboxchef = new DBoxCodeChef(mkd.KasseDaten);
                        }
                    }
                    else
                    {
                        dboxchef = new DBoxCodeChef(mkd.KasseDaten);
                    }
                    mkd.KasseDaten.ActualForm = dboxchef;
                    // Gives the chef dialog the same exit code that the booking state sets for its
                    // window.
                    mkd.KasseDaten.ExitCode = "EXITKEY";
                    dboxchef.ShowDialog();
                    dboxchef.BringToFront();
                }
                else
                {
                    // Parses the login data block; Schlossaktiv and Tagesdatum taken from it
                    // decide the branch and the day's date.
                    DataDboxAnmeldung addb = new DataDboxAnmeldung(mkd.KasseDaten.DBoxAnmeldungDaten);
                    if (addb.Schlossaktiv)
                    {
                        // A dialog closed earlier is disposed, so both a null and a disposed
                        // instance lead to a new key dialog.
                        if (dboxSchluessel == null)
                            dboxSchluessel = new DboxSchluessel(addb, mkd);
                        if(dboxSchluessel.IsDisposed == true)
                            dboxSchluessel = new DboxSchluessel(addb, mkd);
                        mkd.KasseDaten.DataAnmeldung = addb;
                        // The serial lock is prepared here; the booking state later opens its port
                        // and timer when SchlossAktiviert is true.
                        mkd.KasseDaten.MaskeMain.InitSerialSchloss(addb);
                        mkd.KasseDaten.ActualForm = dboxSchluessel;
                        mkd.KasseDaten.SchlossAktiviert = true;
                        mkd.KasseDaten.Tagedatum = addb.Tagesdatum;
                        // The two static comparison codes are reset to "0" before each key login.
                        if(frmMaskenMain.vglCode != "0" || frmMaskenMain.sCode !="0")
                        {
                            frmMaskenMain.vglCode = "0";
                            frmMaskenMain.sCode = "0";
                        }
                        dboxSchluessel.BringToFront();
                        dboxSchluessel.ShowDialog();
                    }
                    else
                    {
                        if (DBoxCode == null)
                            DBoxCode = new DBoxCode(addb, mkd);
                        // Marks a code login, so the booking state leaves the serial lock alone.
                        mkd.KasseDaten.SchlossAktiviert = false;
                        mkd.KasseDaten.Tagedatum = addb.Tagesdatum;
                        mkd.KasseDaten.DataAnmeldung = addb;


                        DBoxCode.ShowDialog();

                    }                    

                }                    


            }
            catch (Exception ex)
            {
                // Errors are only logged; the state stays in place and the caller gets no
                // exception.
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "CreateMask", ex.Message, "clsAnmeldung"));                
            }
        }

        public void PowerOff(PelrivexKasseDevice mkd)
        {
            WriteLog.WriteLogFile("POWER OFF", mkd.GetState());
        }

        public IKassePelrivexState ReturnState()
        {            
            return this;
        }

        public void KasseAnforderungMBOX(PelrivexKasseDevice mkd)
        {
           // Answers a message-box request by writing the MSGBoxDaten text to the workstation's
           // register file.
           KassePelrivexFilePCOM.WriteKasseFile(mkd.KasseDaten.MSGBoxDaten, mkd.WS);
        }

        public void KasseAnforderungDBOX(PelrivexKasseDevice mkd)
        {
            // A dialog-box request is always answered with "OK".
            KassePelrivexFilePCOM.WriteKasseFile("OK", mkd.WS);
        }

        public void KasseSetMBOX(PelrivexKasseDevice mkd)
        {
            // Only the code dialog can show a message box in this state; with none created, the
            // call does nothing.
            if(DBoxCode != null)
                this.DBoxCode.SetMessageBox();
        }

        public void HandleMask2(PelrivexKasseDevice mkd)
        {            
        }

        public void HandleDaten(PelrivexKasseDevice mkd)
        {
            // "ZLDISP" data loads KasseList into the chef dialog's display.
            if (mkd.KasseDaten.Daten == "ZLDISP")
            {
                dboxchef.FillZldipsWithData(mkd.KasseDaten.KasseList);                
            }
        }

        public void HandleMask(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void CloseMask(PelrivexKasseDevice mkd)
        {
        }

        #endregion
    }
}
