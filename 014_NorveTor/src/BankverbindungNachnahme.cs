/*
 * Holds bank account details for a payment record. The string fields start empty, isNachname
 * starts false and accountReferenz starts null.
 */
using System;

namespace NorveTor
{
    public class BankverbindungNachnahme
    {
        public string Kontoinhaber = String.Empty;
        public string BankName = string.Empty;
        public string IBAN = string.Empty;
        public string BIC = string.Empty;
        public string BemerkungBank1 = string.Empty;
        public string BemerkungBank2 = string.Empty;

        public bool isNachname;
        public string accountReferenz;

        public BankverbindungNachnahme()
        { }
    }
}
