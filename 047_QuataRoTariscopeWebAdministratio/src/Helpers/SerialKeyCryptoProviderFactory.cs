using System.Security.Cryptography;
using Microsoft.IdentityModel.Tokens;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    /// <summary>
    /// The API and personal-area tokens are signed with the licence serial key, which is shorter
    /// than the 256 bits that the token library now asks of an HMAC key; this factory makes the
    /// HMAC from the key as it is, so the serial key still signs and checks every token.
    /// </summary>
    public class SerialKeyCryptoProviderFactory : CryptoProviderFactory
    {
        public static readonly SerialKeyCryptoProviderFactory Instance = new SerialKeyCryptoProviderFactory();

        public override KeyedHashAlgorithm CreateKeyedHashAlgorithm(byte[] keyBytes, string algorithm) => new HMACSHA256(keyBytes);
    }
}
