/*
 * Decrypts RSA ciphertext with a key loaded from a given file, keeping one provider so a caller
 * can decrypt many blocks and then dispose it.
 */
using System;
using System.Security.Cryptography;

namespace QuataRo.Tariscope.WebAdministration.SimpleEncryption
{
  internal class Decryptor : IDisposable
  {
    private readonly RSACryptoServiceProvider Provider;

    internal Decryptor(string KeyPath)
    {
      Provider = new RSACryptoServiceProvider(2048);
      Provider.ImportParameters(RSA.GetKeyRSA(KeyPath));
    }

    internal byte[] DecryptBytes(byte[] ToDecrypt)
    {
      byte[] result = null;
      try
      {
        // False selects PKCS#1 v1.5 padding, so the data must have been encrypted with the same
        // padding.
        result = Provider.Decrypt(ToDecrypt, false);
      }
      catch (Exception ex)
      {
        throw new Exception("Cannot decrypt. Message: " + ex.Message);
      }
      finally
      {
        if (result == null) result = new byte[0];
      }
      return result;
    }

    public void Dispose()
    {
      Provider.Dispose();
    }
  }
}
