/* Stand-in for the native Multichannel.dll that AI_TradeX_Net (011) calls for its Amazon feeds: a feed handed in is written into an outbox folder under a new submission ID, and the marketplace's replies are read from a reply folder. */
/*
 * Built as libMultichannel.so (Mono resolves DllImport("Multichannel.dll") to it):
 *     gcc -shared -fPIC -O2 -o stubs/Multichannel/bin/libMultichannel.so stubs/Multichannel/Multichannel.c
 *
 * Folders: [Multichannel] Ausgang= and Antworten= of the INI file handed in (HisTradeX.INI), by default
 * Multichannel/Ausgang/ and Multichannel/Antworten/ beside it. Backslashes in paths count as '/'.
 * - A feed (products, prices, stock, shipping confirmation) is copied into Ausgang as
 *   <SID>_<kind>_<shop>_<file name>; the submission ID is the highest one there plus one.
 * - The state of a submission is the first word of Antworten/<SID>_STATUS.txt: _SUBMITTED_ (0),
 *   _IN_PROGRESS_ (1) or _DONE_ (2); without that reply a submitted feed is _SUBMITTED_, an unknown
 *   ID an error. Answer files hold "[<SID>]" and "status=<n>" per submission.
 * - The results of a done submission are the replies GetFeedSubmissionResult_*_<SID>.xml, copied
 *   beside the answer file; Antworten/<SID>_ASIN.txt is appended to MCDLLASIN.txt in the folder
 *   [Allgemein] Amazon_ASINDatei names.
 * - The order import appends the replies Bestellungen_<shop>_* (name order) to the answer file and
 *   moves them into Antworten/Verarbeitet.
 * - AmazonTestImport (an order report converted to ValdeZa XML) has no caller and no format in the
 *   code: it returns false.
 * iErgebnis: 0 done, 1 a file or folder could not be read or written, 2 unknown submission,
 * 3 its results are not there yet.
 */
#include <ctype.h>
#include <dirent.h>
#include <errno.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>

#define EXPORT __attribute__((visibility("default")))
#define PFAD 4096

static void Schraegstriche(char *p)
{
	for (; *p; p++)
		if (*p == '\\')
			*p = '/';
}

static void Kopiere(char *ziel, const char *quelle)
{
	snprintf(ziel, PFAD, "%s", quelle ? quelle : "");
	Schraegstriche(ziel);
}

static char *Trim(char *s)
{
	char *e;
	while (isspace((unsigned char)*s))
		s++;
	e = s + strlen(s);
	while (e > s && isspace((unsigned char)e[-1]))
		*--e = 0;
	return s;
}

/* The value of key in section of an INI file (names without regard to case); "" when missing. */
static void IniWert(const char *ini, const char *sektion, const char *schluessel, char *wert)
{
	char pfad[PFAD], zeile[PFAD];
	int drin = 0;
	FILE *f;
	wert[0] = 0;
	Kopiere(pfad, ini);
	if (!(f = fopen(pfad, "r")))
		return;
	while (fgets(zeile, sizeof zeile, f))
	{
		char *s = zeile, *gleich;
		if (!strncmp(s, "\xEF\xBB\xBF", 3))
			s += 3;
		s = Trim(s);
		if (*s == '[')
		{
			char *ende = strchr(s, ']');
			if (ende)
			{
				*ende = 0;
				drin = !strcasecmp(Trim(s + 1), sektion);
			}
			continue;
		}
		if (!drin || !(gleich = strchr(s, '=')))
			continue;
		*gleich = 0;
		if (!strcasecmp(Trim(s), schluessel))
		{
			snprintf(wert, PFAD, "%s", Trim(gleich + 1));
			break;
		}
	}
	fclose(f);
	Schraegstriche(wert);
}

/* Creates the folder and the ones above it. */
static int Ordner(const char *ordner)
{
	char p[PFAD], *s;
	snprintf(p, sizeof p, "%s", ordner);
	for (s = p + 1; *s; s++)
		if (*s == '/')
		{
			*s = 0;
			if (mkdir(p, 0777) && errno != EEXIST)
				return 0;
			*s = '/';
		}
	return !mkdir(p, 0777) || errno == EEXIST;
}

static void MitTrenner(char *p)
{
	size_t n = strlen(p);
	if (n > 0 && p[n - 1] != '/' && n + 1 < PFAD)
		strcat(p, "/");
}

/* The folder of a file ("" for a bare name, else with '/'). */
static void OrdnerVon(const char *datei, char *ordner)
{
	char *s;
	snprintf(ordner, PFAD, "%s", datei);
	s = strrchr(ordner, '/');
	if (s)
		s[1] = 0;
	else
		ordner[0] = 0;
}

/* The outbox or reply folder of the INI file, created when missing. */
static int Postfach(const char *ini, const char *schluessel, char *ordner)
{
	IniWert(ini, "Multichannel", schluessel, ordner);
	if (!ordner[0])
	{
		char pfad[PFAD];
		Kopiere(pfad, ini);
		OrdnerVon(pfad, ordner);
		snprintf(ordner + strlen(ordner), PFAD - strlen(ordner), "Multichannel/%s", schluessel);
	}
	MitTrenner(ordner);
	return Ordner(ordner);
}

static int KopiereDatei(const char *quelle, const char *ziel, const char *modus)
{
	char puffer[65536];
	size_t n;
	int ok = 1;
	FILE *q = fopen(quelle, "rb"), *z;
	if (!q)
		return 0;
	if (!(z = fopen(ziel, modus)))
	{
		fclose(q);
		return 0;
	}
	while ((n = fread(puffer, 1, sizeof puffer, q)) > 0)
		ok &= fwrite(puffer, 1, n, z) == n;
	fclose(q);
	return (fclose(z) == 0) & ok;
}

static char *Text(const char *s)
{
	char *t = malloc(strlen(s) + 1);
	if (t)
		strcpy(t, s);
	return t;
}

/* The number a file name of the outbox starts with (its submission ID), 0 if none. */
static long IdVon(const char *name)
{
	char *ende;
	long l = strtol(name, &ende, 10);
	return ende != name && *ende == '_' ? l : 0;
}

static long HoechsteId(const char *ausgang)
{
	long max = 0;
	struct dirent *e;
	DIR *d = opendir(ausgang);
	if (!d)
		return 0;
	while ((e = readdir(d)))
		if (IdVon(e->d_name) > max)
			max = IdVon(e->d_name);
	closedir(d);
	return max;
}

static int Uebermittle(const char *art, const char *shop, const char *quelldatei, const char *ini, char **sid, int *ergebnis)
{
	char ausgang[PFAD], quelle[PFAD], ziel[PFAD], nummer[32];
	const char *name;
	*sid = Text("");
	*ergebnis = 1;
	Kopiere(quelle, quelldatei);
	if (!Postfach(ini, "Ausgang", ausgang))
		return 0;
	name = strrchr(quelle, '/') ? strrchr(quelle, '/') + 1 : quelle;
	snprintf(nummer, sizeof nummer, "%ld", HoechsteId(ausgang) + 1);
	snprintf(ziel, sizeof ziel, "%s%s_%s_%s_%s", ausgang, nummer, art, shop ? shop : "", name);
	if (!KopiereDatei(quelle, ziel, "wb"))
		return 0;
	free(*sid);
	*sid = Text(nummer);
	*ergebnis = 0;
	return 1;
}

/* 0/1/2 as the reply says, 0 for a submitted feed without reply, -1 for an unknown ID. */
static int Status(const char *ini, const char *sid)
{
	char ordner[PFAD], datei[PFAD], wort[64] = "";
	FILE *f;
	long id = strtol(sid ? sid : "", NULL, 10);
	if (id <= 0)
		return -1;
	if (Postfach(ini, "Antworten", ordner))
	{
		snprintf(datei, sizeof datei, "%s%ld_STATUS.txt", ordner, id);
		if ((f = fopen(datei, "r")))
		{
			if (fscanf(f, "%63s", wort) != 1)
				wort[0] = 0;
			fclose(f);
			if (!strcasecmp(wort, "_DONE_"))
				return 2;
			if (!strcasecmp(wort, "_IN_PROGRESS_"))
				return 1;
			if (!strcasecmp(wort, "_SUBMITTED_"))
				return 0;
		}
	}
	if (!Postfach(ini, "Ausgang", ordner))
		return -1;
	{
		struct dirent *e;
		DIR *d = opendir(ordner);
		int gefunden = 0;
		while (d && (e = readdir(d)))
			gefunden |= IdVon(e->d_name) == id;
		if (d)
			closedir(d);
		return gefunden ? 0 : -1;
	}
}

static FILE *Antwortdatei(const char *antwortdatei, const char *modus)
{
	char pfad[PFAD], ordner[PFAD];
	Kopiere(pfad, antwortdatei);
	OrdnerVon(pfad, ordner);
	if (ordner[0] && !Ordner(ordner))
		return NULL;
	return fopen(pfad, modus);
}

EXPORT int AmazonProdukte(const char *shop, const char *quelldatei, const char *ini, char **sid, int *ergebnis)
{
	return Uebermittle("Produkte", shop, quelldatei, ini, sid, ergebnis);
}

EXPORT int AmazonPreise(const char *shop, const char *quelldatei, const char *ini, char **sid, int *ergebnis)
{
	return Uebermittle("Preise", shop, quelldatei, ini, sid, ergebnis);
}

EXPORT int AmazonBestaende(const char *shop, const char *quelldatei, const char *ini, char **sid, int *ergebnis)
{
	return Uebermittle("Bestaende", shop, quelldatei, ini, sid, ergebnis);
}

EXPORT int AmazonGetStatus(const char *shop, const char *ini, const char *sid, const char *antwortdatei, int *status, int *ergebnis)
{
	FILE *f;
	*status = Status(ini, sid);
	*ergebnis = *status < 0 ? 2 : 1;
	if (*status < 0 || !(f = Antwortdatei(antwortdatei, "w")))
		return 0;
	fprintf(f, "[%s]\r\nstatus=%d\r\n", sid, *status);
	fclose(f);
	*ergebnis = 0;
	return 1;
}

EXPORT int AmazonGetStatusMultiID(const char *shop, const char *quelldatei, const char *ini, const char *antwortdatei, int *ergebnis)
{
	char pfad[PFAD], zeile[256];
	FILE *q, *z;
	*ergebnis = 1;
	Kopiere(pfad, quelldatei);
	if (!(q = fopen(pfad, "r")))
		return 0;
	if (!(z = Antwortdatei(antwortdatei, "w")))
	{
		fclose(q);
		return 0;
	}
	while (fgets(zeile, sizeof zeile, q))
	{
		char *sid = Trim(zeile);
		int status = *sid ? Status(ini, sid) : -1;
		if (status >= 0)
			fprintf(z, "[%s]\r\nstatus=%d\r\n", sid, status);
	}
	fclose(q);
	fclose(z);
	*ergebnis = 0;
	return 1;
}

EXPORT int AmazonGetResults(const char *shop, const char *ini, const char *sid, const char *antwortdatei, int *ergebnis)
{
	char antworten[PFAD], ziel[PFAD], pfad[PFAD], quelle[PFAD], endung[64], asin[PFAD];
	struct dirent *e;
	DIR *d;
	FILE *f;
	int status = Status(ini, sid);
	*ergebnis = status < 0 ? 2 : 3;
	if (status != 2 || !Postfach(ini, "Antworten", antworten))
		return 0;
	*ergebnis = 1;
	Kopiere(pfad, antwortdatei);
	OrdnerVon(pfad, ziel);
	if (!(f = Antwortdatei(antwortdatei, "w")))
		return 0;
	fprintf(f, "[%s]\r\nstatus=%d\r\n", sid, status);
	snprintf(endung, sizeof endung, "_%ld.xml", strtol(sid, NULL, 10));
	if ((d = opendir(antworten)))
	{
		while ((e = readdir(d)))
		{
			size_t n = strlen(e->d_name), m = strlen(endung);
			if (strncasecmp(e->d_name, "GetFeedSubmissionResult_", 24) || n < m || strcasecmp(e->d_name + n - m, endung))
				continue;
			snprintf(quelle, sizeof quelle, "%s%s", antworten, e->d_name);
			snprintf(pfad, sizeof pfad, "%s%s", ziel, e->d_name);
			if (KopiereDatei(quelle, pfad, "wb"))
				fprintf(f, "%s\r\n", e->d_name);
		}
		closedir(d);
	}
	fclose(f);
	snprintf(quelle, sizeof quelle, "%s%ld_ASIN.txt", antworten, strtol(sid, NULL, 10));
	IniWert(ini, "Allgemein", "Amazon_ASINDatei", asin);
	if (asin[0] && (f = fopen(quelle, "rb")))
	{
		fclose(f);
		MitTrenner(asin);
		if (!Ordner(asin))
			return 0;
		strncat(asin, "MCDLLASIN.txt", PFAD - strlen(asin) - 1);
		if (!KopiereDatei(quelle, asin, "ab"))
			return 0;
	}
	*ergebnis = 0;
	return 1;
}

static int NachName(const struct dirent **a, const struct dirent **b)
{
	return strcmp((*a)->d_name, (*b)->d_name);
}

EXPORT int AmazonOrderimport(const char *shop, const char *ini, const char *antwortdatei, int *ergebnis)
{
	char antworten[PFAD], verarbeitet[PFAD], pfad[PFAD], muster[128], quelle[PFAD], ziel[PFAD];
	struct dirent **liste;
	int n, i, ok = 1;
	*ergebnis = 1;
	if (!Postfach(ini, "Antworten", antworten))
		return 0;
	snprintf(verarbeitet, sizeof verarbeitet, "%sVerarbeitet/", antworten);
	if (!Ordner(verarbeitet))
		return 0;
	Kopiere(pfad, antwortdatei);
	{
		FILE *f = Antwortdatei(antwortdatei, "ab");
		if (!f)
			return 0;
		fclose(f);
	}
	snprintf(muster, sizeof muster, "Bestellungen_%s_", shop ? shop : "");
	if ((n = scandir(antworten, &liste, NULL, NachName)) < 0)
		return 0;
	for (i = 0; i < n; i++)
	{
		if (!strncasecmp(liste[i]->d_name, muster, strlen(muster)))
		{
			snprintf(quelle, sizeof quelle, "%s%s", antworten, liste[i]->d_name);
			snprintf(ziel, sizeof ziel, "%s%s", verarbeitet, liste[i]->d_name);
			if (ok && (!KopiereDatei(quelle, pfad, "ab") || rename(quelle, ziel)))
				ok = 0;
		}
		free(liste[i]);
	}
	free(liste);
	if (!ok)
		return 0;
	*ergebnis = 0;
	return 1;
}

EXPORT int AmazonVersandbestaetigung(const char *shop, const char *quelldatei, const char *ini, const char *antwortdatei, int *ergebnis)
{
	char *sid;
	FILE *f;
	int ok = Uebermittle("Versandbestaetigung", shop, quelldatei, ini, &sid, ergebnis);
	if (ok)
	{
		if ((f = Antwortdatei(antwortdatei, "w")))
		{
			fprintf(f, "[%s]\r\nstatus=0\r\n", sid);
			fclose(f);
		}
		else
		{
			*ergebnis = 1;
			ok = 0;
		}
	}
	free(sid);
	return ok;
}

EXPORT int AmazonTestImport(const char *quelldatei, const char *zieldatei)
{
	return 0;
}
