using System;
using TaldeVik;
using HISForm;
using HISForm.Tools;

namespace HisGui.WelneVel
{
    ///<summary>Eine Liste von allgemeinen Funktionen, verwendet Datenbankfunktionen</summary>
    public static class globaleFunktionen
    {
        /// <summary>
        /// IDs up to this value are reserved for entries from the Deff.file.csv; user-defined
        /// properties start at s_iDefProp_SystemIDVon.
        /// </summary>
        public const int s_iDefProp_StandardIDBis = 999;    //fr Eintrge aus der Deff.file.csv muss die ID kleiner als dieser Wert sein
        public const int s_iDefProp_SystemIDVon = 8000;     //wird die ID von einem User selbst anlegt, dann muss er im System-freien Bereich liegen
        /// <summary>
        /// Same ranges as for properties, applied to collection IDs.
        /// </summary>
        public const int s_iDefColl_StandardIDBis = 999;    //fr Eintrge aus der Deff.file.csv muss die ID kleiner als dieser Wert sein
        public const int s_iDefColl_SystemIDVon = 8000;     //wird die ID von einem User selbst anlegt, dann muss er im System-freien Bereich liegen

        ///<summary>Prft den bergebenen Parameter, ob er in einer der 4 (ARTCUST...) DB-Datei verwendet wird</summary>
        ///<param name="strID">Der ID-Wert welcher gesucht wird</param>
		///<param name="bMitListe">ja, wenn es sich um ne (ART_)CUST-Datei handelt</param>
        ///<param name="strDatatype">nur fr Boole'sche, Char, Numeric und Date</param>
        ///<returns>Wert ist benutzt, ja oder nein</returns>
        public static bool pruefeDefPropBenutzt(string strID, bool bMitListe, string strDatatype )
        {
            bool bSuccess = false;
            string strTblName = "";
            DBDatei xDBF;
            if (bMitListe)
            {
                //ART_CUST.DBF -> ID fr die Felder mit einer Liste
                strTblName = "ART_CUST";
            }
            else
            {
                switch (strDatatype)
                {
                    case "L": strTblName = "ARTCUSTB"; break;   //Boole'sche-Datei
                    case "C": strTblName = "ARTCUSTC"; break;   //Character-Datatype
                    case "D": strTblName = "ARTCUSTD"; break;   //Date-Datatype
                    case "N": strTblName = "ARTCUSTN"; break;   //Numeric-Datatype
                }
            }

            // An unknown or null datatype leaves the table name empty, so no table is opened and
            // the method reports the ID as unused.
            if (strTblName != string.Empty)
            {
                using (xDBF = new DBDatei(strTblName))
                {
                    if (xDBF.isValid() && xDBF.select() == DBCode.__r4success)
                    {
                        xDBF.HISTop();
                        // The loop stops at the first matching row, so an ID that is in use
                        // returns true without reading the rest of the table; an unused ID costs a
                        // full scan.
                        while (bSuccess == false && xDBF.eof() != true)
                        {
                            // The stored ID is trimmed before comparing, and the comparison is
                            // exact and case-sensitive, so the caller must pass the ID without
                            // padding.
                            bSuccess = (xDBF.GetTrim("ID") == strID);
                            xDBF.HISSkip();
                        }
                    }
                    // The table is closed explicitly before the using block disposes it, and only
                    // while it is still valid.
                    if (xDBF.isValid()) xDBF.close();
                }
            }

            return bSuccess;
        }

        ///<summary>Prft den bergebenen Parameter, ob er in der DEFPROPS-Datei als COLL_ID verwendet wird</summary>
        ///<param name="strID">Der ID-Wert welcher gesucht wird</param>
        ///<returns>Wert ist benutzt, ja oder nein</returns>
        public static bool pruefeDefCollBenutzt(string strID)
        {
            bool bSuccess = false;
            DBDatei xDBF;

            // An empty ID never counts as used, so no DEFPROPS scan is made for it.
            if (strID != string.Empty) //nur wenn der Wert ungleich leer besetzt ist, muss gesucht werden
            {
                //nur die benutzerdefinierten Felder durchsuchen 
                using (xDBF = new DBDatei("DEFPROPS"))
                {
                    if (xDBF.isValid() && xDBF.select() == DBCode.__r4success)
                    {
                        xDBF.HISTop();
                        while (bSuccess == false && xDBF.eof() != true)
                        {
                            bSuccess = (xDBF.GetTrim("COLL_ID") == strID);
                            xDBF.HISSkip();
                        }
                    }
                    if (xDBF.isValid()) xDBF.close();
                }
            }
            return bSuccess;
        }

        ///<summary>berechnet die Anzahl der step-Aktion bei einer AI_WaitForm</summary>
        ///<param name="iAnzahlMax">Anzahl der zu berbrckenden Datenstze</param>
        ///<returns>welche step-Schrittweite soll bentzt werden</returns>
        public static int getWaitStep(int iAnzahlMax)
        {
            // Zero or negative counts also keep the step at 1, so every call to WaitStepIt
            // advances the bar.
            int iWaitStep=1;
            //bis 5000 DS soll ein step-It nach dem anderen erfolgen
            if (iAnzahlMax > 5000)
            {    
                //nach jeweils mehr als 5000 DS soll im Fortschrittt-Balken ein '.' mehr erscheinen
                iWaitStep = (int)Math.Ceiling(iAnzahlMax / 5000.0);
            }
            return iWaitStep;
        }


        ///<summary>eigentl. keine Funktion, kapsel. den Aufruf von wait.stepIt für bessere Lesbarkeit</summary>
        ///<param name="wait">Die HIS-Wait-Form</param>
        ///<param name="iWaitStep">der errechnete Step-Wert</param>
        ///<param name="iWaitStepZaehler">Zhler für den Step-Wert</param>
        public static void WaitStepIt(ref AI_WaitForm wait, int iWaitStep, ref int iWaitStepZaehler)
        {
            //hochzhlen, um Step-Wert für so viele Schritte im Hinterkopf zu behalten
            iWaitStepZaehler++;

            //erst wenn der "geplante" Wert erreicht ist, soll die Aktion durchgeführt werden
            if(iWaitStepZaehler == iWaitStep)
            {
                //schreibt einen '.' in den Fortschritts-Balken
                wait.stepIt();

                //wieder auf 0 zurücksetzen, '.' Zähler muss ja weiter zählen und bis zur step-Wert-Anzahl, wird wieder nichts gemacht
                iWaitStepZaehler = 0;
            }
        }


    }
}
