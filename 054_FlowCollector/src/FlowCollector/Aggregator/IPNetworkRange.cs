/*
 * Describes an inclusive IPv4 range, held as uint, that belongs to one PBX id and carries a zone
 * and a category. The aggregator tests addresses against these ranges and, for external ones,
 * turns a match into network info keyed by the range start.
 */
using System;
using System.Collections.Generic;
using System.Collections;

namespace FlowCollector.Aggregator
{
	class IpNetworkRange
	{
		public int PBXid = 0;
		public uint ipFromBinary = 0;
		public uint ipToBinary = 0;
		public int zoneID = 0;
		public int categoryID = 0;

		public IpNetworkRange(Int32 pbx, uint fromBin, uint toBin, int ZoneID, int CategoryID)
		{
			PBXid = pbx;
			ipFromBinary = fromBin;
			ipToBinary = toBin;
			zoneID = ZoneID;
			categoryID = CategoryID;
		}

		public bool IsIpInRange(uint ipv4Address)
		{
			return (ipv4Address >= ipFromBinary && ipv4Address <= ipToBinary);
		}

		public TariscopeNetworkInfo GetNetworkInfo()
		{
			return new TariscopeNetworkInfo(ipFromBinary, zoneID, categoryID, false);
		}

		public override string ToString()
		{
			return string.Format("PBXID={0}, {1}-{2}", PBXid, AddressHelpers.IPv4ToString(this.ipFromBinary), AddressHelpers.IPv4ToString(this.ipToBinary));
		}

		/// <summary>
		/// Orders by range width, narrower first, then by start address; e.g. 1000–1255 sorts
		/// before 0–4095.
		/// </summary>
		public class IPRangeComparer : IComparer<IpNetworkRange>
		{
			public IPRangeComparer() { }
			int IComparer<IpNetworkRange>.Compare(IpNetworkRange x, IpNetworkRange y)
			{
				Int64 rx = Math.Abs((Int64)(x.ipToBinary - x.ipFromBinary));
				Int64 ry = Math.Abs((Int64)(y.ipToBinary - y.ipFromBinary));
				if (rx > ry) return 1;
				else if (rx < ry) return -1;
				else return x.ipFromBinary.CompareTo(y.ipFromBinary);
			}
		}

	}
}
