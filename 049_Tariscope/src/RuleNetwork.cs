/*
 * Holds an inclusive range of IPv4 addresses as numbers from IpNetworkProcessor. It can be built
 * from two numbers, two address strings or one CIDR text, tests whether an address falls inside
 * the range, and orders ranges by their start address.
 */
using System;
using System.Linq;

[Serializable]
public class RuleNetwork : System.IComparable
{
    private long fromIp, toIp;
    private string description;

    public long FromIp
    {
        get { return fromIp; }
        set { fromIp = value; }
    }

    public long ToIp
    {
        get { return toIp; }
        set { toIp = value; }
    }

    public string Description
    {
        get { return description; }
        set { description = value; }
    }

    public RuleNetwork()
    {
    }

    public RuleNetwork(long from, long to)
    {
        fromIp = from;
        toIp = to;
    }

    public RuleNetwork(string from, string to)
    {
        fromIp = IpNetworkProcessor.IP2Int(from);
        toIp = IpNetworkProcessor.IP2Int(to);
    }

    public RuleNetwork(string cidr)
    {
        uint fromAddr, toAddr;
        IpNetworkProcessor.CIRDNetworkToIpRange(cidr, out fromAddr, out toAddr);
        fromIp = fromAddr;
        toIp = toAddr;
    }

    public bool InRange(long ip)
    {
        return ip >= fromIp && ip <= toIp;
    }

    public override string ToString()
    {
        return string.Format("{0} - {1}", IpNetworkProcessor.Long2IP(fromIp), IpNetworkProcessor.Long2IP(toIp));
    }

    #region IComparable Members

    public int CompareTo(object obj)
    {
        RuleNetwork cObj = (RuleNetwork)obj;

        // Only FromIp is compared, and an equal start returns 1 rather than 0, so two ranges never
        // compare as equal, not even a range with itself.
        if (this.fromIp >= cObj.FromIp) return 1; else  return -1;
    }


    #endregion
}
