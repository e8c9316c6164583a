/*
 * Part of the AI_VersandBestellung class: it builds an order document from a selection, reads
 * customer and bank data from the VSKUNDEN table, sends mail over SMTP, finds invoice and
 * delivery-note PDFs, copies Amazon records and works out DATEV cost centres and counter accounts.
 * Most public overloads just pass default arguments (int.MaxValue, 0, null, true or string.Empty)
 * on to a fuller overload. Table access follows one pattern: open a DBDatei, check isValid, select
 * an index, HISSeek or scan, read, then close and Dispose, with the same cleanup in the catch
 * block. The static payment-type and DATEV account lists are filled on first use and then shared
 * by every later call.
 */
using System;
using TaldeVik;

namespace MiroRo.DrareFen
{
	public partial class AI_VersandBestellung : MDL_WrapperBase
	{
		/// <summary>
		/// Builds an order document from a selection and inserts it. It fixes import type 101,
		/// invoice payment, no shipping costs, status zero and origin "selection", and turns both
		/// numbers into strings. It returns insert's result, or 0 when there are no positions or
		/// when any step throws.
		/// </summary>
		public static long insertAuswahl(int lAuswahlNr, int lKundNr, STRUC_DOKUMENT_POS[] vPos,
										 string strVerkaufsFiliale, System.DateTime dtAuswahlDatum,
										 int lPersonal) 
		{
			AI_VersandBestellung.STRUC_DOKUMENT doc = null;
			Kunden.AI_Kunde pKunde = null;
			int i;
			long iRet = 0;
			string strMandant = null;
			Basisdaten.AI_Filiale pFiliale;
			
			
			// vPos must not be null, because this check runs outside the try. An empty array
			// returns 0 without touching any table.
			if(vPos.Length < 1)
				return iRet;

			doc = new AI_VersandBestellung.STRUC_DOKUMENT();
			doc.iImportTyp = 101;
			doc.strNummer = lAuswahlNr.ToString();
			doc.dtDatum = dtAuswahlDatum;
			doc.strKundennummer = lKundNr.ToString();
			doc.iZahlungsArt = ZAHLART_RECHNUNG;
			doc.iVersandkosten = VERSANDKOSTEN_NEIN;
			doc.iStatus = STATUS_BEST_NULL;
			doc.iTyp = DOKUMENTTYP_BESTELLUNG;
			doc.iHerkunft = VERSANDHERKUNFT_AUSWAHL;

			// Renumbers the caller's array in place, starting at 1. For example, three positions
			// get iPos 1, 2 and 3, whatever values they held before.
			for(i=0;i<vPos.Length;i++)
				vPos[i].iPos = i+1;			
		
			pKunde = null;
			try
			{
				pFiliale = Basisdaten.AI_Filiale.getObject(strVerkaufsFiliale);
				// The customer's Mandant comes from the selling branch. A blank value falls back
				// to the main Mandant so that the customer lookup still has a key.
				strMandant = pFiliale.getMandant().Trim();
				if(strMandant.Length == 0)
					strMandant = Basisdaten.AI_Mandant.HauptMandant; 

				pKunde = new Kunden.AI_Kunde(strMandant.Trim(),lKundNr.ToString());
				
				// Passes an empty bank-data struct and 0, so no bank details reach the new order.
				iRet = AI_VersandBestellung.insert(lPersonal,pKunde,new Kunden.AI_Kunde.STRUCT_BV(),0,doc,vPos,strVerkaufsFiliale);				            
				
			}
			catch(System.Exception)
			{
				// Any failure in the branch lookup, the customer load or the insert ends here. The
				// customer object is released and the caller sees 0 instead of an exception.
				if(pKunde != null)
				{
					pKunde.Dispose();
                    pKunde = null;
				}

				iRet = 0;
			}
	
			
		
			
			return iRet;
		}
		
		/// <summary>
		/// Reads the record that VSKUNDEN is currently on, so the caller must have positioned the
		/// table first. Address, second (L-suffixed) address, remarks 1–5 and the "forget" flag go
		/// into a new customer object. Bank fields go into bv and consent fields go into dsgvo.
		/// Every value except the birth date is read with GetTrim.
		/// </summary>
		public static Kunden.AI_Kunde getVSKunde(TaldeVik.DBDatei VSKUNDEN,out Kunden.AI_Kunde.STRUCT_BV bv,out Kunden.AI_Kunde.STRUCT_DSGVO dsgvo)
		{
			Kunden.AI_Kunde pKunde = null;

			bv = new Kunden.AI_Kunde.STRUCT_BV();
			dsgvo = new Kunden.AI_Kunde.STRUCT_DSGVO();

			pKunde = new Kunden.AI_Kunde();
			
			
			pKunde.setRefNummer(VSKUNDEN.GetTrim("REFSHOP"),false);
			pKunde.setAnrede(VSKUNDEN.GetTrim("Anrede"),false);
			pKunde.setFirma(VSKUNDEN.GetTrim("FIRMA"),false);
			pKunde.setName1(VSKUNDEN.GetTrim("NAME1"),false);
			pKunde.setName2(VSKUNDEN.GetTrim("NAME2"),false);
			pKunde.setZusatz(VSKUNDEN.GetTrim("Zusatz"),false);
			pKunde.setStrasse(VSKUNDEN.GetTrim("Strasse"),false);
			pKunde.setPLZ(VSKUNDEN.GetTrim("PLZ"),false);
			pKunde.setOrt(VSKUNDEN.GetTrim("Ort"),false);
			pKunde.setLand(VSKUNDEN.GetTrim("LAND"),false);
			pKunde.setGeschlecht(VSKUNDEN.GetTrim("GESCHLECHT"),false);
			pKunde.setGebDatum(VSKUNDEN.GetDatum4("GEBDATUM"),false);
			pKunde.setTelefon1(VSKUNDEN.GetTrim("Telefon1"),false);
			pKunde.setMobilTel(VSKUNDEN.GetTrim("MobilTel"),false);
			pKunde.setEmail(VSKUNDEN.GetTrim("Email"),false);
			pKunde.setTelefax(VSKUNDEN.GetTrim("Telefax"),false);
			pKunde.setUSTID(VSKUNDEN.GetTrim("USTID"),false);
			pKunde.setAnredeL(VSKUNDEN.GetTrim("AnredeL"),false);
			pKunde.setFirmaL(VSKUNDEN.GetTrim("LFIRMA"),false);
			pKunde.setName1L(VSKUNDEN.GetTrim("NAME1L"),false);
			pKunde.setName2L(VSKUNDEN.GetTrim("NAME2L"),false);
			pKunde.setZusatzL(VSKUNDEN.GetTrim("ZusatzL"),false);
			pKunde.setStrasseL(VSKUNDEN.GetTrim("StrasseL"),false);
			pKunde.setPLZL(VSKUNDEN.GetTrim("PLZL"),false);
			pKunde.setOrtL(VSKUNDEN.GetTrim("OrtL"),false);
			pKunde.setLandL(VSKUNDEN.GetTrim("LANDL"),false);
			pKunde.setTelefon1L(VSKUNDEN.GetTrim("TELEFONL"),false);
			pKunde.setMobilTelL(VSKUNDEN.GetTrim("MOBILTELL"),false);
			pKunde.setEmailL(VSKUNDEN.GetTrim("EMAILL"),false);
			pKunde.setBemerk(1, VSKUNDEN.GetTrim("BEMERK1"),false);
			pKunde.setBemerk(2, VSKUNDEN.GetTrim("BEMERK2"),false);
			pKunde.setBemerk(3, VSKUNDEN.GetTrim("BEMERK3"),false);
			pKunde.setBemerk(4, VSKUNDEN.GetTrim("BEMERK4"),false);
			pKunde.setBemerk(5, VSKUNDEN.GetTrim("BEMERK5"),false);
			
			bv.strKontoInhaber = VSKUNDEN.GetTrim("KNT_INHAB");
			bv.strKreditInstitut = VSKUNDEN.GetTrim("Kred_Inst");
			bv.strBLZ = VSKUNDEN.GetTrim("BLZ");
			bv.strKontoNr = VSKUNDEN.GetTrim("KONTO");
			bv.strIBAN = VSKUNDEN.GetTrim("IBAN");
			bv.strBIC = VSKUNDEN.GetTrim("SWIFT_BIC");
			
			pKunde.setVergessen(VSKUNDEN.GetTrim("VERGESSEN"),false);

			dsgvo.strZugestimmt  = VSKUNDEN.GetTrim("ZUELDATVER");
			dsgvo.strTelefon = VSKUNDEN.GetTrim("DSGVO_FON");
			dsgvo.strPost = VSKUNDEN.GetTrim("DSGVO_POST");
			dsgvo.strEmail = VSKUNDEN.GetTrim("DSGVO_MAIL");
			dsgvo.strSMS = VSKUNDEN.GetTrim("DSGVO_SMS");
			dsgvo.strUserDef1 = VSKUNDEN.GetTrim("DSGVO_USR1");
			dsgvo.strUserDef2 = VSKUNDEN.GetTrim("DSGVO_USR2");
			dsgvo.strUserDef3 = VSKUNDEN.GetTrim("DSGVO_USR3");
			dsgvo.strUserDef4 = VSKUNDEN.GetTrim("DSGVO_USR4");
			dsgvo.strUserDef5 = VSKUNDEN.GetTrim("DSGVO_USR5");
			dsgvo.strUserDef6 = VSKUNDEN.GetTrim("DSGVO_USR6");
			
			return pKunde;
		}

		/// <summary>
		/// Looks up the customer stored with order number strBestNr through the VSKUNBNR index. It
		/// returns null when the table is invalid, the seek misses or an exception occurs. bv and
		/// dsgvo are created before the try, so on a miss the caller still gets empty structs.
		/// </summary>
		public static Kunden.AI_Kunde getVSKunde(string strBestNr,out Kunden.AI_Kunde.STRUCT_BV bv,out Kunden.AI_Kunde.STRUCT_DSGVO dsgvo)
		{
			TaldeVik.DBDatei VSKUNDEN = null;
			Kunden.AI_Kunde pKunde = null;

			VSKUNDEN = null;
			bv = new Kunden.AI_Kunde.STRUCT_BV();
			dsgvo = new Kunden.AI_Kunde.STRUCT_DSGVO();
			
			try
			{
				pKunde = null;
				VSKUNDEN = new TaldeVik.DBDatei("VSKUNDEN");
				if(VSKUNDEN.isValid())
				{
					VSKUNDEN.select("VSKUNBNR");					
					if(VSKUNDEN.HISSeek(strBestNr) == TaldeVik.DBCode.__r4success)
					{
						// Only a successful seek positions the table, which the record-based
						// overload needs.
						pKunde = getVSKunde(VSKUNDEN,out bv,out dsgvo);						
						
					}
					VSKUNDEN.close();
				}

				if(VSKUNDEN != null) 
				{
					VSKUNDEN.Dispose();
					VSKUNDEN = null;
				}
				return pKunde;
			}
			catch(System.Exception)
			{
				if(VSKUNDEN != null)
				{					
					if(VSKUNDEN.isValid())
						VSKUNDEN.close();
					if(VSKUNDEN != null) 
					{
						VSKUNDEN.Dispose();
						VSKUNDEN = null;
					}
				}
				return null;
			}
		}

		/// <summary>
		/// Passes string.Empty as the last argument of the seven-parameter overload.
		/// </summary>
		public bool setPosWEErwartet(string strPos,string strFil,string strDekade,string strMonat,string strJahr,string strAufNrInt)
		{
			bool bRet = false;
			
			bRet = setPosWEErwartet(strPos,strFil,strDekade,strMonat,strJahr,strAufNrInt,string.Empty);
			
			return bRet;
		}

		// aktualisiere den Bestellstatus der Bestellung strBestNr
		public static int aktualisiere_BEST_STATUS(string strBestNr)
		{
			// Loads the order, updates its status and releases it before returning the result.
			// Only HISException is caught: it releases the object and is rethrown unchanged with
			// throw; other exception types pass through without this cleanup.
			AI_VersandBestellung pVersBest = null;

			pVersBest = null;
			
			try
			{
				pVersBest = new AI_VersandBestellung(strBestNr);			
				int iRet = pVersBest.aktualisiereBestStatus();
				
				if(pVersBest != null)
				{
					pVersBest.Dispose();
					pVersBest = null;
				}

				return iRet;
			}
			catch(HisExc.HISException)
			{
				if(pVersBest != null)
				{
					pVersBest.Dispose();
				}
				throw;			
			}
		}

		/// <summary>
		/// Passes true as the fourth argument.
		/// </summary>
		public int storniere(bool bNurOffene,string strPersonal,int iEtiDruck)
		{
			int iRet = 0;

			iRet = this.storniere(bNurOffene,strPersonal,iEtiDruck,true);
						
			return iRet;
		}

		/// <summary>
		/// Passes label printing 0, which in turn goes through the three-argument overload, so true
		/// is also added.
		/// </summary>
		public int storniere(bool bNurOffene,string strPersonal)
		{
			int iRet = 0;

			iRet = this.storniere(bNurOffene,strPersonal,0);
						
			return iRet;
		}

		/// <summary>
		/// This and the following position overloads (stornierePosition, erledigePos,
		/// storniereErledigePos, for string or int positions) all pass int.MaxValue as the last
		/// argument of the fuller overload.
		/// </summary>
		public bool stornierePosition(string strPos,string strPersonal)
		{
			bool bRet = false;

			bRet = this.stornierePosition(strPos,strPersonal,int.MaxValue);
						
			return bRet;
		}
		public bool stornierePosition(int iPos,string strPersonal)
		{
			bool bRet = false;

			bRet = this.stornierePosition(iPos,strPersonal,int.MaxValue);
						
			return bRet;
		}

		public bool erledigePos(bool bVerkauft, string strPos)
		{
			bool bRet = false;

			bRet = this.erledigePos(bVerkauft,strPos,int.MaxValue);
						
			return bRet;
		}
		
		public bool erledigePos(bool bVerkauft, int iPos)
		{
			bool bRet = false;

			bRet = this.erledigePos(bVerkauft,iPos,int.MaxValue);
						
			return bRet;
		}

		public bool storniereErledigePos(string strPos)
		{
			bool bRet = false;

			bRet = this.storniereErledigePos(strPos,int.MaxValue);
						
			return bRet;
		}
		
		public bool storniereErledigePos(int iPos)
		{
			bool bRet = false;

			bRet = this.storniereErledigePos(iPos,int.MaxValue);
						
			return bRet;
		}

		/// <summary>
		/// Passes null as the third argument of the list-based overload.
		/// </summary>
		public static bool sendMailToCustomer(int iTrigger,System.Collections.Generic.List<string> listBestNr)
		{
			bool bRet = false;

			bRet = sendMailToCustomer(iTrigger,listBestNr,null);
			
			return bRet;
		}
		
		/// <summary>
		/// This and the next two overloads pass 0 as the second argument. The version without a
		/// flag also fixes bRechnungsNr to true, and both versions without a handler pass null.
		/// </summary>
		public static bool sendMailToCustomer(int iTrigger,string strBestNr,string strRechNr,bool bRechnungsNr,System.Net.Mail.SendCompletedEventHandler handler)
		{
			bool bRet = false;

			bRet = sendMailToCustomer(iTrigger,0,strBestNr,strRechNr,bRechnungsNr,handler);
			
			return bRet;
		}

		public static bool sendMailToCustomer(int iTrigger,string strBestNr,string strRechNr,bool bRechnungsNr)
		{
			bool bRet = false;

			bRet = sendMailToCustomer(iTrigger,0,strBestNr,strRechNr,bRechnungsNr,null);
			
			return bRet;
		}

		public static bool sendMailToCustomer(int iTrigger,string strBestNr,string strRechNr)
		{
			bool bRet = false;

			bRet = sendMailToCustomer(iTrigger,0,strBestNr,strRechNr,true,null);
			
			return bRet;
		}

		/// <summary>
		/// Maps the flag to a mail trigger: true gives 1 and false gives 3. The mail is sent with
		/// no completion handler, so it goes through the synchronous path.
		/// </summary>
		public static bool sendMailToCustomer(string strMailParamID,string strBestNr,string strRechNr,bool bRechnungsNr)
		{
			bool bRet = false;
			int iMailTrigger;
			if(bRechnungsNr)
				iMailTrigger = 1;
			else
				iMailTrigger = 3;
			bRet = sendMailToCustomer(strMailParamID,strBestNr,strRechNr,iMailTrigger,null);
			
			return bRet;
		}

		/// <summary>
		/// Forwards with bRechnungsNr true, so the trigger used is 1.
		/// </summary>
		public static bool sendMailToCustomer(string strMailParamID,string strBestNr,string strRechNr)
		{
			bool bRet = false;

			bRet = sendMailToCustomer(strMailParamID,strBestNr,strRechNr,true);
			
			return bRet;
		}

		protected static bool MyRemoteServerCertificateValidationCallback(object sender,
		                                                          System.Security.Cryptography.X509Certificates.X509Certificate certificate,
		                                                          System.Security.Cryptography.X509Certificates.X509Chain chain,
		                                                          System.Net.Security.SslPolicyErrors sslPolicyErrors)
		{
			// A server certificate is accepted only when validation reported no policy errors at
			// all.
			return sslPolicyErrors == System.Net.Security.SslPolicyErrors.None;
		}

		/// <summary>
		/// Sends one message with explicit credentials, because default credentials are switched
		/// off. TLS 1.2 is added to the process-wide SecurityProtocol and the certificate callback
		/// is installed process-wide, where it stays after this method returns. The method returns
		/// true once the send finishes (synchronous) or has started (asynchronous). Errors reset
		/// SecurityProtocol and are thrown again.
		/// </summary>
		protected static bool sendMailInternal(
		    string strMailServer,
		    int iMailPort,
		    bool bMailSSL,
		    string strMailUser,
		    string strMailPW,
		    System.Net.Mail.MailMessage message,
			System.Net.Mail.SendCompletedEventHandler handler,
			string strRefNr)
		{
			System.Net.Mail.SmtpClient client = null;
			System.Net.SecurityProtocolType secProtocolOld;

		    client = new System.Net.Mail.SmtpClient(strMailServer, iMailPort);
			client.EnableSsl = bMailSSL;
		    client.UseDefaultCredentials = false;
		    client.Credentials = new System.Net.NetworkCredential(strMailUser, strMailPW);		    
		    
		    // The earlier protocol set is saved so it can be restored on every path: after a
		    // synchronous send, on completion of an asynchronous send, or on failure.
		    secProtocolOld = System.Net.ServicePointManager.SecurityProtocol;
		    
		    System.Exception mailException = null;

			try
			{
		        // The OR keeps every protocol that was already enabled and only adds TLS 1.2.
		        System.Net.ServicePointManager.SecurityProtocol = secProtocolOld | System.Net.SecurityProtocolType.Tls12;
				System.Net.ServicePointManager.ServerCertificateValidationCallback = 
		    		new System.Net.Security.RemoteCertificateValidationCallback(MyRemoteServerCertificateValidationCallback);

		    	if(handler == null)
		    	{
		    		client.Send(message);
				}
				else
				{
				    // This subscription is registered before the caller's handler. Event handlers
				    // run in subscription order, so the protocol is already restored when the
				    // handler runs.
				    client.SendCompleted += (s, e) => System.Net.ServicePointManager.SecurityProtocol = secProtocolOld;
				    client.SendCompleted += handler;
				    // SecurityProtocol is restored when the asynchronous send has completed.
				    client.SendAsync(message,strRefNr == null ? string.Empty : strRefNr);
				}

				// Only the synchronous path restores the protocol here. An asynchronous send may
				// still be running, so its restore is left to SendCompleted.
				if(handler == null)
					System.Net.ServicePointManager.SecurityProtocol = secProtocolOld;
				return true;
			}
			catch(System.Exception ex)
			{
				// SecurityProtocol wieder zurück setzen
		        System.Net.ServicePointManager.SecurityProtocol = secProtocolOld;
				mailException = ex;
				throw mailException;
			}
		}

		/// <summary>
		/// Sends a fixed test message synchronously with no handler and an empty reference. Invalid
		/// addresses make the MailMessage constructor throw, and SMTP failures come back from
		/// sendMailInternal.
		/// </summary>
		public static bool testSMTP(
		    string strMailServer,
		    int iMailPort,
		    bool bMailSSL,
		    string strMailUser,
		    string strMailPW,
		    string strFromAdr,
			string strToAdr)
		{
			System.Net.Mail.MailMessage message = null;
			
			message = new System.Net.Mail.MailMessage(strFromAdr, strToAdr);			
			message.Subject = "Test SMTP";
			message.Body = "Test SMTP";
			
			return sendMailInternal(strMailServer,iMailPort,bMailSSL,strMailUser,strMailPW,message,null,string.Empty);
		}

		public static unsafe string getPDFPath()
		{
			// Copies the zero-terminated characters that the native module returns into a managed
			// string.
			string strRet = new string(NativeModule.getChars(NativeModule.getPDFPathNative()));
			return strRet;
		}

		// gibt den Pfad der Rechnung im PDF Verzeichnis zurück
		// wenn bValidate = true wird verifiziert ob die Datei
		// auch existiert. Ist die Datei nicht vorhanden, wird
		// ein Leerstring zurückgegeben.
		public static string getPDFFilePathRech(string strDokNr,bool bValidate)
		{
			string strRet = null;
			bool bExists;

			// With validation, up to four candidates are tried in order until one exists. For a
			// number starting with "000" and LenRechNr ≥ 9, such as "000123456", the order is:
			// path("000123456"), path("123456"), PDF directory + name("000123456"), then PDF
			// directory + name("123456").
			if(bValidate)
			{
				strRet = getPDFFilePathRech(strDokNr);
				bExists =  System.IO.File.Exists(strRet);				

				// Because && short-circuits, Substring(0,3) runs only when the file is missing and
				// LenRechNr ≥ 9. In that case strDokNr must have at least three characters, or
				// Substring throws.
				if(!bExists && 
				   (LenRechNr >= 9) && 
				   (string.Compare(strDokNr.Substring(0,3),"000") == 0))
				{
					strRet = getPDFFilePathRech(strDokNr.Substring(3));
					bExists =  System.IO.File.Exists(strRet);
				}

				if(!bExists)
				{
					strRet = System.IO.Path.Combine(
											getPDFPath(),
											getPDFFileNameRech(strDokNr));
					bExists =  System.IO.File.Exists(strRet);
				}

				if(!bExists && 
				   (LenRechNr >= 9) && 
				   (string.Compare(strDokNr.Substring(0,3),"000") == 0))
				{
					strRet = System.IO.Path.Combine(
											getPDFPath(),
											getPDFFileNameRech(strDokNr.Substring(3)));
					bExists =  System.IO.File.Exists(strRet);
				}

				if(bExists)
				{
					return strRet;
				}
				else
				{
					return string.Empty;
				}
			}
			
			// Without validation, the primary path is returned unchecked, even if the file is
			// missing.
			return getPDFFilePathRech(strDokNr);			
		}

		// gibt den Pfad des Lieferscheins im PDF Verzeichnis zurück
		// wenn bValidate = true wird verifiziert ob die Datei
		// auch existiert. Ist die Datei nicht vorhanden, wird
		// ein Leerstring zurückgegeben.
		public static string getPDFFilePathLief(string strDokNr,bool bValidate)
		{
			string strRet = null;
			bool bExists;

			// Like the invoice lookup but with only two candidates, the primary path and then PDF
			// directory + file name, and with no stripping of leading zeros.
			if(bValidate)
			{
				strRet = getPDFFilePathLief(strDokNr);
				bExists =  System.IO.File.Exists(strRet);				

				if(!bExists)
				{
					strRet = System.IO.Path.Combine(
											getPDFPath(),
											getPDFFileNameLief(strDokNr));
					bExists =  System.IO.File.Exists(strRet);
				}

				if(bExists)
				{
					return strRet;
				}
				else
				{
					return string.Empty;
				}
			}
			
			return getPDFFilePathLief(strDokNr);			
		}

		public static unsafe string  getPDFFilePath(int iModus)
		{
			// Converts the native path for the given mode into a managed string.
			string strRet = new string(NativeModule.getChars(NativeModule.getPDFFilePathNative(iModus))); 
			return strRet;			
		}

		public static string getPDFFilePath(string strDokNr,int iModus)
		{
			string strRet = null;

			// Passes false as the third argument.
			strRet = getPDFFilePath(strDokNr,iModus,false);
			
			return strRet;
		}
		/// <summary>
		/// Copies the VSAMAZON record that belongs to this order and position strPos into a new
		/// record whose BESTPOS is strNeuePos, so the new position keeps the same Amazon customer
		/// data. If no record matches, nothing is written. Every exception is swallowed.
		/// </summary>
		private void aktualisiereFremdIDs(string strPos,string strNeuePos)
		{
			TaldeVik.DBDatei VSAMAZON = null;
			TaldeVik.DBDatei tmpVSAMAZON = null;
			string strBestNr = null;
			bool bFound;
			string strBestPosTmp;
	
			tmpVSAMAZON = null;
			VSAMAZON = null;
			try
			{
				VSAMAZON = new TaldeVik.DBDatei("VSAMAZON");
				if(VSAMAZON.isValid())
				{
					strBestNr = getBestNr();
					bFound = false;

					// suche den Satz 
					VSAMAZON.select("VSAMAZON");
					if(VSAMAZON.HISSeek(strBestNr) == TaldeVik.DBCode.__r4success)
					{
						// The seek has already landed on the first record for the order, so the
						// loop checks it before skipping. The scan stops at end of file or at the
						// first record with a different BESTNR. Both comparisons ignore case.
						do
						{							
							strBestPosTmp = VSAMAZON.GetStr("BESTPOS");
							if(string.Compare(strBestPosTmp,strPos,true) == 0)
							{
								bFound = true;
								break;
							}
							VSAMAZON.HISSkip();
						}while(!VSAMAZON.eof() && string.Compare(strBestNr,VSAMAZON.GetStr("BESTNR"),true) == 0);
					}

					if(bFound)
					{
						// erzeugen neuer Satz mit anderer BestPos und den gleichen Amazon-Kundendaten
						tmpVSAMAZON = null;
						try
						{
							// A second handle is opened so that VSAMAZON stays on the source
							// record while it is copied into the appended one.
							tmpVSAMAZON = new TaldeVik.DBDatei("VSAMAZON");
							if(tmpVSAMAZON.isValid())
							{
								tmpVSAMAZON.select("VSAMAZON");

								if(tmpVSAMAZON.NeuAppend() == TaldeVik.DBCode.__r4success)
								{
									if(tmpVSAMAZON.HISLock())
									{
										// BESTPOS is overwritten only when copyRecordByField
										// reports 1. The lock is released whatever the outcome.
										if(tmpVSAMAZON.copyRecordByField(VSAMAZON) == 1)
										{
											tmpVSAMAZON.Put("BESTPOS",strNeuePos);
										}
										tmpVSAMAZON.unlock();
									}
								}
							}
							if(tmpVSAMAZON != null) 
							{
								tmpVSAMAZON.Dispose();
								tmpVSAMAZON = null;
							}
						}
						catch(System.Exception)
						{
							if(tmpVSAMAZON != null)
							{					
								if(tmpVSAMAZON.isValid())
									tmpVSAMAZON.close();
								if(tmpVSAMAZON != null) 
								{
									tmpVSAMAZON.Dispose();
									tmpVSAMAZON = null;
								}
							}
						}
					}
				}

				if(VSAMAZON != null) 
				{
					VSAMAZON.Dispose();
					VSAMAZON = null;
				}
			}
			catch(System.Exception)
			{
				if(VSAMAZON != null)
				{					
					if(VSAMAZON.isValid())
						VSAMAZON.close();
					if(VSAMAZON != null) 
					{
						VSAMAZON.Dispose();
						VSAMAZON = null;
					}
				}
			}
		}

		//*** Methoden begin ***
		
		protected override unsafe void init()
		{
			// Resets the disposed flag and every table, writer and stream reference to null, so
			// the object starts with no open resources.
			m_bDisposed = false;
			m_pVerBest = null;
			
			m_VSK_BEST = null;
			m_VSP_BEST = null;
			m_VSP_BDZV = null;
			m_VST_BEST = null;
			m_VST_BEPO = null;

			m_VSK_RECH = null;
			m_VSP_RECH = null;
			m_VST_RECH = null;
			m_VST_REPO = null;
			
			m_VSK_LIEF = null;
			m_VSP_LIEF = null;
			m_VST_LIEF = null;
			m_VST_LIPO = null;

			m_fs = null;
			m_writer = null;
		}

		protected void initLoad()		
		{
			// Loading starts by calling delSperren.
			delSperren();
		}
		
		private void checkPtr()
		{
		}

		/// <summary>
		/// Uses the shared invoice routine with false as the third argument; the invoice variant
		/// below passes true.
		/// </summary>
		protected static unsafe bool erzeugeLiefScheinAUSW(CDateiObject* AUSW001,NativeResource* strTempDir)
		{
			bool bDocCreated = erzeugeRechnungsAUSW(AUSW001,strTempDir,false);

			return bDocCreated;
		}

		protected static unsafe bool erzeugeRechnungsAUSW(CDateiObject* AUSW001,NativeResource* strTempDir)
		{
			bool bDocCreated = erzeugeRechnungsAUSW(AUSW001,strTempDir,true);

			return bDocCreated;
		}

		private static unsafe bool  pollDHL_DPD(CDateiObject* VSK_RECH,
											 CAI_Kunde* pKunde,
											 double dRechSum,
											 double dGewicht,
											 bool bAusRechnung,											 
											 bool bDHL,
											 NativeResource* strFiliale)
		{
			// Turns the flag into the integer that pollDHL_DPD_UPS takes: true gives 0 and false
			// gives 1.
			int idhl;
			if(bDHL)
				idhl=0;
			else
				idhl = 1;
								
			return pollDHL_DPD_UPS(VSK_RECH,pKunde,dRechSum,dGewicht,bAusRechnung,idhl,strFiliale);			
		}

		private static void einlesenZahlarten()
		{
			// The payment types are read only once; later calls reuse the cached list.
			if(s_vZahlarten == null)
			{
				s_vZahlarten = AI_VersandParam.getZahlarten(false,false);
			}	
		}

		/// <summary>
		/// On first use it reads every VS_DATEV row from the top into three lists keyed by LKZ:
		/// gross, net and collective accounts. Loading is skipped whenever s_slBruttoKto is already
		/// set.
		/// </summary>
		private static void einlesenVS_DATEV()
		{
			TaldeVik.DBDatei VS_DATEV = null;
			
			string strLKZ = null;
			string strBpKonto = null;

			if(s_slBruttoKto == null)
			{
				VS_DATEV = null;
				try
				{
					VS_DATEV = new TaldeVik.DBDatei("VS_DATEV");
					if(VS_DATEV.isValid())
					{
						s_slBruttoKto = new System.Collections.SortedList();
						s_slNettoKto = new System.Collections.SortedList();
						s_slSammelKto = new System.Collections.SortedList();
						VS_DATEV.HISTop();
						while(!VS_DATEV.eof())
						{
							strLKZ = VS_DATEV.GetTrim("LKZ");
							// A repeated LKZ makes SortedList.Add throw. The catch closes the
							// table, but s_slBruttoKto is already set, so the rows read so far are
							// kept and the lists are not read again.
							s_slBruttoKto.Add(strLKZ,VS_DATEV.GetTrim("BRUTTO_KTO"));
							s_slNettoKto.Add(strLKZ,VS_DATEV.GetTrim("NETTO_KTO"));
							
							// With VersandAoA every SAMMEL value is stored, even an empty one.
							// Otherwise only non-empty values are stored, so an empty value counts
							// as "no collective account" in getGegenKtoNr.
							if(MiroRo.Misc.AI_Einstellungen.VersandAoA)
							{
								s_slSammelKto.Add(strLKZ,VS_DATEV.GetTrim("SAMMEL"));
							}
							else
							{	
								strBpKonto = VS_DATEV.GetTrim("SAMMEL");
								if(strBpKonto.Length > 0)
									s_slSammelKto.Add(strLKZ,VS_DATEV.GetTrim("SAMMEL"));
							}
							VS_DATEV.HISSkip();
						}
						VS_DATEV.close();
					}

					if(VS_DATEV != null) 
					{
						VS_DATEV.Dispose();
						VS_DATEV = null;
					}
				}
				catch(System.Exception)
				{
					if(VS_DATEV != null)
					{					
						if(VS_DATEV.isValid())
							VS_DATEV.close();
						if(VS_DATEV != null) 
						{
							VS_DATEV.Dispose();
							VS_DATEV = null;
						}
					}
				}
			}
		}

		/// <summary>
		/// Works out the DATEV cost centre in this order. First, when VersandDatevZahlartKto is on,
		/// a non-empty cost centre of the payment type is used, trimmed. Next, for Amazon payments
		/// the Amazon cost centre is used if that option is on. Next, if the shop option is on, the
		/// shop's cost centre is used, or an empty string when pShop is null. Last, the global cost
		/// centre.
		/// </summary>
		private static string getDATEVKst(TaldeVik.DBDatei VSK_RECH,AI_DrareFen pShop)
		{
			string strKst;

			AI_VersandParam.Zahlart pZahlart = null;

			if(MiroRo.Misc.AI_Einstellungen.VersandDatevZahlartKto)
			{
				pZahlart = getZahlart(VSK_RECH.GetInt("ZAHLART"));
				if(pZahlart.m_strFibuKost != null && pZahlart.m_strFibuKost.Length > 0)
				{
					strKst = pZahlart.m_strFibuKost.Trim();
				}
				else
				{
					if(MiroRo.Misc.AI_Einstellungen.VersandDatevAmazon &&
					   VSK_RECH.GetInt("ZAHLART") == ZAHLART_AMAZON)
					{
						strKst = MiroRo.Misc.AI_Einstellungen.VersandDatevAmazonKostSt;
					}
					else if(MiroRo.Misc.AI_Einstellungen.VersandDatevIShopKto)
					{
						if(pShop != null)
							strKst = pShop.getVSDTVKst().Trim();
						else
							strKst = string.Empty;
					}
					else
					{
						strKst = MiroRo.Misc.AI_Einstellungen.VersandDatevKst;				
					}
				}
			}
			else if(MiroRo.Misc.AI_Einstellungen.VersandDatevAmazon &&
					VSK_RECH.GetInt("ZAHLART") == ZAHLART_AMAZON)
			{
				strKst = MiroRo.Misc.AI_Einstellungen.VersandDatevAmazonKostSt;
			}
			else if(MiroRo.Misc.AI_Einstellungen.VersandDatevIShopKto)
			{
				if(pShop != null)
					strKst = pShop.getVSDTVKst().Trim();
				else
					strKst = string.Empty;
			}
			else
			{
				strKst = MiroRo.Misc.AI_Einstellungen.VersandDatevKst;				
			}

			return strKst;			
		}

		/// <summary>
		/// Works out the DATEV counter account in this order. First, a non-empty debit account of
		/// the payment type (only when VersandDatevZahlartKto is on; not trimmed). Next, the
		/// trimmed Amazon debit account for Amazon payments. Then a collective account chosen by
		/// the customer's country. Last, the customer's own account.
		/// </summary>
		private static string getGegenKtoNr(TaldeVik.DBDatei VSK_RECH,bool bVersandkosten)
		{
			string strKto;
			string strKndNr = null;
			string strLand = null;
			string strBpKto = null;
			Kunden.AI_Kunde pKunde = null;
			object objTmp = null;

			AI_VersandParam.Zahlart pZahlart = null;

			if(MiroRo.Misc.AI_Einstellungen.VersandDatevZahlartKto)
			{
				pZahlart = getZahlart(VSK_RECH.GetInt("ZAHLART"));
				if(pZahlart.m_strFibuDebit != null && pZahlart.m_strFibuDebit.Length > 0)
				{
					strKto = pZahlart.m_strFibuDebit;
				}
				else
				{
					if(MiroRo.Misc.AI_Einstellungen.VersandDatevAmazon &&
			   			VSK_RECH.GetInt("ZAHLART") == ZAHLART_AMAZON)
					{
						strKto = MiroRo.Misc.AI_Einstellungen.VersandDatevAmazonDebitKto.Trim();
					}
					else
					{

						// Makes sure the DATEV lists are loaded before the collective accounts are
						// checked.
						einlesenVS_DATEV();

							if(s_slSammelKto == null || s_slSammelKto.Count == 0)
							{
								if(!MiroRo.Misc.AI_Einstellungen.VersandDatevKundName)
								{
									strKndNr = null;
									if(Basisdaten.AI_Mandant.AnzMandanten > 1)
									{
										// With more than one Mandant the key also holds MANDANT,
										// so equal customer numbers from different Mandanten stay
										// apart.
										strKndNr = VSK_RECH.GetStr("MANDANT") + VSK_RECH.GetStr("KUND_NR");
								    }
									else
									{
										strKndNr = VSK_RECH.GetStr("KUND_NR");
								    }

									// The key is added when it is missing and overwritten
									// otherwise, so the last LIEFERADR seen for a customer is the
									// one kept.
									if(s_slKundNr[strKndNr] == null)
										s_slKundNr.Add(strKndNr,VSK_RECH.GetStr("LIEFERADR"));
				    				else
			    						s_slKundNr[strKndNr] = VSK_RECH.GetStr("LIEFERADR");				
				    			}
								// The customer account is the prefix followed by KUND_NR padded to
								// six digits. For example, prefix "1" and customer 42 give
								// "1000042".
								strKto = MiroRo.Misc.AI_Einstellungen.VersandDatevPraefixKunde + string.Format("{0:D06}",VSK_RECH.GetInt("KUND_NR"));
							}
							else
							{
								strBpKto = null;
								pKunde = null;
								try
								{
									pKunde = new Kunden.AI_Kunde(VSK_RECH.GetStr("KUND_NR"));
									// A customer with no country counts as "D". A country with no
									// entry of its own but inside the EU falls back to the "EU"
									// entry.
									strLand = pKunde.getLand().Trim();
									if(strLand.Length == 0)
										strLand = "D";

									objTmp = s_slSammelKto[strLand];
									if(objTmp == null && MiroRo.Misc.AI_Einstellungen.istEU_Land(strLand))
									{
										strLand = "EU";
										objTmp = s_slSammelKto[strLand];
									}

									if(objTmp != null)
									{
										strBpKto  = (string)objTmp;
									}

									if(pKunde != null)
									{
										pKunde.Dispose();
										pKunde = null;
									}
								}
								catch(System.Exception)
								{
									if(pKunde != null)
									{
										pKunde.Dispose();
										pKunde = null;
									}
								}

								// If loading the customer fails, or no non-empty collective
								// account is found, the customer's own account is used instead.
								if(strBpKto != null && strBpKto.Length > 0)
								{
									strKto = strBpKto;
								}
								else
								{
									strKto = MiroRo.Misc.AI_Einstellungen.VersandDatevPraefixKunde + string.Format("{0:D06}",VSK_RECH.GetInt("KUND_NR"));
								}
							}							
					}
				}
			}
			else if(MiroRo.Misc.AI_Einstellungen.VersandDatevAmazon &&
					VSK_RECH.GetInt("ZAHLART") == ZAHLART_AMAZON)
			{
				strKto = MiroRo.Misc.AI_Einstellungen.VersandDatevAmazonDebitKto.Trim();
			}
			else
			{

				// Same lookup as the branch above, for when accounts by payment type are switched
				// off and the payment is not an Amazon case.
				einlesenVS_DATEV();

					if(s_slSammelKto == null || s_slSammelKto.Count == 0)
					{
						if(!MiroRo.Misc.AI_Einstellungen.VersandDatevKundName)
						{
							strKndNr = null;
							if(Basisdaten.AI_Mandant.AnzMandanten > 1)
							{
								strKndNr = VSK_RECH.GetStr("MANDANT") + VSK_RECH.GetStr("KUND_NR");
						    }
							else
							{
								strKndNr = VSK_RECH.GetStr("KUND_NR");
						    }

							// Stores the latest delivery address under the same Mandant-aware
							// customer key as above.
							if(s_slKundNr[strKndNr] == null)
								s_slKundNr.Add(strKndNr,VSK_RECH.GetStr("LIEFERADR"));
		    				else
	    						s_slKundNr[strKndNr] = VSK_RECH.GetStr("LIEFERADR");				
		    			}
						strKto = MiroRo.Misc.AI_Einstellungen.VersandDatevPraefixKunde + string.Format("{0:D06}",VSK_RECH.GetInt("KUND_NR"));
					}
					else
					{
						strBpKto = null;
						pKunde = null;
						try
						{
							// Empty country means "D". For EU countries without their own entry,
							// the "EU" entry is tried.
							pKunde = new Kunden.AI_Kunde(VSK_RECH.GetStr("KUND_NR"));
							strLand = pKunde.getLand().Trim();
							if(strLand.Length == 0)
								strLand = "D";

							objTmp = s_slSammelKto[strLand];
							if(objTmp == null && MiroRo.Misc.AI_Einstellungen.istEU_Land(strLand))
							{
								strLand = "EU";
								objTmp = s_slSammelKto[strLand];
							}
							
							if(objTmp != null)
							{
								strBpKto  = (string)objTmp;
							}

							if(pKunde != null)
							{
								pKunde.Dispose();
								pKunde = null;
							}
						}
						catch(System.Exception)
						{
							if(pKunde != null)
							{
								pKunde.Dispose();
								pKunde = null;
							}
						}

						// If the country search found no usable collective account, the prefixed,
						// six-digit customer account is used.
						if(strBpKto != null && strBpKto.Length > 0)
						{
							strKto = strBpKto;
						}
						else
						{
							strKto = MiroRo.Misc.AI_Einstellungen.VersandDatevPraefixKunde + string.Format("{0:D06}",VSK_RECH.GetInt("KUND_NR"));
						}
					}
			}

			return strKto;							
		}
		
		//*** Methoden ende ***
	}
}
