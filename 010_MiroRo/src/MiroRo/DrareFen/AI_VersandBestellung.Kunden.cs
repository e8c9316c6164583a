using System;
using TaldeVik;
using MiroRo.Basisdaten;
using MiroRo.Kunden;
using MiroRo.Misc;

namespace MiroRo.DrareFen
{
	public partial class AI_VersandBestellung : MDL_WrapperBase
	{
		public static long update(int lPersonal, AI_Kunde Kunde, AI_Kunde.STRUCT_BV bankv, int lIShopId, STRUC_DOKUMENT BestKopf, STRUC_DOKUMENT_POS[] vPos, string strUmlagerFiliale)
		{
			DBDatei vskBest = null;
			DBDatei vspBest = null;
			DBDatei vsAmazon = null;
			AI_DrareFen shop = null;
			AI_VersandBestellung bestellung = null;
			AI_Einstellungen einstellungen = null;
			bool importNr = AI_Einstellungen.VersandImportNr;
			bool ohneShopPruefung = BestKopf.iImportTyp == 201;
			long result;
			try
			{
				einstellungen = new AI_Einstellungen();
				long linfo = 0L;
				long nummer = 0L;
				vskBest = new DBDatei("VSK_BEST");
				vspBest = new DBDatei("VSP_BEST");
				vsAmazon = new DBDatei("VSAMAZON");
				if (!vskBest.isValid() || !vspBest.isValid() || !vsAmazon.isValid())
				{
					linfo = -3L;
				}
				else
				{
					bool weiter = ohneShopPruefung;
					if (!ohneShopPruefung)
					{
						shop = new AI_DrareFen(lIShopId);
						if (shop.istGueltig())
						{
							weiter = true;
						}
						else
						{
							linfo = -4L;
							weiter = false;
						}
					}
					if (weiter)
					{
						vskBest.select("VSK_BN");
						vspBest.select("VSP_BNP");
						vsAmazon.select("VSAMAZON");
						string shopPrefix = lIShopId.ToString("D03");
						string bestNr = null;
						string format = null;
						bool gefunden = false;
						try
						{
							nummer = Convert.ToInt64(BestKopf.strNummer);
						}
						catch (Exception)
						{
							nummer = 0L;
						}
						if (nummer > 0)
						{
							if (importNr)
							{
								linfo = nummer;
								if (BestKopf.strNummer != null && BestKopf.strNummer.Trim().Length >= 7)
								{
									format = $"{{0:D0{vskBest.GetFeldLen("BESTNR")}}}";
									bestNr = string.Format(format, linfo);
									if (vskBest.HISSeek(bestNr) == DBCode.__r4success)
									{
										gefunden = true;
									}
								}
								else
								{
									long maxNr = (long)Module1.pow(10.0, vskBest.GetFeldLen("BESTNR") - 3) - 1;
									if (linfo > maxNr)
									{
										long shopNr = linfo / (maxNr + 1);
										if (shopNr == lIShopId)
										{
											format = $"{{0:D0{vskBest.GetFeldLen("BESTNR")}}}";
											bestNr = string.Format(format, linfo);
											if (vskBest.HISSeek(bestNr) == DBCode.__r4success)
											{
												gefunden = true;
											}
										}
									}
									else
									{
										format = $"{{0:D0{vskBest.GetFeldLen("BESTNR") - 3}}}";
										bestNr = string.Format(format, linfo);
										if (vskBest.HISSeek(shopPrefix + bestNr) == DBCode.__r4success)
										{
											gefunden = true;
											bestNr = vskBest.GetStr("BESTNR");
											linfo = vskBest.GetInt64("BESTNR");
										}
									}
								}
							}
							else
							{
								format = $"{{0:D0{vskBest.GetFeldLen("REFSHOP") - 3}}}";
								string refShop = string.Format(format, nummer);
								vskBest.select("VSK_BREF");
								if (vskBest.HISSeek(shopPrefix + refShop) == DBCode.__r4success)
								{
									gefunden = true;
									bestNr = vskBest.GetStr("BESTNR");
								}
								vskBest.select("VSK_BN");
							}
						}
						else if (BestKopf.iFremdIDTyp > 0 && BestKopf.strFremdID != null && BestKopf.strFremdID != string.Empty)
						{
							vsAmazon.select("VSAMZFID");
							format = $"{{0:D0{vsAmazon.GetFeldLen("FREMDIDTYP")}}}";
							string fremdSchluessel = string.Format(format, BestKopf.iFremdIDTyp) + BestKopf.strFremdID;
							if (vsAmazon.HISHartSeek(fremdSchluessel) == DBCode.__r4success && vskBest.HISSeek(vsAmazon.GetStr("BESTNR")) == DBCode.__r4success)
							{
								bestNr = vskBest.GetStr("BESTNR");
								linfo = vskBest.GetInt64("BESTNR");
								gefunden = true;
							}
							vsAmazon.select("VSAMAZON");
						}
						if (!gefunden)
						{
							linfo = -2L;
						}
						else
						{
							for (int i = 0; i < vPos.Length; i++)
							{
								if (vPos[i].strUpdate == null)
								{
									continue;
								}
								if ("RB".CompareTo(vPos[i].strUpdate) == 0)
								{
									if (vspBest.HISSeek(bestNr + vPos[i].strNummer) != DBCode.__r4success)
									{
										linfo = -6L;
										break;
									}
									int status = vspBest.GetInt("STATUS");
									if (status == STATUS_BESTPOS_VERSANDT || status == STATUS_BESTPOS_TEILWEISE_RETOURNIERT)
									{
										int menge = vPos[i].iMenge;
										if (vspBest.GetInt("BEST_MENGE") - vspBest.GetInt("RETOUR_ANZ") < menge)
										{
											menge = vspBest.GetInt("BEST_MENGE") - vspBest.GetInt("RETOUR_ANZ");
										}
										if (bestellung == null)
										{
											bestellung = new AI_VersandBestellung(bestNr);
										}
										if (!bestellung.IstPersistent())
										{
											linfo = -6L;
											break;
										}
										bool storniert = false;
										if (AI_Einstellungen.Master24)
										{
											string filialeNr = "";
											string filialeKuerzel = vspBest.GetTrim("FILIALE");
											if (filialeKuerzel.Length > 0)
											{
												AI_Filiale filiale = AI_Filiale.getObject(filialeKuerzel);
												if (filiale.istGueltig())
												{
													filialeNr = AI_Filiale.getFilialeAusOrHaendlerFil(filiale.getFirma(), strUmlagerFiliale);
												}
											}
											int isrueckgabe = AI_Einstellungen.VersandEtiDruck > 0 ? 1 : 0;
											storniert = bestellung.stornierePositionOR(filialeNr, vspBest.GetInt("POS"), lPersonal.ToString(), menge, isrueckgabe);
										}
										else
										{
											string umlagerFiliale = null;
											if (strUmlagerFiliale != null && strUmlagerFiliale.Trim().Length > 0)
											{
												AI_Filiale filiale2 = AI_Filiale.getObject(strUmlagerFiliale);
												if (filiale2.istGueltig())
												{
													umlagerFiliale = filiale2.getNummer().Trim();
												}
											}
											if (umlagerFiliale != null)
											{
												int isrueckgabe2 = AI_Einstellungen.VersandEtiDruck > 0 ? 1 : 0;
												storniert = bestellung.stornierePositionOR(umlagerFiliale, vspBest.GetInt("POS"), lPersonal.ToString(), menge, isrueckgabe2);
											}
											else
											{
												int isrueckgabe3 = AI_Einstellungen.VersandEtiDruck > 0 ? 1 : 0;
												storniert = bestellung.stornierePosition(vspBest.GetStr("POS"), lPersonal.ToString(), menge, isrueckgabe3);
											}
										}
										if (!storniert)
										{
											linfo = -1L;
											break;
										}
										bestellung.aktualisiereBestStatus();
										if (AI_Einstellungen.dorraTor)
										{
											bestellung.sendeStatusMeldung(StatusTrigger_RetoureImStapel, true);
										}
										if (AI_Einstellungen.VersandErwRab)
										{
											try
											{
												AI_VersandBestellungCS.korrigiereNachlass(bestellung.getBestNr(), vspBest.GetStr("POS"));
											}
											catch (Exception ex)
											{
												DBCode.Write_Prot("Fehler bei der Neuberechnung/-verbuchung der Verkäufe.");
												DBCode.Write_Prot(ex.Message);
												throw;
											}
										}
									}
								}
								else if ("R".CompareTo(vPos[i].strUpdate) == 0 || "S".CompareTo(vPos[i].strUpdate) == 0)
								{
									bool istRetoure = "R".CompareTo(vPos[i].strUpdate) == 0;
									int restMenge = vPos[i].iMenge;
									if (vPos[i].strFremdID != null && vPos[i].strFremdID.Trim().Length > 0)
									{
										if (vsAmazon.HISSeek(bestNr) == DBCode.__r4success)
										{
											do
											{
												if (vsAmazon.GetStr("FREMDIDPOS").Trim().CompareTo(vPos[i].strFremdID.Trim()) == 0)
												{
													if (vspBest.HISSeek(bestNr + vsAmazon.GetStr("BESTPOS")) != DBCode.__r4success)
													{
														linfo = -6L;
														break;
													}
													int status = vspBest.GetInt("STATUS");
													if (status == STATUS_BESTPOS_VERSANDT || status == STATUS_BESTPOS_TEILWEISE_RETOURNIERT || !istRetoure)
													{
														int menge = restMenge;
														if (istRetoure && vspBest.GetInt("BEST_MENGE") - vspBest.GetInt("RETOUR_ANZ") < menge)
														{
															menge = vspBest.GetInt("BEST_MENGE") - vspBest.GetInt("RETOUR_ANZ");
														}
														if (bestellung == null)
														{
															bestellung = new AI_VersandBestellung(bestNr);
														}
														if (!bestellung.IstPersistent())
														{
															linfo = -6L;
															break;
														}
														if (istRetoure)
														{
															int rueckgabe = AI_Einstellungen.VersandEtiDruck > 0 ? 1 : 0;
															if (!bestellung.stornierePosition(vspBest.GetStr("POS"), lPersonal.ToString(), menge, rueckgabe))
															{
																linfo = -1L;
																break;
															}
														}
														else
														{
															int rueckgabe2 = AI_Einstellungen.VersandEtiDruck > 0 ? 1 : 0;
															if (!bestellung.stornierePosition(2, vspBest.GetStr("POS"), lPersonal.ToString(), menge, rueckgabe2))
															{
																linfo = -1L;
																break;
															}
														}
														bestellung.aktualisiereBestStatus();
														restMenge -= menge;
														vspBest.refresh();
														if (AI_Einstellungen.VersandErwRab)
														{
															try
															{
																AI_VersandBestellungCS.korrigiereNachlass(bestellung.getBestNr(), vspBest.GetStr("POS"));
															}
															catch (Exception ex2)
															{
																DBCode.Write_Prot("Fehler bei der Neuberechnung/-verbuchung der Verkäufe.");
																DBCode.Write_Prot(ex2.Message);
																throw;
															}
														}
													}
												}
												if (linfo < 0)
												{
													break;
												}
												if (restMenge <= 0)
												{
													break;
												}
												vsAmazon.HISSkip();
											}
											while (!vsAmazon.eof() && bestNr.CompareTo(vsAmazon.GetStr("BESTNR")) == 0);
										}
									}
									else
									{
										if (vspBest.HISSeek(bestNr) != DBCode.__r4success)
										{
											linfo = -6L;
											break;
										}
										string iartNr = null;
										string artikelNr = null;
										if (vPos[i].strIartNr != null && vPos[i].strIartNr.Trim().Length > 0)
										{
											string iartFormat = $"{{0:D0{vspBest.GetFeldLen("IARTNR")}}}";
											iartNr = string.Format(iartFormat, Convert.ToInt32(vPos[i].strIartNr.Trim()));
										}
										else if (vPos[i].strArtikelNr != null && vPos[i].strArtikelNr.Trim().Length > 0)
										{
											artikelNr = vPos[i].strArtikelNr.Trim();
										}
										if (iartNr != null || artikelNr != null)
										{
											do
											{
												int menge = restMenge;
												bool passt = false;
												if (iartNr != null)
												{
													passt = string.Compare(iartNr, vspBest.GetStr("IARTNR")) == 0;
												}
												else
												{
													passt = string.Compare(artikelNr, DBCode.fabtrim(vspBest.GetStr("ARTIKEL_NR"))) == 0;
												}
												if (passt)
												{
													passt = false;
													int status = vspBest.GetInt("STATUS");
													if (status == STATUS_BESTPOS_VERSANDT || status == STATUS_BESTPOS_TEILWEISE_RETOURNIERT)
													{
														if (vPos[i].iGroePos > 0)
														{
															if (vPos[i].iGroePos == vspBest.GetInt("GROEPOS"))
															{
																passt = true;
															}
														}
														else if (vPos[i].strGroesse != null && vPos[i].strGroesse.Trim().Length > 0 && string.Compare(vPos[i].strGroesse.Trim(), vspBest.GetStr("GROESSE").Trim()) == 0)
														{
															passt = true;
														}
													}
												}
												if (passt)
												{
													passt = false;
													if (vspBest.GetInt("BEST_MENGE") - vspBest.GetInt("RETOUR_ANZ") < menge)
													{
														menge = vspBest.GetInt("BEST_MENGE") - vspBest.GetInt("RETOUR_ANZ");
													}
													if (menge > 0)
													{
														passt = true;
													}
												}
												if (passt)
												{
													if (bestellung == null)
													{
														bestellung = new AI_VersandBestellung(bestNr);
													}
													if (!bestellung.IstPersistent())
													{
														linfo = -6L;
														break;
													}
													int rueckgabe3 = AI_Einstellungen.VersandEtiDruck > 0 ? 1 : 0;
													if (!bestellung.stornierePosition(vspBest.GetStr("POS"), lPersonal.ToString(), menge, rueckgabe3))
													{
														linfo = -1L;
														break;
													}
													bestellung.aktualisiereBestStatus();
													restMenge -= menge;
													vspBest.refresh();
													if (AI_Einstellungen.VersandErwRab)
													{
														try
														{
															AI_VersandBestellungCS.korrigiereNachlass(bestellung.getBestNr(), vspBest.GetStr("POS"));
														}
														catch (Exception ex3)
														{
															DBCode.Write_Prot("Fehler bei der Neuberechnung/-verbuchung der Verkäufe.");
															DBCode.Write_Prot(ex3.Message);
															throw;
														}
													}
												}
												if (restMenge <= 0)
												{
													break;
												}
												vspBest.HISSkip();
											}
											while (bestNr.CompareTo(vspBest.GetStr("BESTNR")) == 0);
										}
									}
								}
								if (linfo < 0)
								{
									break;
								}
							}
						}
					}
				}
				if (vskBest != null)
				{
					if (vskBest.isValid())
					{
						vskBest.close();
					}
					vskBest.Dispose();
					vskBest = null;
				}
				if (vspBest != null)
				{
					if (vspBest.isValid())
					{
						vspBest.close();
					}
					vspBest.Dispose();
					vspBest = null;
				}
				if (vsAmazon != null)
				{
					if (vsAmazon.isValid())
					{
						vsAmazon.close();
					}
					vsAmazon.Dispose();
					vsAmazon = null;
				}
				if (bestellung != null)
				{
					bestellung.Dispose();
					bestellung = null;
				}
				if (shop != null)
				{
					shop.Dispose();
					shop = null;
				}
				if (einstellungen != null)
				{
					einstellungen.Dispose();
					einstellungen = null;
				}
				result = linfo;
			}
			catch (Exception)
			{
				bestellung?.Dispose();
				shop?.Dispose();
				einstellungen?.Dispose();
				if (vsAmazon != null)
				{
					if (vsAmazon.isValid())
					{
						vsAmazon.close();
					}
					vsAmazon.Dispose();
				}
				if (vskBest != null)
				{
					if (vskBest.isValid())
					{
						vskBest.close();
					}
					vskBest.Dispose();
				}
				if (vspBest != null)
				{
					if (vspBest.isValid())
					{
						vspBest.close();
					}
					vspBest.Dispose();
				}
				throw;
			}
			return result;
		}

		public static long updateKunde(string strBestNr, AI_Kunde Kunde, AI_Kunde.STRUCT_BV bankv, STRUC_DOKUMENT BestKopf)
		{
			DBDatei vskBest = null;
			DBDatei vsKunden = null;
			long result;
			try
			{
				long linfo = 0L;
				vskBest = new DBDatei("VSK_BEST");
				vsKunden = new DBDatei("VSKUNDEN");
				if (vskBest.isValid() && vsKunden.isValid())
				{
					vskBest.select("VSK_BN");
					vsKunden.select("VSKUNBNR");
					vskBest.SetAutoAZ(false);
					vsKunden.SetAutoAZ(false);
					string format = $"{{0:D0{vskBest.GetFeldLen("KUND_NR")}}}";
					if (vskBest.HISHartSeek(strBestNr) == DBCode.__r4success)
					{
						linfo = vskBest.GetInt64("BESTNR");
						if (vskBest.HISLock())
						{
							string lieferAdr = (BestKopf.bLieferanschriftVerwenden ? "J" : "N");
							vskBest.Put("LIEFERADR", lieferAdr);
							if (Kunde.istGueltig())
							{
								vskBest.Put("KUND_NR", string.Format(format, Convert.ToInt32(Kunde.getNummer())));
							}
							else
							{
								vskBest.Put("KUND_NR", string.Empty);
							}
							vskBest.SchreibeAZ();
							vskBest.unlock();
							if (vsKunden.HISHartSeek(strBestNr) == DBCode.__r4success)
							{
								if (vsKunden.HISLock())
								{
									if (Kunde.istGueltig())
									{
										vsKunden.LoeschSatz();
									}
									else
									{
										schreibeVSKUNDEN(Kunde, bankv, vsKunden, BestKopf);
										vsKunden.SchreibeAZ();
									}
									vsKunden.unlock();
								}
								else
								{
									linfo = -1L;
								}
							}
							else if (!Kunde.istGueltig())
							{
								if (vsKunden.NeuAppend() == DBCode.__r4success && vsKunden.HISLock())
								{
									vsKunden.Put("BESTNR", vskBest.GetStr("BESTNR"));
									if (BestKopf.strKundennummer != null && BestKopf.strKundennummer.Length > 0)
									{
										vsKunden.Put("REFSHOP", BestKopf.strKundennummer);
									}
									schreibeVSKUNDEN(Kunde, bankv, vsKunden, BestKopf);
									vsKunden.SchreibeAZ();
									vsKunden.unlock();
								}
								else
								{
									linfo = -1L;
								}
							}
						}
						else
						{
							linfo = -1L;
						}
					}
					else
					{
						linfo = -2L;
					}
				}
				else
				{
					linfo = -3L;
				}
				if (vskBest != null)
				{
					if (vskBest.isValid())
					{
						vskBest.close();
					}
					vskBest.Dispose();
					vskBest = null;
				}
				if (vsKunden != null)
				{
					if (vsKunden.isValid())
					{
						vsKunden.close();
					}
					vsKunden.Dispose();
					vsKunden = null;
				}
				result = linfo;
			}
			catch (Exception)
			{
				if (vskBest != null)
				{
					if (vskBest.isValid())
					{
						vskBest.close();
					}
					vskBest.Dispose();
				}
				if (vsKunden != null)
				{
					if (vsKunden.isValid())
					{
						vsKunden.close();
					}
					vsKunden.Dispose();
				}
				throw;
			}
			return result;
		}

		private static void schreibeVSKUNDEN(AI_Kunde Kunde, AI_Kunde.STRUCT_BV bankv, DBDatei VSKUNDEN, STRUC_DOKUMENT BestKopf)
		{
			VSKUNDEN.Put("Anrede", Kunde.getAnrede(bSetUtf8: false));
			VSKUNDEN.Put("Firma", Kunde.getFirma(bSetUtf8: false));
			VSKUNDEN.Put("NAME1", Kunde.getName1(bSetUtf8: false));
			VSKUNDEN.Put("NAME2", Kunde.getName2(bSetUtf8: false));
			VSKUNDEN.Put("Zusatz", Kunde.getZusatz(bSetUtf8: false));
			VSKUNDEN.Put("Strasse", Kunde.getStrasse(bSetUtf8: false));
			VSKUNDEN.Put("PLZ", Kunde.getPLZ(bSetUtf8: false));
			VSKUNDEN.Put("ORT", Kunde.getOrt(bSetUtf8: false));
			VSKUNDEN.Put("LAND", Kunde.getLand(bSetUtf8: false));
			VSKUNDEN.Put("GESCHLECHT", Kunde.getGeschlecht(bSetUtf8: false));
			VSKUNDEN.Put("GEBDATUM", Kunde.getGebDatum(bSetUtf8: false));
			VSKUNDEN.Put("Telefon1", Kunde.getTelefon1(bSetUtf8: false));
			VSKUNDEN.Put("MobilTel", Kunde.getMobilTel(bSetUtf8: false));
			VSKUNDEN.Put("Email", Kunde.getEmail(bSetUtf8: false));
			VSKUNDEN.Put("Telefax", Kunde.getTelefax(bSetUtf8: false));
			VSKUNDEN.Put("USTID", Kunde.getUSTID(bSetUtf8: false));
			if (bankv.strKreditInstitut != null)
			{
				VSKUNDEN.Put("Kred_Inst", bankv.strKreditInstitut);
			}
			if (bankv.strBLZ != null)
			{
				VSKUNDEN.Put("BLZ", bankv.strBLZ);
			}
			if (bankv.strKontoNr != null)
			{
				VSKUNDEN.Put("KONTO", bankv.strKontoNr);
			}
			if (bankv.strBIC != null)
			{
				VSKUNDEN.Put("SWIFT_BIC", bankv.strBIC);
			}
			if (bankv.strIBAN != null)
			{
				VSKUNDEN.Put("IBAN", bankv.strIBAN);
			}
			if (bankv.strKontoInhaber != null)
			{
				VSKUNDEN.Put("KNT_INHAB", bankv.strKontoInhaber);
			}
			VSKUNDEN.Put("ANREDEL", Kunde.getAnredeL(bSetUtf8: false));
			VSKUNDEN.Put("LFIRMA", Kunde.getFirmaL(bSetUtf8: false));
			VSKUNDEN.Put("NAME1L", Kunde.getName1L(bSetUtf8: false));
			VSKUNDEN.Put("NAME2L", Kunde.getName2L(bSetUtf8: false));
			VSKUNDEN.Put("ZusatzL", Kunde.getZusatzL(bSetUtf8: false));
			VSKUNDEN.Put("StrasseL", Kunde.getStrasseL(bSetUtf8: false));
			VSKUNDEN.Put("PLZL", Kunde.getPLZL(bSetUtf8: false));
			VSKUNDEN.Put("ORTL", Kunde.getOrtL(bSetUtf8: false));
			VSKUNDEN.Put("LANDL", Kunde.getLandL(bSetUtf8: false));
			VSKUNDEN.Put("TelefonL", Kunde.getTelefon1L(bSetUtf8: false));
			VSKUNDEN.Put("MobilTelL", Kunde.getMobilTelL(bSetUtf8: false));
			VSKUNDEN.Put("EmailL", Kunde.getEmailL(bSetUtf8: false));
			VSKUNDEN.Put("BEMERK1", Kunde.getBemerk(1, bSetUtf8: false));
			VSKUNDEN.Put("BEMERK2", Kunde.getBemerk(2, bSetUtf8: false));
			VSKUNDEN.Put("BEMERK3", Kunde.getBemerk(3, bSetUtf8: false));
			VSKUNDEN.Put("BEMERK4", Kunde.getBemerk(4, bSetUtf8: false));
			VSKUNDEN.Put("BEMERK5", Kunde.getBemerk(5, bSetUtf8: false));
			VSKUNDEN.Put("VERGESSEN", Kunde.getVergessen(bSetUtf8: false));
			if (BestKopf.structDSGVO.strZugestimmt != null && BestKopf.structDSGVO.strZugestimmt.Trim().Length > 0)
			{
				VSKUNDEN.Put("ZUELDATVER", BestKopf.structDSGVO.strZugestimmt);
			}
			if (BestKopf.structDSGVO.strPost != null && BestKopf.structDSGVO.strPost.Trim().Length > 0)
			{
				VSKUNDEN.Put("DSGVO_POST", BestKopf.structDSGVO.strPost);
			}
			if (BestKopf.structDSGVO.strEmail != null && BestKopf.structDSGVO.strEmail.Trim().Length > 0)
			{
				VSKUNDEN.Put("DSGVO_MAIL", BestKopf.structDSGVO.strEmail);
			}
			if (BestKopf.structDSGVO.strSMS != null && BestKopf.structDSGVO.strSMS.Trim().Length > 0)
			{
				VSKUNDEN.Put("DSGVO_SMS", BestKopf.structDSGVO.strSMS);
			}
			if (BestKopf.structDSGVO.strTelefon != null && BestKopf.structDSGVO.strTelefon.Trim().Length > 0)
			{
				VSKUNDEN.Put("DSGVO_FON", BestKopf.structDSGVO.strTelefon);
			}
			if (BestKopf.structDSGVO.strUserDef1 != null && BestKopf.structDSGVO.strUserDef1.Trim().Length > 0)
			{
				VSKUNDEN.Put("DSGVO_USR1", BestKopf.structDSGVO.strUserDef1);
			}
			if (BestKopf.structDSGVO.strUserDef2 != null && BestKopf.structDSGVO.strUserDef2.Trim().Length > 0)
			{
				VSKUNDEN.Put("DSGVO_USR2", BestKopf.structDSGVO.strUserDef2);
			}
			if (BestKopf.structDSGVO.strUserDef3 != null && BestKopf.structDSGVO.strUserDef3.Trim().Length > 0)
			{
				VSKUNDEN.Put("DSGVO_USR3", BestKopf.structDSGVO.strUserDef3);
			}
			if (BestKopf.structDSGVO.strUserDef4 != null && BestKopf.structDSGVO.strUserDef4.Trim().Length > 0)
			{
				VSKUNDEN.Put("DSGVO_USR4", BestKopf.structDSGVO.strUserDef4);
			}
			if (BestKopf.structDSGVO.strUserDef5 != null && BestKopf.structDSGVO.strUserDef5.Trim().Length > 0)
			{
				VSKUNDEN.Put("DSGVO_USR5", BestKopf.structDSGVO.strUserDef5);
			}
			if (BestKopf.structDSGVO.strUserDef6 != null && BestKopf.structDSGVO.strUserDef6.Trim().Length > 0)
			{
				VSKUNDEN.Put("DSGVO_USR6", BestKopf.structDSGVO.strUserDef6);
			}
			if (IstDalnoRa || AI_Einstellungen.Zalnenia24)
			{
				if (BestKopf.strBemerkungIntern.Trim().CompareTo("10") == 0)
				{
					VSKUNDEN.Put("MERKMAL2", 2);
				}
				else if (BestKopf.strBemerkungIntern.Trim().CompareTo("12") == 0)
				{
					VSKUNDEN.Put("MERKMAL3", 3);
				}
			}
		}
	}
}
