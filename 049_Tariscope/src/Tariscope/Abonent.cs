/*
 * Holds one subscriber's assignment to a device and a plan for a date span, with a traffic total.
 * Abonents builds these per IP address and calls IsLiveAbonent to test whether a date falls in
 * that span.
 */
using System;
using QuataRo.Shared.Extensions;

namespace Tariscope
{
    public class Abonent
    {
	public Abonent(int idAbonent, int onPBX, int idPlane, int DNid, DateTime from, DateTime to, long totalTraff)
	{
	    AbonentID = idAbonent;
	    onPBXID = onPBX;
	    PlaneID = idPlane;
	    fromDate = from;
	    toDate = to;
	    totalTraffic = totalTraff;
	    dnid = DNid;
	}

	#region [Properties]
	public int DNID => dnid;
	#endregion
	
	#region [Methods]
	/// <summary>
	/// Both ends are inclusive, so a date equal to fromDate or to toDate counts as live.
	/// </summary>
	public bool IsLiveAbonent(DateTime currentDate)
	{
	    return currentDate >= fromDate && currentDate <= toDate;
	}
	#endregion

	#region [Fields]
	public int AbonentID;
	public int PlaneID;
	public DateTime fromDate;
	public DateTime toDate;
	public long totalTraffic;
	public int onPBXID;
	private int dnid;
	#endregion
    }
}
