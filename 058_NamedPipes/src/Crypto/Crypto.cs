using System;
using System.Security.Cryptography;

namespace QuataRo.Shared.Crypto
{
  public static class Crypto
  {
    /// <summary>
    /// Hashes a password for the web logins table in the ASP.NET Core Identity version 3 layout,
    /// so that the web server's sign-in verifies it: 0x01, PRF (1 = HMAC-SHA256), iteration count
    /// and salt length as big-endian 32-bit numbers, a 16-byte random salt, then the 32-byte
    /// PBKDF2 subkey; all in Base64.
    /// </summary>
    public static string HashPassword(string password, int iterations)
    {
      if (password == null)
        throw new ArgumentNullException(nameof(password));
      byte[] salt = new byte[16];
      using (RandomNumberGenerator rng = RandomNumberGenerator.Create())
        rng.GetBytes(salt);
      byte[] subkey;
      using (Rfc2898DeriveBytes pbkdf2 = new Rfc2898DeriveBytes(password, salt, iterations, HashAlgorithmName.SHA256))
        subkey = pbkdf2.GetBytes(32);
      byte[] output = new byte[13 + salt.Length + subkey.Length];
      output[0] = 0x01;
      WriteBigEndian(output, 1, 1);
      WriteBigEndian(output, 5, (uint)iterations);
      WriteBigEndian(output, 9, (uint)salt.Length);
      Buffer.BlockCopy(salt, 0, output, 13, salt.Length);
      Buffer.BlockCopy(subkey, 0, output, 13 + salt.Length, subkey.Length);
      return Convert.ToBase64String(output);
    }

    private static void WriteBigEndian(byte[] buffer, int offset, uint value)
    {
      buffer[offset] = (byte)(value >> 24);
      buffer[offset + 1] = (byte)(value >> 16);
      buffer[offset + 2] = (byte)(value >> 8);
      buffer[offset + 3] = (byte)value;
    }
  }
}
