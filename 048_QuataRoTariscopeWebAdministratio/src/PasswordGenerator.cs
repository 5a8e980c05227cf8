/*
 * Builds a password by drawing each character independently and uniformly from Chars with the
 * cryptographic random number generator.
 */
using System.Security.Cryptography;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    /// <summary>
    /// Random passwords for the subscribers' personal area accounts.
    /// </summary>
    public static class PasswordGenerator
    {
        private const string Chars = "abcdefghijkmnopqrstuvwxyzABCDEFGHJKLMNPQRSTUVWXYZ23456789";

        public static string Generate(int Length = 10)
        {
            // A Length of 0 gives an empty string, and a negative Length makes this allocation
            // throw.
            var result = new char[Length];
            for (int i = 0; i < Length; i++)
            {
                result[i] = Chars[RandomNumberGenerator.GetInt32(Chars.Length)];
            }
            return new string(result);
        }
    }
}
