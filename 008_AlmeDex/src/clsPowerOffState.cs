/*
 * Represents the switched-off device state. Every member except PowerOff and KasseSetMBOX raises
 * an exception, PowerOn included. Any request other than those two therefore fails while this
 * state is active.
 */
using System;

namespace AlmeDex
{
    public class clsPowerOffState : IKassePelrivexState
    {

        private PelrivexKasseDevice _OD;
        public clsPowerOffState(PelrivexKasseDevice OD)
        {
            _OD = OD;
        }
        #region IKassePelrivexState Members

        /// <summary>
        /// Switching on is not handled by this state; the call raises an exception.
        /// </summary>
        public void PowerOn(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void PowerOff(PelrivexKasseDevice OD)
        {
            // Logs "POWER OFF" together with whatever GetState reports for the device passed in,
            // not the one captured at construction.
            WriteLog.WriteLogFile("POWER OFF", OD.GetState());
        }

        public IKassePelrivexState ReturnState()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void KasseAnforderungMBOX(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public void KasseAnforderungDBOX(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Accepts a request to show a message box and does nothing, so no box appears in this
        /// state.
        /// </summary>
        public void KasseSetMBOX(PelrivexKasseDevice OD)
        {
        }

        public void HandleMask2(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        #region IKassePelrivexState Members


        public void CreateMask(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        #region IKassePelrivexState Members


        public void HandleDaten(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        #region IKassePelrivexState Members


        public void HandleMask(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion

        #region IKassePelrivexState Members


        public void CloseMask(PelrivexKasseDevice OD)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion
    }
}
