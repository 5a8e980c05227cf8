/*
 * Writes one line with SecurityFile.Write, confirms the stored text does not contain it in plain
 * form, and reads it back with SecurityFile.Read and a freshly generated 2048-bit RSA key file.
 */
using System;
using System.IO;
using System.Reflection;
using System.Security.Cryptography;
using System.Threading;
using System.Xml.Serialization;
using QuataRo.Tariscope.WebAdministration.SimpleEncryption;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.SimpleEncryption.Tests
{
    public class SecurityFileTests
    {
        [Fact]
        public void WrittenLineIsEncryptedAndReadBackWithTheKey()
        {
            // The key file the writer uses sits beside the entry assembly, as in the server.
            string keyPath = Path.Combine(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location), "key.pbKey");
            using (var rsa = new RSACryptoServiceProvider(2048))
            using (var ms = new MemoryStream())
            {
                // ExportParameters(true) includes the private key, which Read needs for
                // decrypting. The parameters are serialized as XML, then Base64-encoded into the
                // key file.
                new XmlSerializer(typeof(RSAParameters)).Serialize(ms, rsa.ExportParameters(true));
                File.WriteAllText(keyPath, Convert.ToBase64String(ms.ToArray()));
            }

            string logPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".log");
            try
            {
                // Write can return before anything reaches disk, so the loop below waits up to 10
                // s (100 × 100 ms) for a non-empty file.
                SecurityFile.Write(logPath, "user admin signed in", "127.0.0.1");

                // The line is written on the thread pool.
                for (int i = 0; i < 100 && (!File.Exists(logPath) || new FileInfo(logPath).Length == 0); i++)
                    Thread.Sleep(100);

                string stored = File.ReadAllText(logPath);
                Assert.DoesNotContain("signed in", stored);

                string text = SecurityFile.Read(logPath, keyPath);
                // The decrypted line carries the address given to Write, followed by "] - " and
                // the message.
                Assert.Contains("| 127.0.0.1] - user admin signed in", text);
            }
            finally
            {
                File.Delete(logPath);
            }
        }
    }
}
