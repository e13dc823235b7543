/*
 * Implements the cash-register state for the table-handover dialog. Only CreateMask and
 * KasseSetMBOX do any work; every other interface member throws. CreateMask either opens a new
 * modal handover dialog, or, when clsVariablen.isTischuebergabeMA is set, passes the device's
 * current data to the dialog already held in _bedtischueb. KasseSetMBOX passes message-box
 * handling to clsHelpFunc.ShowMessageBox.
 */
using System;

namespace AlmeDex
{
    public class clsDboxTischUebergabe : IKassePelrivexState
    {
        PelrivexKasseDevice _mkd;
        /// <summary>
        /// Dialog kept across CreateMask calls so that a later call can send data into it; it stays
        /// null until the first dialog is created.
        /// </summary>
        DboxBedienerTischUebergabe _bedtischueb;

        public clsDboxTischUebergabe(PelrivexKasseDevice mkd)
        {
            _mkd = mkd;
        }

        #region IKassePelrivexState

        public void PowerOn(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void PowerOff(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void CreateMask(PelrivexKasseDevice mkd)
        {
            try
            {
                if (!clsVariablen.isTischuebergabeMA)
                {
                    _bedtischueb = new DboxBedienerTischUebergabe(mkd);
                    // ShowDialog blocks this call until the dialog closes, but the field keeps the
                    // reference for later calls.
                    _bedtischueb.ShowDialog();
                }
                else
                {
                    // If no dialog has been created yet, the incoming data is dropped without
                    // notice.
                    if (_bedtischueb != null)
                        _bedtischueb.SetFocusToTxtFeld(mkd.KasseDaten.Daten);
                }
            }
            catch (Exception ex)
            {
                // Errors from creating or showing the dialog are logged and not rethrown, so the
                // caller's state handling carries on.
                WriteLog.OnLogFileEvent(new object(), new LogFileArgs(ex, "CreateMask", ex.Message, "clsDboxTischUebergabe"));
            }
        }

        public void KasseAnforderungMBOX(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void KasseAnforderungDBOX(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void KasseSetMBOX(PelrivexKasseDevice mkd)
        {
            clsHelpFunc.ShowMessageBox(mkd);
        }

        public void HandleMask2(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void HandleDaten(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void HandleMask(PelrivexKasseDevice mkd)
        {
           throw new Exception("The method or operation is not implemented.");
        }

        public void CloseMask(PelrivexKasseDevice mkd)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public IKassePelrivexState ReturnState()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion
    }
}
