/*
 * Acts as the occupied-tables state of the register device: CreateMask shows a modal dialog
 * listing occupied tables. A dialog that reports it has printed is brought forward once, instead
 * of a new dialog being opened. Replies to the register go through KassePelrivexFilePCOM for the
 * device's workstation.
 */
using System;
using System.Windows.Forms;

using AlmeDex.Forms;


namespace AlmeDex
{
    public class clsBelegteTische:IKassePelrivexState
    {
        #region private Variablen
        private PelrivexKasseDevice _MKD;
        /// <summary>
        /// Last table dialog; CreateMask reads its IsPrinted flag.
        /// </summary>
        DboxBelegteTische belTische;
        #endregion

        #region Konstruktor
        public clsBelegteTische(PelrivexKasseDevice mkd)
        {
            _MKD = mkd;
        } 
        #endregion
        #region IKassePelrivexState Member

        public void PowerOn(PelrivexKasseDevice mkd)
        {
            
        }

        public void PowerOff(PelrivexKasseDevice mkd)
        {
            WriteLog.WriteLogFile("POWER OFF", mkd.GetState());
        }

        public void CreateMask(PelrivexKasseDevice mkd)
        {
            try
            {
                // A new dialog is built on each call except one: when the previous dialog has
                // IsPrinted set.
                if (belTische != null)
                {
                    // After printing, the request only brings that dialog forward and resets the
                    // flag, so the next request opens a new dialog.
                    if (belTische.IsPrinted)
                    {
                        belTische.BringToFront();
                        belTische.IsPrinted = false;
                        return;
                    }
                    belTische = new DboxBelegteTische(mkd);
                }
                else 
                {
                    belTische = new DboxBelegteTische(mkd);
                }
                
                // Modal: CreateMask returns only after the dialog is closed.
                belTische.ShowDialog();

            }
            catch (Exception ex)
            {
                // Errors are logged, not passed to the caller.
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "CreateMask", ex.Message, "clsBelegteTische"));                
            }
        }

        public void KasseAnforderungMBOX(PelrivexKasseDevice mkd)
        {
            // Answers a message-box request with the MSGBoxDaten text for this workstation.
            KassePelrivexFilePCOM.WriteKasseFile(mkd.KasseDaten.MSGBoxDaten, mkd.WS);            
        }

        public void KasseAnforderungDBOX(PelrivexKasseDevice mkd)
        {
            // Dialog-box requests are always answered with "OK".
            KassePelrivexFilePCOM.WriteKasseFile("OK", mkd.WS);
        }

        public void KasseSetMBOX(PelrivexKasseDevice mkd)
        {
            // In this state the message box is shown by the shared helper, not by the dialog.
            clsHelpFunc.ShowMessageBox(mkd);
        }

        public void HandleMask2(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public IKassePelrivexState ReturnState()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void HandleDaten(PelrivexKasseDevice mkd)
        {
            try
            {
                

            }
            catch (Exception ex)
            {
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "HandleDaten", ex.Message, "clsBelegteTische"));
            }
        }

        public void HandleMask(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void CloseMask(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion
    }
}
