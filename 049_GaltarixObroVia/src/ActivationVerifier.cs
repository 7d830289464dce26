/*
 * Validates an activation password: Verify raises a ObroVia error when the given string is null or
 * empty, or when it differs from the constant exposed by Password.
 */
using System;

namespace Galtarix.ObroVia
{
    /// <summary>
    /// Checks a caller-supplied activation password against a fixed value and raises a ObroVia
    /// error on any mismatch.
    /// </summary>
    class ActivationVerifier
    {
        const string cm_strPassword = @"<activation-password>";
        internal ActivationVerifier()
        {
        }
        internal string Password
        {
            get
            {
                return cm_strPassword;
            }
        }
        internal void Verify(string strPassword)
        {
            if (strPassword == null)
            {
                ObroViaException.Raise(Galtarix.IObroVia.ObroViaErrorEnum.OBROVIA_E_MISSING_ACTIVATOR);
            }
            if (strPassword.Length == 0)
            {
                ObroViaException.Raise(Galtarix.IObroVia.ObroViaErrorEnum.OBROVIA_E_MISSING_ACTIVATOR);
            }
            // Any nonzero CompareTo result counts as a mismatch and raises the invalid-activator
            // error, which is distinct from the missing-activator error used for null or empty
            // input.
            if (strPassword.CompareTo(Password) != 0)
            {
                ObroViaException.Raise(Galtarix.IObroVia.ObroViaErrorEnum.OBROVIA_E_INVALID_ACTIVATOR);
            }
        }
    }
}
