/*
 * Builds a machine fingerprint by MD5-hashing each value from PCInfo.GetInfo and joining the
 * uppercase hex digests. The result is cached in the instance after the first call.
 */
using QuataRo.Tariscope.WebAdministration.License.Core;
using System.Security.Cryptography;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.License.Services
{
    public class HardwareIdentityService
    {
        private string HardwareId;
        public string GetHardwareId()
        {
            // An empty info collection yields an empty string, which is not kept and is rebuilt on
            // every call.
            if (string.IsNullOrWhiteSpace(HardwareId))
            {
                HardwareId = InitializeHardware();
            }
            return HardwareId;
        }

        private string InitializeHardware()
        {
            MD5 md = new MD5CryptoServiceProvider();
            var info = PCInfo.GetInfo();

            StringBuilder sb = new StringBuilder();
            foreach (var item in info)
            {
                // Each 16-byte digest becomes 32 hex characters, so three values give a
                // 96-character id, in the collection's enumeration order.
                sb.Append(GetHexString(md.ComputeHash(Encoding.UTF8.GetBytes(item.Value))));
            }

            return sb.ToString();
        }

        private string GetHexString(byte[] Bytes)
        {
            if (Bytes != null)
            {
                StringBuilder Buffer = new StringBuilder();

                foreach (byte Byte in Bytes)
                {
                    // High nibble then low nibble: byte 0x3C becomes "3C".
                    Buffer.Append("0123456789ABCDEF"[Byte >> 4]);
                    Buffer.Append("0123456789ABCDEF"[Byte & 0x0f]);
                }
                return Buffer.ToString();
            }
            return string.Empty;
        }
    }
}
