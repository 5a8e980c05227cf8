/*
 * Represents an inclusive IPv4 address range tied to a PBX id, with the zone and category it
 * belongs to, and answers whether an address falls inside it.
 */
using System;
using System.Collections.Generic;
using QuataRo.FlowCollector.Aggregator;

namespace QuataRo.FlowCollector.Aggregator
{
    class IpNetworkRange
    {
        public int PBXid;
        public uint ipFromBinary;
        public uint ipToBinary;

        public int zoneID;
        public int categoryID;

        public IpNetworkRange(int pbx, uint fromBin, uint toBin, int ZoneID, int CategoryID)
        {
            PBXid = pbx;
            ipFromBinary = fromBin;
            ipToBinary = toBin;
            zoneID = ZoneID;
            categoryID = CategoryID;
        }

        public bool IsIpInRange(uint ipv4Address)
        {
            if (ipv4Address >= ipFromBinary && ipv4Address <= ipToBinary)
                return true;
            return false;
        }

        /// <summary>
        /// Reports the range's start address as the network IP and always marks it as not internal.
        /// </summary>
        public TariscopeNetworkInfo GetNetworkInfo()
        {
            return new TariscopeNetworkInfo(
                ipFromBinary, zoneID, categoryID, false
                );
        }

        /// <summary>
        /// Orders ranges by width, narrower first, then by start address, so equally wide ranges
        /// sort ascending by where they begin.
        /// </summary>
        public class IPRangeComparer : IComparer<IpNetworkRange>
        {
            int IComparer<IpNetworkRange>.Compare(IpNetworkRange x, IpNetworkRange y)
            {
                long xR = Math.Abs(x.ipToBinary - x.ipFromBinary);
                long yR = Math.Abs(y.ipToBinary - y.ipFromBinary);
                if (xR > yR)
                    return 1;
                if (xR < yR)
                    return -1;
                return x.ipFromBinary.CompareTo(y.ipFromBinary);
            }
        }
        public override string ToString()
        {
            return $"PBXID={PBXid}, {AddressHelpers.IPv4ToString(ipFromBinary)}-{AddressHelpers.IPv4ToString(ipToBinary)}";
        }

    }
}
