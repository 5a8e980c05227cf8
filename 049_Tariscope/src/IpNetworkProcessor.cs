using System;
using System.Net;

/// <summary>
/// IPv4 addresses as numbers in network order (10.0.0.1 is 0x0A000001) and CIDR networks as
/// inclusive address ranges.
/// </summary>
public static class IpNetworkProcessor
{
    public static long IP2Int(string ip)
    {
        return AddressHelpers.AddressToUInt(IPAddress.Parse(ip.Trim()));
    }

    public static string Long2IP(long ip)
    {
        return AddressHelpers.IPv4ToString((uint)ip);
    }

    /// <summary>
    /// "10.1.0.0/16" gives 10.1.0.0 to 10.1.255.255; an address without a prefix length is a
    /// network of itself alone.
    /// </summary>
    public static void CIRDNetworkToIpRange(string cidr, out uint fromAddr, out uint toAddr)
    {
        string[] parts = cidr.Split('/');
        uint address = (uint)IP2Int(parts[0]);
        int bits = parts.Length > 1 ? int.Parse(parts[1].Trim()) : 32;
        if (bits < 0 || bits > 32) throw new FormatException("Invalid network prefix length: " + cidr);
        uint mask = bits == 0 ? 0 : uint.MaxValue << (32 - bits);
        fromAddr = address & mask;
        toAddr = fromAddr | ~mask;
    }
}
