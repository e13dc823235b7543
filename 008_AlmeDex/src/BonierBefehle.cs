/*
 * Enumerates command names of type BonierBefehle. No values are assigned, so they follow
 * declaration order from 0: ShowRabatt is 0 and MBDisp is 24.
 */
namespace AlmeDex
{
	public enum BonierBefehle
	{
        ShowRabatt,
        ShowPreis,
        ShowArtext, 
        RefreshPreise,
        ShowPGM, 
        ShowBeilagen, 
        ShowWaageStatus, 
        ShowWaage, 
        WaageGelesen, 
        ShowZaehlerstand, 
        ShowIstbestand, 
        ShowAnzahlung,  
        ShowZadisp, 
        ShowProduktInfo,
        ShowRechnungTeilen,
        ShowLoeDatum,
        ShowZwRe,
        ShowAenderung,
        ShowMengeSplitten,
        RefreshSutisch,
        ShowArDisp,
        ChipAbbuchen,
        ChipAufwerten,
        ChipVerwaltung,
        MBDisp
	}
}
