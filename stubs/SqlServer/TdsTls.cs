// Plain stand-in for the SQL Server host: TLS for clients that ask for encryption.
// The TLS handshake travels inside PRELOGIN packets; after it the whole connection is TLS.
// The certificate is self-signed and made at start. No data of its own.
using System;
using System.IO;
using System.Net.Security;
using System.Security.Authentication;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

namespace SqlServer
{
    internal static class TdsTls
    {
        private static readonly Lazy<X509Certificate2> Certificate = new Lazy<X509Certificate2>(() =>
        {
            using RSA key = RSA.Create(2048);
            var request = new CertificateRequest("CN=localhost", key, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1);
            request.CertificateExtensions.Add(new X509EnhancedKeyUsageExtension(
                new OidCollection { new Oid("1.3.6.1.5.5.7.3.1") }, false));
            var sans = new SubjectAlternativeNameBuilder();
            sans.AddDnsName("localhost");
            sans.AddIpAddress(System.Net.IPAddress.Loopback);
            request.CertificateExtensions.Add(sans.Build());
            using X509Certificate2 made = request.CreateSelfSigned(DateTimeOffset.UtcNow.AddDays(-1), DateTimeOffset.UtcNow.AddYears(1));
            return X509CertificateLoader.LoadPkcs12(made.Export(X509ContentType.Pfx), null);
        });

        public static Stream Authenticate(Stream transport)
        {
            var framing = new PreLoginFraming(transport);
            var ssl = new SslStream(framing, false);
            ssl.AuthenticateAsServer(new SslServerAuthenticationOptions
            {
                ServerCertificate = Certificate.Value,
                EnabledSslProtocols = SslProtocols.Tls12,
                ClientCertificateRequired = false,
            });
            framing.HandshakeDone = true;
            return ssl;
        }

        // Wraps the handshake in PRELOGIN packets and unwraps the client's; passes bytes through after it.
        private sealed class PreLoginFraming : Stream
        {
            private readonly Stream _inner;
            private int _left;   // payload bytes left in the current incoming packet
            public bool HandshakeDone;

            public PreLoginFraming(Stream inner) => _inner = inner;

            public override int Read(byte[] buffer, int offset, int count)
            {
                if (HandshakeDone)
                    return _inner.Read(buffer, offset, count);
                while (_left == 0)
                {
                    var header = new byte[8];
                    for (int got = 0; got < 8;)
                    {
                        int n = _inner.Read(header, got, 8 - got);
                        if (n == 0) return 0;
                        got += n;
                    }
                    _left = ((header[2] << 8) | header[3]) - 8;
                }
                int read = _inner.Read(buffer, offset, Math.Min(count, _left));
                _left -= read;
                return read;
            }

            public override void Write(byte[] buffer, int offset, int count)
            {
                if (HandshakeDone)
                {
                    _inner.Write(buffer, offset, count);
                    return;
                }
                while (count > 0)
                {
                    int n = Math.Min(count, 4096 - 8);
                    var packet = new byte[n + 8];
                    packet[0] = 0x12;
                    packet[1] = 0x01;
                    packet[2] = (byte)((n + 8) >> 8);
                    packet[3] = (byte)(n + 8);
                    Buffer.BlockCopy(buffer, offset, packet, 8, n);
                    _inner.Write(packet, 0, packet.Length);
                    offset += n;
                    count -= n;
                }
            }

            public override void Flush() => _inner.Flush();
            public override bool CanRead => true;
            public override bool CanWrite => true;
            public override bool CanSeek => false;
            public override long Length => throw new NotSupportedException();
            public override long Position { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
            public override long Seek(long offset, SeekOrigin origin) => throw new NotSupportedException();
            public override void SetLength(long value) => throw new NotSupportedException();
        }
    }
}
