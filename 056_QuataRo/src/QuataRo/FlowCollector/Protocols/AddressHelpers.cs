using System.Net;

/// <summary>
/// IPv4 addresses as unsigned numbers in network order: 10.0.0.1 is 0x0A000001.
/// </summary>
public static class AddressHelpers
{
    public static string IPv4ToString(uint address)
    {
        return string.Format("{0}.{1}.{2}.{3}", address >> 24, (address >> 16) & 0xFF, (address >> 8) & 0xFF, address & 0xFF);
    }

    /// <summary>
    /// "10.0.0.1" gives 0x0A000001.
    /// </summary>
    public static uint StringToIPV4(string address)
    {
        return AddressToUInt(IPAddress.Parse(address.Trim()));
    }

    /// <summary>
    /// The first four bytes of the address, so an IPv6 address gives its leading 32 bits.
    /// </summary>
    public static uint AddressToUInt(this IPAddress address)
    {
        return NetworkConverter.BytesToUInt32(address.GetAddressBytes());
    }
}
