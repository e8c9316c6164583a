using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using TaldeVik;

namespace MiroRo.Artikel
{
	/// <summary>
	/// The native half of the article: its custom properties. DEFPROPS defines them (ID, KURZNAME,
	/// NAME, DATATYPE C/N/D/L(B), LAENGE, DEZ, MITLISTE, COLL_ID, SHOPEXPORT, TRANSLATE); a
	/// property with a list keeps the chosen key in ART_CUST (IARTNR, ID, KEY), whose texts the
	/// list CUSTPROP holds (ID = COLL_ID, KEY, VALUE, VALUE2) with translations in CUSTLANG (ID,
	/// KEY, SPRACHE, VALUE); one without a list keeps its value in ARTCUSTC (text), ARTCUSTN
	/// (number), ARTCUSTD (DATUM) or ARTCUSTB (yes/no), as 007 assigns them.
	/// </summary>
	partial class AI_Artikel
	{
		private static DBSatz Definition(string ID)
		{
			return (ID ?? "").Trim() == "" ? null : ArtikelTabellen.Erster("defprops", db => db.GetTrim("ID") == ID.Trim());
		}
		private static bool MitListe(DBSatz def) => def.GetBool("mitliste", false) && def.GetTrim("coll_id", false) != "";
		private static CUSTPROP_DATATYPE_NET Datentyp(DBSatz def)
		{
			switch (def.GetTrim("datatype", false).ToUpperInvariant())
			{
				case "N": return CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_NUM;
				case "D": return CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_DATE;
				case "B":
				case "L": return CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_BOOL;
				default: return CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_ALPHA;
			}
		}
		private static string WerteTabelle(DBSatz def)
		{
			if (MitListe(def))
				return "art_cust";
			switch (Datentyp(def))
			{
				case CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_NUM: return "artcustn";
				case CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_DATE: return "artcustd";
				case CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_BOOL: return "artcustb";
				default: return "artcustc";
			}
		}
		/// <summary>
		/// The article's value record of the property; null when it has none.
		/// </summary>
		private DBSatz WertSatz(DBSatz def)
		{
			if (def == null || !IstPersistent(false))
				return null;
			string strIArtNr = IArtNr, strID = def.GetTrim("id", false);
			return ArtikelTabellen.Erster(WerteTabelle(def), db => DBSatz.GleicheNr(db.GetStr("IARTNR"), strIArtNr) && db.GetTrim("ID") == strID);
		}
		private static string WertText(DBSatz def, DBSatz wert)
		{
			if (wert == null)
				return "";
			if (MitListe(def))
				return wert.GetTrim("key", false);
			return Datentyp(def) == CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_DATE ? wert.GetTrim("datum", false) : wert.GetTrim("value", false);
		}
		private static DBSatz ListenEintrag(DBSatz def, string strKey)
		{
			string strColl = def.GetTrim("coll_id", false);
			return strKey == "" ? null : ArtikelTabellen.Erster("custprop", db => db.GetTrim("ID") == strColl && db.GetTrim("KEY") == strKey);
		}

		/// <summary>
		/// The value as stored: the key of a list property, else the value (a date as yyyyMMdd);
		/// empty when the article has none.
		/// </summary>
		public unsafe string getCustProp(string ID, bool bRefresh)
		{
			DBSatz def = Definition(ID);
			return def == null ? "" : WertText(def, WertSatz(def));
		}
		/// <summary>
		/// The list text (CUSTPROP.VALUE) of the chosen key; the value itself without a list.
		/// </summary>
		public unsafe string getCustPropBez(string ID, bool bRefresh)
		{
			DBSatz def = Definition(ID);
			if (def == null)
				return "";
			string strWert = WertText(def, WertSatz(def));
			if (!MitListe(def))
				return strWert;
			DBSatz e = ListenEintrag(def, strWert);
			return e == null ? "" : e.GetTrim("value", false);
		}
		public unsafe bool getCustPropBool(string ID, bool bRefresh)
		{
			DBSatz def = Definition(ID);
			DBSatz w = def == null ? null : WertSatz(def);
			return w != null && w.GetBool("value", false);
		}
		public unsafe double getCustPropDbl(string ID, bool bRefresh)
		{
			DBSatz def = Definition(ID);
			DBSatz w = def == null ? null : WertSatz(def);
			return w == null ? 0.0 : w.GetDouble("value", false);
		}
		public unsafe int getCustPropInt(string ID, bool bRefresh) => (int)Math.Round(getCustPropDbl(ID, bRefresh));
		/// <summary>
		/// A date property as dd.MM.yy; empty when none is set.
		/// </summary>
		public unsafe string getCustPropDatum2(string ID, bool bRefresh)
		{
			DBSatz def = Definition(ID);
			DBSatz w = def == null ? null : WertSatz(def);
			DateTime dt = w == null ? DateTime.MinValue : w.GetDatum("datum", false);
			return dt == DateTime.MinValue ? "" : dt.ToString("dd.MM.yy", CultureInfo.InvariantCulture);
		}
		/// <summary>
		/// Sets the property of an article in the table (the list key, or the value in the
		/// property's type: a number with '.' or ',' as decimal point, a date as yyyyMMdd or
		/// dd.MM.yyyy, yes/no as 1/T/J/Y); an empty text removes it.
		/// </summary>
		public unsafe bool setCustProp(string rfStrID, string rfStrKey, bool bWrite)
		{
			DBSatz def = Definition(rfStrID);
			if (def == null || !IstPersistent(false))
				return false;
			string strWert = (rfStrKey ?? "").Trim();
			DBSatz w = WertSatz(def);
			if (strWert == "")
				return w == null || w.Loesche();
			bool bNeu = w == null;
			if (bNeu)
			{
				w = new DBSatz(WerteTabelle(def));
				w.Set("iartnr", IArtNr, false);
				w.Set("id", def.GetTrim("id", false), false);
			}
			if (MitListe(def))
				w.Set("key", strWert, false);
			else
			{
				switch (Datentyp(def))
				{
					case CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_NUM:
						double d;
						if (!double.TryParse(strWert.Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out d))
							return false;
						w.Set("value", d, false);
						break;
					case CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_DATE:
						DateTime dt = ArtikelTabellen.TextDatum(strWert);
						if (dt == DateTime.MinValue)
							return false;
						w.Set("datum", dt, false);
						break;
					case CUSTPROP_DATATYPE_NET.CUSTPROP_DATATYPE_BOOL:
						w.Set("value", "1TJY".IndexOf(char.ToUpperInvariant(strWert[0])) >= 0, false);
						break;
					default:
						w.Set("value", strWert, false);
						break;
				}
			}
			return bNeu ? w.Einfuegen() : w.Schreibe();
		}

		/// <summary>
		/// The properties marked for the shop export (all, or those of listIDs) with the article's
		/// values: for a list property strValue1/strValue2 as "KEY|VALUE"/"KEY|VALUE2" and, for a
		/// translated list with languages asked for, the translations of VALUE by language;
		/// bOhneLeere leaves out those the article has no value for. Gives their number.
		/// </summary>
		public unsafe int getAllPropertyPropertiesForIShopExport(out List<MiroRo.Artikel.AI_Artikel.STRUCT_HISCustExport> listPropertiesForIShopExport, List<string> listIDs, bool bOhneLeere, List<string> vSpracheListe)
		{
			listPropertiesForIShopExport = new List<STRUCT_HISCustExport>();
			List<DBSatz> defs = ArtikelTabellen.Alle("defprops", db => db.GetBool("SHOPEXPORT"));
			defs.Sort((x, y) => string.CompareOrdinal(x.GetTrim("id", false), y.GetTrim("id", false)));
			foreach (DBSatz def in defs)
			{
				string strID = def.GetTrim("id", false);
				if (listIDs != null && !listIDs.Exists(s => (s ?? "").Trim() == strID))
					continue;
				string strWert = WertText(def, WertSatz(def));
				if (bOhneLeere && strWert == "")
					continue;
				STRUCT_HISCustExport c = new STRUCT_HISCustExport();
				c.ID = strID;
				c.strKurzname = def.GetTrim("kurzname", false);
				c.strName = def.GetTrim("name", false);
				c.datatype = Datentyp(def);
				c.iLaenge = def.GetInt("laenge", false);
				c.iDez = def.GetInt("dez", false);
				c.bMitListe = MitListe(def);
				c.bTranslate = def.GetBool("translate", false);
				if (c.bMitListe)
				{
					DBSatz e = ListenEintrag(def, strWert);
					c.strValue1 = strWert == "" ? "" : strWert + "|" + (e == null ? "" : e.GetTrim("value", false));
					c.strValue2 = strWert == "" ? "" : strWert + "|" + (e == null ? "" : e.GetTrim("value2", false));
					if (c.bTranslate && vSpracheListe != null && strWert != "")
					{
						string strColl = def.GetTrim("coll_id", false);
						c.slSpracheToValue2 = new SortedList();
						foreach (string strSprache in vSpracheListe)
						{
							DBSatz t = ArtikelTabellen.Erster("custlang", db => db.GetTrim("ID") == strColl && db.GetTrim("KEY") == strWert && db.GetTrim("SPRACHE") == strSprache);
							c.slSpracheToValue2[strSprache] = t == null ? "" : t.GetTrim("value", false);
						}
					}
				}
				else
					c.strValue1 = strWert;
				listPropertiesForIShopExport.Add(c);
			}
			return listPropertiesForIShopExport.Count;
		}
	}
}
