/*
 * Answers a barcode request with the articles that match it. The barcode is first searched in the
 * EAN_CODE file, collecting every distinct internal article number stored under that code. Only if
 * none is found is it read as an in-house barcode via AI_Artikel.PruefeBarcode. Each collected
 * number is then loaded, and articles that load and pass istGueltig are returned as ArtikelInfo
 * entries. A search with no matches returns true with an empty list; any exception returns false
 * with a null answer.
 */
using System;
using System.Collections.Generic;
using System.Management;
using System.Linq;
using HisCloudLib;
using HisCloudLib.Fotobox;
using TaldeVik;

namespace MiroRo.Fotobox
{
    public static class AI_Fotobox
    {
        public static Boolean holeArtikelZuBarcode(Anfrage_Barcode oAnfrage, out Antwort_Barcode oAntwort)
        {
            oAntwort = new Antwort_Barcode();
            oAntwort.Artikel = new List<ArtikelInfo>();
            try
            {
                //*Auswertung des/der Barcodes*
                List<string> aIArtNr = new List<string>();

                // The trimmed barcode is used both as the seek key and as the CODE value each
                // record must match.
                string strBarcode = oAnfrage.barcode.Trim();
                //Zuerst in der EAN_CODE-Datei suchen
                using (TaldeVik.DBDatei oEAN = new TaldeVik.DBDatei("EAN_CODE"))
                {
                    if(oEAN.isValid())
                    {
                        if (oEAN.select("EAN_CODE") == TaldeVik.DBCode.__r4success)
                        {
                            if (oEAN.HISHartSeek(strBarcode) == TaldeVik.DBCode.__r4success)
                            {
                                // After a successful seek, the loop reads consecutive records
                                // while CODE still equals the barcode, skipping empty and
                                // duplicate IARTNR values.
                                while (!oEAN.eof() && oEAN.GetTrim("CODE") == strBarcode)
                                {
                                    string strTemp = oEAN.GetTrim("IARTNR");
                                    if (strTemp != string.Empty && !aIArtNr.Contains(strTemp))
                                        aIArtNr.Add(strTemp);
                                    oEAN.HISSkip();
                                }
                            }
                        }
                    }
                    if (oEAN.isValid())
                        oEAN.close();
                }

                //wenn nix in der EAN_CODE-Datei gefunden wurde versuchen wir es mit der Auswertung des internen EAN-Barcodes
                if (aIArtNr.Count() == 0)
                {
                    string strInterneArtikelNummer = MiroRo.Artikel.AI_Artikel.PruefeBarcode(strBarcode);
                    if (strInterneArtikelNummer != string.Empty)
                    {
                        // This fallback adds at most one number, the first six characters of the
                        // PruefeBarcode result.
                        aIArtNr.Add(strInterneArtikelNummer.Substring(0,6));
                    }
                }

                //aIArtNr enthaelt jetzt alle InterneArtikelNummer, die zu diesem Barcode gehoeren.
                if (aIArtNr.Count() > 0)
                {
                    // One AI_Artikel instance is reused for every number and reloaded by
                    // loadWithIArtNr each time.
                    using (MiroRo.Artikel.AI_Artikel a = new MiroRo.Artikel.AI_Artikel())
                    {
                        foreach (string strIntArtNr in aIArtNr)
                        {
                            if (a.loadWithIArtNr(strIntArtNr) && a.istGueltig())
                            {
                                ArtikelInfo artikelInfo = new ArtikelInfo();
                                artikelInfo.ArtNr = MiroRo.Misc.AI_Einstellungen.ArtikelMitMaske(a.getArtikel_Nr().Trim());
                                artikelInfo.IntArtNr = strIntArtNr;
                                artikelInfo.Hersteller = a.getLiefBez().Trim();
                                artikelInfo.Bezeichnung = a.getBezeich().Trim();
                                // Joins supplier number, colour name and colour text; trailing
                                // slashes are trimmed, so an empty colour text turns "L / F/" into
                                // "L / F".
                                artikelInfo.HerstellerArtNr = string.Format("{0} / {1}/{2}", a.getLiefNr().Trim(), a.getFarbeBez().Trim(), a.getFarbTxt().Trim()).TrimEnd(new char[] { '/' });
                                artikelInfo.Saison = a.getSaisonBez().Trim();
                                
                                oAntwort.Artikel.Add(artikelInfo);
                            }
                        }
                    }
                }
                return true;
            }
            catch (Exception)
            {
                oAntwort = null;
                return false;
            }
        }
    }
}
