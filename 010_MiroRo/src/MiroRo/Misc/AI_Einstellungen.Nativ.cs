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
		}
		public unsafe void FreeNative()
		{
			Nativ.Freigeben(this.m_pEinstellungen);
			this.m_pEinstellungen = null;
		}
		/// <summary>
		/// The number of sizes a size grid holds: the fields GR1 ... GRn of GROESSEN.
		/// </summary>
		public unsafe int AI_Einstellungen_getMaxGroesse(CAI_Einstellungen* m_pEinstellungen, bool bRefresh)
		{
			using (DBDatei db = DBSatz.Oeffne("GROESSEN"))
			{
				int n = 0;
				while (db.GetFeldPos("GR" + (n + 1)) > 0)
					n++;
				return n;
			}
		}
		public unsafe bool AI_Einstellungen_getFedas(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getFedas");
		public unsafe bool AI_Einstellungen_getEASWrpGleichHISWgrp(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getEASWrpGleichHISWgrp");
		public unsafe bool AI_Einstellungen_getMinusBestand(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getMinusBestand");
		public unsafe char AI_Einstellungen_getEtiDruck(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getEtiDruck");
		public unsafe int AI_Einstellungen_getPosInArtNrWarengruppen(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrWarengruppen");
		public unsafe int AI_Einstellungen_getPosInArtNrFarbe(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrFarbe");
		public unsafe int AI_Einstellungen_getPosInArtNrMaterial(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrMaterial");
		public unsafe int AI_Einstellungen_getPosInArtNrWeite(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrWeite");
		public unsafe int AI_Einstellungen_getPosInArtNrSaison(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrSaison");
		public unsafe int AI_Einstellungen_getPosInArtNrForm(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrForm");
		public unsafe int AI_Einstellungen_getPosInArtNrLief(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrLief");
		public unsafe int AI_Einstellungen_getPosInArtNrLfdNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPosInArtNrLfdNr");
		public static string SumZeiFIL() => throw new NotImplementedException("AI_Einstellungen.SumZeiFIL");
		public unsafe char* AI_Einstellungen_getSumZeiFIL(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSumZeiFIL");
		public unsafe int AI_Einstellungen_getLenArtikel_Nr(CAI_Einstellungen* m_pEinstellungen) => DBMem.GetMemInt("ARTIKNR.MEM", "A_GESLEN");
		public unsafe bool AI_Einstellungen_getAutoUml(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAutoUml");
		public unsafe static bool AutoUml(bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AutoUml");
		public unsafe int AI_Einstellungen_getKassUml(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getKassUml");
		public unsafe static int KassUml(bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.KassUml");
		public unsafe bool AI_Einstellungen_getBestaetUml(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getBestaetUml");
		public unsafe static bool BestaetUml(bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.BestaetUml");
		public unsafe int AI_Einstellungen_getBestaetAnf(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getBestaetAnf");
		public unsafe bool AI_Einstellungen_getWindowsUml(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getWindowsUml");
		public unsafe static bool WindowsUml(bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.WindowsUml");
		public unsafe bool AI_Einstellungen_getAnfBar(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnfBar");
		public unsafe int AI_Einstellungen_getPPC_InvImport(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPPC_InvImport");
		public unsafe int AI_Einstellungen_getPPC_WvImport(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getPPC_WvImport");
		public unsafe bool AI_Einstellungen_getLagerortErweitert(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLagerortErweitert");
		public unsafe bool AI_Einstellungen_getLagerortErweitertVirtuell(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLagerortErweitertVirtuell");
		public unsafe int AI_Einstellungen_getLenLagerortFil(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenLagerortFil");
		public unsafe int AI_Einstellungen_getLenLagerortEtage(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenLagerortEtage");
		public unsafe int AI_Einstellungen_getLenLagerortGang(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenLagerortGang");
		public unsafe int AI_Einstellungen_getLenLagerortRegal(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenLagerortRegal");
		public unsafe int AI_Einstellungen_getLenLagerortFach(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenLagerortFach");
		public unsafe char AI_Einstellungen_getLagerortModus(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLagerortModus");
		public unsafe bool AI_Einstellungen_getWindowsInventur(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getWindowsInventur");
		public unsafe static bool Master24 => throw new NotImplementedException("AI_Einstellungen.Master24");
		public unsafe bool AI_Einstellungen_setWindowsInventur(CAI_Einstellungen* m_pEinstellungen, bool bWinInv) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setWindowsInventur");
		public unsafe bool AI_Einstellungen_setBilanzStichtag(CAI_Einstellungen* m_pEinstellungen, int iTag, int iMonat) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setBilanzStichtag");
		public unsafe int getBilanzStichtagDay(bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.getBilanzStichtagDay");
		public unsafe int getBilanzStichtagMonth(bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.getBilanzStichtagMonth");
		public unsafe void setBilanzStichtagDay(int value) => throw new NotImplementedException("AI_Einstellungen.setBilanzStichtagDay");
		public unsafe void setBilanzStichtagMonth(int value) => throw new NotImplementedException("AI_Einstellungen.setBilanzStichtagMonth");
		public unsafe int AI_Einstellungen_getMaxBilanzStichtagWarnung(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getMaxBilanzStichtagWarnung");
		public unsafe bool AI_Einstellungen_setMaxBilanzStichtagWarnung(CAI_Einstellungen* m_pEinstellungen, int iAnzTage) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setMaxBilanzStichtagWarnung");
		public unsafe int AI_Einstellungen_getInvBewSchema(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getInvBewSchema");
		public unsafe bool AI_Einstellungen_setInvBewSchema(CAI_Einstellungen* m_pEinstellungen, int iSchema) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setInvBewSchema");
		public unsafe bool AI_Einstellungen_getInvMisch(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getInvMisch");
		public unsafe bool AI_Einstellungen_setInvMisch(CAI_Einstellungen* m_pEinstellungen, bool bEkMisch) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setInvMisch");
		public unsafe double AI_Einstellungen_getInvRohG(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getInvRohG");
		public unsafe bool AI_Einstellungen_setInvRohG(CAI_Einstellungen* m_pEinstellungen, double dInvRohG) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setInvRohG");
		public unsafe int AI_Einstellungen_getReklTage(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getReklTage");
		public unsafe bool AI_Einstellungen_setReklTage(CAI_Einstellungen* m_pEinstellungen, int iReklTage) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setReklTage");
		public unsafe string[] getStockMngWVArten(bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.getStockMngWVArten");
		public unsafe int AI_Einstellungen_getStockMngDiffMakeWV(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getStockMngDiffMakeWV");
		public unsafe bool AI_Einstellungen_setStockMngDiffMakeWV(CAI_Einstellungen* m_pEinstellungen, int iModus) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setStockMngDiffMakeWV");
		public unsafe bool AI_Einstellungen_getStockMngDiffUmlWV(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getStockMngDiffUmlWV");
		public unsafe bool AI_Einstellungen_setStockMngDiffUmlWV(CAI_Einstellungen* m_pEinstellungen, bool bUmlagern) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setStockMngDiffUmlWV");
		public unsafe bool AI_Einstellungen_getStockMngDiffPrintWV(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getStockMngDiffPrintWV");
		public unsafe bool AI_Einstellungen_setStockMngDiffPrintWV(CAI_Einstellungen* m_pEinstellungen, bool bPrint) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setStockMngDiffPrintWV");
		public unsafe char* AI_Einstellungen_getStockMngBestKorrTxt(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getStockMngBestKorrTxt");
		public unsafe static bool ErmittleLandISO(string strLand, out string strISO, out string strLandText, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.ErmittleLandISO");
		public unsafe static bool ErmittleLandISO_Alpha2(string strLkz, out string strISO, out string strLandText, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.ErmittleLandISO_Alpha2");
		public unsafe static bool ErmittleLandISO_Alpha3(string strLkz, out string strISO, out string strLandText, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.ErmittleLandISO_Alpha3");
		public unsafe static string ErmittleLandAusISO(string strISO, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.ErmittleLandAusISO");
		public unsafe bool AI_Einstellungen_getGSAG(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getGSAG");
		public unsafe bool AI_Einstellungen_getZebraCH(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getZebraCH");
		public unsafe bool AI_Einstellungen_setZebraCH(CAI_Einstellungen* m_pEinstellungen, bool bZebraCH) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setZebraCH");
		public unsafe bool AI_Einstellungen_getSalamander(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSalamander");
		public unsafe bool AI_Einstellungen_setSalamander(CAI_Einstellungen* m_pEinstellungen, bool bSalamander) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setSalamander");
		public unsafe bool AI_Einstellungen_getOptica(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getOptica");
		public unsafe bool AI_Einstellungen_setOptica(CAI_Einstellungen* m_pEinstellungen, bool bOpticaSystem) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setOptica");
		public unsafe int AI_Einstellungen_getAbschlussJahr(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAbschlussJahr");
		public unsafe int AI_Einstellungen_getAbschlussMonat(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAbschlussMonat");
		/// <summary>
		/// The length of a customer number: the width of KUNDEN.NUMMER.
		/// </summary>
		public static int LenKundenNr => DBCode.DBGetFeldLen("KUNDEN", "NUMMER");
		/// <summary>
		/// The length of a staff number: the width of PERSONAL.NUMMER.
		/// </summary>
		public unsafe int AI_Einstellungen_getPersonalLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => DBCode.DBGetFeldLen("PERSONAL", "NUMMER");
		public unsafe int AI_Einstellungen_getArtikelLen(CAI_Einstellungen* m_pEinstellungen) => DBMem.GetMemInt("ARTIKNR.MEM", "A_GESLEN");
		public unsafe int AI_Einstellungen_getFilialLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getFilialLen");
		public unsafe int AI_Einstellungen_getFestBestellFiliale(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getFestBestellFiliale");
		public unsafe int AI_Einstellungen_getVersandFiliale(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVersandFiliale");
		public unsafe int AI_Einstellungen_getVersandLager(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVersandLager");
		public unsafe char* AI_Einstellungen_getSystemland(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSystemland");
		public unsafe char* AI_Einstellungen_getWaehrung(CAI_Einstellungen* m_pEinstellungen) => Nativ.Text(DBMem.GetMemStr("SYSTEM.MEM", "P_WAEHR").Trim());
		public unsafe bool AI_Einstellungen_getEVUS(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getEVUS");
		public unsafe bool AI_Einstellungen_getSammelArtikel(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSammelArtikel");
		public unsafe int AI_Einstellungen_getSammelFiliale(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSammelFiliale");
		public unsafe bool AI_Einstellungen_getRedProtFuehren(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getRedProtFuehren");
		public unsafe int AI_Einstellungen_getStation(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getStation");
		public unsafe char* AI_Einstellungen_getArtikelMaske(CAI_Einstellungen* m_pEinstellungen) => Nativ.Text(DBMem.GetMemStr("ARTIKNR.MEM", "A_MASKE"));
		public unsafe int AI_Einstellungen_getISWargrpLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => DBMem.GetMemInt("SYSTEM.MEM", "P_ISWARGRP");
		public unsafe int AI_Einstellungen_getISFarbeLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getISFarbeLen");
		public unsafe int AI_Einstellungen_getISMaterialLen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getISMaterialLen");
		public unsafe int AI_Einstellungen_getISMaxArtikel(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getISMaxArtikel");
		public unsafe bool AI_Einstellungen_getDispoDatum(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getDispoDatum");
		/// <summary>
		/// The standard VAT rate: K_SVER of KALK.MEM (0 when it is missing).
		/// </summary>
		public unsafe double AI_Einstellungen_getUmsatzSteuer1(CAI_Einstellungen* m_pEinstellungen, bool bRefresh)
		{
			double d = 0.0;
			return DBMem.GetMemDouble("KALK.MEM", "K_SVER", ref d) ? d : 0.0;
		}
		public unsafe double AI_Einstellungen_getUmsatzSteuer2(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getUmsatzSteuer2");
		public unsafe int AI_Einstellungen_getLenLiefNr(CAI_Einstellungen* m_pEinstellungen, bool bAusDatei) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenLiefNr");
		public unsafe int AI_Einstellungen_getLenWarenGrpNr(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenWarenGrpNr");
		public unsafe int AI_Einstellungen_getLenEASWarenGrpNr(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenEASWarenGrpNr");
		public unsafe int AI_Einstellungen_getLenFarbNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenFarbNr");
		public unsafe int AI_Einstellungen_getAnzFarben(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzFarben");
		public unsafe int AI_Einstellungen_getLenSaisonNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenSaisonNr");
		public unsafe int AI_Einstellungen_getAnzSaisons(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzSaisons");
		public unsafe int AI_Einstellungen_getLenArtikelArtenNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenArtikelArtenNr");
		public unsafe int AI_Einstellungen_getAnzArtikelArten(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzArtikelArten");
		public unsafe int AI_Einstellungen_getLenFormNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenFormNr");
		public unsafe int AI_Einstellungen_getAnzFormen(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzFormen");
		public unsafe int AI_Einstellungen_getAnzGroessengang(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzGroessengang");
		public unsafe int AI_Einstellungen_getLenMaterialNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenMaterialNr");
		public unsafe int AI_Einstellungen_getAnzMaterial(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzMaterial");
		public unsafe int AI_Einstellungen_getLenPreisklNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenPreisklNr");
		public unsafe int AI_Einstellungen_getAnzPreisklassen(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzPreisklassen");
		public unsafe int AI_Einstellungen_getAnzVertSchl(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzVertSchl");
		public unsafe int AI_Einstellungen_getLenWeiteNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenWeiteNr");
		public unsafe int AI_Einstellungen_getAnzWeiten(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzWeiten");
		public unsafe int AI_Einstellungen_getLenZielgrpNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenZielgrpNr");
		public unsafe int AI_Einstellungen_getLenKassenNr(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getLenKassenNr");
		public unsafe int AI_Einstellungen_getMaxAnzFilialen(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getMaxAnzFilialen");
		public unsafe bool AI_Einstellungen_getVirtuellBestandVersand(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVirtuellBestandVersand");
		public unsafe bool AI_Einstellungen_getVirtuellBestandVersandAnforderung(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVirtuellBestandVersandAnforderung");
		public unsafe bool AI_Einstellungen_getVirtuellBestandKundenauswahl(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVirtuellBestandKundenauswahl");
		public unsafe bool AI_Einstellungen_getVirtuellBestandOnlineVerkauf(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVirtuellBestandOnlineVerkauf");
		public unsafe bool AI_Einstellungen_getVirtuellBestandOnlineWE(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVirtuellBestandOnlineWE");
		public unsafe bool AI_Einstellungen_getVirtuellBestandOnlineWV(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVirtuellBestandOnlineWV");
		public unsafe bool AI_Einstellungen_getVirtuellBestandAnforderungen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getVirtuellBestandAnforderungen");
		public unsafe bool AI_Einstellungen_getClearingCenterExport(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getClearingCenterExport");
		public unsafe bool AI_Einstellungen_getHTMLShopText(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getHTMLShopText");
		public unsafe bool AI_Einstellungen_setHTMLShopText(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setHTMLShopText");
		public unsafe bool AI_Einstellungen_getBLACKOUT(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getBLACKOUT");
		public unsafe bool AI_Einstellungen_setBLACKOUT(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setBLACKOUT");
		public unsafe int AI_Einstellungen_getMaxILNLieferanten(CAI_Einstellungen* m_pEinstellungen, bool bRefresh, bool bLizenz) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getMaxILNLieferanten");
		public unsafe bool AI_Einstellungen_setMaxILNLieferanten(CAI_Einstellungen* m_pEinstellungen, int iWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setMaxILNLieferanten");
		public unsafe bool AI_Einstellungen_getUniversalImport(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getUniversalImport");
		public unsafe bool AI_Einstellungen_setUniversalImport(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setUniversalImport");
		public unsafe bool AI_Einstellungen_getUniversalImportECC(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getUniversalImportECC");
		public unsafe bool AI_Einstellungen_setUniversalImportECC(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setUniversalImportECC");
		public unsafe bool AI_Einstellungen_getUniversalImportDCC(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getUniversalImportDCC");
		public unsafe bool AI_Einstellungen_setUniversalImportDCC(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setUniversalImportDCC");
		public unsafe bool AI_Einstellungen_getUniversalImportDCCviaSPoCC(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getUniversalImportDCCviaSPoCC");
		public unsafe bool AI_Einstellungen_setUniversalImportDCCviaSPoCC(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setUniversalImportDCCviaSPoCC");
		public unsafe bool AI_Einstellungen_getUniversalImportSPoCC(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getUniversalImportSPoCC");
		public unsafe bool AI_Einstellungen_setUniversalImportSPoCC(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setUniversalImportSPoCC");
		public unsafe bool AI_Einstellungen_getSPoCCGGBestimmen(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCGGBestimmen");
		public unsafe bool AI_Einstellungen_setSPoCCGGBestimmen(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setSPoCCGGBestimmen");
		public unsafe bool AI_Einstellungen_getSPoCCArtikelEingabe(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCArtikelEingabe");
		public unsafe bool AI_Einstellungen_setSPoCCArtikelEingabe(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setSPoCCArtikelEingabe");
		public unsafe int AI_Einstellungen_getSPoCCVorschauQualitaet(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCVorschauQualitaet");
		public unsafe bool AI_Einstellungen_setSPoCCVorschauQualitaet(CAI_Einstellungen* m_pEinstellungen, int iWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setSPoCCVorschauQualitaet");
		public unsafe bool AI_Einstellungen_getSPoCCWWSBildVerwenden(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCWWSBildVerwenden");
		public unsafe bool AI_Einstellungen_setSPoCCWWSBildVerwenden(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setSPoCCWWSBildVerwenden");
		public unsafe bool AI_Einstellungen_getSPoCCBilderUeberschreiben(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBilderUeberschreiben");
		public unsafe bool AI_Einstellungen_setSPoCCBilderUeberschreiben(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setSPoCCBilderUeberschreiben");
		public unsafe bool AI_Einstellungen_getAnzeigeHerstellerbestand(CAI_Einstellungen* m_pEinstellungen, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getAnzeigeHerstellerbestand");
		public unsafe bool AI_Einstellungen_setAnzeigeHerstellerbestand(CAI_Einstellungen* m_pEinstellungen, bool bWert) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_setAnzeigeHerstellerbestand");
		public unsafe static string[] getSPoCCBildAufgabeDieseBilder(int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.getSPoCCBildAufgabeDieseBilder");
		public unsafe static string[] getSPoCCBildAufgabeZuordnungen(int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.getSPoCCBildAufgabeZuordnungen");
		public unsafe char* AI_Einstellungen_getSPoCCBildAufgabeName(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeName");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeZuordnen(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeZuordnen");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeAktiv(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeAktiv");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeEinzelBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeEinzelBilder");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeAlleBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeAlleBilder");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeGewaehlteBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeGewaehlteBilder");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeRest1zu1(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeRest1zu1");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeNameBasisArtikelNr(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeNameBasisArtikelNr");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeNameBasisIArtNr(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeNameBasisIArtNr");
		public unsafe char* AI_Einstellungen_getSPoCCBildAufgabeZielEinzelBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeZielEinzelBilder");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeZipEinzelBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeZipEinzelBilder");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabe360GradBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabe360GradBilder");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeNuriShopBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeNuriShopBilder");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeNurAktiveArtikelBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeNurAktiveArtikelBilder");
		public unsafe char* AI_Einstellungen_getSPoCCBildAufgabeZiel360GradBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeZiel360GradBilder");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeZip360GradBilder(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeZip360GradBilder");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeBildNameIstZipName(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeBildNameIstZipName");
		public unsafe bool AI_Einstellungen_getSPoCCBildAufgabeAufgabeNameIstZipName(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeAufgabeNameIstZipName");
		public unsafe char* AI_Einstellungen_getSPoCCBildAufgabe(CAI_Einstellungen* m_pEinstellungen, int iAufgabeNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabe");
		public unsafe int AI_Einstellungen_getSPoCCBildAufgabeAnzahlAktiv(CAI_Einstellungen* m_pEinstellungen) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeAnzahlAktiv");
		public unsafe int AI_Einstellungen_getSPoCCBildAufgabeNr(CAI_Einstellungen* m_pEinstellungen, int iAufgabePositionInVector) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildAufgabeNr");
		public unsafe char* AI_Einstellungen_getSPoCCBildZielName(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielName");
		public unsafe char* AI_Einstellungen_getSPoCCBildZielTypTxt(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielTypTxt");
		public unsafe bool AI_Einstellungen_getSPoCCBildZielFTP(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielFTP");
		public unsafe bool AI_Einstellungen_getSPoCCBildZielOrdner(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielOrdner");
		public unsafe char* AI_Einstellungen_getSPoCCBildZielURL(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielURL");
		public unsafe char* AI_Einstellungen_getSPoCCBildZielUser(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielUser");
		public unsafe char* AI_Einstellungen_getSPoCCBildZielPasswort(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielPasswort");
		public unsafe char* AI_Einstellungen_getSPoCCBildZielZielFTP(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielZielFTP");
		public unsafe char* AI_Einstellungen_getSPoCCBildZielFingerprint(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielFingerprint");
		public unsafe int AI_Einstellungen_getSPoCCBildZielUebertragungsArt(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielUebertragungsArt");
		public unsafe int AI_Einstellungen_getSPoCCBildZielPort(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielPort");
		public unsafe bool AI_Einstellungen_getSPoCCBildZielPassiv(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielPassiv");
		public unsafe char* AI_Einstellungen_getSPoCCBildZielZielOrdner(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielZielOrdner");
		public unsafe static bool VersandImportNr => throw new NotImplementedException("AI_Einstellungen.VersandImportNr");
		public unsafe static int VersandEtiDruck => throw new NotImplementedException("AI_Einstellungen.VersandEtiDruck");
		public unsafe static bool VersandErwRab => throw new NotImplementedException("AI_Einstellungen.VersandErwRab");
		public unsafe bool AI_Einstellungen_getSPoCCBildZielZipOrdner(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielZipOrdner");
		public unsafe char* AI_Einstellungen_getSPoCCBildZiel(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZiel");
		public unsafe char* AI_Einstellungen_getSPoCCBildZielNameErgaenzen(CAI_Einstellungen* m_pEinstellungen, int iZielNr, bool bRefresh) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielNameErgaenzen");
		public unsafe int AI_Einstellungen_getSPoCCBildZielNr(CAI_Einstellungen* m_pEinstellungen, int iZielPositionInVector) => throw new NotImplementedException("AI_Einstellungen.AI_Einstellungen_getSPoCCBildZielNr");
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
		public unsafe static bool istEU_Land(string strSysLand) => throw new NotImplementedException("AI_Einstellungen.istEU_Land");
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
		}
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
		public unsafe static string[] getEinheiten() => throw new NotImplementedException("AI_Einstellungen.getEinheiten");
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
