/*
 * Hashes a password string into hex text.
 */
using System.Security.Cryptography;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    public class PasswordHelper

    {
        /// <summary>
        /// Encodes the text as UTF-8, hashes it with SHA-256 and writes each of the 32 bytes as two
        /// lowercase hex digits, giving a 64-character string. Equal inputs always give equal
        /// output.
        /// </summary>
        public static string GetSHA256(string Password)
        {
            using (SHA256 sha256Hash = SHA256.Create())
            {
                byte[] bytes = sha256Hash.ComputeHash(Encoding.UTF8.GetBytes(Password));

                StringBuilder builder = new StringBuilder();
                for (int i = 0; i < bytes.Length; i++)
                {
                    builder.Append(bytes[i].ToString("x2"));
                }
                return builder.ToString();
            }
        }
    }
}
