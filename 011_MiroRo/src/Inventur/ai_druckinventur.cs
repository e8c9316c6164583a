using TaldeVik;
using HisExc;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using MiroRo.Drucken;
using MiroRo.Misc;
using HISForm.Tools;
using System;
using System.Windows.Forms;

namespace MiroRo.Inventur
{
	/// <summary>
	/// Druck der Inventurlisten (Bewertung, Differenzliste, Abgleichvorschau und Abgleichprotokoll).
	/// </summary>
	public class AI_DruckInventur : AI_DruckBasis
	{
		/// <summary>
		/// Inventurobjekt.
		/// </summary>
		private AI_Inventur m_Inventur;
		/// <summary>
		/// Inventurbewertungsobjekt.
		/// </summary>
		private AI_InvBewertung m_InvBewertung;
		/// <summary>
		/// Zum Holen der Einstellungen
		/// </summary>
		private AI_Einstellungen m_Einstellungen;
		/// <summary>
		/// Wurde der Druck der Bewertung initialisert?
		/// </summary>
		private bool m_bDruckBewInitialized = false;
		/// <summary>
		/// Die Daten für den Druck der Bewertung.
		/// </summary>
		private DBDatei m_AUSBEW;
		/// <summary>
		/// Die Daten für den Kopf des Drucks.
		/// </summary>
		private DBDatei m_AUS_WINVBWRT;
		/// <summary>
		/// Für den Druck der Bewertung das temporäre Verzeichnis.
		/// </summary>
		string m_strDruckBewTempDir;


    /// <summary>
    /// Standard Konstruktor
    /// </summary>
    public AI_DruckInventur()
		{
			m_Einstellungen = new AI_Einstellungen();
		}
		/// <summary>
		/// Zugriff auf m_Inventur
		/// </summary>
		public AI_Inventur Inventur
		{
			get
			{
				return m_Inventur;
			}
			set
			{
				m_Inventur = value;
			}
		}
		/// <summary>
		/// Zugriff auf m_InvBewertung
		/// </summary>
		public AI_InvBewertung Bewertung
		{
			get
			{
				return m_InvBewertung;
			}
			set
			{
				m_InvBewertung = value;
			}
		}

		/// <summary>
		/// Destruktor
		/// </summary>
		~AI_DruckInventur()
		{
			Dispose(false);
		}

		/// <summary>
		/// Klassenobjekte freigeben
		/// </summary>
		/// <param name="disposing"></param>
		override protected void Dispose(bool disposing)
		{
			if (m_bDisposed == false)
			{
				if (disposing == true)
				{
					if (m_Einstellungen != null)
					{
						m_Einstellungen.Dispose();
					}
					closeDateien();
					if (m_AUS_WINVBWRT != null)
					{
						m_AUS_WINVBWRT.Dispose();
					}
					if (m_AUSBEW != null)
					{
						m_AUSBEW.Dispose();
					}
				}
				m_bDisposed = true;
			}
		}

		/// <summary>
		/// Schließt die im Druck verwendeten Dateien.
		/// </summary>
		public void closeDateien()
		{
			if (m_AUS_WINVBWRT != null && m_AUS_WINVBWRT.isValid())
			{
				m_AUS_WINVBWRT.close();
			}
			if (m_AUSBEW != null && m_AUSBEW.isValid())
			{
				m_AUSBEW.close();
			}
		}

		/// <summary>
		/// Initialisiert alle Dateien die sich in einer Inventurbewertung beziehen.
		/// Wird von initInvBewertung(AI_InvBewertung) und addArtikel gerufen.
		/// </summary>
		/// <returns></returns>
		public bool initInvBewertung()
		{
			if (m_bDisposed == true)
			{
				return false;
			}

			try
			{
				m_strDruckBewTempDir = getTmpDir(true);
				closeDateien();
				if (m_AUS_WINVBWRT != null)
				{
					m_AUS_WINVBWRT.Dispose();
				}
				if (m_AUSBEW != null)
				{
					m_AUSBEW.Dispose();
				}
				if (createBewertungAUS(m_strDruckBewTempDir))
				{
					m_bDruckBewInitialized = true;
				}
				if (m_InvBewertung != null)
				{
					// Kopfdaten der Bewertung übernehmen
					DBDatei WINVBWRT = null;
					try
					{
						WINVBWRT = new DBDatei("WINVBWRT");
						WINVBWRT.select("WINVBWRT");
						string strIndex = $"{{0:D0{WINVBWRT.GetFeldLen("ID")}}}";
						if (WINVBWRT.HISSeek(string.Format(strIndex, m_InvBewertung.getId())) == DBCode.__r4success)
						{
							m_AUS_WINVBWRT.copyRecord(WINVBWRT);
							m_AUS_WINVBWRT.close();
						}
					}
					finally
					{
						if (WINVBWRT != null)
						{
							if (WINVBWRT.isValid())
							{
								WINVBWRT.close();
							}
							WINVBWRT.Dispose();
						}
					}
				}
				return m_bDruckBewInitialized;
			}
			catch (HISException e)
			{
				e.DoMessageBox();
				return false;
			}
		}
		/// <summary>
		/// Zur Initialisierung aller Dateien die sich in einer Inventurbewertung beziehen.
		/// </summary>
		/// <param name="invbew"></param>
		/// <returns></returns>
		public bool initInvBewertung(AI_InvBewertung invbew)
		{
			Bewertung = invbew;
			return initInvBewertung();
		}

		/// <summary>
		/// Fügt einen Artikel zum Druck der Bewertung hinzu.
		/// </summary>
		/// <param name="bewert"></param>
		/// <param name="Artikel"></param>
		/// <returns></returns>
		public bool addArtikel(AI_InvBewertung.ArtikelBewertung bewert, AI_Artikel Artikel)
		{
			bool bErg = true;

			if (m_bDruckBewInitialized == false)
			{
				if (m_InvBewertung != null)
				{
					bErg = initInvBewertung(Bewertung);
				}
				else
				{
					bErg = initInvBewertung();
				}
			}
			if (bErg == false)
			{
				return false;
			}
			if (m_AUSBEW.NeuAppend() != DBCode.__r4success)
			{
				return false;
			}
			m_AUSBEW.Put("IARTNR", bewert.m_strIArtNr);
			if (Artikel != null)
			{
				if (m_Einstellungen.getFedas())
				{
					m_AUSBEW.Put("WARGRP", Artikel.getFedasWarGrp());
					m_AUSBEW.Put("WARGRP1", Artikel.getFedKat());
					m_AUSBEW.Put("WARGRP1BEZ", Artikel.getFedKatBez());
					m_AUSBEW.Put("WARGRP2", Artikel.getFedErleb());
					m_AUSBEW.Put("WARGRP2BEZ", Artikel.getFedErlebBez());
				}
				else
				{
					m_AUSBEW.Put("WARGRP", Artikel.getWarGrp());
					string strNode1 = Artikel.getWarGrp().Substring(0, 1);
					m_AUSBEW.Put("WARGRP1", strNode1);
					m_AUSBEW.Put("WARGRP1BEZ", AI_Warengruppe.getText(strNode1));
					string strNode2 = Artikel.getWarGrp().Substring(0, 2);
					m_AUSBEW.Put("WARGRP2", strNode2);
					m_AUSBEW.Put("WARGRP2BEZ", AI_Warengruppe.getText(strNode2));
				}
				m_AUSBEW.Put("ARTIKEL_NR", m_Einstellungen.getArtikelMitMaske(Artikel.getArtikel_Nr()));
				m_AUSBEW.Put("FARBE", Artikel.getFarbe());
				m_AUSBEW.Put("FARBBEZ", Artikel.getFarbeBez());
				if (m_InvBewertung == null)
				{
					m_AUSBEW.Put("SAISON", Artikel.getSaison());
					m_AUSBEW.Put("SAISONBEZ", Artikel.getSaisonBez());
				}
				else
				{
					int iSaison = Artikel.getSaison(m_InvBewertung.getStichtag());
					m_AUSBEW.Put("SAISON", iSaison);
					m_AUSBEW.Put("SAISONBEZ", AI_Saison.getText(iSaison).Trim());
				}
				m_AUSBEW.Put("HERSTELL", Artikel.getLieferant());
				m_AUSBEW.Put("HERST_BEZ", Artikel.getLieferantBez());
				m_AUSBEW.Put("ART", $"{Artikel.getArt(),2}");
			}
			m_AUSBEW.Put("MENGE", bewert.m_iMenge);
			m_AUSBEW.Put("VK1", bewert.m_dVK1);
			m_AUSBEW.Put("VK", bewert.m_dVKAktiv);
			m_AUSBEW.Put("EKB", bewert.m_dEKB);
			m_AUSBEW.Put("EKN", bewert.m_dEKN);
			m_AUSBEW.Put("TWB", bewert.m_dTWB);
			m_AUSBEW.Put("TWN", bewert.m_dTWN);
			m_AUSBEW.Put("TWAN", bewert.m_dTWAN);
			m_AUSBEW.Put("TWAB", bewert.m_dTWAB);
			m_AUSBEW.Put("WAEHRUNG", bewert.m_strWaehrung);
			m_AUSBEW.Put("EKMB", bewert.m_dEKMB);
			m_AUSBEW.Put("EKMN", bewert.m_dEKMN);

			m_AUSBEW.Put("VK1_USR", bewert.m_dVK1BenuWaehr);
			m_AUSBEW.Put("VK_USR", bewert.m_dVKAktivBenuWaehr);
			m_AUSBEW.Put("EKB_USR", bewert.m_dEKBBenuWaehr);
			m_AUSBEW.Put("EKN_USR", bewert.m_dEKNBenuWaehr);
			m_AUSBEW.Put("TWB_USR", bewert.m_dTWBBenuWaehr);
			m_AUSBEW.Put("TWN_USR", bewert.m_dTWNBenuWaehr);
			m_AUSBEW.Put("WAEHR_USR", bewert.m_strBenuWaehrung);
			m_AUSBEW.Put("EKMB_USR", bewert.m_dEKMBBenuWaehr);
			m_AUSBEW.Put("EKMN_USR", bewert.m_dEKMNBenuWaehr);
	

			return true;
		}

		/// <summary>
		/// Druckt die Bewertung.
		/// </summary>
		/// <returns></returns>
		public bool druckeBewertung()
		{
			if (m_strDruckBewTempDir == null)
			{
				return false;
			}
			if (m_AUS_WINVBWRT.isValid())
			{
				m_AUS_WINVBWRT.close();
			}
			if (m_AUSBEW.isValid())
			{
				m_AUSBEW.close();
			}
			if (m_InvBewertung != null)
			using (AI_InvParam invPar = new AI_InvParam(m_InvBewertung.getParamId()))
			{
				AI_InvParam.druckeBewertungseinstellungen(invPar, m_strDruckBewTempDir);
			}
			return druckeListe("InventurBewertung", m_strDruckBewTempDir);
		}

		/// <summary>
		/// Druckt das Abgleichprotokoll.
		/// </summary>
		/// <param name="vStrFilialen"></param>
		/// <returns></returns>
		public bool druckeAbgleichProtokoll(String[] vStrFilialen, AI_WaitForm wait)
		{
			if (m_Inventur == null || !m_Inventur.istPersistent())
			{
				return false;
			}

			// Dateien definieren
			DBDatei AUSPROTO = null;
			DBDatei WINVBUCH = null;
			DBDatei WINVSICH = null;

			try
			{
				string strTempDir = getTmpDir(true);
				AUSPROTO = createAbgleichProtokollAUS(strTempDir);
				if (AUSPROTO == null)
				{
					return false;
				}
				// Quelldateien initialisieren
				WINVBUCH = new DBDatei("WINVBUCH");
				if (!WINVBUCH.isValid())
				{
					return false;
				}
				WINVBUCH.select("WINVBUID");
				WINVSICH = new DBDatei("WINVSICH");
				if (!WINVSICH.isValid())
				{
					return false;
				}
				WINVSICH.select("WINVSICH");

				// Artikelobjekt definieren
				using (AI_Artikel Artikel = new AI_Artikel())
				{
					// Startet den Wartedialog
					if (wait != null)
					{
						wait.Maximum = vStrFilialen.Length;
						wait.Minimum = 0;
						wait.Value = 0;
						wait.Step = 1;
						wait.NachfrageAbbrechen = false;
					}

					string strWaitText = TaldeVik.DBCode.DBGetText(DBCode.DBTypes.__TLADA, 1, 24);
					bool bAbbrechen = false;
					int iMaxGroesse = AI_Einstellungen.MaxGroesse;
					int iInvId = m_Inventur.getId();
					string strIndex;

					int[] actBookIArr = new int[iMaxGroesse];
					int[] viAufnArr = new int[iMaxGroesse];
					int[] zIstArr = new int[iMaxGroesse];
					int[] zMinusArr = new int[iMaxGroesse];

					// Laufe die Filialen durch.
					foreach (String actFilialy in vStrFilialen)
					{
						// Nur für Filialen die abgeglichen wurden den Bericht erstellen.
						if (m_Inventur.getAbgleichDatum(actFilialy, true) == DateTime.MinValue)
						{
							continue;
						}
						if (wait != null)
						{
							wait.MeldText = string.Format(strWaitText, actFilialy);
						}

						strIndex = $"{{0:D0{WINVBUCH.GetFeldLen("INV_ID")}}}";
						// Suche alle Bucheinträge.
						if (WINVBUCH.HISSeek(string.Format(strIndex, iInvId) + actFilialy) == DBCode.__r4success)
						{
							while (!WINVBUCH.eof())
							{
								// Statusbar updaten
								if (wait != null)
								{
									Application.DoEvents();
									if (wait.Cancelled)
									{
										bAbbrechen = true;
										break;
									}
								}
								if (WINVBUCH.GetInt("INV_ID") != iInvId || WINVBUCH.GetStr("FILIALE") != actFilialy)
								{
									break;
								}

								if (WINVBUCH.GetInt("SATZTYP") == 0)
								{
									for (int actGroup = 0; actGroup < iMaxGroesse; ++actGroup)
									{
										actBookIArr[actGroup] = WINVBUCH.GetInt($"BGR{actGroup + 1}");
									}
									WINVBUCH.HISSkip();
									bool bCont = false;
									for (int actGroup = 0; actGroup < iMaxGroesse; ++actGroup)
									{
										zMinusArr[actGroup] = WINVBUCH.GetInt($"BGR{actGroup + 1}");
										if (zMinusArr[actGroup] != 0)
										{
											bCont = true;
										}
									}
									if (bCont == true)
									{
										bool bSuchMinusArt = false;
										int impSatzPos = WINVBUCH.recNo();
										if (WINVBUCH.HISSkip() != DBCode.__r4success)
										{
											bSuchMinusArt = false;
											WINVBUCH.go(impSatzPos);
										}
										else
										{
											if (WINVBUCH.GetInt("SATZTYP") == 2)
											{
												bSuchMinusArt = true;
											}
											else
											{
												bSuchMinusArt = false;
												WINVBUCH.go(impSatzPos);
											}
										}
										if (bSuchMinusArt == false)
										{
											string impIArtNr = WINVBUCH.GetStr("IARTNR");
											if (Artikel.loadWithIArtNr(impIArtNr))
											{
												string strIndex2 = $"{{0:D0{WINVSICH.GetFeldLen("ID")}}}";
												if (WINVSICH.HISHartSeek(string.Format(strIndex2, iInvId) + impIArtNr + actFilialy) == DBCode.__r4success)
												{
													for (int actGroup = 0; actGroup < iMaxGroesse; ++actGroup)
													{
														zIstArr[actGroup] = WINVSICH.GetInt($"BGR{actGroup + 1}");
													}
												}
												else
												{
													for (int actGroup = 0; actGroup < iMaxGroesse; ++actGroup)
													{
														zIstArr[actGroup] = 0;
													}
												}
												for (int actGroup = 0; actGroup < iMaxGroesse; ++actGroup)
												{
													viAufnArr[actGroup] = zIstArr[actGroup] + zMinusArr[actGroup];
												}
												schreibePROTOKOLL(AUSPROTO, Artikel, actFilialy, viAufnArr, zIstArr, actBookIArr);
											}
										}
									}
								}
								WINVBUCH.HISSkip();
							}
							if (bAbbrechen == true)
							{
								break;
							}
						}
						if (wait != null)
						{
							wait.stepIt();
						}
					}
					if (AUSPROTO != null && AUSPROTO.isValid())
					{
						AUSPROTO.close();
					}
                    if (wait != null)
                    {
                        wait.Close();
                        wait.Dispose();
                    }

                    if (bAbbrechen == true)
					{
						return false;
					}
				}
				// Den Bericht ausgeben.
				return druckeListe("InventurAbglProtokoll", strTempDir);
			}
			// Dateien schließen
			finally
			{
				if (AUSPROTO != null)
				{
					if (AUSPROTO.isValid())
					{
						AUSPROTO.close();
					}
					AUSPROTO.Dispose();
				}
				if (WINVBUCH != null)
				{
					if (WINVBUCH.isValid())
					{
						WINVBUCH.close();
					}
					WINVBUCH.Dispose();
				}
				if (WINVSICH != null)
				{
					if (WINVSICH.isValid())
					{
						WINVSICH.close();
					}
					WINVSICH.Dispose();
				}
			}
		}

		/// <summary>
		/// Druckt die Abgleichvorschau.
		/// </summary>
		/// <param name="vStrFilialen"></param>
		/// <param name="wait"></param>
		/// <returns></returns>
		public bool druckeAbgleichVorschau(String[] vStrFilialen, AI_WaitForm wait)
		{
			return erzeugeDifferenzliste(false, vStrFilialen, wait);
		}

		/// <summary>
		/// Druckt die Differenzliste.
		/// </summary>
		/// <param name="vStrFilialen"></param>
		/// <param name="wait"></param>
		/// <returns></returns>
		public bool druckeDifferenzliste(String[] vStrFilialen, AI_WaitForm wait)
		{
			return erzeugeDifferenzliste(true, vStrFilialen, wait);
		}


		/// <summary>
		/// Schreibt die INVENTUR
		/// </summary>
		/// <param name="INVENTUR"></param>
		/// <param name="Artikel"></param>
		/// <returns></returns>
		private bool schreibeINVENTUR(DBDatei INVENTUR, AI_Artikel Artikel)
		{
			if (INVENTUR.HISHartSeek(Artikel.getIArtNr()) != DBCode.__r4success)
			{
				if (INVENTUR.NeuAppend() != DBCode.__r4success)
				{
					return false;
				}
				INVENTUR.Put("IARTNR", Artikel.getIArtNr());
				INVENTUR.Put("ARTIKEL_NR", AI_Einstellungen.ArtikelMitMaske(Artikel.getArtikel_Nr()));
				if (m_Einstellungen.getFedas())
				{
					INVENTUR.Put("WARGRP", Artikel.getFedasWarGrp().Trim());
				}
				else
				{
					INVENTUR.Put("WARGRP", Artikel.getWarGrp());
				}

				if (m_InvBewertung == null)
				{
					INVENTUR.Put("SAISON", Artikel.getSaison());
					INVENTUR.Put("SAISONBEZ", Artikel.getSaisonBez().Trim());
				}
				else
				{
					int iSaison = Artikel.getSaison(m_InvBewertung.getStichtag());
					INVENTUR.Put("SAISON", iSaison);
					INVENTUR.Put("SAISONBEZ", AI_Saison.getText(iSaison).Trim());
				}
				INVENTUR.Put("LAGERORT", Artikel.getLagerort());
				string[] vBez = Artikel.getGroeBezOrigAll();
				for (int i = 0; i < 40 && i < vBez.Length; i++)
				{
					INVENTUR.Put($"GR{i + 1}", vBez[i]);
				}
				INVENTUR.unlock();
			}
			return true;
		}

		/// <summary>
		/// Schreibt den Bestand
		/// </summary>
		/// <param name="BESTAND"></param>
		/// <param name="Artikel"></param>
		/// <param name="strFil"></param>
		/// <param name="viAufn"></param>
		/// <param name="viSich"></param>
		/// <returns></returns>
		private bool schreibeBESTAND(DBDatei BESTAND, AI_Artikel Artikel, string strFil, int[] viAufn, int[] viSich)
		{
			if (BESTAND.NeuAppend() != DBCode.__r4success)
			{
				return false;
			}
			BESTAND.Put("IARTNR", Artikel.getIArtNr());
			BESTAND.Put("FILIALE", strFil);

			int iAufn = 0;
			int iSich = 0;
			double dEKAufn = 0.0;
			double dEKSich = 0.0;
			double dVKAufn = 0.0;
			double dVKSich = 0.0;
			double dEKMAufn = 0.0;
			double dEKMSich = 0.0;
			double dVKMAufn = 0.0;
			double dVKMSich = 0.0;
			double dEKFAufn = 0.0;
			double dEKFSich = 0.0;
			double dVKFAufn = 0.0;
			double dVKFSich = 0.0;
			double dNachlAufn = 0.0;
			double dNachlSich = 0.0;
			double dNachlAktAufn = 0.0;
			double dNachlAktSich = 0.0;
			double dNachlMAufn = 0.0;
			double dNachlMSich = 0.0;
			double dNachlMAktAufn = 0.0;
			double dNachlMAktSich = 0.0;
			double dNachlFAufn = 0.0;
			double dNachlFSich = 0.0;
			double dNachlFAktAufn = 0.0;
			double dNachlFAktSich = 0.0;
			double dVK;
			double dVK1;

			AI_PreisGrp thePreisGrp = null;

			AI_Mandant HauptMand = AI_Mandant.HauptMandantObj;
			string strHausMandNr = HauptMand.getNummer();
			string strHausWaehr = HauptMand.getWaehrung();
			AI_Mandant BenuMand = AI_Mandant.BenutzerMandantObj;
			string strBenuMandNr = BenuMand.getNummer();
			string strBenuWaehr = BenuMand.getWaehrung();
			string strFilMand = string.Empty;
			string strFilWaehr = strHausWaehr;

			if (AI_Mandant.AnzMandanten > 1)
			{
				// Der Filialmandant und die Währung der Filiale für den Abgleich
				AI_Filiale theFil = AI_Filiale.getObject(strFil);
				if (theFil.IstPersistent())
				{
					strFilMand = theFil.getMandant();
					strFilWaehr = theFil.getMandWaehrung();
				}
			}

			for (int i = 0; i < viAufn.Length; ++i)
			{
				BESTAND.Put($"SGR{i + 1}", viSich[i]);
				BESTAND.Put($"IGR{i + 1}", viAufn[i]);
				if (viSich[i] != viAufn[i])
				{
					BESTAND.Put($"DGR{i + 1}", "x");
				}
				iAufn += viAufn[i];
				iSich += viSich[i];
				if (viAufn[i] != 0 || viSich[i] != 0)
				{
					AI_PreisGrp Preisgrp = Artikel.getPreisGrpNachPos(i + 1);
					if (Preisgrp.IstPersistent)
					{
						if (AI_Mandant.AnzMandanten <= 1 || strFilMand == string.Empty)
						{
							double dPreis = Preisgrp.getEKPreis();
							dEKAufn += viAufn[i] * dPreis;
							dEKSich += viSich[i] * dPreis;
							dEKMAufn += viAufn[i] * dPreis;
							dEKMSich += viSich[i] * dPreis;
							dEKFAufn += viAufn[i] * dPreis;
							dEKFSich += viSich[i] * dPreis;

							dPreis = Preisgrp.getRedSkonto();
							dNachlAufn += viAufn[i] * dPreis;
							dNachlSich += viSich[i] * dPreis;
							dNachlMAufn += viAufn[i] * dPreis;
							dNachlMSich += viSich[i] * dPreis;
							dNachlFAufn += viAufn[i] * dPreis;
							dNachlFSich += viSich[i] * dPreis;
						}
						else if (strFilMand == strBenuMandNr)
						{
							// Preise in den Berechnungen werden immer in der jeweiligen Zielwährung gebildet

							// Betrag in der Mandantenwährung (Betrag bereits in der Betrachtungswährung)
							double dPreis = Preisgrp.getEKPreis();
							dEKMAufn += viAufn[i] * dPreis;
							dEKMSich += viSich[i] * dPreis;
							dEKFAufn += viAufn[i] * dPreis;
							dEKFSich += viSich[i] * dPreis;
							// Betrag in der Hausmandantenwährung
							dPreis = AI_Waehrung.holeHausBetrag(dPreis, strFilWaehr, strHausWaehr, 2);
							dEKAufn += viAufn[i] * dPreis;
							dEKSich += viSich[i] * dPreis;

							// Betrag in der Mandantenwährung (Betrag bereits in der Betrachtungswährung)
							dPreis = Preisgrp.getRedSkonto();
							dNachlMAufn += viAufn[i] * dPreis;
							dNachlMSich += viSich[i] * dPreis;
							dNachlFAufn += viAufn[i] * dPreis;
							dNachlFSich += viSich[i] * dPreis;
							// Betrag in der Hausmandantenwährung
							dPreis = AI_Waehrung.holeHausBetrag(dPreis, strFilWaehr, strHausWaehr, 2);
							dNachlAufn += viAufn[i] * dPreis;
							dNachlSich += viSich[i] * dPreis;
						}
						else
						{
							if (thePreisGrp == null)
							{
								thePreisGrp = new AI_PreisGrp(strFilMand, Artikel.getIArtNr(), Preisgrp.getGruppe());
							}
							else if (thePreisGrp.getGruppe() != Preisgrp.getGruppe())
							{
								thePreisGrp.loadPreisGrp(strFilMand, Artikel.getIArtNr(), Convert.ToInt32(Preisgrp.getGruppe()));
							}
							// Betrag in der Filialwährung
							double dPreis = thePreisGrp.getEKPreis();
							dEKFAufn += viAufn[i] * dPreis;
							dEKFSich += viSich[i] * dPreis;
							// Betrag in der Hausmandantenwährung
							double dHausPreis = AI_Waehrung.holeHausBetrag(dPreis, strFilWaehr, strHausWaehr, 2);
							dEKAufn += viAufn[i] * dHausPreis;
							dEKSich += viSich[i] * dHausPreis;
							// Betrag in der Benutzermandantenwährung
							double dBenuPreis = AI_Waehrung.holeHausBetrag(dPreis, strFilWaehr, strBenuWaehr, 2);
							dEKMAufn += viAufn[i] * dBenuPreis;
							dEKMSich += viSich[i] * dBenuPreis;

							// Nachlass
							dPreis = thePreisGrp.getRedSkonto();
							dNachlFAufn += viAufn[i] * dPreis;
							dNachlFSich += viSich[i] * dPreis;
							// Betrag in der Hausmandantenwährung
							dHausPreis = AI_Waehrung.holeHausBetrag(dPreis, strFilWaehr, strHausWaehr, 2);
							dNachlAufn += viAufn[i] * dHausPreis;
							dNachlSich += viSich[i] * dHausPreis;
							// Betrag in der Benutzermandantenwährung
							dBenuPreis = AI_Waehrung.holeHausBetrag(dPreis, strFilWaehr, strBenuWaehr, 2);
							dNachlMAufn += viAufn[i] * dBenuPreis;
							dNachlMSich += viSich[i] * dBenuPreis;
						}
					}
					if (AI_Einstellungen.IsFilPreiValid || (!Preisgrp.IstPersistent))
					{
						string strVKWaehr = string.Empty;
						int iVK = Artikel.getVkPreise(strFil, i + 1, out strVKWaehr, out double[] arrVK);
						dVK1 = arrVK[0];
						if (iVK > 0)
						{
							dVK = arrVK[iVK - 1];
						}
						else
						{
							dVK = dVK1;
						}
						// Muss der Wert umgerechnet werden?
						if (strVKWaehr != strFilWaehr)
						{
							dVK1 = AI_Waehrung.holeHausBetrag(dVK1, strVKWaehr, strFilWaehr, 2);
							dVK = AI_Waehrung.holeHausBetrag(dVK, strVKWaehr, strFilWaehr, 2);
						}
					}
					else
					{
						if (thePreisGrp != null)
						{
							dVK1 = thePreisGrp.getVK1();
							dVK = thePreisGrp.getAktivPreisWert();
						}

						else
						{
							dVK1 = Preisgrp.getVK1();
							dVK = Preisgrp.getAktivPreisWert();
						}
					}

					// Physischer Preis
					dVKFAufn += viAufn[i] * dVK1;
					dVKFSich += viSich[i] * dVK1;
					double dHausPreis1 = AI_Waehrung.holeHausBetrag(dVK1, strFilWaehr, strHausWaehr, 2);
					dVKAufn += viAufn[i] * dHausPreis1;
					dVKSich += viSich[i] * dHausPreis1;
					double dBenuPreis1 = AI_Waehrung.holeHausBetrag(dVK1, strFilWaehr, strBenuWaehr, 2);
					dVKMAufn += viAufn[i] * dBenuPreis1;
					dVKMSich += viSich[i] * dBenuPreis1;

					// Aktiver Preis
					dNachlFAktAufn += viAufn[i] * dVK;
					dNachlFAktSich += viSich[i] * dVK;
					double dHausPreis2 = AI_Waehrung.holeHausBetrag(dVK, strFilWaehr, strHausWaehr, 2);
					dNachlAktAufn += viAufn[i] * dHausPreis2;
					dNachlAktSich += viSich[i] * dHausPreis2;
					double dBenuPreis2 = AI_Waehrung.holeHausBetrag(dVK, strFilWaehr, strBenuWaehr, 2);
					dNachlMAktAufn += viAufn[i] * dBenuPreis2;
					dNachlMAktSich += viSich[i] * dBenuPreis2;
				}
			}
			BESTAND.Put("SGR", iSich);
			BESTAND.Put("SEKB", dEKSich);
			BESTAND.Put("MSEKB", dEKMSich);
			BESTAND.Put("FILSEKB", dEKFSich);
			BESTAND.Put("SEKN", dNachlSich);
			BESTAND.Put("MSEKN", dNachlMSich);
			BESTAND.Put("FILSEKN", dNachlFSich);
			BESTAND.Put("SVK", dVKSich);
			BESTAND.Put("MSVK", dVKMSich);
			BESTAND.Put("FILSVK", dVKFSich);
			BESTAND.Put("SVKA", dNachlAktSich);
			BESTAND.Put("MSVKA", dNachlMAktSich);
			BESTAND.Put("FILSVKA", dNachlFAktSich);
			BESTAND.Put("IGR", iAufn);
			BESTAND.Put("IEKB", dEKAufn);
			BESTAND.Put("MIEKB", dEKMAufn);
			BESTAND.Put("FILIEKB", dEKFAufn);
			BESTAND.Put("IEKN", dNachlAufn);
			BESTAND.Put("MIEKN", dNachlMAufn);
			BESTAND.Put("FILIEKN", dNachlFAufn);
			BESTAND.Put("IVK", dVKAufn);
			BESTAND.Put("MIVK", dVKMAufn);
			BESTAND.Put("FILIVK", dVKFAufn);
			BESTAND.Put("IVKA", dNachlAktAufn);
			BESTAND.Put("MIVKA", dNachlMAktAufn);
			BESTAND.Put("FILIVKA", dNachlFAktAufn);
			BESTAND.Put("DGR", iAufn - iSich);
			BESTAND.Put("DEKB", dEKAufn - dEKSich);
			BESTAND.Put("MDEKB", dEKMAufn - dEKMSich);
			BESTAND.Put("FILDEKB", dEKFAufn - dEKFSich);
			BESTAND.Put("DEKN", dNachlAufn - dNachlSich);
			BESTAND.Put("MDEKN", dNachlMAufn - dNachlMSich);
			BESTAND.Put("FILDEKN", dNachlFAufn - dNachlFSich);
			BESTAND.Put("DVK", dVKAufn - dVKSich);
			BESTAND.Put("MDVK", dVKMAufn - dVKMSich);
			BESTAND.Put("FILDVK", dVKFAufn - dVKFSich);
			BESTAND.Put("DVKA", dNachlAktAufn - dNachlAktSich);
			BESTAND.Put("MDVKA", dNachlMAktAufn - dNachlMAktSich);
			BESTAND.Put("FILDVKA", dNachlFAktAufn - dNachlFAktSich);
			BESTAND.Put("MWAEHRUNG", strBenuWaehr);
			BESTAND.Put("FILWAEHR", strFilWaehr);

			if (thePreisGrp != null)
			{
				thePreisGrp.Dispose();
			}

			return true;
		}

		/// <summary>
		/// Initialisiert die Dateien für die Differenzliste.
		/// </summary>
		/// <param name="strTempDir"></param>
		/// <param name="INVENTUR"></param>
		/// <param name="BESTAND"></param>
		/// <returns></returns>
		protected bool createDifferenzlisteAUS(string strTempDir, ref DBDatei INVENTUR, ref DBDatei BESTAND)
		{
			string strTempName;
			string strTempIndex;
			string strAlias;

			INVENTUR = new DBDatei();
			BESTAND = new DBDatei();
			strTempName = "AUSW101.DBF";
			strTempIndex = "AUSW101.NTX";
			strAlias = "AUSW101";
			FIELD4INFONet[] Inventur =
			{
				new FIELD4INFONet("IARTNR", 'C', 6, 0, 0),
				new FIELD4INFONet("ARTIKEL_NR", 'C', 30, 0, 0),
				new FIELD4INFONet("LAGERORT", 'C', 20, 0, 0),
				new FIELD4INFONet("WARGRP", 'C', 6, 0, 0),
				new FIELD4INFONet("SAISON", 'N', 2, 0, 0),
				new FIELD4INFONet("SAISONBEZ", 'C', 80, 0, 0),
				new FIELD4INFONet("GR1", 'C', 4, 0, 0),
				new FIELD4INFONet("GR2", 'C', 4, 0, 0),
				new FIELD4INFONet("GR3", 'C', 4, 0, 0),
				new FIELD4INFONet("GR4", 'C', 4, 0, 0),
				new FIELD4INFONet("GR5", 'C', 4, 0, 0),
				new FIELD4INFONet("GR6", 'C', 4, 0, 0),
				new FIELD4INFONet("GR7", 'C', 4, 0, 0),
				new FIELD4INFONet("GR8", 'C', 4, 0, 0),
				new FIELD4INFONet("GR9", 'C', 4, 0, 0),
				new FIELD4INFONet("GR10", 'C', 4, 0, 0),
				new FIELD4INFONet("GR11", 'C', 4, 0, 0),
				new FIELD4INFONet("GR12", 'C', 4, 0, 0),
				new FIELD4INFONet("GR13", 'C', 4, 0, 0),
				new FIELD4INFONet("GR14", 'C', 4, 0, 0),
				new FIELD4INFONet("GR15", 'C', 4, 0, 0),
				new FIELD4INFONet("GR16", 'C', 4, 0, 0),
				new FIELD4INFONet("GR17", 'C', 4, 0, 0),
				new FIELD4INFONet("GR18", 'C', 4, 0, 0),
				new FIELD4INFONet("GR19", 'C', 4, 0, 0),
				new FIELD4INFONet("GR20", 'C', 4, 0, 0),
				new FIELD4INFONet("GR21", 'C', 4, 0, 0),
				new FIELD4INFONet("GR22", 'C', 4, 0, 0),
				new FIELD4INFONet("GR23", 'C', 4, 0, 0),
				new FIELD4INFONet("GR24", 'C', 4, 0, 0),
				new FIELD4INFONet("GR25", 'C', 4, 0, 0),
				new FIELD4INFONet("GR26", 'C', 4, 0, 0),
				new FIELD4INFONet("GR27", 'C', 4, 0, 0),
				new FIELD4INFONet("GR28", 'C', 4, 0, 0),
				new FIELD4INFONet("GR29", 'C', 4, 0, 0),
				new FIELD4INFONet("GR30", 'C', 4, 0, 0),
				new FIELD4INFONet("GR31", 'C', 4, 0, 0),
				new FIELD4INFONet("GR32", 'C', 4, 0, 0),
				new FIELD4INFONet("GR33", 'C', 4, 0, 0),
				new FIELD4INFONet("GR34", 'C', 4, 0, 0),
				new FIELD4INFONet("GR35", 'C', 4, 0, 0),
				new FIELD4INFONet("GR36", 'C', 4, 0, 0),
				new FIELD4INFONet("GR37", 'C', 4, 0, 0),
				new FIELD4INFONet("GR38", 'C', 4, 0, 0),
				new FIELD4INFONet("GR39", 'C', 4, 0, 0),
				new FIELD4INFONet("GR40", 'C', 4, 0, 0),
			};
			INVENTUR.HISCreate(strTempDir + strTempName, Inventur, false);
			if (!INVENTUR.isValid())
			{
				return false;
			}
			INVENTUR.InitFelder();
			if (INVENTUR.CreateIndex(strTempDir + strTempIndex, "IARTNR", false) != DBCode.__r4success)
			{
				return false;
			}
			INVENTUR.SetAutoAZ(false);
			INVENTUR.select(strAlias);

			strTempName = "AUSW201.DBF";
			strTempIndex = "AUSW201.NTX";
			strAlias = "AUSW201";
			FIELD4INFONet[] Bestand =
			{
				new FIELD4INFONet("IARTNR", 'C', 6, 0, 0),
				new FIELD4INFONet("FILIALE", 'C', 3, 0, 0),
				new FIELD4INFONet("SEKB", 'N', 13, 2, 0),
				new FIELD4INFONet("SEKN", 'N', 13, 2, 0),
				new FIELD4INFONet("SVK", 'N', 13, 2, 0),
				new FIELD4INFONet("SVKA", 'N', 13, 2, 0),
				new FIELD4INFONet("MSEKB", 'N', 13, 2, 0),
				new FIELD4INFONet("MSEKN", 'N', 13, 2, 0),
				new FIELD4INFONet("MSVK", 'N', 13, 2, 0),
				new FIELD4INFONet("MSVKA", 'N', 13, 2, 0),
				new FIELD4INFONet("FILSEKB", 'N', 13, 2, 0),
				new FIELD4INFONet("FILSEKN", 'N', 13, 2, 0),
				new FIELD4INFONet("FILSVK", 'N', 13, 2, 0),
				new FIELD4INFONet("FILSVKA", 'N', 13, 2, 0),
				new FIELD4INFONet("SGR", 'N', 8, 0, 0),
				new FIELD4INFONet("SGR1", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR2", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR3", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR4", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR5", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR6", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR7", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR8", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR9", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR10", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR11", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR12", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR13", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR14", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR15", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR16", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR17", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR18", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR19", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR20", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR21", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR22", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR23", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR24", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR25", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR26", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR27", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR28", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR29", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR30", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR31", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR32", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR33", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR34", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR35", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR36", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR37", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR38", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR39", 'N', 6, 0, 0),
				new FIELD4INFONet("SGR40", 'N', 6, 0, 0),
				new FIELD4INFONet("IEKB", 'N', 13, 2, 0),
				new FIELD4INFONet("IEKN", 'N', 13, 2, 0),
				new FIELD4INFONet("IVK", 'N', 13, 2, 0),
				new FIELD4INFONet("IVKA", 'N', 13, 2, 0),
				new FIELD4INFONet("MIEKB", 'N', 13, 2, 0),
				new FIELD4INFONet("MIEKN", 'N', 13, 2, 0),
				new FIELD4INFONet("MIVK", 'N', 13, 2, 0),
				new FIELD4INFONet("MIVKA", 'N', 13, 2, 0),
				new FIELD4INFONet("FILIEKB", 'N', 13, 2, 0),
				new FIELD4INFONet("FILIEKN", 'N', 13, 2, 0),
				new FIELD4INFONet("FILIVK", 'N', 13, 2, 0),
				new FIELD4INFONet("FILIVKA", 'N', 13, 2, 0),
				new FIELD4INFONet("IGR", 'N', 8, 0, 0),
				new FIELD4INFONet("IGR1", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR2", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR3", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR4", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR5", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR6", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR7", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR8", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR9", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR10", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR11", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR12", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR13", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR14", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR15", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR16", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR17", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR18", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR19", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR20", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR21", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR22", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR23", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR24", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR25", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR26", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR27", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR28", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR29", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR30", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR31", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR32", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR33", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR34", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR35", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR36", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR37", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR38", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR39", 'N', 6, 0, 0),
				new FIELD4INFONet("IGR40", 'N', 6, 0, 0),
				new FIELD4INFONet("DEKB", 'N', 11, 2, 0),
				new FIELD4INFONet("DEKN", 'N', 11, 2, 0),
				new FIELD4INFONet("DVK", 'N', 11, 2, 0),
				new FIELD4INFONet("DVKA", 'N', 11, 2, 0),
				new FIELD4INFONet("MDEKB", 'N', 11, 2, 0),
				new FIELD4INFONet("MDEKN", 'N', 11, 2, 0),
				new FIELD4INFONet("MDVK", 'N', 11, 2, 0),
				new FIELD4INFONet("MDVKA", 'N', 11, 2, 0),
				new FIELD4INFONet("FILDEKB", 'N', 12, 2, 0),
				new FIELD4INFONet("FILDEKN", 'N', 12, 2, 0),
				new FIELD4INFONet("FILDVK", 'N', 12, 2, 0),
				new FIELD4INFONet("FILDVKA", 'N', 12, 2, 0),
				new FIELD4INFONet("DGR", 'N', 6, 0, 0),
				new FIELD4INFONet("DGR1", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR2", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR3", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR4", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR5", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR6", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR7", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR8", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR9", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR10", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR11", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR12", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR13", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR14", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR15", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR16", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR17", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR18", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR19", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR20", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR21", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR22", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR23", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR24", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR25", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR26", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR27", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR28", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR29", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR30", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR31", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR32", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR33", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR34", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR35", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR36", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR37", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR38", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR39", 'C', 1, 0, 0),
				new FIELD4INFONet("DGR40", 'C', 1, 0, 0),
				new FIELD4INFONet("MWAEHRUNG", 'C', 3, 0, 0),
				new FIELD4INFONet("FILWAEHR", 'C', 3, 0, 0),
			};
			BESTAND.HISCreate(strTempDir + strTempName, Bestand, false);
			if (!BESTAND.isValid())
			{
				return false;
			}
			BESTAND.InitFelder();
			if (BESTAND.CreateIndex(strTempDir + strTempIndex, "IARTNR+FILIALE", false) != DBCode.__r4success)
			{
				return false;
			}
			BESTAND.SetAutoAZ(false);
			BESTAND.select(strAlias);

			return INVENTUR.isValid() && BESTAND.isValid();
		}

		/// <summary>
		/// Initialisiert die Dateien für das AbgleichProtokoll.
		/// </summary>
		/// <param name="strTempDir"></param>
		/// <returns></returns>
		protected DBDatei createAbgleichProtokollAUS(string strTempDir)
		{
			string strTempName;
			string strTempIndex;
			string strAlias;

			DBDatei AUSPROTO = new DBDatei();
			DBDatei Ergebnis = null;
			DBDatei WINVENT = null;
			DBDatei AUS_WINVENT = new DBDatei();
			try
			{
				// Vorbereitung Protokollabgleich
				strTempName = "AUSW101.DBF";
				strTempIndex = "AUSW101.NTX";
				strAlias = "AUSW101";
				FIELD4INFONet[] Protolle =
				{
				new FIELD4INFONet("IARTNR", 'C', 6, 0, 0),
				new FIELD4INFONet("ARTIKEL_NR", 'C', 30, 0, 0),
				new FIELD4INFONet("FILIALE", 'C', 3, 0, 0),
				new FIELD4INFONet("GROESSIDX", 'C', 2, 0, 0),
				new FIELD4INFONet("GROESSBEZ", 'C', 4, 0, 0),
				new FIELD4INFONet("SOLL", 'N', 6, 0, 0),
				new FIELD4INFONet("IST", 'N', 6, 0, 0),
				new FIELD4INFONet("DIFF", 'N', 7, 0, 0),
				new FIELD4INFONet("BESTALT", 'N', 6, 0, 0),
				new FIELD4INFONet("BESTNEU", 'N', 6, 0, 0),
				new FIELD4INFONet("FEHLER", 'C', 1, 0, 0),
			};
				AUSPROTO.HISCreate(strTempDir + strTempName, Protolle, false);
				if (!AUSPROTO.isValid())
				{
					return null;
				}
				AUSPROTO.InitFelder();
				if (AUSPROTO.CreateIndex(strTempDir + strTempIndex, "ARTIKEL_NR+FILIALE+GROESSIDX", false) != DBCode.__r4success)
				{
					return null;
				}
				AUSPROTO.SetAutoAZ(false);
				AUSPROTO.select(strAlias);
				if (AUSPROTO != null && AUSPROTO.isValid())
				{
					Ergebnis = AUSPROTO;
				}
				AUS_WINVENT.HISCreate(strTempDir + "AUSW001.DBF", DBCode.GetDBF() + "WINVENT", false);
				if (AUS_WINVENT.isValid())
				{
					AUS_WINVENT.InitFelder();
					WINVENT = new DBDatei("WINVENT");
					WINVENT.select("WINVENT");
					string strIndex = $"{{0:D0{WINVENT.GetFeldLen("ID")}}}";
					if (WINVENT.HISSeek(string.Format(strIndex, m_Inventur.getId())) == DBCode.__r4success)
					{
						AUS_WINVENT.copyRecord(WINVENT);
					}
				}
				return Ergebnis;
			}
			// Dateien schließen
			finally
			{
				if (Ergebnis == null && AUSPROTO != null)
				{
					if (AUSPROTO.isValid())
					{
						AUSPROTO.close();
					}
					AUSPROTO.Dispose();
				}
				if (WINVENT != null)
				{
					if (WINVENT.isValid())
					{
						WINVENT.close();
					}
					WINVENT.Dispose();
				}
				if (AUS_WINVENT != null)
				{
					if (AUS_WINVENT.isValid())
					{
						AUS_WINVENT.close();
					}
					AUS_WINVENT.Dispose();
				}
			}
		}

		/// <summary>
		/// Erzeugt die Differenzliste bzw die AbgleichVorschau.
		/// </summary>
		/// <param name="bDiffListe"></param>
		/// <param name="vStrFilialen"></param>
		/// <param name="wait"></param>
		/// <returns></returns>
		private bool erzeugeDifferenzliste(bool bDiffListe, string[] vStrFilialen, AI_WaitForm wait)
		{
			if (m_Inventur == null || !m_Inventur.istPersistent())
			{
				return false;
			}

			// Dateien definieren
			DBDatei INVENTUR = null;
			DBDatei BESTAND = null;
			DBDatei AUSPROTO = null;
			DBDatei WINVSICH = null;
			DBDatei WINVAUFN = null;

			try
			{
				// Ausgabedaten
				string strTempDir = getTmpDir(true);
				if (bDiffListe)
				{
					if (createDifferenzlisteAUS(strTempDir, ref INVENTUR, ref BESTAND) == false)
					{
						return false;
					}
				}
				else
				{
					AUSPROTO = createAbgleichProtokollAUS(strTempDir);
					if (AUSPROTO == null || !AUSPROTO.isValid())
					{
						return false;
					}

				}
				// Quelldateien initialisieren
				WINVSICH = new DBDatei("WINVSICH");
				if (!WINVSICH.isValid())
				{
					return false;
				}
				WINVAUFN = new DBDatei("WINVAUFN");
				if (!WINVAUFN.isValid())
				{
					return false;
				}
				WINVSICH.select("WINVSFIL");
				WINVAUFN.select("WINVAUFL");

				// Artikelobjekt definieren
				using (AI_Artikel Artikel = new AI_Artikel())
				{
					// Startet den Wartedialog
					if (wait != null)
					{
						wait.Maximum = vStrFilialen.Length;
						wait.Minimum = 0;
						wait.Value = 0;
						wait.Step = 1;
						wait.NachfrageAbbrechen = false;
					}

					string strWaitText = bDiffListe ? DBCode.DBGetText(884) : TaldeVik.DBCode.DBGetText(DBCode.DBTypes.__TLADA, 1, 23);
					bool bAbbrechen = false;
					int iMaxGroesse = AI_Einstellungen.MaxGroesse;
					int iInvId = m_Inventur.getId();
					string strIndex;
					// Laufe die Filialen durch.
					foreach (String actFilialy in vStrFilialen)
					{
						// Bei der Abgleichvorschau nur Filialen die noch nicht Abgeglichen werden, bei der Differenzliste alle Filialen.
						if (!bDiffListe && (
							m_Inventur.getAbgleichDatum(actFilialy, true) != DateTime.MinValue
							))
						{
							continue;
						}

						if (wait != null)
						{
							wait.MeldText = string.Format(strWaitText, actFilialy);
						}
						int[] viAufn = new int[iMaxGroesse];
						int[] viSich = new int[iMaxGroesse];

						strIndex = $"{{0:D0{WINVAUFN.GetFeldLen("ID")}}}";
						// Suche alle Artikel aus WINVAUFL.
						WINVAUFN.HISSeek(string.Format(strIndex, iInvId) + actFilialy);
						while (!WINVAUFN.eof())
						{
							// Statusbar updaten
							if (wait != null)
							{
								Application.DoEvents();
								if (wait.Cancelled)
								{
									bAbbrechen = true;
									break;
								}
							}
							// Aktuell bearbeiteter Satz gehört nicht mehr zu der aktuellen InventurID
							if (WINVAUFN.GetInt("ID") != iInvId || WINVAUFN.GetStr("FILIALE") != actFilialy)
							{
								break;
							}
							strIndex = $"{{0:D0{WINVSICH.GetFeldLen("ID")}}}";
							//Suche den Satz aus WINVSICH welcher den gleichen IARTNR hat.
							string strIArtNr = WINVAUFN.GetStr("IARTNR");
							bool bDifferenz = false;
							if (WINVSICH.HISHartSeek(string.Format(strIndex, iInvId) + actFilialy + strIArtNr) == DBCode.__r4success)
							{
								// Soll Wert auffüllen, wo kein Ist Wert exiestiert.
								for (int i = 0; i < iMaxGroesse; ++i)
								{
									viAufn[i] = WINVAUFN.GetInt($"BGR{i + 1}");
									if (viAufn[i] < 0)
									{
										viAufn[i] = 0;
									}
									viSich[i] = WINVSICH.GetInt($"BGR{i + 1}");

									if (viAufn[i] != viSich[i])
									{
										bDifferenz = true;
									}
								}
							}
							else
							{
								// Es gibt unter dieser Filiale und ArtikelNummer keine Ist Menge in WINVSICH.
								// Damit ist die Sollmenge überflüssig. In der Regel sollte das nicht vom anwender gemacht werden, wenn ja dann ist die Warscheinlichkeit gegeben das sowar schon der Fehler passiert ist.
								for (int i = 0; i < iMaxGroesse; ++i)
								{
									viAufn[i] = WINVAUFN.GetInt($"BGR{i + 1}");
									if (viAufn[i] < 0)
									{
										viAufn[i] = 0;
									}
									else if (viAufn[i] > 0)
									{
										bDifferenz = true;
									}

									viSich[i] = 0;
								}
							}
							// Prüfe: Gab es überhaupt eine Differenz?
							if (bDifferenz == true)
							{
								bool bOk = true;
								// Wurde der Artike schon mal geladen, falls nicht lade ist und schreibe ihn heraus.
								if (!Artikel.IstPersistent() || Convert.ToInt32(Artikel.getIArtNr()) != Convert.ToInt32(strIArtNr))
								{
									bOk = Artikel.loadWithIArtNr(strIArtNr);
									if (bOk == true)
									{
										if (bDiffListe == true)
										{
											// Schreibe Artikel in INVENTUR
											schreibeINVENTUR(INVENTUR, Artikel);
										}
									}
								}

								if (bOk == true)
								{
									// Schreibe Felder in BESTAND für die Differenzliste
									if (bDiffListe == true)
									{
										schreibeBESTAND(BESTAND, Artikel, actFilialy, viAufn, viSich);
									}
									// Schreibe Felder in PROTOKOLL für den Abgleich
									else
									{
										int[] actBook = Artikel.getBestAll(actFilialy);
										schreibePROTOKOLL(AUSPROTO, Artikel, actFilialy, viAufn, viSich, actBook);
									}
								}
							}
							WINVAUFN.HISSkip();
						}
						if (bAbbrechen == true)
						{
							break;
						}
						// gleiche Art für WINVSICH
						strIndex = $"{{0:D0{WINVSICH.GetFeldLen("ID")}}}";
						WINVSICH.HISSeek(string.Format(strIndex, iInvId) + actFilialy);
						while (!WINVSICH.eof())
						{
							// Statusbar updaten
							if (wait != null)
							{
								Application.DoEvents();
								if (wait.Cancelled)
								{
									bAbbrechen = true;
									break;
								}
							}
							if (WINVSICH.GetInt("ID") != iInvId || WINVSICH.GetStr("FILIALE") != actFilialy)
							{
								break;
							}

							strIndex = $"{{0:D0{WINVAUFN.GetFeldLen("ID")}}}";
							string strIArtNr = WINVSICH.GetStr("IARTNR");
							if (WINVAUFN.HISHartSeek(string.Format(strIndex, iInvId) + actFilialy + strIArtNr) != DBCode.__r4success)
							{
								// Gab es überhaupt Ist Werte?
								for (int i = 0; i < iMaxGroesse; ++i)
								{
									viAufn[i] = 0;
									viSich[i] = WINVSICH.GetInt($"BGR{i + 1}");
								}
								bool bOk = true;
								// Wurde der Artike schon mal geladen, falls nicht lade ist und schreibe ihn heraus.
								if (!Artikel.IstPersistent() || Convert.ToInt32(Artikel.getIArtNr()) != Convert.ToInt32(strIArtNr))
								{
									bOk = Artikel.loadWithIArtNr(strIArtNr);
									if (bOk == true)
									{
										if (bDiffListe == true)
										{
											// Schreibe Artikel in INVENTUR
											schreibeINVENTUR(INVENTUR, Artikel);
										}
									}
								}
								if (bOk == true)
								{
									// Schreibe Felder in BESTAND für die Differenzliste
									if (bDiffListe == true)
									{

										schreibeBESTAND(BESTAND, Artikel, actFilialy, viAufn, viSich);
									}
									// Schreibe Felder in PROTOKOLL für den Abgleich
									else
									{
										int[] actBook = Artikel.getBestAll(actFilialy);
										schreibePROTOKOLL(AUSPROTO, Artikel, actFilialy, viAufn, viSich, actBook);
									}
								}
							}
							WINVSICH.HISSkip();
						}
						if (bAbbrechen == true)
						{
							break;
						}
						if (wait != null)
						{
							wait.stepIt();
						}
					}
					if (INVENTUR != null && INVENTUR.isValid())
					{
						INVENTUR.close();
					}
					if (BESTAND != null && BESTAND.isValid())
					{
						BESTAND.close();
					}
					if (AUSPROTO != null && AUSPROTO.isValid())
					{
						AUSPROTO.close();
					}
					if (wait != null)
					{
						wait.Close();
						wait.Dispose();
					}

					if (bAbbrechen == true)
					{
						return false;
					}
				}
				// Den Bericht(se) ausgeben.
				string strListe = bDiffListe ? "InventurDifferenzliste" : "InventurAbglVorschau";
				string strInvName = bDiffListe ? DBCode.DBGetText(DBCode.DBTypes.__TLADA, 2, 9, m_Inventur.getName().Trim()) : m_Inventur.getName().Trim();
				if (druckeListe(strListe, strTempDir, true, strInvName))
				{
					Cursor.Current = Cursors.WaitCursor;
                    DateTime dHeute = DateTime.Today;
					foreach (String strFilialy in vStrFilialen)
					{
						m_Inventur.setDiffDruckDat(strFilialy, dHeute);
					}
					return true;
				}
				else
				{
					return false;
				}
			}
			// Dateien schließen
			finally
			{
				if (INVENTUR != null)
				{
					if (INVENTUR.isValid())
					{
						INVENTUR.close();
					}
					INVENTUR.Dispose();
				}
				if (BESTAND != null)
				{
					if (BESTAND.isValid())
					{
						BESTAND.flush();
						BESTAND.close();
					}
					BESTAND.Dispose();
				}
				if (AUSPROTO != null)
				{
					if (AUSPROTO.isValid())
					{
						AUSPROTO.close();
					}
					AUSPROTO.Dispose();
				}
				if (WINVAUFN != null)
				{
					if (WINVAUFN.isValid())
					{
						WINVAUFN.close();
					}
					WINVAUFN.Dispose();
				}
				if (WINVSICH != null)
				{
					if (WINVSICH.isValid())
					{
						WINVSICH.close();
					}
					WINVSICH.Dispose();
				}
			}
		}

		/// <summary>
		/// Schreibt die Felder in PROTOKOLL für den Abgleich
		/// </summary>
		/// <param name="PROTOKOLL"></param>
		/// <param name="Artikel"></param>
		/// <param name="strFil"></param>
		/// <param name="viIst"></param>
		/// <param name="viSoll"></param>
		/// <returns></returns>
		private bool schreibePROTOKOLL(DBDatei PROTOKOLL, AI_Artikel Artikel, string strFil, int[] viIst, int[] viSoll, int[] viBestAlt)
		{
			using (AI_Einstellungen Einstell = new AI_Einstellungen())
			{
				int iDiff;
				string strIdx = $"{{0:D0{PROTOKOLL.GetFeldLen("GROESSIDX")}}}";
				string[] vBez = Artikel.getGroeBezOrigAll();
				for (int i = 0; i < viIst.Length; ++i)
				{
					if (viIst[i] != viSoll[i])
					{
						if (PROTOKOLL.NeuAppend() != DBCode.__r4success)
						{
							return false;
						}
						iDiff = viIst[i] - viSoll[i];
						PROTOKOLL.Put("IARTNR", Artikel.getIArtNr());
						PROTOKOLL.Put("ARTIKEL_NR", Einstell.getArtikelMitMaske(Artikel.getArtikel_Nr()));
						PROTOKOLL.Put("FILIALE", strFil);
						PROTOKOLL.Put("GROESSIDX", string.Format(strIdx, i + 1));
						if ((vBez != null) && vBez.Length > i)
						{
							PROTOKOLL.Put("GROESSBEZ", vBez[i]);
						}
						PROTOKOLL.Put("SOLL", viSoll[i]);
						PROTOKOLL.Put("IST", viIst[i]);
						PROTOKOLL.Put("DIFF", iDiff);
						PROTOKOLL.Put("BESTALT", viBestAlt[i]);
						if (viBestAlt[i] + iDiff < 0 && !Einstell.getMinusBestand())
						{
							PROTOKOLL.Put("BESTNEU", 0);
							PROTOKOLL.Put("FEHLER", "X");
						}
						else
						{
							PROTOKOLL.Put("BESTNEU", viBestAlt[i] + iDiff);
						}
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Initialisiert die DatenDateien für den Druck einer Bewertung.
		/// </summary>
		/// <param name="strDruckBewTempDir"></param>
		/// <returns></returns>
		private bool createBewertungAUS(string strDruckBewTempDir)
		{
			try
			{
				m_AUS_WINVBWRT = new DBDatei();
				string strTempName = "AUSW001.DBF";
				m_AUS_WINVBWRT.HISCreate(strDruckBewTempDir + strTempName, TaldeVik.DBCode.GetDBF() + "WINVBWRT", false);
				if (!m_AUS_WINVBWRT.isValid())
				{
					return false;
				}
				m_AUS_WINVBWRT.InitFelder();
				m_AUS_WINVBWRT.SetAutoAZ(false);

				m_AUSBEW = new DBDatei();
				strTempName = "AUSW101.DBF";
				string strTempIndex = "AUSW101.NTX";
				string strAlias = "AUSW101";
				FIELD4INFONet[] vPFelder =
				{
					new FIELD4INFONet("IARTNR", 'C', 6, 0, 0),
					new FIELD4INFONet("WARGRP", 'C', (ushort)((m_Einstellungen.getFedas())?(6):(TaldeVik.DBCode.DBGetFeldLen("ARTIKEL", "WARGRP"))), 0, 0),
					new FIELD4INFONet("ARTIKEL_NR", 'C', 30, 0, 0),
					new FIELD4INFONet("FARBE", 'N', 4, 0, 0),
					new FIELD4INFONet("FARBBEZ", 'C', 50, 0, 0),
					new FIELD4INFONet("SAISON", 'N', 2, 0, 0),
					new FIELD4INFONet("SAISONBEZ", 'C', 50, 0, 0),
					new FIELD4INFONet("HERSTELL", 'N', (ushort)TaldeVik.DBCode.DBGetFeldLen("LIEFERER", "NUMMER"), 0, 0),
					new FIELD4INFONet("HERST_BEZ", 'C', 50, 0, 0),
					new FIELD4INFONet("MENGE", 'N', 6, 0, 0),
					new FIELD4INFONet("VK1", 'N', 13, 2, 0),
					new FIELD4INFONet("VK", 'N', 13, 2, 0),
					new FIELD4INFONet("EKB", 'N', 13, 2, 0),
					new FIELD4INFONet("EKN", 'N', 13, 2, 0),
					new FIELD4INFONet("VK1_USR", 'N', 13, 2, 0),
					new FIELD4INFONet("VK_USR", 'N', 13, 2, 0),
					new FIELD4INFONet("EKB_USR", 'N', 13, 2, 0),
					new FIELD4INFONet("EKN_USR", 'N', 13, 2, 0),
					new FIELD4INFONet("EKMB", 'N', 13, 2, 0),
					new FIELD4INFONet("EKMN", 'N', 13, 2, 0),
					new FIELD4INFONet("EKMB_USR", 'N', 13, 2, 0),
					new FIELD4INFONet("EKMN_USR", 'N', 13, 2, 0),
					new FIELD4INFONet("TWB", 'N', 13, 2, 0),
					new FIELD4INFONet("TWN", 'N', 13, 2, 0),
					new FIELD4INFONet("TWB_USR", 'N', 13, 2, 0),
					new FIELD4INFONet("TWN_USR", 'N', 13, 2, 0),
					new FIELD4INFONet("TWAB", 'N', 11, 2, 0),
					new FIELD4INFONet("TWAN", 'N', 11, 2, 0),
					new FIELD4INFONet("WARGRP1", 'C', 4, 0, 0),
					new FIELD4INFONet("WARGRP1BEZ", 'C', 50, 0, 0),
					new FIELD4INFONet("WARGRP2", 'C', 4, 0, 0),
					new FIELD4INFONet("WARGRP2BEZ", 'C', 50, 0, 0),
					new FIELD4INFONet("ART", 'C', 2, 0, 0),
					new FIELD4INFONet("WAEHRUNG", 'C', 3, 0, 0),
					new FIELD4INFONet("WAEHR_USR", 'C', 3, 0, 0),
				};
				m_AUSBEW.HISCreate(strDruckBewTempDir + strTempName, vPFelder, false);
				if (!m_AUSBEW.isValid())
				{
					return false;
				}
				m_AUSBEW.InitFelder();
				if (m_AUSBEW.CreateIndex(strDruckBewTempDir + strTempIndex, "WARGRP+ARTIKEL_NR",
					false) != DBCode.__r4success)
				{
					return false;
				}
				m_AUSBEW.SetAutoAZ(false);
				m_AUSBEW.select(strAlias);
			}
			catch (TALDEVIKException e)
			{
				if (m_AUS_WINVBWRT != null)
				{
					if (m_AUS_WINVBWRT.isValid())
					{
						m_AUS_WINVBWRT.close();
					}
					m_AUS_WINVBWRT.Dispose();
				}

				if (m_AUSBEW != null)
				{
					if (m_AUSBEW.isValid())
					{
						m_AUSBEW.close();
					}
					m_AUSBEW.Dispose();
				}
				e.DoMessageBox();
				return false;
			}
			return true;
		}
	}
}
