/*
 * Reads till journal files, checks each fixed-width record and books the valid receipts as sales
 * rows. PruefeJournaldatei splits a file into lines and dispatches each one on its two-digit
 * record type to StringToBonKopf, StringToBonPosition or StringToBonPositionRabatt. It gathers
 * heads, positions and discounts into LogwareBon objects, keyed by till number times one million
 * plus receipt number. Errors are collected per line number in a dictionary the caller owns, and
 * the check returns false as soon as any line has one. BelegeSpeichern then walks that same
 * receipt dictionary and writes one sale row per piece for every receipt the check flagged for
 * booking, so it has to run after the check.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using MiroRo.Basisdaten;
using TaldeVik;
using MiroRo.Misc;

namespace MiroRo.BackOffice
{
    /// <summary>
    /// Static holder of the record layout enums, the data classes for parsed receipts, and the
    /// parse and booking routines. Apart from the public record-length fields, it keeps nothing
    /// between calls; every result goes into dictionaries passed in by reference.
    /// </summary>
    public static class AI_Logware
    {
        // Routinen die im Zusammenhang mit der Kassenlösung Logware stehen.
        #region "LOGWARE"
        #region "Kommunikation mit der Logware"
        #region "--- Datensatzaufbau -------------------"
        public enum SatzKennzeichen
        {
            /// <summary>
            /// Record types, taken from the first two characters of each journal line. The check
            /// processes only BonKopfsatz, BonPositionssatz and BonRabattsatz. Any other numeric
            /// prefix falls through its switch without an error. UNBEKANNT cannot come from two
            /// digits; it is assigned only when the prefix is not a number, and that case is
            /// reported.
            /// </summary>
            Versionssatz = 0,
            BonKopfsatz = 11,
            BonPositionssatz = 12,
            BonFinanzsatz = 13,
            BonSummensatzKassierer = 14,
            BonSummensatzTagesabschluss = 15,
            BonSummensatzKasse = 16,
            BonSummensatzKasseKassierer = 17,
            BonRabattsatz = 18,
            EFTSatz = 20,
            BonZweitwaehrungPositionssatz = 22,
            BonZweitwaehrungFinanzsatz = 23,
            BonZweitwaehrungRabattsatz = 28,
            UNBEKANNT = 999
        }
        /// <summary>
        /// Booking codes, read from the five-character field at offset 6 of head and position
        /// records. BK_ values appear on heads and BP_ values on positions. Each Kurznummer group
        /// fills a whole hundred, for example 2201 to 2299. The booking step leaves out repairs by
        /// comparing against the first and last Reparatur member, so that block must stay
        /// contiguous. UNBEKANNT is only the field default, and five digits cannot produce it.
        /// </summary>
        public enum Buchungskennungen
        {
            /// <summary>
            /// Only heads with this code or BK_Personalverkauf, and without a cancellation flag,
            /// are marked for booking by the check.
            /// </summary>
            BK_Normalverkaufsbons = 100,
            BK_KassiererAnmeldungsbonMitWG = 101,
            BK_KassiererAnmeldungsbonOhneWG = 102,
            BK_KassiererAbmeldungsbon = 103,
            BK_Zeiterfassungsbon = 104,
            BK_Nullbons = 105,
            /// <summary>
            /// A head with this code is never taken as the reference for the branch, date and
            /// currency comparisons of a file.
            /// </summary>
            BK_Kassenstart = 106,
            BK_Schulungsbeginnbons = 107,
            BK_Schulungsendebons = 108,
            BK_Zahlungsmitteltauschbons = 109,
            BK_Abschöpfungsbon = 110,
            BK_Scheckeinreicherbon = 111,
            BK_Kundenkartenbon = 113,
            BK_Abrechnung = 114,
            BK_Lastschrifteinreicherbons = 115,
            BK_Kassensturz = 116,
            BK_Wechselgeldkorrektur = 117,
            /// <summary>
            /// Besides marking the receipt for booking, this head code is required before the
            /// booking step fills in a staff number.
            /// </summary>
            BK_Personalverkauf = 120,
            BK_Kundenverkauf = 121,
            BK_Auswahlbon = 131,
            BK_Rückgabeauswahlbon = 132,
            BK_Reservierungsbon = 133,
            BK_Reservierungabholungsbon = 134,
            BK_Verleihbon = 135,
            BK_Rückgabeverleihbon = 136,
            BK_Wareneingangsbon = 137,
            BK_Umbuchungsbon = 138,
            BK_Inventurbon = 139,
            BK_Nacherfassungsbeginnbon = 140,
            BK_Nacherfassungsendebon = 141,
            BK_Nacherfassungsbon = 142,
            BK_Tresorabschöpfungsbon = 143,
            BK_PersonalRückgabeauswahlbon = 144,
            BK_Preisabschriften = 145,
            BK_KombiPreisabschriften = 146,
            BK_Heraufzeichnungen = 147,
            BK_Netzwerkfehler = 148,
            BK_Etikettenanforderung = 149,
            BK_WarenbegleitscheinRückmeldung = 150,
            BK_Größenverschiebung = 151,
            BK_Diebstahl = 152,
            BK_Umlagerung = 153,
            BK_Warenbestellungen=154,
            BP_VerkaufTextil = 2000,
            BP_AnzahlungVerkauf = 2001,
            BP_Vergütung = 2003,
            BP_Auswahl = 2005,
            BP_ErneuteAuswahl = 2006,
            BP_VerkaufAuswahl = 2007,
            BP_RückgabeAuswahl = 2008,
            BP_Reservierung = 2009,
            BP_AbholungReservierung = 2010,
            BP_SetVerkauf = 2011,
            BP_Verleih = 2012,
            BP_RückgabeVerleih = 2013,
            BP_Wareneingang = 2014,
            BP_Umbuchung = 2015,
            BP_Inventur = 2016,
            BP_AuswahlSetPos = 2017,
            BP_ErneuteAuswahlSetPos = 2018,
            BP_KaufAuswahlSetPos = 2019,
            BP_RückgabeAuswahlSetPos = 2020,
            BP_BestellungVonArtikeln = 2022,
            BP_AnzahlungAufSetVerkauf = 2023,
            BP_AnzahlungAufVerkaufBeiAuswahl = 2024,
            BP_AnzahlungAufSetVerkaufBeiAuswahl = 2025,
            BP_Warenbestellungen = 2026,
            BP_Etikettenanforderung = 2027,
            BP_WarenbegleitscheinRückmeldung = 2028,
            BP_Größenverschiebung = 2029,
            BP_Diebstahl = 2030,
            BP_Umlagerung = 2031,
            BP_Änderung_Kurznummer01 = 2101,
            BP_Änderung_Kurznummer02 = 2102,
            BP_Änderung_Kurznummer03 = 2103,
            BP_Änderung_Kurznummer04 = 2104,
            BP_Änderung_Kurznummer05 = 2105,
            BP_Änderung_Kurznummer06 = 2106,
            BP_Änderung_Kurznummer07 = 2107,
            BP_Änderung_Kurznummer08 = 2108,
            BP_Änderung_Kurznummer09 = 2109,
            BP_Änderung_Kurznummer10 = 2110,
            BP_Änderung_Kurznummer11 = 2111,
            BP_Änderung_Kurznummer12 = 2112,
            BP_Änderung_Kurznummer13 = 2113,
            BP_Änderung_Kurznummer14 = 2114,
            BP_Änderung_Kurznummer15 = 2115,
            BP_Änderung_Kurznummer16 = 2116,
            BP_Änderung_Kurznummer17 = 2117,
            BP_Änderung_Kurznummer18 = 2118,
            BP_Änderung_Kurznummer19 = 2119,
            BP_Änderung_Kurznummer20 = 2120,
            BP_Änderung_Kurznummer21 = 2121,
            BP_Änderung_Kurznummer22 = 2122,
            BP_Änderung_Kurznummer23 = 2123,
            BP_Änderung_Kurznummer24 = 2124,
            BP_Änderung_Kurznummer25 = 2125,
            BP_Änderung_Kurznummer26 = 2126,
            BP_Änderung_Kurznummer27 = 2127,
            BP_Änderung_Kurznummer28 = 2128,
            BP_Änderung_Kurznummer29 = 2129,
            BP_Änderung_Kurznummer30 = 2130,
            BP_Änderung_Kurznummer31 = 2131,
            BP_Änderung_Kurznummer32 = 2132,
            BP_Änderung_Kurznummer33 = 2133,
            BP_Änderung_Kurznummer34 = 2134,
            BP_Änderung_Kurznummer35 = 2135,
            BP_Änderung_Kurznummer36 = 2136,
            BP_Änderung_Kurznummer37 = 2137,
            BP_Änderung_Kurznummer38 = 2138,
            BP_Änderung_Kurznummer39 = 2139,
            BP_Änderung_Kurznummer40 = 2140,
            BP_Änderung_Kurznummer41 = 2141,
            BP_Änderung_Kurznummer42 = 2142,
            BP_Änderung_Kurznummer43 = 2143,
            BP_Änderung_Kurznummer44 = 2144,
            BP_Änderung_Kurznummer45 = 2145,
            BP_Änderung_Kurznummer46 = 2146,
            BP_Änderung_Kurznummer47 = 2147,
            BP_Änderung_Kurznummer48 = 2148,
            BP_Änderung_Kurznummer49 = 2149,
            BP_Änderung_Kurznummer50 = 2150,
            BP_Änderung_Kurznummer51 = 2151,
            BP_Änderung_Kurznummer52 = 2152,
            BP_Änderung_Kurznummer53 = 2153,
            BP_Änderung_Kurznummer54 = 2154,
            BP_Änderung_Kurznummer55 = 2155,
            BP_Änderung_Kurznummer56 = 2156,
            BP_Änderung_Kurznummer57 = 2157,
            BP_Änderung_Kurznummer58 = 2158,
            BP_Änderung_Kurznummer59 = 2159,
            BP_Änderung_Kurznummer60 = 2160,
            BP_Änderung_Kurznummer61 = 2161,
            BP_Änderung_Kurznummer62 = 2162,
            BP_Änderung_Kurznummer63 = 2163,
            BP_Änderung_Kurznummer64 = 2164,
            BP_Änderung_Kurznummer65 = 2165,
            BP_Änderung_Kurznummer66 = 2166,
            BP_Änderung_Kurznummer67 = 2167,
            BP_Änderung_Kurznummer68 = 2168,
            BP_Änderung_Kurznummer69 = 2169,
            BP_Änderung_Kurznummer70 = 2170,
            BP_Änderung_Kurznummer71 = 2171,
            BP_Änderung_Kurznummer72 = 2172,
            BP_Änderung_Kurznummer73 = 2173,
            BP_Änderung_Kurznummer74 = 2174,
            BP_Änderung_Kurznummer75 = 2175,
            BP_Änderung_Kurznummer76 = 2176,
            BP_Änderung_Kurznummer77 = 2177,
            BP_Änderung_Kurznummer78 = 2178,
            BP_Änderung_Kurznummer79 = 2179,
            BP_Änderung_Kurznummer80 = 2180,
            BP_Änderung_Kurznummer81 = 2181,
            BP_Änderung_Kurznummer82 = 2182,
            BP_Änderung_Kurznummer83 = 2183,
            BP_Änderung_Kurznummer84 = 2184,
            BP_Änderung_Kurznummer85 = 2185,
            BP_Änderung_Kurznummer86 = 2186,
            BP_Änderung_Kurznummer87 = 2187,
            BP_Änderung_Kurznummer88 = 2188,
            BP_Änderung_Kurznummer89 = 2189,
            BP_Änderung_Kurznummer90 = 2190,
            BP_Änderung_Kurznummer91 = 2191,
            BP_Änderung_Kurznummer92 = 2192,
            BP_Änderung_Kurznummer93 = 2193,
            BP_Änderung_Kurznummer94 = 2194,
            BP_Änderung_Kurznummer95 = 2195,
            BP_Änderung_Kurznummer96 = 2196,
            BP_Änderung_Kurznummer97 = 2197,
            BP_Änderung_Kurznummer98 = 2198,
            BP_Änderung_Kurznummer99 = 2199,
            BP_Reklamation_Kurznummer01 = 2201,
            BP_Reklamation_Kurznummer02 = 2202,
            BP_Reklamation_Kurznummer03 = 2203,
            BP_Reklamation_Kurznummer04 = 2204,
            BP_Reklamation_Kurznummer05 = 2205,
            BP_Reklamation_Kurznummer06 = 2206,
            BP_Reklamation_Kurznummer07 = 2207,
            BP_Reklamation_Kurznummer08 = 2208,
            BP_Reklamation_Kurznummer09 = 2209,
            BP_Reklamation_Kurznummer10 = 2210,
            BP_Reklamation_Kurznummer11 = 2211,
            BP_Reklamation_Kurznummer12 = 2212,
            BP_Reklamation_Kurznummer13 = 2213,
            BP_Reklamation_Kurznummer14 = 2214,
            BP_Reklamation_Kurznummer15 = 2215,
            BP_Reklamation_Kurznummer16 = 2216,
            BP_Reklamation_Kurznummer17 = 2217,
            BP_Reklamation_Kurznummer18 = 2218,
            BP_Reklamation_Kurznummer19 = 2219,
            BP_Reklamation_Kurznummer20 = 2220,
            BP_Reklamation_Kurznummer21 = 2221,
            BP_Reklamation_Kurznummer22 = 2222,
            BP_Reklamation_Kurznummer23 = 2223,
            BP_Reklamation_Kurznummer24 = 2224,
            BP_Reklamation_Kurznummer25 = 2225,
            BP_Reklamation_Kurznummer26 = 2226,
            BP_Reklamation_Kurznummer27 = 2227,
            BP_Reklamation_Kurznummer28 = 2228,
            BP_Reklamation_Kurznummer29 = 2229,
            BP_Reklamation_Kurznummer30 = 2230,
            BP_Reklamation_Kurznummer31 = 2231,
            BP_Reklamation_Kurznummer32 = 2232,
            BP_Reklamation_Kurznummer33 = 2233,
            BP_Reklamation_Kurznummer34 = 2234,
            BP_Reklamation_Kurznummer35 = 2235,
            BP_Reklamation_Kurznummer36 = 2236,
            BP_Reklamation_Kurznummer37 = 2237,
            BP_Reklamation_Kurznummer38 = 2238,
            BP_Reklamation_Kurznummer39 = 2239,
            BP_Reklamation_Kurznummer40 = 2240,
            BP_Reklamation_Kurznummer41 = 2241,
            BP_Reklamation_Kurznummer42 = 2242,
            BP_Reklamation_Kurznummer43 = 2243,
            BP_Reklamation_Kurznummer44 = 2244,
            BP_Reklamation_Kurznummer45 = 2245,
            BP_Reklamation_Kurznummer46 = 2246,
            BP_Reklamation_Kurznummer47 = 2247,
            BP_Reklamation_Kurznummer48 = 2248,
            BP_Reklamation_Kurznummer49 = 2249,
            BP_Reklamation_Kurznummer50 = 2250,
            BP_Reklamation_Kurznummer51 = 2251,
            BP_Reklamation_Kurznummer52 = 2252,
            BP_Reklamation_Kurznummer53 = 2253,
            BP_Reklamation_Kurznummer54 = 2254,
            BP_Reklamation_Kurznummer55 = 2255,
            BP_Reklamation_Kurznummer56 = 2256,
            BP_Reklamation_Kurznummer57 = 2257,
            BP_Reklamation_Kurznummer58 = 2258,
            BP_Reklamation_Kurznummer59 = 2259,
            BP_Reklamation_Kurznummer60 = 2260,
            BP_Reklamation_Kurznummer61 = 2261,
            BP_Reklamation_Kurznummer62 = 2262,
            BP_Reklamation_Kurznummer63 = 2263,
            BP_Reklamation_Kurznummer64 = 2264,
            BP_Reklamation_Kurznummer65 = 2265,
            BP_Reklamation_Kurznummer66 = 2266,
            BP_Reklamation_Kurznummer67 = 2267,
            BP_Reklamation_Kurznummer68 = 2268,
            BP_Reklamation_Kurznummer69 = 2269,
            BP_Reklamation_Kurznummer70 = 2270,
            BP_Reklamation_Kurznummer71 = 2271,
            BP_Reklamation_Kurznummer72 = 2272,
            BP_Reklamation_Kurznummer73 = 2273,
            BP_Reklamation_Kurznummer74 = 2274,
            BP_Reklamation_Kurznummer75 = 2275,
            BP_Reklamation_Kurznummer76 = 2276,
            BP_Reklamation_Kurznummer77 = 2277,
            BP_Reklamation_Kurznummer78 = 2278,
            BP_Reklamation_Kurznummer79 = 2279,
            BP_Reklamation_Kurznummer80 = 2280,
            BP_Reklamation_Kurznummer81 = 2281,
            BP_Reklamation_Kurznummer82 = 2282,
            BP_Reklamation_Kurznummer83 = 2283,
            BP_Reklamation_Kurznummer84 = 2284,
            BP_Reklamation_Kurznummer85 = 2285,
            BP_Reklamation_Kurznummer86 = 2286,
            BP_Reklamation_Kurznummer87 = 2287,
            BP_Reklamation_Kurznummer88 = 2288,
            BP_Reklamation_Kurznummer89 = 2289,
            BP_Reklamation_Kurznummer90 = 2290,
            BP_Reklamation_Kurznummer91 = 2291,
            BP_Reklamation_Kurznummer92 = 2292,
            BP_Reklamation_Kurznummer93 = 2293,
            BP_Reklamation_Kurznummer94 = 2294,
            BP_Reklamation_Kurznummer95 = 2295,
            BP_Reklamation_Kurznummer96 = 2296,
            BP_Reklamation_Kurznummer97 = 2297,
            BP_Reklamation_Kurznummer98 = 2298,
            BP_Reklamation_Kurznummer99 = 2299,
            /// <summary>
            /// This member and BP_Reparatur_Kurznummer99 bound the range of position codes for
            /// which BelegeSpeichern writes no rows.
            /// </summary>
            BP_Reparatur_Kurznummer01 = 2301,
            BP_Reparatur_Kurznummer02 = 2302,
            BP_Reparatur_Kurznummer03 = 2303,
            BP_Reparatur_Kurznummer04 = 2304,
            BP_Reparatur_Kurznummer05 = 2305,
            BP_Reparatur_Kurznummer06 = 2306,
            BP_Reparatur_Kurznummer07 = 2307,
            BP_Reparatur_Kurznummer08 = 2308,
            BP_Reparatur_Kurznummer09 = 2309,
            BP_Reparatur_Kurznummer10 = 2310,
            BP_Reparatur_Kurznummer11 = 2311,
            BP_Reparatur_Kurznummer12 = 2312,
            BP_Reparatur_Kurznummer13 = 2313,
            BP_Reparatur_Kurznummer14 = 2314,
            BP_Reparatur_Kurznummer15 = 2315,
            BP_Reparatur_Kurznummer16 = 2316,
            BP_Reparatur_Kurznummer17 = 2317,
            BP_Reparatur_Kurznummer18 = 2318,
            BP_Reparatur_Kurznummer19 = 2319,
            BP_Reparatur_Kurznummer20 = 2320,
            BP_Reparatur_Kurznummer21 = 2321,
            BP_Reparatur_Kurznummer22 = 2322,
            BP_Reparatur_Kurznummer23 = 2323,
            BP_Reparatur_Kurznummer24 = 2324,
            BP_Reparatur_Kurznummer25 = 2325,
            BP_Reparatur_Kurznummer26 = 2326,
            BP_Reparatur_Kurznummer27 = 2327,
            BP_Reparatur_Kurznummer28 = 2328,
            BP_Reparatur_Kurznummer29 = 2329,
            BP_Reparatur_Kurznummer30 = 2330,
            BP_Reparatur_Kurznummer31 = 2331,
            BP_Reparatur_Kurznummer32 = 2332,
            BP_Reparatur_Kurznummer33 = 2333,
            BP_Reparatur_Kurznummer34 = 2334,
            BP_Reparatur_Kurznummer35 = 2335,
            BP_Reparatur_Kurznummer36 = 2336,
            BP_Reparatur_Kurznummer37 = 2337,
            BP_Reparatur_Kurznummer38 = 2338,
            BP_Reparatur_Kurznummer39 = 2339,
            BP_Reparatur_Kurznummer40 = 2340,
            BP_Reparatur_Kurznummer41 = 2341,
            BP_Reparatur_Kurznummer42 = 2342,
            BP_Reparatur_Kurznummer43 = 2343,
            BP_Reparatur_Kurznummer44 = 2344,
            BP_Reparatur_Kurznummer45 = 2345,
            BP_Reparatur_Kurznummer46 = 2346,
            BP_Reparatur_Kurznummer47 = 2347,
            BP_Reparatur_Kurznummer48 = 2348,
            BP_Reparatur_Kurznummer49 = 2349,
            BP_Reparatur_Kurznummer50 = 2350,
            BP_Reparatur_Kurznummer51 = 2351,
            BP_Reparatur_Kurznummer52 = 2352,
            BP_Reparatur_Kurznummer53 = 2353,
            BP_Reparatur_Kurznummer54 = 2354,
            BP_Reparatur_Kurznummer55 = 2355,
            BP_Reparatur_Kurznummer56 = 2356,
            BP_Reparatur_Kurznummer57 = 2357,
            BP_Reparatur_Kurznummer58 = 2358,
            BP_Reparatur_Kurznummer59 = 2359,
            BP_Reparatur_Kurznummer60 = 2360,
            BP_Reparatur_Kurznummer61 = 2361,
            BP_Reparatur_Kurznummer62 = 2362,
            BP_Reparatur_Kurznummer63 = 2363,
            BP_Reparatur_Kurznummer64 = 2364,
            BP_Reparatur_Kurznummer65 = 2365,
            BP_Reparatur_Kurznummer66 = 2366,
            BP_Reparatur_Kurznummer67 = 2367,
            BP_Reparatur_Kurznummer68 = 2368,
            BP_Reparatur_Kurznummer69 = 2369,
            BP_Reparatur_Kurznummer70 = 2370,
            BP_Reparatur_Kurznummer71 = 2371,
            BP_Reparatur_Kurznummer72 = 2372,
            BP_Reparatur_Kurznummer73 = 2373,
            BP_Reparatur_Kurznummer74 = 2374,
            BP_Reparatur_Kurznummer75 = 2375,
            BP_Reparatur_Kurznummer76 = 2376,
            BP_Reparatur_Kurznummer77 = 2377,
            BP_Reparatur_Kurznummer78 = 2378,
            BP_Reparatur_Kurznummer79 = 2379,
            BP_Reparatur_Kurznummer80 = 2380,
            BP_Reparatur_Kurznummer81 = 2381,
            BP_Reparatur_Kurznummer82 = 2382,
            BP_Reparatur_Kurznummer83 = 2383,
            BP_Reparatur_Kurznummer84 = 2384,
            BP_Reparatur_Kurznummer85 = 2385,
            BP_Reparatur_Kurznummer86 = 2386,
            BP_Reparatur_Kurznummer87 = 2387,
            BP_Reparatur_Kurznummer88 = 2388,
            BP_Reparatur_Kurznummer89 = 2389,
            BP_Reparatur_Kurznummer90 = 2390,
            BP_Reparatur_Kurznummer91 = 2391,
            BP_Reparatur_Kurznummer92 = 2392,
            BP_Reparatur_Kurznummer93 = 2393,
            BP_Reparatur_Kurznummer94 = 2394,
            BP_Reparatur_Kurznummer95 = 2395,
            BP_Reparatur_Kurznummer96 = 2396,
            BP_Reparatur_Kurznummer97 = 2397,
            BP_Reparatur_Kurznummer98 = 2398,
            BP_Reparatur_Kurznummer99 = 2399,
            BP_AnzahlungAufÄnderung_Kurznummer01 = 2401,
            BP_AnzahlungAufÄnderung_Kurznummer02 = 2402,
            BP_AnzahlungAufÄnderung_Kurznummer03 = 2403,
            BP_AnzahlungAufÄnderung_Kurznummer04 = 2404,
            BP_AnzahlungAufÄnderung_Kurznummer05 = 2405,
            BP_AnzahlungAufÄnderung_Kurznummer06 = 2406,
            BP_AnzahlungAufÄnderung_Kurznummer07 = 2407,
            BP_AnzahlungAufÄnderung_Kurznummer08 = 2408,
            BP_AnzahlungAufÄnderung_Kurznummer09 = 2409,
            BP_AnzahlungAufÄnderung_Kurznummer10 = 2410,
            BP_AnzahlungAufÄnderung_Kurznummer11 = 2411,
            BP_AnzahlungAufÄnderung_Kurznummer12 = 2412,
            BP_AnzahlungAufÄnderung_Kurznummer13 = 2413,
            BP_AnzahlungAufÄnderung_Kurznummer14 = 2414,
            BP_AnzahlungAufÄnderung_Kurznummer15 = 2415,
            BP_AnzahlungAufÄnderung_Kurznummer16 = 2416,
            BP_AnzahlungAufÄnderung_Kurznummer17 = 2417,
            BP_AnzahlungAufÄnderung_Kurznummer18 = 2418,
            BP_AnzahlungAufÄnderung_Kurznummer19 = 2419,
            BP_AnzahlungAufÄnderung_Kurznummer20 = 2420,
            BP_AnzahlungAufÄnderung_Kurznummer21 = 2421,
            BP_AnzahlungAufÄnderung_Kurznummer22 = 2422,
            BP_AnzahlungAufÄnderung_Kurznummer23 = 2423,
            BP_AnzahlungAufÄnderung_Kurznummer24 = 2424,
            BP_AnzahlungAufÄnderung_Kurznummer25 = 2425,
            BP_AnzahlungAufÄnderung_Kurznummer26 = 2426,
            BP_AnzahlungAufÄnderung_Kurznummer27 = 2427,
            BP_AnzahlungAufÄnderung_Kurznummer28 = 2428,
            BP_AnzahlungAufÄnderung_Kurznummer29 = 2429,
            BP_AnzahlungAufÄnderung_Kurznummer30 = 2430,
            BP_AnzahlungAufÄnderung_Kurznummer31 = 2431,
            BP_AnzahlungAufÄnderung_Kurznummer32 = 2432,
            BP_AnzahlungAufÄnderung_Kurznummer33 = 2433,
            BP_AnzahlungAufÄnderung_Kurznummer34 = 2434,
            BP_AnzahlungAufÄnderung_Kurznummer35 = 2435,
            BP_AnzahlungAufÄnderung_Kurznummer36 = 2436,
            BP_AnzahlungAufÄnderung_Kurznummer37 = 2437,
            BP_AnzahlungAufÄnderung_Kurznummer38 = 2438,
            BP_AnzahlungAufÄnderung_Kurznummer39 = 2439,
            BP_AnzahlungAufÄnderung_Kurznummer40 = 2440,
            BP_AnzahlungAufÄnderung_Kurznummer41 = 2441,
            BP_AnzahlungAufÄnderung_Kurznummer42 = 2442,
            BP_AnzahlungAufÄnderung_Kurznummer43 = 2443,
            BP_AnzahlungAufÄnderung_Kurznummer44 = 2444,
            BP_AnzahlungAufÄnderung_Kurznummer45 = 2445,
            BP_AnzahlungAufÄnderung_Kurznummer46 = 2446,
            BP_AnzahlungAufÄnderung_Kurznummer47 = 2447,
            BP_AnzahlungAufÄnderung_Kurznummer48 = 2448,
            BP_AnzahlungAufÄnderung_Kurznummer49 = 2449,
            BP_AnzahlungAufÄnderung_Kurznummer50 = 2450,
            BP_AnzahlungAufÄnderung_Kurznummer51 = 2451,
            BP_AnzahlungAufÄnderung_Kurznummer52 = 2452,
            BP_AnzahlungAufÄnderung_Kurznummer53 = 2453,
            BP_AnzahlungAufÄnderung_Kurznummer54 = 2454,
            BP_AnzahlungAufÄnderung_Kurznummer55 = 2455,
            BP_AnzahlungAufÄnderung_Kurznummer56 = 2456,
            BP_AnzahlungAufÄnderung_Kurznummer57 = 2457,
            BP_AnzahlungAufÄnderung_Kurznummer58 = 2458,
            BP_AnzahlungAufÄnderung_Kurznummer59 = 2459,
            BP_AnzahlungAufÄnderung_Kurznummer60 = 2460,
            BP_AnzahlungAufÄnderung_Kurznummer61 = 2461,
            BP_AnzahlungAufÄnderung_Kurznummer62 = 2462,
            BP_AnzahlungAufÄnderung_Kurznummer63 = 2463,
            BP_AnzahlungAufÄnderung_Kurznummer64 = 2464,
            BP_AnzahlungAufÄnderung_Kurznummer65 = 2465,
            BP_AnzahlungAufÄnderung_Kurznummer66 = 2466,
            BP_AnzahlungAufÄnderung_Kurznummer67 = 2467,
            BP_AnzahlungAufÄnderung_Kurznummer68 = 2468,
            BP_AnzahlungAufÄnderung_Kurznummer69 = 2469,
            BP_AnzahlungAufÄnderung_Kurznummer70 = 2470,
            BP_AnzahlungAufÄnderung_Kurznummer71 = 2471,
            BP_AnzahlungAufÄnderung_Kurznummer72 = 2472,
            BP_AnzahlungAufÄnderung_Kurznummer73 = 2473,
            BP_AnzahlungAufÄnderung_Kurznummer74 = 2474,
            BP_AnzahlungAufÄnderung_Kurznummer75 = 2475,
            BP_AnzahlungAufÄnderung_Kurznummer76 = 2476,
            BP_AnzahlungAufÄnderung_Kurznummer77 = 2477,
            BP_AnzahlungAufÄnderung_Kurznummer78 = 2478,
            BP_AnzahlungAufÄnderung_Kurznummer79 = 2479,
            BP_AnzahlungAufÄnderung_Kurznummer80 = 2480,
            BP_AnzahlungAufÄnderung_Kurznummer81 = 2481,
            BP_AnzahlungAufÄnderung_Kurznummer82 = 2482,
            BP_AnzahlungAufÄnderung_Kurznummer83 = 2483,
            BP_AnzahlungAufÄnderung_Kurznummer84 = 2484,
            BP_AnzahlungAufÄnderung_Kurznummer85 = 2485,
            BP_AnzahlungAufÄnderung_Kurznummer86 = 2486,
            BP_AnzahlungAufÄnderung_Kurznummer87 = 2487,
            BP_AnzahlungAufÄnderung_Kurznummer88 = 2488,
            BP_AnzahlungAufÄnderung_Kurznummer89 = 2489,
            BP_AnzahlungAufÄnderung_Kurznummer90 = 2490,
            BP_AnzahlungAufÄnderung_Kurznummer91 = 2491,
            BP_AnzahlungAufÄnderung_Kurznummer92 = 2492,
            BP_AnzahlungAufÄnderung_Kurznummer93 = 2493,
            BP_AnzahlungAufÄnderung_Kurznummer94 = 2494,
            BP_AnzahlungAufÄnderung_Kurznummer95 = 2495,
            BP_AnzahlungAufÄnderung_Kurznummer96 = 2496,
            BP_AnzahlungAufÄnderung_Kurznummer97 = 2497,
            BP_AnzahlungAufÄnderung_Kurznummer98 = 2498,
            BP_AnzahlungAufÄnderung_Kurznummer99 = 2499,
            BP_AnzahlungAufReparatur_Kurznummer01 = 2501,
            BP_AnzahlungAufReparatur_Kurznummer02 = 2502,
            BP_AnzahlungAufReparatur_Kurznummer03 = 2503,
            BP_AnzahlungAufReparatur_Kurznummer04 = 2504,
            BP_AnzahlungAufReparatur_Kurznummer05 = 2505,
            BP_AnzahlungAufReparatur_Kurznummer06 = 2506,
            BP_AnzahlungAufReparatur_Kurznummer07 = 2507,
            BP_AnzahlungAufReparatur_Kurznummer08 = 2508,
            BP_AnzahlungAufReparatur_Kurznummer09 = 2509,
            BP_AnzahlungAufReparatur_Kurznummer10 = 2510,
            BP_AnzahlungAufReparatur_Kurznummer11 = 2511,
            BP_AnzahlungAufReparatur_Kurznummer12 = 2512,
            BP_AnzahlungAufReparatur_Kurznummer13 = 2513,
            BP_AnzahlungAufReparatur_Kurznummer14 = 2514,
            BP_AnzahlungAufReparatur_Kurznummer15 = 2515,
            BP_AnzahlungAufReparatur_Kurznummer16 = 2516,
            BP_AnzahlungAufReparatur_Kurznummer17 = 2517,
            BP_AnzahlungAufReparatur_Kurznummer18 = 2518,
            BP_AnzahlungAufReparatur_Kurznummer19 = 2519,
            BP_AnzahlungAufReparatur_Kurznummer20 = 2520,
            BP_AnzahlungAufReparatur_Kurznummer21 = 2521,
            BP_AnzahlungAufReparatur_Kurznummer22 = 2522,
            BP_AnzahlungAufReparatur_Kurznummer23 = 2523,
            BP_AnzahlungAufReparatur_Kurznummer24 = 2524,
            BP_AnzahlungAufReparatur_Kurznummer25 = 2525,
            BP_AnzahlungAufReparatur_Kurznummer26 = 2526,
            BP_AnzahlungAufReparatur_Kurznummer27 = 2527,
            BP_AnzahlungAufReparatur_Kurznummer28 = 2528,
            BP_AnzahlungAufReparatur_Kurznummer29 = 2529,
            BP_AnzahlungAufReparatur_Kurznummer30 = 2530,
            BP_AnzahlungAufReparatur_Kurznummer31 = 2531,
            BP_AnzahlungAufReparatur_Kurznummer32 = 2532,
            BP_AnzahlungAufReparatur_Kurznummer33 = 2533,
            BP_AnzahlungAufReparatur_Kurznummer34 = 2534,
            BP_AnzahlungAufReparatur_Kurznummer35 = 2535,
            BP_AnzahlungAufReparatur_Kurznummer36 = 2536,
            BP_AnzahlungAufReparatur_Kurznummer37 = 2537,
            BP_AnzahlungAufReparatur_Kurznummer38 = 2538,
            BP_AnzahlungAufReparatur_Kurznummer39 = 2539,
            BP_AnzahlungAufReparatur_Kurznummer40 = 2540,
            BP_AnzahlungAufReparatur_Kurznummer41 = 2541,
            BP_AnzahlungAufReparatur_Kurznummer42 = 2542,
            BP_AnzahlungAufReparatur_Kurznummer43 = 2543,
            BP_AnzahlungAufReparatur_Kurznummer44 = 2544,
            BP_AnzahlungAufReparatur_Kurznummer45 = 2545,
            BP_AnzahlungAufReparatur_Kurznummer46 = 2546,
            BP_AnzahlungAufReparatur_Kurznummer47 = 2547,
            BP_AnzahlungAufReparatur_Kurznummer48 = 2548,
            BP_AnzahlungAufReparatur_Kurznummer49 = 2549,
            BP_AnzahlungAufReparatur_Kurznummer50 = 2550,
            BP_AnzahlungAufReparatur_Kurznummer51 = 2551,
            BP_AnzahlungAufReparatur_Kurznummer52 = 2552,
            BP_AnzahlungAufReparatur_Kurznummer53 = 2553,
            BP_AnzahlungAufReparatur_Kurznummer54 = 2554,
            BP_AnzahlungAufReparatur_Kurznummer55 = 2555,
            BP_AnzahlungAufReparatur_Kurznummer56 = 2556,
            BP_AnzahlungAufReparatur_Kurznummer57 = 2557,
            BP_AnzahlungAufReparatur_Kurznummer58 = 2558,
            BP_AnzahlungAufReparatur_Kurznummer59 = 2559,
            BP_AnzahlungAufReparatur_Kurznummer60 = 2560,
            BP_AnzahlungAufReparatur_Kurznummer61 = 2561,
            BP_AnzahlungAufReparatur_Kurznummer62 = 2562,
            BP_AnzahlungAufReparatur_Kurznummer63 = 2563,
            BP_AnzahlungAufReparatur_Kurznummer64 = 2564,
            BP_AnzahlungAufReparatur_Kurznummer65 = 2565,
            BP_AnzahlungAufReparatur_Kurznummer66 = 2566,
            BP_AnzahlungAufReparatur_Kurznummer67 = 2567,
            BP_AnzahlungAufReparatur_Kurznummer68 = 2568,
            BP_AnzahlungAufReparatur_Kurznummer69 = 2569,
            BP_AnzahlungAufReparatur_Kurznummer70 = 2570,
            BP_AnzahlungAufReparatur_Kurznummer71 = 2571,
            BP_AnzahlungAufReparatur_Kurznummer72 = 2572,
            BP_AnzahlungAufReparatur_Kurznummer73 = 2573,
            BP_AnzahlungAufReparatur_Kurznummer74 = 2574,
            BP_AnzahlungAufReparatur_Kurznummer75 = 2575,
            BP_AnzahlungAufReparatur_Kurznummer76 = 2576,
            BP_AnzahlungAufReparatur_Kurznummer77 = 2577,
            BP_AnzahlungAufReparatur_Kurznummer78 = 2578,
            BP_AnzahlungAufReparatur_Kurznummer79 = 2579,
            BP_AnzahlungAufReparatur_Kurznummer80 = 2580,
            BP_AnzahlungAufReparatur_Kurznummer81 = 2581,
            BP_AnzahlungAufReparatur_Kurznummer82 = 2582,
            BP_AnzahlungAufReparatur_Kurznummer83 = 2583,
            BP_AnzahlungAufReparatur_Kurznummer84 = 2584,
            BP_AnzahlungAufReparatur_Kurznummer85 = 2585,
            BP_AnzahlungAufReparatur_Kurznummer86 = 2586,
            BP_AnzahlungAufReparatur_Kurznummer87 = 2587,
            BP_AnzahlungAufReparatur_Kurznummer88 = 2588,
            BP_AnzahlungAufReparatur_Kurznummer89 = 2589,
            BP_AnzahlungAufReparatur_Kurznummer90 = 2590,
            BP_AnzahlungAufReparatur_Kurznummer91 = 2591,
            BP_AnzahlungAufReparatur_Kurznummer92 = 2592,
            BP_AnzahlungAufReparatur_Kurznummer93 = 2593,
            BP_AnzahlungAufReparatur_Kurznummer94 = 2594,
            BP_AnzahlungAufReparatur_Kurznummer95 = 2595,
            BP_AnzahlungAufReparatur_Kurznummer96 = 2596,
            BP_AnzahlungAufReparatur_Kurznummer97 = 2597,
            BP_AnzahlungAufReparatur_Kurznummer98 = 2598,
            BP_AnzahlungAufReparatur_Kurznummer99 = 2599,
            /// <summary>
            /// Numerically this sits inside the BP_ sequence, between 2020 and 2022.
            /// BelegeSpeichern recognises free items from the prices, not from this code.
            /// </summary>
            BS_Gratisartikel = 2021,
            BS_Bonabbruch = 9301,
            UNBEKANNT = 999999
        }
        /// <summary>
        /// Cancellation flag of a receipt head, a single digit at offset 61. Values 1 and 3 make
        /// the check look up the cancelled receipt and clear its booking flag. KeinStorno is the
        /// only value under which the head itself can be booked. UNBEKANNT stays when the digit
        /// cannot be parsed.
        /// </summary>
        public enum StornoKennzeichen_Kopf
        {
            KeinStorno = 0,
            Sofortbonstorno = 1,
            NachträglicherBonstorno = 3,
            UNBEKANNT = 99
        }
        /// <summary>
        /// Line cancellation flag of a position, one digit at offset 30. BelegeSpeichern skips
        /// positions marked Zeilenstorno; every other value passes that test.
        /// </summary>
        public enum StornoKennzeichen
        {
            KeinStorno = 0,
            Zeilenstorno = 1,
            UNBEKANNT = 99
        }
        /// <summary>
        /// Return flag of a position, one digit at offset 29. In BelegeSpeichern, values 1 to 4 all
        /// mark the sale row as a return. Reklamation also sets the row marker to 3.
        /// </summary>
        public enum RetoureKennzeichen
        {
            KeineRetoure = 0,
            Retoure = 1,
            UmtauschEigeneFiliale = 2,
            UmtauschFremdfiliale = 3,
            Reklamation = 4,
            UNBEKANNT = 99
        }
        /// <summary>
        /// Kind of discount, read from the two characters at offset 10 of a discount record.
        /// BelegeSpeichern chooses between staff and customer discount from the head instead of
        /// from this value.
        /// </summary>
        public enum RabattKennzeichen
        {
            KeinRabatt = 0,
            KartenrabattVorwahl = 1,
            Artikelrabatt = 2,
            Positionsrabatt = 3,
            BonrabattNachwahl = 4,
            Positionsnachlass = 5,
            Bonnachlass = 6,
            KartenrabattNachwahl = 7,
            BonrabattVorwahl = 10,
            UNBEKANNT = 999
        }
        public enum Zeiterfassungsaktionen
        {
            KommenErfassen = 0,
            GehenErfassen = 1,
            KommenKorrigieren = 3,
            GehenKorrigieren = 4,
            UNBEKANNT = 99
        }
        /// <summary>
        /// Says whether the 20-character number field of a head is a customer or a staff number; it
        /// is read from offset 154. BelegeSpeichern uses it to decide on customer turnover, on the
        /// staff purchase, and on whether the first discount of a piece is a staff discount.
        /// </summary>
        public enum KundenPersonalNrTyp
        {
            KeineNummer = 0,
            Kundennummer = 1,
            Personalnummer = 2,
            UNBEKANNT = 99
        }
        public enum EnumArt
        {
            Ohne = 0,
            SatzKennzeichen = 1,
            Buchungskennungen = 2,
            RabattKennzeichen = 3,
            StornoKennzeichen = 4,
            StornoKennzeichen_Kopf = 5,
            Zeiterfassungsaktionen = 6,
            RetoureKennzeichen = 7,
            KundenPersonalNrTyp = 8,
            ToDo = 99
        }
        /// <summary>
        /// One receipt as built by the check: its head, its positions keyed by record number, and
        /// the flag that decides whether BelegeSpeichern books it.
        /// </summary>
        public class LogwareBon
        {
            /// <summary>
            /// Set to true only for a newly stored head with no cancellation flag and a normal or
            /// staff sale code. A later cancellation head that refers to this receipt sets it back
            /// to false, so the final value is known only after the whole file has been read.
            /// </summary>
            public bool m_bBuchen;
            public AI_Logware.LogwareBonKopf m_BonKopf;
            /// <summary>
            /// Keyed by m_iBonSatznummer of each position. A second position with the same number
            /// is rejected with error 28 and not stored. Discount records find their position in
            /// this dictionary through their reference number.
            /// </summary>
            public Dictionary<int, AI_Logware.LogwareBonPosition> m_dictPositionen = new Dictionary<int, AI_Logware.LogwareBonPosition>();
        }
        /// <summary>
        /// Fields of a receipt head record. Fields left at their defaults (UNBEKANNT,
        /// DateTime.MaxValue) were not parsed. For m_dtNacherfassungDatum, MaxValue also means the
        /// receipt has no late-entry date.
        /// </summary>
        public class LogwareBonKopf
        {
            public int m_iZeile;
            public int m_iBonSatznummer;
            public AI_Logware.Buchungskennungen m_Buchungskennung = AI_Logware.Buchungskennungen.UNBEKANNT;
            public int m_iBelegNr;
            public int m_iKassenNr;
            public string m_strFiliale;
            public AI_Logware.StornoKennzeichen_Kopf m_iStornoKZ = AI_Logware.StornoKennzeichen_Kopf.UNBEKANNT;
            public int m_iStornoKassenNr;
            public int m_iStornoBelegNr;
            /// <summary>
            /// Built in two steps: the date from offset 88, then the time from offset 96, laid over
            /// whatever date part the field holds at that point.
            /// </summary>
            public DateTime m_dtDatumZeit = DateTime.MaxValue;
            public int m_iKundenPersonalNummer;
            public AI_Logware.KundenPersonalNrTyp m_iKundenPersonalNrTyp = AI_Logware.KundenPersonalNrTyp.UNBEKANNT;
            public int m_iSatzanzahlDesBons;
            /// <summary>
            /// Stays MaxValue unless the head has a nonblank late-entry date. Throughout the class,
            /// MaxValue selects the normal branch and date instead of the late-entry ones.
            /// </summary>
            public DateTime m_dtNacherfassungDatum = DateTime.MaxValue;
            public string m_strNacherfassungFiliale;
            /// <summary>
            /// Only the 514-character head layout carries a currency. For the other layout this
            /// stays empty, and the check fills it from the branch's client currency or from the
            /// reference head.
            /// </summary>
            public string m_strWaehrung = string.Empty;
            /// <summary>
            /// Key of the receipt in the Belege dictionary: till number times one million plus
            /// receipt number. For example, till 3 and receipt 1234 give 3001234. With a two-digit
            /// till and a five-digit receipt number the largest key is 99099999, well within int
            /// range, and keys of different tills cannot collide.
            /// </summary>
            public int KasseBelegNr()
            {
                return ((this.m_iKassenNr * 1000000) + this.m_iBelegNr);
            }
            /// <summary>
            /// The same key built from the cancellation fields. It is used to find the receipt that
            /// a cancellation head refers to.
            /// </summary>
            public int StornoKasseBelegNr()
            {
                return ((this.m_iStornoKassenNr * 1000000) + this.m_iStornoBelegNr);
            }
        }
        /// <summary>
        /// Fields of a position record. Amounts are stored in currency units after the record's
        /// cent values are divided by 100. Rabatte collects the discount records that point at this
        /// position.
        /// </summary>
        public class LogwareBonPosition
        {
            public int m_iZeile;
            public int m_iBonSatznummer;
            public AI_Logware.Buchungskennungen m_iBuchungskennung = AI_Logware.Buchungskennungen.UNBEKANNT;
            public int m_iVerkaeuferNrKurz;
            public AI_Logware.RetoureKennzeichen m_iRetoureKZ = AI_Logware.RetoureKennzeichen.UNBEKANNT;
            public AI_Logware.StornoKennzeichen m_iStornoKZ = AI_Logware.StornoKennzeichen.UNBEKANNT;
            public double m_dMwStProzent;
            /// <summary>
            /// Whole pieces only. The record holds thousandths, and integer division drops any
            /// fraction.
            /// </summary>
            public int m_iMenge;
            public string m_strIdentNr;
            public string m_strArtikelNr;
            public string m_strGroesse;
            public double m_dVKsoll;
            public double m_dVKneu;
            public double m_dVKist;
            public double m_dRabattbetrag;
            public int m_iKurzNr;
            public List<AI_Logware.LogwareBonPositionRabatt> Rabatte = new List<AI_Logware.LogwareBonPositionRabatt>();
        }
        /// <summary>
        /// Fields of a discount record. m_iRefBonSatznummer is the record number of the position
        /// this discount belongs to, within the same receipt.
        /// </summary>
        public class LogwareBonPositionRabatt
        {
            public int m_iZeile;
            public int m_iBonSatznummer;
            public int m_iRefBonSatznummer;
            public AI_Logware.RabattKennzeichen m_iRabattKZ = AI_Logware.RabattKennzeichen.UNBEKANNT;
            public int m_iRabattID;
            public double m_dRabattbetrag;
        }
        #endregion
        /// <summary>
        /// Accepted line lengths per record type, in two layouts. A line is parsed only if its
        /// length matches one of its pair exactly. The parsers' offsets never read past the shorter
        /// length, except the currency field, which is read only for the 514-character head.
        /// </summary>
        public static int ZeilenlaengeBonKopfsatz_AT = 514;
        public static int ZeilenlaengeBonPositionsatz_AT = 508;
        public static int ZeilenlaengeBonRabattsatz_AT = 102;
        public static int ZeilenlaengeBonKopfsatz_HU = 481;
        public static int ZeilenlaengeBonPositionsatz_HU = 478;
        public static int ZeilenlaengeBonRabattsatz_HU = 83;
        #endregion
        #region "Prüfen und Verarbeiten von Journaldateien der Kassenlösung Logware"
        /// <summary>
        /// Reads the whole file with Encoding.Default, splits it on the exact sequence CR LF and
        /// hands the lines to the array overload. A blank or missing file name returns false, and
        /// the dictionaries are left untouched. A file with bare LF line ends therefore arrives as
        /// one long line and fails the length checks. A trailing CR LF yields a final empty
        /// element, which the array overload skips.
        /// </summary>
        public static bool PruefeJournaldatei(string Dateiname, ref Dictionary<int, AI_Logware.LogwareBon> Belege, ref Dictionary<int, List<AI_BackofficeFehlermeldung>> dictFehler, ref string strFehlerFiliale)
        {
            bool blnDatasetFehlerfrei = false;
            string[] blnZeile;
            if (Dateiname.Trim() == string.Empty)
                return false;
            if (new System.IO.FileInfo(Dateiname).Exists == false)
                return false;
            using (System.IO.StreamReader objFile = new System.IO.StreamReader(Dateiname, Encoding.Default))
            {
                Regex r = new Regex("\r\n");
                blnZeile = r.Split(objFile.ReadToEnd());
            }
            if (blnZeile.Length > 0)
            {
                blnDatasetFehlerfrei = PruefeJournaldatei(blnZeile, ref Belege, ref dictFehler, ref strFehlerFiliale);
            }
            return blnDatasetFehlerfrei;
        }
        /// <summary>
        /// Parses the lines in order into Belege and dictFehler; both are owned by the caller and
        /// not cleared here, so repeated calls add up. A head record starts a new current receipt,
        /// and positions and discounts attach to the latest head, so record order matters. The
        /// first error-free head that is not a till start becomes the reference for later heads.
        /// strFehlerFiliale receives that reference branch, or empty when the branch is unknown.
        /// Errors are named below by the last number passed to AI_BackofficeFehlermeldung.
        /// </summary>
        public static bool PruefeJournaldatei(string[] BonZeilen, ref Dictionary<int, AI_Logware.LogwareBon> Belege, ref Dictionary<int, List<AI_BackofficeFehlermeldung>> dictFehler, ref string strFehlerFiliale)
        {
            bool blnOK = true;
            bool blnOkZeile;
            // Line counter starting at 1. It advances for every element, blank ones included, so
            // error keys match the physical line numbers.
            int iZeile = 0;
            // False until the reference head has been taken. There is at most one reference per
            // call, and it is never replaced.
            bool blnFilialeErmittelt = false;
            string strFilialeLiferndeKasse = null;
            string strNacherfassungFiliale = null;
            DateTime dtDatumKassentag = DateTime.MaxValue;
            DateTime dtNacherfassungDatum = DateTime.MaxValue;
            string strWaehrung = null;
            // Placeholder receipt that is not in Belege. Positions or discounts that appear before
            // the first head collect here and are never booked.
            AI_Logware.LogwareBon Bon = new AI_Logware.LogwareBon();
            AI_Logware.LogwareBonKopf BonKopf;
            AI_Logware.LogwareBonPosition BonPosition;
            AI_Logware.LogwareBonPositionRabatt BonPositionRabatt;
            List<AI_BackofficeFehlermeldung> listFehler;
            string strKennzeichnung;
            AI_Logware.SatzKennzeichen SatzKennzeichen;
            foreach (string strZeile in BonZeilen)
            {
                iZeile = iZeile + 1;
                blnOkZeile = true;
                // A fresh error list for each line. It is merged into dictFehler under iZeile at
                // the end of the iteration.
                listFehler = new List<AI_BackofficeFehlermeldung>();
                // Lines with fewer than two non-blank characters are skipped without an error, but
                // they still count for iZeile.
                if (strZeile.Trim().Length >= 2)
                {
                    strKennzeichnung = strZeile.Substring(0, 2);
                    try
                    {
                        // The cast does not check the value against the enum. Any numeric prefix,
                        // for example 05, passes as an unnamed value and matches no case below.
                        SatzKennzeichen = (AI_Logware.SatzKennzeichen)Convert.ToInt32(strKennzeichnung);
                    }
                    catch
                    {
                        SatzKennzeichen = AI_Logware.SatzKennzeichen.UNBEKANNT;
                    }

                    if (SatzKennzeichen == AI_Logware.SatzKennzeichen.UNBEKANNT)
                        listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 1, strKennzeichnung));
                    switch (SatzKennzeichen)
                    {
                        case AI_Logware.SatzKennzeichen.BonKopfsatz:
                            // A head of any other length gets error 25 and is neither parsed nor
                            // stored. The previous receipt then stays current for the positions
                            // that follow.
                            if (strZeile.Length == AI_Logware.ZeilenlaengeBonKopfsatz_AT || strZeile.Length == ZeilenlaengeBonKopfsatz_HU)
                            {
                                BonKopf = new AI_Logware.LogwareBonKopf();
                                BonKopf.m_iZeile = iZeile;
                                // blnOkZeile reflects only the field parse. Errors added further
                                // down (duplicate key, branch, currency, date) mark the line as
                                // failed through listFehler instead.
                                blnOkZeile = AI_Logware.StringToBonKopf(strZeile, ref BonKopf, ref listFehler);
                                // The new receipt becomes current even when its key is a
                                // duplicate. The positions that follow a duplicate head therefore
                                // go into a receipt that is not in Belege.
                                Bon = new AI_Logware.LogwareBon();
                                Bon.m_BonKopf = BonKopf;
                                // The first head with a given key is kept. A later head with the
                                // same till and receipt number is reported with error 26.
                                if (Belege.ContainsKey(BonKopf.KasseBelegNr()) == false)
                                {
                                    Belege.Add(BonKopf.KasseBelegNr(), Bon);
                                    // Booking needs both conditions: no cancellation flag, and a
                                    // normal or staff sale code. The non-short-circuit & and |
                                    // give the same result here because every operand is a plain
                                    // bool.
                                    if (BonKopf.m_iStornoKZ == AI_Logware.StornoKennzeichen_Kopf.KeinStorno &
                                        (BonKopf.m_Buchungskennung == AI_Logware.Buchungskennungen.BK_Normalverkaufsbons |
                                        BonKopf.m_Buchungskennung == AI_Logware.Buchungskennungen.BK_Personalverkauf))
                                    {
                                        Belege[BonKopf.KasseBelegNr()].m_bBuchen = true;
                                    }
                                }
                                else
                                    listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 26, string.Format("{0}", BonKopf.KasseBelegNr())));
                                // The reference comes from the first head that parsed without
                                // errors and is not a till start. Heads before it that fail these
                                // conditions are compared with nothing.
                                if (blnFilialeErmittelt == false & blnOkZeile == true & BonKopf.m_Buchungskennung != AI_Logware.Buchungskennungen.BK_Kassenstart)
                                {
                                    blnFilialeErmittelt = true;
                                    // Handed back to the caller. It is reset to empty below if the
                                    // branch is not valid.
                                    strFehlerFiliale = BonKopf.m_strFiliale;
                                    strFilialeLiferndeKasse = BonKopf.m_strFiliale;
                                    dtDatumKassentag = BonKopf.m_dtDatumZeit;
                                    strNacherfassungFiliale = BonKopf.m_strNacherfassungFiliale;
                                    dtNacherfassungDatum = BonKopf.m_dtNacherfassungDatum;
                                    strWaehrung = BonKopf.m_strWaehrung;
                                    if (strFilialeLiferndeKasse != string.Empty)
                                    {
                                        // Currency rule: a head without a currency takes the
                                        // client currency of its branch. A head with a currency
                                        // must match that client currency, otherwise error 58
                                        // names the currency and the branch.
                                        AI_Filiale fil = AI_Filiale.getObject(strFilialeLiferndeKasse);
                                        if (fil.istGueltig())
                                        {
                                            string strMandWaehrung = fil.getMandWaehrung();
                                            if (strWaehrung == string.Empty)
                                            {
                                                BonKopf.m_strWaehrung = strMandWaehrung;
                                                strWaehrung = strMandWaehrung;
                                            }
                                            else if (strWaehrung != strMandWaehrung)
                                            {
                                                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 58, strWaehrung, strFilialeLiferndeKasse));
                                            }
                                            fil.getMandant();
                                        }
                                        else
                                        {
                                            // Unknown branch: error 34, and the caller's error
                                            // branch is cleared.
                                            listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 34, strFilialeLiferndeKasse));
                                            strFehlerFiliale = string.Empty;
                                        }
                                    }
                                    // For late-entered receipts the late-entry branch is checked
                                    // the same way. A currency mismatch there is also reported
                                    // with the delivering branch.
                                    if (BonKopf.m_dtNacherfassungDatum != DateTime.MaxValue)
                                    {
                                        AI_Filiale fil = AI_Filiale.getObject(strNacherfassungFiliale);
                                        if (fil.istGueltig())
                                        {
                                            string strMandWaehrung = fil.getMandWaehrung();
                                            if (strWaehrung == string.Empty)
                                            {
                                                BonKopf.m_strWaehrung = strMandWaehrung;
                                                strWaehrung = strMandWaehrung;
                                            }
                                            else if (strWaehrung != strMandWaehrung)
                                            {
                                                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 58, strWaehrung, strFilialeLiferndeKasse));
                                            }
                                            fil.getMandant();
                                        }
                                        else
                                        {
                                            listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 34, strNacherfassungFiliale));
                                        }
                                    }
                                    // Bonkopfdatum auf Gültigkeit prüfen
                                    if (dtNacherfassungDatum == DateTime.MaxValue)
                                    {
                                        // Misc.SucheKassentag is asked with the delivering branch
                                        // and the head date. A positive result is reported as
                                        // error 36 with the date; zero or less passes.
                                        int iOffsetKassentag = Misc.SucheKassentag(strFilialeLiferndeKasse, dtDatumKassentag);
                                        // Zeit außerhalb der Kassenöffnungszeiten
                                        if (iOffsetKassentag > 0)
                                        {
                                            listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 36, dtDatumKassentag.ToString("dd.MM.yyyy"), strFilialeLiferndeKasse));
                                        }
                                    }
                                    else
                                    {
                                        // Same test for late-entered receipts, using the
                                        // late-entry branch and the late-entry date instead.
                                        int iOffsetKassentag = Misc.SucheKassentag(strNacherfassungFiliale, dtNacherfassungDatum);
                                        // Zeit außerhalb der Kassenöffnungszeiten
                                        if (iOffsetKassentag > 0)
                                        {
                                            listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 36, dtNacherfassungDatum.ToString("dd.MM.yyyy"), strNacherfassungFiliale));
                                        }
                                    }
                                }
                                // Bonkopf als Prüfgrundlage liegt schon vor
                                else if (blnFilialeErmittelt == true)
                                {
                                    // Prüfen sind die Eckdaten der Bonköpfe identisch
                                    if (strFilialeLiferndeKasse != string.Empty)
                                    {
                                        // Every later head must carry the reference branch. A
                                        // mismatch gives error 35 with both values.
                                        if (BonKopf.m_strFiliale != strFilialeLiferndeKasse)
                                        {
                                            listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 35, BonKopf.m_strFiliale, strFilialeLiferndeKasse));
                                        }
                                    }
                                    if (dtDatumKassentag != DateTime.MaxValue)
                                    {
                                        // Only the calendar day is compared, so heads with
                                        // different times on the same day pass.
                                        if (BonKopf.m_dtDatumZeit.Date != dtDatumKassentag.Date)
                                        {
                                            listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 38, BonKopf.m_dtDatumZeit.ToString("dd.MM.yyyy"), dtDatumKassentag.ToString("dd.MM.yyyy")));
                                        }
                                    }
                                    // Skipped when the reference head had no late-entry branch. In
                                    // that case later heads are not compared on this field.
                                    if (strNacherfassungFiliale != string.Empty)
                                    {
                                        if (BonKopf.m_strNacherfassungFiliale != strNacherfassungFiliale)
                                        {
                                            listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 37, BonKopf.m_strNacherfassungFiliale, strNacherfassungFiliale));
                                        }
                                    }
                                    // Late-entry days are compared only if the reference had one.
                                    // A later head without a late-entry date keeps MaxValue, which
                                    // then differs and gives error 39.
                                    if (dtNacherfassungDatum != DateTime.MaxValue)
                                    {
                                        if (BonKopf.m_dtNacherfassungDatum.Date != dtNacherfassungDatum.Date)
                                        {
                                            listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 39, BonKopf.m_dtNacherfassungDatum.ToString("dd.MM.yyyy"), dtNacherfassungDatum.ToString("dd.MM.yyyy")));
                                        }
                                    }
                                    // A head without its own currency inherits the reference
                                    // currency. A different currency is reported with error 37 and
                                    // both values.
                                    if (BonKopf.m_strWaehrung == string.Empty)
                                        BonKopf.m_strWaehrung = strWaehrung;
                                    else if (BonKopf.m_strWaehrung != strWaehrung)
                                    {
                                        listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 37, BonKopf.m_strWaehrung, strWaehrung));
                                    }
                                }
                                // Cancellation handling runs for every head of valid length,
                                // whether or not it became the reference. Only receipts already in
                                // Belege can be found: those earlier in this file, or those from
                                // earlier calls that used the same dictionary.
                                if (BonKopf.m_iStornoKZ == AI_Logware.StornoKennzeichen_Kopf.Sofortbonstorno | BonKopf.m_iStornoKZ == AI_Logware.StornoKennzeichen_Kopf.NachträglicherBonstorno)
                                {
                                    // Both cancellation numbers must be positive. A zero receipt
                                    // number gives error 42; otherwise a zero till number gives
                                    // error 43. An unknown target gives error 56.
                                    if (BonKopf.m_iStornoBelegNr > 0 & BonKopf.m_iStornoKassenNr > 0)
                                    {
                                        if (Belege.ContainsKey(BonKopf.StornoKasseBelegNr()))
                                        {
                                            // The cancelled receipt stays in Belege but will not
                                            // be booked.
                                            Belege[BonKopf.StornoKasseBelegNr()].m_bBuchen = false;
                                        }
                                        else
                                            listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 56, BonKopf.StornoKasseBelegNr().ToString()));
                                    }
                                    else if (BonKopf.m_iStornoBelegNr == 0)
                                    {
                                        listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 42));
                                    }
                                    else if (BonKopf.m_iStornoKassenNr == 0)
                                    {
                                        listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 43));
                                    }
                                }
                            }
                            else
                                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 25, strKennzeichnung));
                            break;
                        case AI_Logware.SatzKennzeichen.BonPositionssatz:
                            if (strZeile.Length == AI_Logware.ZeilenlaengeBonPositionsatz_AT || strZeile.Length == ZeilenlaengeBonPositionsatz_HU)
                            {
                                // Replaces the per-line list created above, which is still empty
                                // at this point.
                                listFehler = new List<AI_BackofficeFehlermeldung>();
                                BonPosition = new AI_Logware.LogwareBonPosition();
                                BonPosition.m_iZeile = iZeile;
                                blnOkZeile = AI_Logware.StringToBonPosition(strZeile, ref BonPosition, ref listFehler);
                                // The position is stored even when some of its fields failed to
                                // parse. Only a duplicate record number within the current receipt
                                // keeps it out.
                                if (!Bon.m_dictPositionen.ContainsKey(BonPosition.m_iBonSatznummer))
                                {
                                    Bon.m_dictPositionen.Add(BonPosition.m_iBonSatznummer, BonPosition);
                                }
                                else
                                    listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 28, string.Format("{0}", BonPosition.m_iBonSatznummer)));
                            }
                            else
                                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 25, strKennzeichnung));
                            break;
                        case AI_Logware.SatzKennzeichen.BonRabattsatz:
                            if (strZeile.Length == AI_Logware.ZeilenlaengeBonRabattsatz_AT || strZeile.Length == ZeilenlaengeBonRabattsatz_HU)
                            {
                                listFehler = new List<AI_BackofficeFehlermeldung>();
                                BonPositionRabatt = new AI_Logware.LogwareBonPositionRabatt();
                                BonPositionRabatt.m_iZeile = iZeile;
                                // A discount is attached only after a clean parse, to the position
                                // of the current receipt whose record number equals its reference.
                                // An unknown reference gives error 29.
                                blnOkZeile = AI_Logware.StringToBonPositionRabatt(strZeile, ref BonPositionRabatt, ref listFehler);
                                if (blnOkZeile )
                                {
                                    if (Bon.m_dictPositionen.ContainsKey(BonPositionRabatt.m_iRefBonSatznummer))
                                        Bon.m_dictPositionen[BonPositionRabatt.m_iRefBonSatznummer].Rabatte.Add(BonPositionRabatt);
                                    else
                                        listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 29, string.Format("{0}", BonPositionRabatt.m_iRefBonSatznummer)));
                                }
                            }
                            else
                                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 25, strKennzeichnung));
                            break;
                    }
                    // A line counts as failed when parsing failed or when any check added an
                    // error. Errors for a line number already in dictFehler, for example from an
                    // earlier call, are appended to the existing list.
                    if (!blnOkZeile | listFehler.Count > 0)
                    {
                        blnOK = false;
                        if (!dictFehler.ContainsKey(iZeile))
                            dictFehler.Add(iZeile, listFehler);
                        else
                            foreach (AI_BackofficeFehlermeldung vFehler in listFehler)
                            {
                                dictFehler[iZeile].Add(vFehler);
                            }
                    }
                }
            }
            return blnOK;
        }
        /// <summary>
        /// Cuts a head record at fixed 0-based offsets and converts each field. For each field that
        /// cannot be read, it adds one error and leaves that field at its default. The caller has
        /// already checked the line length, so every Substring stays in range. Returns true only if
        /// no error was added, which relies on listFehler arriving empty.
        /// </summary>
        private static bool StringToBonKopf(string strZeile, ref AI_Logware.LogwareBonKopf BonKopf, ref List<AI_BackofficeFehlermeldung> listFehler)
        {
            string strTmp = string.Empty;
            // Record number within the receipt: the four characters after the two-character record
            // type.
            strTmp = strZeile.Substring(2, 4);
            try
            {
                BonKopf.m_iBonSatznummer = Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 12, strTmp));
            }
            // Booking code, five characters. Values outside the enum are kept by the cast without
            // an error.
            strTmp = strZeile.Substring(6, 5);
            try
            {
                BonKopf.m_Buchungskennung = (AI_Logware.Buchungskennungen)Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 2, strTmp));
            }
            // Receipt number, five characters at offset 11; characters 16 to 19 are not read.
            strTmp = strZeile.Substring(11, 5);
            try
            {
                BonKopf.m_iBelegNr = Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 3, strTmp));
            }
            // Branch: a 20-character numeric field, formatted to at least three digits, so 42
            // becomes 042. Letters, or a value beyond int range, give error 34.
            strTmp = strZeile.Substring(20, 20);
            try
            {
                BonKopf.m_strFiliale = string.Format("{0:D03}",Convert.ToInt32(strTmp));
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 34, strTmp));
            }
            // Two-digit till number, the first part of the receipt key.
            strTmp = strZeile.Substring(40, 2);
            try
            {
                BonKopf.m_iKassenNr = Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 40, strTmp));
            }
            strTmp = strZeile.Substring(61, 1);
            try
            {
                BonKopf.m_iStornoKZ = (AI_Logware.StornoKennzeichen_Kopf)Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 6, strTmp));
            }
            // Blank cancellation till or receipt fields mean 0, which the check treats as missing.
            strTmp = strZeile.Substring(63, 2);
            try
            {
                if (strTmp.Trim() == string.Empty)
                {
                    BonKopf.m_iStornoKassenNr = 0;
                }
                else
                {
                    BonKopf.m_iStornoKassenNr = Convert.ToInt32(strTmp);
                }
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 41, strTmp));
            }
            strTmp = strZeile.Substring(83, 5);
            try
            {
                if (strTmp.Trim() == string.Empty)
                {
                    BonKopf.m_iStornoBelegNr = 0;
                }
                else
                {
                    BonKopf.m_iStornoBelegNr = Convert.ToInt32(strTmp);
                }
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 5, strTmp));
            }
            // Date as DDMMYYYY: day from the first two characters, month from the next two, year
            // from the last four. An impossible day or month makes the DateTime constructor throw,
            // which is caught as error 7.
            strTmp = strZeile.Substring(88, 8);
            try
            {
                BonKopf.m_dtDatumZeit = new DateTime(Convert.ToInt32(strTmp.Substring(4, 4)), Convert.ToInt32(strTmp.Substring(2, 2)), Convert.ToInt32(strTmp.Substring(0, 2)), 0, 0, 0);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 7, strTmp));
            }
            // Time as HHMMSS, applied to the date part already in m_dtDatumZeit. If the date
            // failed, that part is still the date of DateTime.MaxValue.
            strTmp = strZeile.Substring(96, 6);
            try
            {
                BonKopf.m_dtDatumZeit = new DateTime(BonKopf.m_dtDatumZeit.Year, BonKopf.m_dtDatumZeit.Month, BonKopf.m_dtDatumZeit.Day, Convert.ToInt32(strTmp.Substring(0, 2)), Convert.ToInt32(strTmp.Substring(2, 2)), Convert.ToInt32(strTmp.Substring(4, 2)));
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 8, strTmp));
            }
            // Customer or staff number; blank means 0. A value beyond int range overflows and is
            // reported as error 9.
            strTmp = strZeile.Substring(134, 20);
            try
            {
                if (strTmp.Trim() != string.Empty)
                {
                    BonKopf.m_iKundenPersonalNummer = Convert.ToInt32(strTmp);
                }
                else
                    BonKopf.m_iKundenPersonalNummer = 0;
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 9, strTmp));
            }
            // Single digit saying which kind of number the previous field holds.
            strTmp = strZeile.Substring(154, 1);
            try
            {
                BonKopf.m_iKundenPersonalNrTyp = (AI_Logware.KundenPersonalNrTyp)Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 10, strTmp));
            }
            // Record count of the receipt; it is stored only.
            strTmp = strZeile.Substring(156, 4);
            try
            {
                BonKopf.m_iSatzanzahlDesBons = Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 21, strTmp));
            }
            // Late-entry date in the opposite order, YYYYMMDD. A blank field leaves MaxValue,
            // which everywhere else means no late entry.
            strTmp = strZeile.Substring(292, 8);
            if (strTmp.Trim() != string.Empty)
            {
                try
                {
                    BonKopf.m_dtNacherfassungDatum = new DateTime(Convert.ToInt32(strTmp.Substring(0, 4)), Convert.ToInt32(strTmp.Substring(4, 2)), Convert.ToInt32(strTmp.Substring(6, 2)), 0, 0, 0);
                }
                catch
                {
                    listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 11, strTmp));
                }
            }
            // Late-entry branch, formatted like the main branch. A blank field gives an empty
            // string, which the check treats as none.
            strTmp = strZeile.Substring(461, 20);
            try
            {
                if (strTmp.Trim() == string.Empty)
                    BonKopf.m_strNacherfassungFiliale = string.Empty;
                else
                {
                    BonKopf.m_strNacherfassungFiliale = string.Format("{0:D03}",Convert.ToInt32(strTmp));
                }
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 34, strTmp));
            }
            // Only the 514-character layout holds a currency, in its last three characters.
            if (strZeile.Length == ZeilenlaengeBonKopfsatz_AT)
            {
                strTmp = strZeile.Substring(511, 3);
                BonKopf.m_strWaehrung = strTmp.Trim();
            }
            return (listFehler.Count == 0);
        }
        /// <summary>
        /// Cuts a position record at fixed offsets, the same way as the head parser. Amounts arrive
        /// as cents or hundredths and are divided by 100; the quantity arrives as thousandths. A
        /// zero seller number and an empty article number are errors even though they parse.
        /// Returns true only when no error was added.
        /// </summary>
        private static bool StringToBonPosition(string strZeile, ref AI_Logware.LogwareBonPosition BonPosition, ref List<AI_BackofficeFehlermeldung> listFehler)
        {
            string strTmp = string.Empty;
            strTmp = strZeile.Substring(2, 4);
            try
            {
                BonPosition.m_iBonSatznummer = Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 12, strTmp));
            }
            strTmp = strZeile.Substring(6, 5);
            try
            {
                BonPosition.m_iBuchungskennung = (AI_Logware.Buchungskennungen)Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 2, strTmp));
            }
            // Six-digit seller number. Zero is rejected with the same error 13 as an unreadable
            // value.
            strTmp = strZeile.Substring(11, 6);
            try
            {
                BonPosition.m_iVerkaeuferNrKurz = Convert.ToInt32(strTmp);
                if (BonPosition.m_iVerkaeuferNrKurz == 0)
                {
                    listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 13, strTmp));
                }
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 13, strTmp));
            }
            strTmp = strZeile.Substring(29, 1);
            try
            {
                BonPosition.m_iRetoureKZ = (AI_Logware.RetoureKennzeichen)Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 14, strTmp));
            }
            strTmp = strZeile.Substring(30, 1);
            try
            {
                BonPosition.m_iStornoKZ = (AI_Logware.StornoKennzeichen)Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 6, strTmp));
            }
            // VAT rate in hundredths of a percent, so 2000 gives 20.0.
            strTmp = strZeile.Substring(34, 4);
            try
            {
                BonPosition.m_dMwStProzent = (((double)Convert.ToInt32(strTmp)) / 100);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 15, strTmp));
            }
            // Quantity in thousandths, cut to whole pieces by integer division. 0002000 gives 2,
            // 0001500 gives 1, and 0 to 999 give 0, for which BelegeSpeichern writes no rows.
            strTmp = strZeile.Substring(38, 7);
            try
            {
                BonPosition.m_iMenge = Convert.ToInt32((Convert.ToInt32(strTmp) / 1000));
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 16, strTmp));
            }
            // Ident and article number are free text and are only trimmed. An empty article number
            // gives error 32.
            strTmp = strZeile.Substring(65, 20);
            BonPosition.m_strIdentNr = strTmp.Trim();
            strTmp = strZeile.Substring(85, 20);
            BonPosition.m_strArtikelNr = strTmp.Trim();
            if (BonPosition.m_strArtikelNr == string.Empty)
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 32));
            }
            strTmp = strZeile.Substring(161, 8);
            BonPosition.m_strGroesse = strTmp.Trim();
            // Price fields are 16 characters of cents; for example, 0000000000004999 gives 49.99.
            // Values beyond int range, above about 21.4 million units, overflow and are reported.
            strTmp = strZeile.Substring(169, 16);
            try
            {
                BonPosition.m_dVKsoll = ((double)Convert.ToInt32(strTmp) / 100);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 17, strTmp));
            }
            // New price. BelegeSpeichern turns a nonzero new price that differs from the target
            // price into a special-price discount.
            strTmp = strZeile.Substring(201, 16);
            try
            {
                BonPosition.m_dVKneu = ((double)Convert.ToInt32(strTmp) / 100);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 19, strTmp));
            }
            strTmp = strZeile.Substring(217, 16);
            try
            {
                BonPosition.m_dVKist = ((double)Convert.ToInt32(strTmp) / 100);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 18, strTmp));
            }
            // Position-level discount amount. BelegeSpeichern uses it only to recognise a free
            // item.
            strTmp = strZeile.Substring(233, 16);
            try
            {
                BonPosition.m_dRabattbetrag = (((double)Convert.ToInt32(strTmp)) / 100);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 20, strTmp));
            }
            // Two-digit short number, passed on unchanged when booking.
            strTmp = strZeile.Substring(470, 2);
            try
            {
                BonPosition.m_iKurzNr = Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 60, strTmp));
            }
            return (listFehler.Count == 0);
        }
        /// <summary>
        /// Reads a discount record: its own record number, the record number of the position it
        /// belongs to, its kind, its id, and its amount in cents. Errors are handled as in the
        /// other parsers, and it returns true only when no error was added.
        /// </summary>
        private static bool StringToBonPositionRabatt(string strZeile, ref AI_Logware.LogwareBonPositionRabatt LogwareBonPositionRabatt, ref List<AI_BackofficeFehlermeldung> listFehler)
        {
            string strTmp = string.Empty;
            strTmp = strZeile.Substring(2, 4);
            try
            {
                LogwareBonPositionRabatt.m_iBonSatznummer = Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 12, strTmp));
            }
            // Reference to the position's m_iBonSatznummer; the check uses it to attach the
            // discount.
            strTmp = strZeile.Substring(6, 4);
            try
            {
                LogwareBonPositionRabatt.m_iRefBonSatznummer = Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 22, strTmp));
            }
            strTmp = strZeile.Substring(10, 2);
            try
            {
                LogwareBonPositionRabatt.m_iRabattKZ = (AI_Logware.RabattKennzeichen)Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 23, strTmp));
            }
            strTmp = strZeile.Substring(12, 2);
            try
            {
                LogwareBonPositionRabatt.m_iRabattID = Convert.ToInt32(strTmp);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 24, strTmp));
            }
            // Amount in cents from offset 19; characters 14 to 18 are not read.
            strTmp = strZeile.Substring(19, 16);
            try
            {
                LogwareBonPositionRabatt.m_dRabattbetrag = ((double)Convert.ToInt32(strTmp) / 100);
            }
            catch
            {
                listFehler.Add(new AI_BackofficeFehlermeldung(117, 2, 20, strTmp));
            }
            return (listFehler.Count == 0);
        }
        /// <summary>
        /// Appends one error under a line number, creating the list for that line on first use.
        /// </summary>
        private static void addFehler(ref Dictionary<int, List<AI_BackofficeFehlermeldung>> dictFehler, int iZeile, AI_BackofficeFehlermeldung Fehler)
        {
            if (!dictFehler.ContainsKey(iZeile))
                dictFehler.Add(iZeile, new List<AI_BackofficeFehlermeldung>());
            dictFehler[iZeile].Add(Fehler);
        }
        #endregion

        /// <summary>
        /// Books every receipt whose m_bBuchen flag is set. For each position that is neither a
        /// repair nor line-cancelled, it works out branch, client, ident, seller, customer and
        /// staff numbers. It then writes one sale row per piece through a single AI_KasseVerkauf,
        /// spreading the position's discounts over the pieces. It neither reads nor writes
        /// dictFehler, so booking after a failed check is up to the caller.
        /// </summary>
        public static void BelegeSpeichern(ref Dictionary<int, AI_Logware.LogwareBon> dictBelege, ref Dictionary<int, List<AI_BackofficeFehlermeldung>> dictFehler)
        {
            // Settings come from an INI file whose name starts with DBCode.GetUSER(). They decide,
            // per client, whether customer turnover and staff purchases are booked.
            AI_BackOfficeSettings Settings = new AI_BackOfficeSettings(DBCode.GetUSER() + "HISBackOfficeTool.INI");
            Settings.leseINI();
            int iKasseBelegNr;
            AI_Logware.LogwareBon Bon;
            AI_Logware.LogwareBonKopf BonKopf;
            AI_Logware.LogwareBonPosition BonPosition;
            DateTime dtDatum;
            string strFiliale, strMandant, strIdent;
            int iIdentZusatz = 0;
            string strVerkaeufer;
            string strKundenNr = "";
            string strPersonalNr;
            double dEKPreis, dVKsoll, dVKist;
            bool blnRetoure;
            int iAktion, iKurzNr;
            string strInfo = string.Empty;
            int iKennzeichen;
            List<AI_KasseVerkaufRabatt> listRabatte;
            AI_KasseVerkaufRabatt Rabatt;
            int iRabattNr;
            double dRabattAnteil;
            int iLenKundenNr, iLenPersonalNr;
            string strFormatKundenNr, strFormatPersonalNr, strBonNr;
            // Both number lengths are read once; the settings object is disposed before any
            // booking starts.
            using (AI_Einstellungen Einstellungen = new AI_Einstellungen())
            {
                iLenKundenNr = Einstellungen.getLenKundenNr();
                iLenPersonalNr = Einstellungen.getPersonalLen();
            }
            // Builds a format string from the length; for example, length 6 gives {0:D06}, which
            // zero-pads a number to six digits.
            strFormatKundenNr = string.Format("{{0:D0{0}}}", iLenKundenNr);
            strFormatPersonalNr = string.Format("{{0:D0{0}}}", iLenPersonalNr);
            // One AI_KasseVerkauf serves every insert and is disposed after the last receipt.
            using (AI_KasseVerkauf KasseVerkauf = new AI_KasseVerkauf())
            {
                foreach (KeyValuePair<int, AI_Logware.LogwareBon> Beleg in dictBelege)
                {
                    iKasseBelegNr = Beleg.Key;
                    Bon = Beleg.Value;
                    // Cancelled receipts, and heads that are not an uncancelled normal or staff
                    // sale, produce no rows.
                    if (Bon.m_bBuchen)
                    {
                        BonKopf = Bon.m_BonKopf;
                        foreach (KeyValuePair<int, AI_Logware.LogwareBonPosition> Position in Bon.m_dictPositionen)
                        {
                            BonPosition = Position.Value;
                            // Reparaturen werden nicht gebucht
                            if (BonPosition.m_iBuchungskennung < AI_Logware.Buchungskennungen.BP_Reparatur_Kurznummer01 || BonPosition.m_iBuchungskennung > AI_Logware.Buchungskennungen.BP_Reparatur_Kurznummer99)
                            {
                                // Line-cancelled positions produce no rows.
                                if (BonPosition.m_iStornoKZ != AI_Logware.StornoKennzeichen.Zeilenstorno)
                                {
                                    // Late-entered receipts are booked on the late-entry branch
                                    // and date. The time in the row still comes from the head's
                                    // own date and time.
                                    if (BonKopf.m_dtNacherfassungDatum == DateTime.MaxValue)
                                    {
                                        strFiliale = BonKopf.m_strFiliale;
                                        dtDatum = BonKopf.m_dtDatumZeit;
                                    }
                                    else
                                    {
                                        strFiliale = BonKopf.m_strNacherfassungFiliale;
                                        dtDatum = BonKopf.m_dtNacherfassungDatum;
                                    }
                                    // The client stays empty when the branch is not valid. The
                                    // per-client settings are then asked with an empty client.
                                    strMandant = "";
                                    using (AI_Filiale fil = AI_Filiale.getObject(strFiliale))
                                    {
                                        if (fil.istGueltig())
                                            strMandant = fil.getMandant();
                                    }
                                    iIdentZusatz = 0;
                                    // Six-character idents are taken as they are. Ten characters
                                    // give the first six as the ident and characters 6 to 7 as a
                                    // numeric suffix; for example, 12345607XY gives 123456 and 7.
                                    // Any other length is booked without an ident. A non-numeric
                                    // suffix leaves iIdentZusatz at 0.
                                    if (BonPosition.m_strIdentNr.Length == 6)
                                    {
                                        strIdent = BonPosition.m_strIdentNr;
                                    }
                                    else if (BonPosition.m_strIdentNr.Length == 10)
                                    {
                                        strIdent = BonPosition.m_strIdentNr.Substring(0, 6);
                                        int.TryParse(BonPosition.m_strIdentNr.Substring(6, 2), out iIdentZusatz);
                                    }
                                    else
                                        strIdent = string.Empty;
                                    // The seller number is fitted to the staff number length:
                                    // longer values keep their last digits, shorter ones are
                                    // zero-padded. With length 4, 123456 gives 3456 and 12 gives
                                    // 0012.
                                    strVerkaeufer = BonPosition.m_iVerkaeuferNrKurz.ToString();
                                    if (strVerkaeufer.Length > iLenPersonalNr)
                                        strVerkaeufer = strVerkaeufer.Substring(strVerkaeufer.Length - iLenPersonalNr);
                                    else
                                        strVerkaeufer = string.Format(strFormatPersonalNr, BonPosition.m_iVerkaeuferNrKurz);
                                    // Kundennummer
                                    if (Settings.getVK_KundenumsatzBuchen(strMandant) && BonKopf.m_iKundenPersonalNrTyp == AI_Logware.KundenPersonalNrTyp.Kundennummer && BonKopf.m_iKundenPersonalNummer > 0 && BonKopf.m_iKundenPersonalNummer != Settings.getVK_KundenumsatzStandardNr(strMandant))
                                    {
                                        // A customer number is booked only if the client books
                                        // customer turnover and the head holds a positive customer
                                        // number that differs from the client's standard number.
                                        // It is fitted to the customer length like the seller;
                                        // with length 6, 1234567 becomes 234567. A result above
                                        // 699999 is dropped.
                                        strKundenNr = BonKopf.m_iKundenPersonalNummer.ToString();
                                        if (strKundenNr.Length > iLenKundenNr)
                                            strKundenNr = strKundenNr.Substring(strKundenNr.Length - iLenKundenNr);
                                        else
                                            strKundenNr = string.Format(strFormatKundenNr, BonKopf.m_iKundenPersonalNummer);
                                        if (Convert.ToInt32(strKundenNr) > 699999)
                                            strKundenNr = string.Empty;
                                    }
                                    else
                                        strKundenNr = string.Empty;
                                    // Personalnummer
                                    if (Settings.getVK_PersonalkaufBuchen(strMandant) && BonKopf.m_Buchungskennung == AI_Logware.Buchungskennungen.BK_Personalverkauf && BonKopf.m_iKundenPersonalNrTyp == AI_Logware.KundenPersonalNrTyp.Personalnummer && BonKopf.m_iKundenPersonalNummer > 0)
                                    {
                                        // A staff number is booked only on staff sale receipts of
                                        // clients that book staff purchases, and only for a
                                        // positive number flagged as a staff number. It is fitted
                                        // to the staff number length.
                                        strPersonalNr = BonKopf.m_iKundenPersonalNummer.ToString();
                                        if (strPersonalNr.Length > iLenPersonalNr)
                                            strPersonalNr = strPersonalNr.Substring(strPersonalNr.Length - iLenPersonalNr);
                                        else
                                            strPersonalNr = string.Format(strFormatPersonalNr, BonKopf.m_iKundenPersonalNummer);
                                        // A configured staff-purchase customer number replaces the
                                        // customer number. A numeric setting is used verbatim. The
                                        // literal %filialnr% uses the booking branch padded to the
                                        // customer length, so 042 becomes 000042 with length 6.
                                        // Any other text leaves the customer number empty, as set
                                        // above, because this head holds a staff number.
                                        if (Settings.getVK_PersonalkaufKundenNr(strMandant) != string.Empty)
                                        {
                                            int iTmp;
                                            if (int.TryParse(Settings.getVK_PersonalkaufKundenNr(strMandant), out iTmp))
                                                strKundenNr = Settings.getVK_PersonalkaufKundenNr(strMandant);
                                            else if (Settings.getVK_PersonalkaufKundenNr(strMandant) == "%filialnr%")
                                                strKundenNr = string.Format(strFormatKundenNr, Convert.ToInt32(strFiliale));
                                        }
                                    }
                                    else
                                        strPersonalNr = string.Empty;
                                    // dEKPreis has no source in the record and is booked as 0.
                                    dEKPreis = 0;
                                    dVKsoll = BonPosition.m_dVKsoll;
                                    // Any of the four return kinds books the row as a return.
                                    blnRetoure = BonPosition.m_iRetoureKZ == AI_Logware.RetoureKennzeichen.Retoure || BonPosition.m_iRetoureKZ == AI_Logware.RetoureKennzeichen.UmtauschEigeneFiliale || BonPosition.m_iRetoureKZ == AI_Logware.RetoureKennzeichen.UmtauschFremdfiliale || BonPosition.m_iRetoureKZ == AI_Logware.RetoureKennzeichen.Reklamation;
                                    iAktion = 0;
                                    iKurzNr = BonPosition.m_iKurzNr;
                                    // Complaint returns get row marker 3; every other position
                                    // gets 0.
                                    if (BonPosition.m_iRetoureKZ == AI_Logware.RetoureKennzeichen.Reklamation)
                                        iKennzeichen = 3;
                                    else
                                        iKennzeichen = 0;
                                    // Jedes Stück einzeln buchen
                                    for (int i = 1; i <= BonPosition.m_iMenge; i++)
                                    {
                                        // Each piece gets its own discount list and starts again
                                        // from the full actual price of the position. A quantity
                                        // of 3 therefore writes three rows from the same base
                                        // price.
                                        listRabatte = new List<AI_KasseVerkaufRabatt>();
                                        dVKist = BonPosition.m_dVKist;
                                        // A new price that differs from the target price is listed
                                        // as a till special-price discount of the difference;
                                        // 49.99 target and 39.99 new give 10.00. This discount is
                                        // only listed and not subtracted from dVKist.
                                        if (BonPosition.m_dVKneu > 0 && BonPosition.m_dVKneu != BonPosition.m_dVKsoll)
                                        {
                                            Rabatt = new AI_KasseVerkaufRabatt(AI_KasseVerkaufRabatt.RabattArt.SonderpreisKasse, 0, BonPosition.m_dVKsoll - BonPosition.m_dVKneu);
                                            listRabatte.Add(Rabatt);
                                        }
                                        // Gratisartikel
                                        if (BonPosition.m_dVKsoll > 0 && BonPosition.m_dVKneu == 0 && BonPosition.m_dVKist == 0 && BonPosition.m_dRabattbetrag == 0)
                                        {
                                            // A free item is a position where only the target
                                            // price is set and new price, actual price and
                                            // discount are all zero. The whole target price is
                                            // booked as a customer discount with the configured
                                            // free-item reason.
                                            Rabatt = new AI_KasseVerkaufRabatt(AI_KasseVerkaufRabatt.RabattArt.Kundenrabatt, Settings.VK_RedGrundGratisartikel, BonPosition.m_dVKsoll);
                                            listRabatte.Add(Rabatt);
                                        }
                                        // Counts discounts per piece, so that only the first one
                                        // can become a staff discount.
                                        iRabattNr = 1;
                                        // Each discount record is split evenly over the pieces,
                                        // rounded to cents, and the last piece takes the
                                        // remainder. 10.00 over 3 pieces gives 3.33, 3.33 and
                                        // 10.00 − 2 × 3.33 = 3.34, so the shares always add back
                                        // to the record's amount.
                                        foreach (AI_Logware.LogwareBonPositionRabatt PositionRabatt in BonPosition.Rabatte)
                                        {
                                            // Rundungsdifferenz auf das letzte Stück
                                            if (i == BonPosition.m_iMenge)
                                                dRabattAnteil = PositionRabatt.m_dRabattbetrag - (BonPosition.m_iMenge - 1) * Math.Round(PositionRabatt.m_dRabattbetrag / BonPosition.m_iMenge, 2);
                                            else
                                                dRabattAnteil = Math.Round(PositionRabatt.m_dRabattbetrag / BonPosition.m_iMenge, 2);
                                            // The first discount of a piece is a staff discount
                                            // whenever the head holds a positive staff number,
                                            // whatever the staff purchase setting says. All other
                                            // discounts are customer discounts; each carries the
                                            // record's discount id.
                                            if (iRabattNr == 1 && BonKopf.m_iKundenPersonalNrTyp == AI_Logware.KundenPersonalNrTyp.Personalnummer && BonKopf.m_iKundenPersonalNummer > 0)
                                                Rabatt = new AI_KasseVerkaufRabatt(AI_KasseVerkaufRabatt.RabattArt.Personalrabatt, PositionRabatt.m_iRabattID, dRabattAnteil);
                                            else
                                                Rabatt = new AI_KasseVerkaufRabatt(AI_KasseVerkaufRabatt.RabattArt.Kundenrabatt, PositionRabatt.m_iRabattID, dRabattAnteil);
                                            listRabatte.Add(Rabatt);
                                            iRabattNr++;
                                            // The booked actual price is the position's actual
                                            // price minus this piece's discount shares.
                                            dVKist -= dRabattAnteil;
                                        }
                                        // strBonNr is passed by reference, so it is reset before
                                        // each insert.
                                        strBonNr = string.Empty;
                                        // One row per piece. It carries the receipt key, ident and
                                        // suffix, article, seller, booking branch (passed twice),
                                        // size, discounted actual price and booking date. It also
                                        // carries customer and staff numbers, the head time as
                                        // HH:mm, target price, record number, return flag, short
                                        // number and row marker. Finally come the head currency
                                        // and the discount list; the remaining fixed values are
                                        // passed unchanged.
                                        KasseVerkauf.insert(ref strBonNr, iKasseBelegNr, strIdent, BonPosition.m_strArtikelNr, strVerkaeufer, strFiliale, iIdentZusatz, BonPosition.m_strGroesse, dVKist, dtDatum, 0, 0d, strKundenNr, dEKPreis, 0d, 0d, strFiliale, strPersonalNr, "", "", BonKopf.m_dtDatumZeit.ToString("HH:mm"), dVKsoll, iAktion, 0, BonPosition.m_iBonSatznummer, blnRetoure, iKurzNr, strInfo, iKennzeichen, "", DateTime.MaxValue, "", 0, 0, "", "", 0, BonKopf.m_strWaehrung, 3, listRabatte);
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }
        #endregion
    }
}
