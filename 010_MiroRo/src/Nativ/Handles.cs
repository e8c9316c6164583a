// Opaque handles of the native half: each pointer to one of these types is the IntPtr of a
// GCHandle (see Nativ.Zeiger) on a managed object of the native half; nothing dereferences them.
#pragma warning disable IDE1006
public struct CAI_Artikel { }
/// <summary>
/// Being empty, these structs only give each handle its own pointer type, so the compiler keeps a
/// CAI_Verkauf* from being passed where a CAI_Umtausch* is wanted.
/// </summary>
public struct CAI_ArtikelArt { }
public struct CAI_DispoPreisGrp { }
public struct CAI_DrareFen { }
public struct CAI_DruckLiefRech { }
public struct CAI_EckVK { }
public struct CAI_Einstellungen { }
public struct CAI_EtikettArt { }
public struct CAI_Etiketten { }
public struct CAI_Farbe { }
public struct CAI_Fedas { }
public struct CAI_Filiale { }
public struct CAI_Filter { }
public struct CAI_FilterXT { }
public struct CAI_Firma { }
public struct CAI_Form { }
public struct CAI_Groessen { }
public struct CAI_Herkunft { }
public struct CAI_ILNImport { }
public struct CAI_Kasse { }
public struct CAI_Konto { }
public struct CAI_Kunde { }
public struct CAI_Lieferant { }
public struct CAI_Mandant { }
public struct CAI_Material { }
public struct CAI_Merker { }
public struct CAI_Personal { }
public struct CAI_PreisGrp { }
public struct CAI_PreisGueltigkeit { }
public struct CAI_Preisaktion { }
public struct CAI_Preisklasse { }
public struct CAI_Saison { }
public struct CAI_Signal { }
public struct CAI_Umlager { }
public struct CAI_Umtausch { }
public struct CAI_Verkauf { }
public struct CAI_VersandBestellung { }
public struct CAI_Waehrung { }
public struct CAI_Warengruppe { }
public struct CAI_Weite { }
public struct CAI_Zielgrp { }
public struct CDIS_Disposition { }
public struct CDruckBasisHelper { }
public struct CEIN_Wareneingang { }
/// <summary>
/// Module1 hands out its cached DBSatzListe tables under these pointer types: FormenColl as
/// FormCollection*, GroessenColl as GroessenCollection*, KontenColl as KontenCollection*.
/// </summary>
public struct FormCollection { }
public struct GroessenCollection { }
public struct KontenCollection { }
/// <summary>
/// Module1 casts the characters that Nativ.Text returns to NativeChar*, and getStr casts them back
/// to char*.
/// </summary>
public struct NativeChar { }
public struct NativeResource { }
/// <summary>
/// Module1 hands out most other catalogue tables as jj*, the article kinds as ju* and the label
/// kinds as jw*.
/// </summary>
public struct jj { }
public struct ju { }
public struct jw { }
namespace ATL { public struct NativeChar { } public struct NativeResource { } }
namespace std { public struct InfoVector { } }
