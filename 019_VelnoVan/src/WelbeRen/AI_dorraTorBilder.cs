/*
 * Holds the status, article number, file path, file name and tick count of one image.
 */
using System;

namespace WelbeRen
{
    public class AI_dorraTorBilder
    {
        public bool bStatusOK;
        public string strIArtNr;
        public string strDateiMitPfad;
        public string strDatei;
        public Int64 lTicks;
    }
}
