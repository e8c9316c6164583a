/*
 * Throttles progress-bar updates: getWaitStep lets at most about 5000 steps cover a count, e.g.
 * 12000 items gives Math.Ceiling(2.4) = 3, and WaitStepIt advances the wait form once every that
 * many calls.
 */
using System;

namespace HISMaintenance {
    internal static class GlobaleFunktionen {
        public static int getWaitStep(int iAnzahlMax) {
            int iWaitStep = 1;
            if (iAnzahlMax > 5000) {
                iWaitStep = (int)Math.Ceiling(iAnzahlMax / 5000d);
            }
            return iWaitStep;
        }

        public static void WaitStepIt(ref HISForm.Tools.AI_WaitForm wait, int iWaitStep, ref int iWaitStepZaehler) {
            iWaitStepZaehler = iWaitStepZaehler + 1;
            if (iWaitStepZaehler == iWaitStep) {
                wait.stepIt();
                iWaitStepZaehler = 0;
            }
        }
    }
}
