/*
 * Turns a string into Base64 RSA ciphertext by UTF-8 encoding it and encrypting it with the key
 * file at RSA.KEY_PATH.
 */
using System;
using System.Security.Cryptography;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.SimpleEncryption
{
  internal static class Encryptor
  {
    internal static string Encrypt(string Text)
    {
      return Convert.ToBase64String(EncryptBytes(Encoding.UTF8.GetBytes(Text)));
    }

    private static byte[] EncryptBytes(byte[] ToEncrypt)
    {
      byte[] result = null;
      var Provider = new RSACryptoServiceProvider(2048);
      // The key file is read and parsed again on every call.
      Provider.ImportParameters(RSA.GetKeyRSA(RSA.KEY_PATH));
      try
      {
        result = Provider.Encrypt(ToEncrypt, false);
      }
      catch (Exception ex)
      {
        throw new Exception("Cannot encrypt. Message: " + ex.Message);
      }
      finally
      {
        // If encryption fails, the new exception still propagates, so the empty array is never
        // returned.
        if (result == null) result = new byte[0];
      }
      return result;
    }
  }
}
