// Small replacement of the Nuane.Net library (not served by NuGet): the SSH host keys that
// 029's SFtpServerSourse adds to its SftpServer. Keys are made with the .NET cryptography classes.
using System;
using System.Security.Cryptography;

namespace Nuane.Net
{
    public enum SshKeyAlgorithm
    {
        RSA,
        DSS
    }

    /// <summary>A generated host key pair.</summary>
    public class SshKey
    {
        private SshKey(SshKeyAlgorithm algorithm, AsymmetricAlgorithm key)
        {
            Algorithm = algorithm;
            Key = key;
        }

        public SshKeyAlgorithm Algorithm { get; }
        public AsymmetricAlgorithm Key { get; }

        public static SshKey Generate(SshKeyAlgorithm algorithm, int keySize)
        {
            switch (algorithm)
            {
                case SshKeyAlgorithm.RSA:
                    return new SshKey(algorithm, RSA.Create(Math.Max(keySize, 2048)));
                case SshKeyAlgorithm.DSS:
                    return new SshKey(algorithm, DSA.Create(keySize));
                default:
                    throw new ArgumentOutOfRangeException(nameof(algorithm));
            }
        }
    }
}

namespace Nuane.Logging
{
    public enum LogLevel
    {
        Off,
        Error,
        Info,
        Debug
    }
}
