namespace AlmeDex
{
    /// <summary>
    /// States of a PelrivexKasseDevice; each step receives the device. ReturnState's ToString
    /// appears in WriteLogFile entries.
    /// </summary>
    public interface IKassePelrivexState
    {
        void PowerOn(PelrivexKasseDevice mkd);
        void PowerOff(PelrivexKasseDevice mkd);
        void CreateMask(PelrivexKasseDevice mkd);
        void KasseAnforderungMBOX(PelrivexKasseDevice mkd);
        void KasseAnforderungDBOX(PelrivexKasseDevice mkd);
        void KasseSetMBOX(PelrivexKasseDevice mkd);
        void HandleMask2(PelrivexKasseDevice mkd);
        void HandleMask(PelrivexKasseDevice mkd);
        void HandleDaten(PelrivexKasseDevice mkd);
        void CloseMask(PelrivexKasseDevice mkd);
        IKassePelrivexState ReturnState();
    }
}
