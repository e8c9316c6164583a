using System;
using TaldeVik;
using System.Collections;
using System.Collections.Generic;

namespace MiroRo.Misc
{
	partial class AI_Einstellungen
	{
		public static int PersonalLen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPersonalLen();
			}
		}
		public unsafe static bool DalnoRaObranor => throw new NotImplementedException("AI_Einstellungen.DalnoRaObranor");
		public unsafe static bool Garterex => throw new NotImplementedException("AI_Einstellungen.Garterex");
		public static bool dorraTor => DBMem.GetMemBool("SYSTEM.MEM", "P_EORCHETR");
		public unsafe static bool Strauch => throw new NotImplementedException("AI_Einstellungen.Strauch");
		public unsafe static bool Fenvitro => throw new NotImplementedException("AI_Einstellungen.Fenvitro");
		/// <summary>
		/// The settings object of the native half holds nothing of its own: every setting is read
		/// where it is kept (.MEM files, INI).
		/// </summary>
		public unsafe void initPtr()
		{
			if (this.m_pEinstellungen == null)
				this.m_pEinstellungen = Nativ.Zeiger<CAI_Einstellungen>(new object());
		}  // AI_Einstellungen.cs:38 CS0103
		public unsafe void FreeNative()
		{
			Nativ.Freigeben(this.m_pEinstellungen);
			this.m_pEinstellungen = null;
		}
		public unsafe int AI_Einstellungen_getMaxGroesse(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getMaxGroesse");  // AI_Einstellungen.cs:90 CS0103
		public unsafe bool AI_Einstellungen_getFedas(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getFedas");  // AI_Einstellungen.cs:107 CS0103
		public unsafe bool AI_Einstellungen_getEASWrpGleichHISWgrp(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getEASWrpGleichHISWgrp");  // AI_Einstellungen.cs:117 CS0103
		public unsafe bool AI_Einstellungen_getMinusBestand(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getMinusBestand");  // AI_Einstellungen.cs:127 CS0103
		public unsafe char AI_Einstellungen_getEtiDruck(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getEtiDruck");  // AI_Einstellungen.cs:140 CS0103
		public unsafe int AI_Einstellungen_getPosInArtNrWarengruppen(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrWarengruppen");  // AI_Einstellungen.cs:154 CS0103
		public unsafe int AI_Einstellungen_getPosInArtNrFarbe(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrFarbe");  // AI_Einstellungen.cs:160 CS0103
		public unsafe int AI_Einstellungen_getPosInArtNrMaterial(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrMaterial");  // AI_Einstellungen.cs:166 CS0103
		public unsafe int AI_Einstellungen_getPosInArtNrWeite(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrWeite");  // AI_Einstellungen.cs:172 CS0103
		public unsafe int AI_Einstellungen_getPosInArtNrSaison(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrSaison");  // AI_Einstellungen.cs:178 CS0103
		public unsafe int AI_Einstellungen_getPosInArtNrForm(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrForm");  // AI_Einstellungen.cs:184 CS0103
		public unsafe int AI_Einstellungen_getPosInArtNrLief(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrLief");  // AI_Einstellungen.cs:190 CS0103
		public unsafe int AI_Einstellungen_getPosInArtNrLfdNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrLfdNr");  // AI_Einstellungen.cs:196 CS0103
		public unsafe string SumZeiFIL() => throw new NotImplementedException("AI_Einstellungen.SumZeiFIL");  // AI_Einstellungen.cs:203 CS0103
		public unsafe char* AI_Einstellungen_getSumZeiFIL(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSumZeiFIL");  // AI_Einstellungen.cs:215 CS0103
		public unsafe int AI_Einstellungen_getLenArtikel_Nr(CAI_Einstellungen* m_pEinstellungen) => DBMem.GetMemInt("ARTIKNR.MEM", "A_GESLEN");
		public unsafe bool AI_Einstellungen_getAutoUml(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAutoUml");  // AI_Einstellungen.cs:236 CS0103
		public unsafe static bool AutoUml(bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AutoUml");  // AI_Einstellungen.cs:244 CS1501
		public unsafe int AI_Einstellungen_getKassUml(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getKassUml");  // AI_Einstellungen.cs:250 CS0103
		public unsafe static int KassUml(bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.KassUml");  // AI_Einstellungen.cs:258 CS1501
		public unsafe bool AI_Einstellungen_getBestaetUml(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getBestaetUml");  // AI_Einstellungen.cs:264 CS0103
		public unsafe static bool BestaetUml(bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.BestaetUml");  // AI_Einstellungen.cs:272 CS1501
		public unsafe int AI_Einstellungen_getBestaetAnf(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getBestaetAnf");  // AI_Einstellungen.cs:281 CS0103
		public unsafe bool AI_Einstellungen_getWindowsUml(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getWindowsUml");  // AI_Einstellungen.cs:291 CS0103
		public unsafe static bool WindowsUml(bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.WindowsUml");  // AI_Einstellungen.cs:299 CS1501
		public unsafe bool AI_Einstellungen_getAnfBar(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnfBar");  // AI_Einstellungen.cs:305 CS0103
		public unsafe int AI_Einstellungen_getPPC_InvImport(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPPC_InvImport");  // AI_Einstellungen.cs:315 CS0103
		public unsafe int AI_Einstellungen_getPPC_WvImport(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPPC_WvImport");  // AI_Einstellungen.cs:325 CS0103
		public unsafe bool AI_Einstellungen_getLagerortErweitert(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLagerortErweitert");  // AI_Einstellungen.cs:335 CS0103
		public unsafe bool AI_Einstellungen_getLagerortErweitertVirtuell(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLagerortErweitertVirtuell");  // AI_Einstellungen.cs:345 CS0103
		public unsafe int AI_Einstellungen_getLenLagerortFil(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenLagerortFil");  // AI_Einstellungen.cs:356 CS0103
		public unsafe int AI_Einstellungen_getLenLagerortEtage(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenLagerortEtage");  // AI_Einstellungen.cs:367 CS0103
		public unsafe int AI_Einstellungen_getLenLagerortGang(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenLagerortGang");  // AI_Einstellungen.cs:377 CS0103
		public unsafe int AI_Einstellungen_getLenLagerortRegal(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenLagerortRegal");  // AI_Einstellungen.cs:387 CS0103
		public unsafe int AI_Einstellungen_getLenLagerortFach(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenLagerortFach");  // AI_Einstellungen.cs:397 CS0103
		public unsafe char AI_Einstellungen_getLagerortModus(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLagerortModus");  // AI_Einstellungen.cs:410 CS0103
		public unsafe bool AI_Einstellungen_getWindowsInventur(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getWindowsInventur");  // AI_Einstellungen.cs:420 CS0103
		public unsafe static bool Master24 => throw new NotImplementedException("AI_Einstellungen.Master24");
		public unsafe bool AI_Einstellungen_setWindowsInventur(CAI_Einstellungen* m_pEinstellungen, bool bWinInv) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setWindowsInventur");  // AI_Einstellungen.cs:430 CS0103
		public unsafe bool AI_Einstellungen_setBilanzStichtag(CAI_Einstellungen* m_pEinstellungen, int iTag, int iMonat) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setBilanzStichtag");  // AI_Einstellungen.cs:439 CS0103
		public unsafe int getBilanzStichtagDay(bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.getBilanzStichtagDay");  // AI_Einstellungen.cs:443 CS1501
		public unsafe int getBilanzStichtagMonth(bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.getBilanzStichtagMonth");  // AI_Einstellungen.cs:447 CS1501
		public unsafe void setBilanzStichtagDay(int value) => throw new NotImplementedException("AI_Einstellungen.setBilanzStichtagDay");  // AI_Einstellungen.cs:469 CS1061
		public unsafe void setBilanzStichtagMonth(int value) => throw new NotImplementedException("AI_Einstellungen.setBilanzStichtagMonth");  // AI_Einstellungen.cs:491 CS1061
		public unsafe int AI_Einstellungen_getMaxBilanzStichtagWarnung(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getMaxBilanzStichtagWarnung");  // AI_Einstellungen.cs:500 CS0103
		public unsafe bool AI_Einstellungen_setMaxBilanzStichtagWarnung(CAI_Einstellungen* m_pEinstellungen, int iAnzTage) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setMaxBilanzStichtagWarnung");  // AI_Einstellungen.cs:510 CS0103
		public unsafe int AI_Einstellungen_getInvBewSchema(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getInvBewSchema");  // AI_Einstellungen.cs:516 CS0103
		public unsafe bool AI_Einstellungen_setInvBewSchema(CAI_Einstellungen* m_pEinstellungen, int iSchema) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setInvBewSchema");  // AI_Einstellungen.cs:526 CS0103
		public unsafe bool AI_Einstellungen_getInvMisch(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getInvMisch");  // AI_Einstellungen.cs:532 CS0103
		public unsafe bool AI_Einstellungen_setInvMisch(CAI_Einstellungen* m_pEinstellungen, bool bEkMisch) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setInvMisch");  // AI_Einstellungen.cs:542 CS0103
		public unsafe double AI_Einstellungen_getInvRohG(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getInvRohG");  // AI_Einstellungen.cs:548 CS0103
		public unsafe bool AI_Einstellungen_setInvRohG(CAI_Einstellungen* m_pEinstellungen, double dInvRohG) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setInvRohG");  // AI_Einstellungen.cs:558 CS0103
		public unsafe int AI_Einstellungen_getReklTage(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getReklTage");  // AI_Einstellungen.cs:564 CS0103
		public unsafe bool AI_Einstellungen_setReklTage(CAI_Einstellungen* m_pEinstellungen, int iReklTage) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setReklTage");  // AI_Einstellungen.cs:574 CS0103
		public unsafe string[] getStockMngWVArten(bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.getStockMngWVArten");  // AI_Einstellungen.cs:581 CS1501
		public unsafe int AI_Einstellungen_getStockMngDiffMakeWV(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getStockMngDiffMakeWV");  // AI_Einstellungen.cs:585 CS0103
		public unsafe bool AI_Einstellungen_setStockMngDiffMakeWV(CAI_Einstellungen* m_pEinstellungen, int iModus) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setStockMngDiffMakeWV");  // AI_Einstellungen.cs:593 CS0103
		public unsafe bool AI_Einstellungen_getStockMngDiffUmlWV(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getStockMngDiffUmlWV");  // AI_Einstellungen.cs:597 CS0103
		public unsafe bool AI_Einstellungen_setStockMngDiffUmlWV(CAI_Einstellungen* m_pEinstellungen, bool bUmlagern) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setStockMngDiffUmlWV");  // AI_Einstellungen.cs:605 CS0103
		public unsafe bool AI_Einstellungen_getStockMngDiffPrintWV(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getStockMngDiffPrintWV");  // AI_Einstellungen.cs:609 CS0103
		public unsafe bool AI_Einstellungen_setStockMngDiffPrintWV(CAI_Einstellungen* m_pEinstellungen, bool bPrint) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setStockMngDiffPrintWV");  // AI_Einstellungen.cs:617 CS0103
		public unsafe char* AI_Einstellungen_getStockMngBestKorrTxt(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getStockMngBestKorrTxt");  // AI_Einstellungen.cs:621 CS0103
		public unsafe static bool ErmittleLandISO(string strLand, out string strISO, out string strLandText, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.ErmittleLandISO");  // AI_Einstellungen.cs:632 CS1501
		public unsafe static bool ErmittleLandISO_Alpha2(string strLkz, out string strISO, out string strLandText, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.ErmittleLandISO_Alpha2");  // AI_Einstellungen.cs:636 CS1501
		public unsafe static bool ErmittleLandISO_Alpha3(string strLkz, out string strISO, out string strLandText, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.ErmittleLandISO_Alpha3");  // AI_Einstellungen.cs:640 CS1501
		public unsafe static string ErmittleLandAusISO(string strISO, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.ErmittleLandAusISO");  // AI_Einstellungen.cs:647 CS1501
		public unsafe bool AI_Einstellungen_getGSAG(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getGSAG");  // AI_Einstellungen.cs:653 CS0103
		public unsafe bool AI_Einstellungen_getZebraCH(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getZebraCH");  // AI_Einstellungen.cs:663 CS0103
		public unsafe bool AI_Einstellungen_setZebraCH(CAI_Einstellungen* m_pEinstellungen, bool bZebraCH) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setZebraCH");  // AI_Einstellungen.cs:673 CS0103
		public unsafe bool AI_Einstellungen_getSalamander(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSalamander");  // AI_Einstellungen.cs:679 CS0103
		public unsafe bool AI_Einstellungen_setSalamander(CAI_Einstellungen* m_pEinstellungen, bool bSalamander) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setSalamander");  // AI_Einstellungen.cs:689 CS0103
		public unsafe bool AI_Einstellungen_getOptica(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getOptica");  // AI_Einstellungen.cs:695 CS0103
		public unsafe bool AI_Einstellungen_setOptica(CAI_Einstellungen* m_pEinstellungen, bool bOpticaSystem) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setOptica");  // AI_Einstellungen.cs:705 CS0103
		public unsafe int AI_Einstellungen_getAbschlussJahr(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAbschlussJahr");  // AI_Einstellungen.cs:711 CS0103
		public unsafe int AI_Einstellungen_getAbschlussMonat(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAbschlussMonat");  // AI_Einstellungen.cs:721 CS0103
		public static int LenKundenNr => throw new NotImplementedException("AI_Einstellungen.LenKundenNr");
		public unsafe int AI_Einstellungen_getPersonalLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPersonalLen");  // AI_Einstellungen.cs:742 CS0103
		public unsafe int AI_Einstellungen_getArtikelLen(CAI_Einstellungen* m_pEinstellungen) => DBMem.GetMemInt("ARTIKNR.MEM", "A_GESLEN");
		public unsafe int AI_Einstellungen_getFilialLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getFilialLen");  // AI_Einstellungen.cs:770 CS0103
		public unsafe int AI_Einstellungen_getFestBestellFiliale(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getFestBestellFiliale");  // AI_Einstellungen.cs:779 CS0103
		public unsafe int AI_Einstellungen_getVersandFiliale(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVersandFiliale");  // AI_Einstellungen.cs:789 CS0103
		public unsafe int AI_Einstellungen_getVersandLager(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVersandLager");  // AI_Einstellungen.cs:799 CS0103
		public unsafe char* AI_Einstellungen_getSystemland(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSystemland");  // AI_Einstellungen.cs:809 CS0103
		public unsafe char* AI_Einstellungen_getWaehrung(CAI_Einstellungen* m_pEinstellungen) => Nativ.Text(DBMem.GetMemStr("SYSTEM.MEM", "P_WAEHR").Trim());
		public unsafe bool AI_Einstellungen_getEVUS(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getEVUS");  // AI_Einstellungen.cs:833 CS0103
		public unsafe bool AI_Einstellungen_getSammelArtikel(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSammelArtikel");  // AI_Einstellungen.cs:843 CS0103
		public unsafe int AI_Einstellungen_getSammelFiliale(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSammelFiliale");  // AI_Einstellungen.cs:853 CS0103
		public unsafe bool AI_Einstellungen_getRedProtFuehren(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getRedProtFuehren");  // AI_Einstellungen.cs:863 CS0103
		public unsafe int AI_Einstellungen_getStation(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getStation");  // AI_Einstellungen.cs:876 CS0103
		public unsafe char* AI_Einstellungen_getArtikelMaske(CAI_Einstellungen* m_pEinstellungen) => Nativ.Text(DBMem.GetMemStr("ARTIKNR.MEM", "A_MASKE"));
		public unsafe int AI_Einstellungen_getISWargrpLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => DBMem.GetMemInt("SYSTEM.MEM", "P_ISWARGRP");
		public unsafe int AI_Einstellungen_getISFarbeLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getISFarbeLen");  // AI_Einstellungen.cs:928 CS0103
		public unsafe int AI_Einstellungen_getISMaterialLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getISMaterialLen");  // AI_Einstellungen.cs:941 CS0103
		public unsafe int AI_Einstellungen_getISMaxArtikel(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getISMaxArtikel");  // AI_Einstellungen.cs:954 CS0103
		public unsafe bool AI_Einstellungen_getDispoDatum(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getDispoDatum");  // AI_Einstellungen.cs:962 CS0103
		/// <summary>
		/// The standard VAT rate: K_SVER of KALK.MEM (0 when it is missing).
		/// </summary>
		public unsafe double AI_Einstellungen_getUmsatzSteuer1(CAI_Einstellungen* m_pEinstellungen, bool bRefresh)
		{
			double d = 0.0;
			return DBMem.GetMemDouble("KALK.MEM", "K_SVER", ref d) ? d : 0.0;
		}
		public unsafe double AI_Einstellungen_getUmsatzSteuer2(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getUmsatzSteuer2");  // AI_Einstellungen.cs:1004 CS0103
		public unsafe int AI_Einstellungen_getLenLiefNr(CAI_Einstellungen* m_pEinstellungen, bool bAusDatei) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenLiefNr");  // AI_Einstellungen.cs:1017 CS0103
		public unsafe int AI_Einstellungen_getLenWarenGrpNr(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenWarenGrpNr");  // AI_Einstellungen.cs:1027 CS0103
		public unsafe int AI_Einstellungen_getLenEASWarenGrpNr(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenEASWarenGrpNr");  // AI_Einstellungen.cs:1037 CS0103
		public unsafe int AI_Einstellungen_getLenFarbNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenFarbNr");  // AI_Einstellungen.cs:1047 CS0103
		public unsafe int AI_Einstellungen_getAnzFarben(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzFarben");  // AI_Einstellungen.cs:1053 CS0103
		public unsafe int AI_Einstellungen_getLenSaisonNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenSaisonNr");  // AI_Einstellungen.cs:1059 CS0103
		public unsafe int AI_Einstellungen_getAnzSaisons(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzSaisons");  // AI_Einstellungen.cs:1065 CS0103
		public unsafe int AI_Einstellungen_getLenArtikelArtenNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenArtikelArtenNr");  // AI_Einstellungen.cs:1074 CS0103
		public unsafe int AI_Einstellungen_getAnzArtikelArten(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzArtikelArten");  // AI_Einstellungen.cs:1080 CS0103
		public unsafe int AI_Einstellungen_getLenFormNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenFormNr");  // AI_Einstellungen.cs:1086 CS0103
		public unsafe int AI_Einstellungen_getAnzFormen(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzFormen");  // AI_Einstellungen.cs:1092 CS0103
		public unsafe int AI_Einstellungen_getAnzGroessengang(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzGroessengang");  // AI_Einstellungen.cs:1097 CS0103
		public unsafe int AI_Einstellungen_getLenMaterialNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenMaterialNr");  // AI_Einstellungen.cs:1103 CS0103
		public unsafe int AI_Einstellungen_getAnzMaterial(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzMaterial");  // AI_Einstellungen.cs:1109 CS0103
		public unsafe int AI_Einstellungen_getLenPreisklNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenPreisklNr");  // AI_Einstellungen.cs:1115 CS0103
		public unsafe int AI_Einstellungen_getAnzPreisklassen(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzPreisklassen");  // AI_Einstellungen.cs:1121 CS0103
		public unsafe int AI_Einstellungen_getAnzVertSchl(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzVertSchl");  // AI_Einstellungen.cs:1127 CS0103
		public unsafe int AI_Einstellungen_getLenWeiteNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenWeiteNr");  // AI_Einstellungen.cs:1136 CS0103
		public unsafe int AI_Einstellungen_getAnzWeiten(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzWeiten");  // AI_Einstellungen.cs:1142 CS0103
		public unsafe int AI_Einstellungen_getLenZielgrpNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenZielgrpNr");  // AI_Einstellungen.cs:1148 CS0103
		public unsafe int AI_Einstellungen_getLenKassenNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenKassenNr");  // AI_Einstellungen.cs:1154 CS0103
		public unsafe int AI_Einstellungen_getMaxAnzFilialen(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getMaxAnzFilialen");  // AI_Einstellungen.cs:1163 CS0103
		public unsafe bool AI_Einstellungen_getVirtuellBestandVersand(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVirtuellBestandVersand");  // AI_Einstellungen.cs:1169 CS0103
		public unsafe bool AI_Einstellungen_getVirtuellBestandVersandAnforderung(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVirtuellBestandVersandAnforderung");  // AI_Einstellungen.cs:1179 CS0103
		public unsafe bool AI_Einstellungen_getVirtuellBestandKundenauswahl(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVirtuellBestandKundenauswahl");  // AI_Einstellungen.cs:1188 CS0103
		public unsafe bool AI_Einstellungen_getVirtuellBestandOnlineVerkauf(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVirtuellBestandOnlineVerkauf");  // AI_Einstellungen.cs:1198 CS0103
		public unsafe bool AI_Einstellungen_getVirtuellBestandOnlineWE(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVirtuellBestandOnlineWE");  // AI_Einstellungen.cs:1208 CS0103
		public unsafe bool AI_Einstellungen_getVirtuellBestandOnlineWV(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVirtuellBestandOnlineWV");  // AI_Einstellungen.cs:1218 CS0103
		public unsafe bool AI_Einstellungen_getVirtuellBestandAnforderungen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVirtuellBestandAnforderungen");  // AI_Einstellungen.cs:1228 CS0103
		public unsafe bool AI_Einstellungen_getClearingCenterExport(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getClearingCenterExport");  // AI_Einstellungen.cs:1238 CS0103
		public unsafe bool AI_Einstellungen_getHTMLShopText(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getHTMLShopText");  // AI_Einstellungen.cs:1248 CS0103
		public unsafe bool AI_Einstellungen_setHTMLShopText(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setHTMLShopText");  // AI_Einstellungen.cs:1258 CS0103
		public unsafe bool AI_Einstellungen_getBLACKOUT(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getBLACKOUT");  // AI_Einstellungen.cs:1264 CS0103
		public unsafe bool AI_Einstellungen_setBLACKOUT(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setBLACKOUT");  // AI_Einstellungen.cs:1274 CS0103
		public unsafe int AI_Einstellungen_getMaxILNLieferanten(CAI_Einstellungen* m_pEinstellungen, bool bRefresh, bool bLizenz) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getMaxILNLieferanten");  // AI_Einstellungen.cs:1283 CS0103
		public unsafe bool AI_Einstellungen_setMaxILNLieferanten(CAI_Einstellungen* m_pEinstellungen, int iWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setMaxILNLieferanten");  // AI_Einstellungen.cs:1305 CS0103
		public unsafe bool AI_Einstellungen_getUniversalImport(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getUniversalImport");  // AI_Einstellungen.cs:1312 CS0103
		public unsafe bool AI_Einstellungen_setUniversalImport(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setUniversalImport");  // AI_Einstellungen.cs:1322 CS0103
		public unsafe bool AI_Einstellungen_getUniversalImportECC(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getUniversalImportECC");  // AI_Einstellungen.cs:1328 CS0103
		public unsafe bool AI_Einstellungen_setUniversalImportECC(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setUniversalImportECC");  // AI_Einstellungen.cs:1339 CS0103
		public unsafe bool AI_Einstellungen_getUniversalImportDCC(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getUniversalImportDCC");  // AI_Einstellungen.cs:1345 CS0103
		public unsafe bool AI_Einstellungen_setUniversalImportDCC(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setUniversalImportDCC");  // AI_Einstellungen.cs:1355 CS0103
		public unsafe bool AI_Einstellungen_getUniversalImportDCCviaSPoCC(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getUniversalImportDCCviaSPoCC");  // AI_Einstellungen.cs:1361 CS0103
		public unsafe bool AI_Einstellungen_setUniversalImportDCCviaSPoCC(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setUniversalImportDCCviaSPoCC");  // AI_Einstellungen.cs:1372 CS0103
		public unsafe bool AI_Einstellungen_getUniversalImportSPoCC(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getUniversalImportSPoCC");  // AI_Einstellungen.cs:1379 CS0103
		public unsafe bool AI_Einstellungen_setUniversalImportSPoCC(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setUniversalImportSPoCC");  // AI_Einstellungen.cs:1390 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCGGBestimmen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCGGBestimmen");  // AI_Einstellungen.cs:1396 CS0103
		public unsafe bool AI_Einstellungen_setSPoCCGGBestimmen(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setSPoCCGGBestimmen");  // AI_Einstellungen.cs:1406 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCArtikelEingabe(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCArtikelEingabe");  // AI_Einstellungen.cs:1412 CS0103
		public unsafe bool AI_Einstellungen_setSPoCCArtikelEingabe(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setSPoCCArtikelEingabe");  // AI_Einstellungen.cs:1422 CS0103
		public unsafe int AI_Einstellungen_getSPoCCVorschauQualitaet(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCVorschauQualitaet");  // AI_Einstellungen.cs:1428 CS0103
		public unsafe bool AI_Einstellungen_setSPoCCVorschauQualitaet(CAI_Einstellungen* m_pEinstellungen, int iWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setSPoCCVorschauQualitaet");  // AI_Einstellungen.cs:1442 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCWWSBildVerwenden(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCWWSBildVerwenden");  // AI_Einstellungen.cs:1449 CS0103
		public unsafe bool AI_Einstellungen_setSPoCCWWSBildVerwenden(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setSPoCCWWSBildVerwenden");  // AI_Einstellungen.cs:1460 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBilderUeberschreiben(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBilderUeberschreiben");  // AI_Einstellungen.cs:1466 CS0103
		public unsafe bool AI_Einstellungen_setSPoCCBilderUeberschreiben(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setSPoCCBilderUeberschreiben");  // AI_Einstellungen.cs:1477 CS0103
		public unsafe bool AI_Einstellungen_getAnzeigeHerstellerbestand(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzeigeHerstellerbestand");  // AI_Einstellungen.cs:1484 CS0103
		public unsafe bool AI_Einstellungen_setAnzeigeHerstellerbestand(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setAnzeigeHerstellerbestand");  // AI_Einstellungen.cs:1495 CS0103
		public unsafe static string[] getSPoCCBildAufgabeDieseBilder(int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.getSPoCCBildAufgabeDieseBilder");  // AI_Einstellungen.cs:1503 CS1501
		public unsafe static string[] getSPoCCBildAufgabeZuordnungen(int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.getSPoCCBildAufgabeZuordnungen");  // AI_Einstellungen.cs:1510 CS1501
		public unsafe char* AI_Einstellungen_getSPoCCBildAufgabeName(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeName");  // AI_Einstellungen.cs:1520 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeZuordnen(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeZuordnen");  // AI_Einstellungen.cs:1540 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeAktiv(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeAktiv");  // AI_Einstellungen.cs:1558 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeEinzelBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeEinzelBilder");  // AI_Einstellungen.cs:1574 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeAlleBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeAlleBilder");  // AI_Einstellungen.cs:1591 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeGewaehlteBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeGewaehlteBilder");  // AI_Einstellungen.cs:1608 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeRest1zu1(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeRest1zu1");  // AI_Einstellungen.cs:1625 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeNameBasisArtikelNr(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeNameBasisArtikelNr");  // AI_Einstellungen.cs:1641 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeNameBasisIArtNr(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeNameBasisIArtNr");  // AI_Einstellungen.cs:1658 CS0103
		public unsafe char* AI_Einstellungen_getSPoCCBildAufgabeZielEinzelBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeZielEinzelBilder");  // AI_Einstellungen.cs:1678 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeZipEinzelBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeZipEinzelBilder");  // AI_Einstellungen.cs:1695 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabe360GradBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabe360GradBilder");  // AI_Einstellungen.cs:1712 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeNuriShopBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeNuriShopBilder");  // AI_Einstellungen.cs:1729 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeNurAktiveArtikelBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeNurAktiveArtikelBilder");  // AI_Einstellungen.cs:1746 CS0103
		public unsafe char* AI_Einstellungen_getSPoCCBildAufgabeZiel360GradBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeZiel360GradBilder");  // AI_Einstellungen.cs:1766 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeZip360GradBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeZip360GradBilder");  // AI_Einstellungen.cs:1783 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeBildNameIstZipName(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeBildNameIstZipName");  // AI_Einstellungen.cs:1800 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeAufgabeNameIstZipName(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeAufgabeNameIstZipName");  // AI_Einstellungen.cs:1817 CS0103
		public unsafe char* AI_Einstellungen_getSPoCCBildAufgabe(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabe");  // AI_Einstellungen.cs:1836 CS0103
		public unsafe int AI_Einstellungen_getSPoCCBildAufgabeAnzahlAktiv(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeAnzahlAktiv");  // AI_Einstellungen.cs:1855 CS0103
		public unsafe int AI_Einstellungen_getSPoCCBildAufgabeNr(CAI_Einstellungen* m_pEinstellungen, int iAufgabePositionInVector) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeNr");  // AI_Einstellungen.cs:1865 CS0103
		public unsafe char* AI_Einstellungen_getSPoCCBildZielName(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielName");  // AI_Einstellungen.cs:1875 CS0103
		public unsafe char* AI_Einstellungen_getSPoCCBildZielTypTxt(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielTypTxt");  // AI_Einstellungen.cs:1891 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildZielFTP(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielFTP");  // AI_Einstellungen.cs:1907 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildZielOrdner(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielOrdner");  // AI_Einstellungen.cs:1921 CS0103
		public unsafe char* AI_Einstellungen_getSPoCCBildZielURL(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielURL");  // AI_Einstellungen.cs:1935 CS0103
		public unsafe char* AI_Einstellungen_getSPoCCBildZielUser(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielUser");  // AI_Einstellungen.cs:1949 CS0103
		public unsafe char* AI_Einstellungen_getSPoCCBildZielPasswort(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielPasswort");  // AI_Einstellungen.cs:1966 CS0103
		public unsafe char* AI_Einstellungen_getSPoCCBildZielZielFTP(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielZielFTP");  // AI_Einstellungen.cs:1979 CS0103
		public unsafe char* AI_Einstellungen_getSPoCCBildZielFingerprint(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielFingerprint");  // AI_Einstellungen.cs:1993 CS0103
		public unsafe int AI_Einstellungen_getSPoCCBildZielUebertragungsArt(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielUebertragungsArt");  // AI_Einstellungen.cs:2010 CS0103
		public unsafe int AI_Einstellungen_getSPoCCBildZielPort(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielPort");  // AI_Einstellungen.cs:2027 CS0103
		public unsafe bool AI_Einstellungen_getSPoCCBildZielPassiv(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielPassiv");  // AI_Einstellungen.cs:2041 CS0103
		public unsafe char* AI_Einstellungen_getSPoCCBildZielZielOrdner(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielZielOrdner");  // AI_Einstellungen.cs:2056 CS0103
		public unsafe static bool VersandImportNr => throw new NotImplementedException("AI_Einstellungen.VersandImportNr");
		public unsafe static int VersandEtiDruck => throw new NotImplementedException("AI_Einstellungen.VersandEtiDruck");
		public unsafe static bool VersandErwRab => throw new NotImplementedException("AI_Einstellungen.VersandErwRab");
		public unsafe bool AI_Einstellungen_getSPoCCBildZielZipOrdner(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielZipOrdner");  // AI_Einstellungen.cs:2072 CS0103
		public unsafe char* AI_Einstellungen_getSPoCCBildZiel(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZiel");  // AI_Einstellungen.cs:2089 CS0103
		public unsafe char* AI_Einstellungen_getSPoCCBildZielNameErgaenzen(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielNameErgaenzen");  // AI_Einstellungen.cs:2106 CS0103
		public unsafe int AI_Einstellungen_getSPoCCBildZielNr(CAI_Einstellungen* m_pEinstellungen, int iZielPositionInVector) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielNr");  // AI_Einstellungen.cs:2126 CS0103
		public unsafe static bool Zalnenia24 => throw new NotImplementedException("AI_Einstellungen.Zalnenia24");
		public unsafe static bool Lantenia => throw new NotImplementedException("AI_Einstellungen.Lantenia");
		public unsafe static bool VersandMitNettoRech => throw new NotImplementedException("AI_Einstellungen.VersandMitNettoRech");
		public static string Systemland
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getSystemland();
			}
		}
		public unsafe static bool istEU_Land(string strSysLand) => throw new NotImplementedException("AI_Einstellungen.istEU_Land");  // ai_versandbestellung.2.cs:205 CS0117
		public unsafe static bool VersandAoA => throw new NotImplementedException("AI_Einstellungen.VersandAoA");
		public unsafe static bool VersandDatevZahlartKto => throw new NotImplementedException("AI_Einstellungen.VersandDatevZahlartKto");
		public unsafe static bool VersandDatevAmazon => throw new NotImplementedException("AI_Einstellungen.VersandDatevAmazon");
		public unsafe static string VersandDatevAmazonKostSt => throw new NotImplementedException("AI_Einstellungen.VersandDatevAmazonKostSt");
		public unsafe static bool VersandDatevIShopKto => throw new NotImplementedException("AI_Einstellungen.VersandDatevIShopKto");
		public unsafe static string VersandDatevKst => throw new NotImplementedException("AI_Einstellungen.VersandDatevKst");
		public unsafe static string VersandDatevAmazonDebitKto => throw new NotImplementedException("AI_Einstellungen.VersandDatevAmazonDebitKto");
		public unsafe static bool VersandDatevKundName => throw new NotImplementedException("AI_Einstellungen.VersandDatevKundName");
		public unsafe static string VersandDatevPraefixKunde => throw new NotImplementedException("AI_Einstellungen.VersandDatevPraefixKunde");
		public unsafe static bool VersandDatevPorto => throw new NotImplementedException("AI_Einstellungen.VersandDatevPorto");
		public unsafe static string VersandDatevPortoErloesKto => throw new NotImplementedException("AI_Einstellungen.VersandDatevPortoErloesKto");
		public unsafe static string VersandDatevAmazonErloesKto => throw new NotImplementedException("AI_Einstellungen.VersandDatevAmazonErloesKto");
		public unsafe static string VersandDatevKonto => throw new NotImplementedException("AI_Einstellungen.VersandDatevKonto");
		public unsafe static bool VersandDHLReimport => throw new NotImplementedException("AI_Einstellungen.VersandDHLReimport");
		public unsafe static bool VersandDHLPoll => throw new NotImplementedException("AI_Einstellungen.VersandDHLPoll");
		public unsafe static bool VersandDHLGKPReimport => throw new NotImplementedException("AI_Einstellungen.VersandDHLGKPReimport");
		public unsafe static bool VersandDHLGKPPoll => throw new NotImplementedException("AI_Einstellungen.VersandDHLGKPPoll");
		public unsafe static bool VersandDPDReimport => throw new NotImplementedException("AI_Einstellungen.VersandDPDReimport");
		public unsafe static bool VersandDPDPoll => throw new NotImplementedException("AI_Einstellungen.VersandDPDPoll");
		public unsafe static bool Syraren => throw new NotImplementedException("AI_Einstellungen.Syraren");
		public unsafe static bool VelroDex => throw new NotImplementedException("AI_Einstellungen.VelroDex");
		public static int MaxGroesse
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getMaxGroesse();
			}
		}
		public static int Station
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getStation();
			}
		}
		public unsafe static int LiefNummerTyp => throw new NotImplementedException("AI_Einstellungen.LiefNummerTyp");
		public unsafe static string LenShopNr => throw new NotImplementedException("AI_Einstellungen.LenShopNr");
		public static string StockMngBestKorrTxt
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getStockMngBestKorrTxt();
			}
		}
		public static bool LagerortErweitertVirtuell
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLagerortErweitertVirtuell();
			}
		}
		public unsafe static string VersandDHLGKP_Benutzer => throw new NotImplementedException("AI_Einstellungen.VersandDHLGKP_Benutzer");
		public unsafe static string VersandDHLGKP_Pwd => throw new NotImplementedException("AI_Einstellungen.VersandDHLGKP_Pwd");
		public unsafe static string VersandDPDCloud_Benutzer => throw new NotImplementedException("AI_Einstellungen.VersandDPDCloud_Benutzer");
		public unsafe static string VersandDPDCloud_Pwd => throw new NotImplementedException("AI_Einstellungen.VersandDPDCloud_Pwd");
		public unsafe static int VersandOePostClientID => throw new NotImplementedException("AI_Einstellungen.VersandOePostClientID");
		public unsafe static int VersandOePostOrgUnitID => throw new NotImplementedException("AI_Einstellungen.VersandOePostOrgUnitID");
		public unsafe static string VersandOePostOrgUnitGUID => throw new NotImplementedException("AI_Einstellungen.VersandOePostOrgUnitGUID");
		public unsafe static string VersandChannelGuru_Benutzer => throw new NotImplementedException("AI_Einstellungen.VersandChannelGuru_Benutzer");
		public unsafe static bool Dorteno => throw new NotImplementedException("AI_Einstellungen.Dorteno");
		public unsafe static string VersandDHLGKP_EKP => throw new NotImplementedException("AI_Einstellungen.VersandDHLGKP_EKP");
		public unsafe static bool RundSObranor => throw new NotImplementedException("AI_Einstellungen.RundSObranor");
		public unsafe static string VersandChannelGuru_Pwd => throw new NotImplementedException("AI_Einstellungen.VersandChannelGuru_Pwd");
		/// <summary>
		/// The article number in the mask of ARTIKNR.MEM (A_MASKE): each '9' of the mask takes the
		/// next character of the number, the other characters of the mask stand as they are; what the
		/// mask has no room for is appended.
		/// </summary>
		public static string ArtikelMitMaske(string strArtikelNr)
		{
			string strMaske = DBMem.GetMemStr("ARTIKNR.MEM", "A_MASKE");
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			int i = 0;
			foreach (char c in strMaske)
			{
				if (i >= strArtikelNr.Length)
					break;
				sb.Append(c == '9' ? strArtikelNr[i++] : c);
			}
			return sb.Append(strArtikelNr.Substring(i)).ToString();
		}  // AI_Fotobox.cs:78 CS0117
		public static int PosInArtNrForm
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPosInArtNrForm();
			}
		}
		public static int PosInArtNrWeite
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPosInArtNrWeite();
			}
		}
		public static int PosInArtNrFarbe
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPosInArtNrFarbe();
			}
		}
		public static int PosInArtNrSaison
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPosInArtNrSaison();
			}
		}
		public static int PosInArtNrWarengruppen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPosInArtNrWarengruppen();
			}
		}
		public static int PosInArtNrMaterial
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPosInArtNrMaterial();
			}
		}
		public static bool LagerortErweitert
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLagerortErweitert();
			}
		}
		public string getArtikelMitMaske(string m_rfStrArtikNr) => ArtikelMitMaske(m_rfStrArtikNr);
		public unsafe static bool VersandPDFStruktur => throw new NotImplementedException("AI_Einstellungen.VersandPDFStruktur");
		public unsafe static bool LagerortChaos => throw new NotImplementedException("AI_Einstellungen.LagerortChaos");
		public static int LenArtikel_Nr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenArtikel_Nr();
			}
		}
		public static bool VirtuellBestandKundenauswahl
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVirtuellBestandKundenauswahl();
			}
		}
		public unsafe static bool Meltatro => throw new NotImplementedException("AI_Einstellungen.Meltatro");
		public static int LenLagerortGang
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenLagerortGang();
			}
		}
		public unsafe static bool IsFilPreiValid => throw new NotImplementedException("AI_Einstellungen.IsFilPreiValid");
		public static bool VirtuellBestandVersand
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVirtuellBestandVersand();
			}
		}
		public unsafe static bool VersandMwStAusland => throw new NotImplementedException("AI_Einstellungen.VersandMwStAusland");
		public static bool Fedas
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getFedas();
			}
		}
		public static bool InvMisch;  // FIELD
		public static double InvRohG;  // FIELD
		public unsafe static int VersandRechNrMitPraefix => throw new NotImplementedException("AI_Einstellungen.VersandRechNrMitPraefix");
		public unsafe static bool TelriTo => throw new NotImplementedException("AI_Einstellungen.TelriTo");
		public unsafe static string VersandNachsendText => throw new NotImplementedException("AI_Einstellungen.VersandNachsendText");
		public static bool MinusBestand
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getMinusBestand();
			}
		}
		public unsafe static int AnzahlPreise => throw new NotImplementedException("AI_Einstellungen.AnzahlPreise");
		public unsafe static bool VersandVerkRech => throw new NotImplementedException("AI_Einstellungen.VersandVerkRech");
		public static int InvBewSchema;  // FIELD
		public static int ReklTage
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getReklTage();
			}
		}
		public unsafe static int SysLanguage => throw new NotImplementedException("AI_Einstellungen.SysLanguage");
		public static bool AnzeigeHerstellerbestand
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getAnzeigeHerstellerbestand();
			}
		}
		public static bool VirtuellBestandOnlineVerkauf
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVirtuellBestandOnlineVerkauf();
			}
		}
		public static bool VirtuellBestandOnlineWE
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVirtuellBestandOnlineWE();
			}
		}
		public static bool VirtuellBestandOnlineWV
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVirtuellBestandOnlineWV();
			}
		}
		public static bool VirtuellBestandAnforderungen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVirtuellBestandAnforderungen();
			}
		}
		public static int VersandLager
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVersandLager();
			}
		}
		public static int FilialLen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getFilialLen();
			}
		}
		public unsafe static bool VersandUmlagern => throw new NotImplementedException("AI_Einstellungen.VersandUmlagern");
		public static bool VirtuellBestandVersandAnforderung
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getVirtuellBestandVersandAnforderung();
			}
		}
		public static int ArtikelLen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getArtikelLen();
			}
		}
		public unsafe static int MaxStellenWarengruppen => throw new NotImplementedException("AI_Einstellungen.MaxStellenWarengruppen");
		public static int AnzArtikelArten
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getAnzArtikelArten();
			}
		}
		public static string Waehrung
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getWaehrung();
			}
		}
		public static int LenFarbNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenFarbNr();
			}
		}
		public static int LenLiefNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenLiefNr();
			}
		}
		public static int LenWarenGrpNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenWarenGrpNr();
			}
		}
		public static int LenEASWarenGrpNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenEASWarenGrpNr();
			}
		}
		public unsafe static bool RundSEigenrieden => throw new NotImplementedException("AI_Einstellungen.RundSEigenrieden");
		public static int AnzFarben
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getAnzFarben();
			}
		}
		public static int AnzWeiten
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getAnzWeiten();
			}
		}
		public unsafe static bool VirtuellBestandManuell => throw new NotImplementedException("AI_Einstellungen.VirtuellBestandManuell");
		public unsafe static string SPoCCBaseURL => throw new NotImplementedException("AI_Einstellungen.SPoCCBaseURL");
		public unsafe static string SPoCCUserToken => throw new NotImplementedException("AI_Einstellungen.SPoCCUserToken");
		public unsafe static string SPoCCUserTokenGSuTS => throw new NotImplementedException("AI_Einstellungen.SPoCCUserTokenGSuTS");
		public unsafe static string SPoCCUserTokenReserve => throw new NotImplementedException("AI_Einstellungen.SPoCCUserTokenReserve");
		public unsafe static string SPoCCRetailerID => throw new NotImplementedException("AI_Einstellungen.SPoCCRetailerID");
		public static bool Salamander
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getSalamander();
			}
		}
		public static int PPC_WvImport
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getPPC_WvImport();
			}
		}
		public static int ISMaxArtikel
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getISMaxArtikel();
			}
		}
		public unsafe static bool WelroZo => throw new NotImplementedException("AI_Einstellungen.WelroZo");
		public static bool HTMLShopText
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getHTMLShopText();
			}
		}
		public unsafe static string[] getEinheiten() => throw new NotImplementedException("AI_Einstellungen.getEinheiten");  // AI_dorraTorExport.3.cs:285 CS0117
		public unsafe static bool Klauser => throw new NotImplementedException("AI_Einstellungen.Klauser");
		public static int ISFarbeLen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getISFarbeLen();
			}
		}
		public static int ISMaterialLen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getISMaterialLen();
			}
		}
		public static int LenArtikelArtenNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenArtikelArtenNr();
			}
		}
		public static int LenFormNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenFormNr();
			}
		}
		public static int LenMaterialNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenMaterialNr();
			}
		}
		public static int LenWeiteNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenWeiteNr();
			}
		}
		public static int LenSaisonNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenSaisonNr();
			}
		}
		public static int LenPreisklNr
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getLenPreisklNr();
			}
		}
		public static int ISWargrpLen
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getISWargrpLen();
			}
		}
		public static bool DispoDatum
		{
			get
			{
				using (AI_Einstellungen e = new AI_Einstellungen())
					return e.getDispoDatum();
			}
		}
	}
}
