using System;

namespace QuataRo.Tariscope.WebAdministration.License.Helpers
{
    /// <summary>
    /// Stand-in for the licence cipher, which this build does not have. Both directions refuse, so
    /// the embedded key data and key files stay encrypted and no key can verify.
    /// </summary>
    internal static class CipherHelper
    {
        public static string Encrypt(string PlainText, string Password)
        {
            throw new NotSupportedException("The licence cipher is not available in this build.");
        }

        public static string Decrypt(string CipherText, string Password)
        {
            throw new NotSupportedException("The licence cipher is not available in this build.");
        }
    }
}
