/*
 * Holds one service charge for IScriptHost.AddService; DNId is nullable but starts at 0, and
 * ToString lists description, abonent, cost and date.
 */
using System;

public class ServiceModel
{
    public int ServiceId { get; set; }

    public int? DNId { get; set; } = 0;

    public int AbonentId { get; set; }

    public DateTime ServiceDate { get; set; }

    public string ServiceDescription { get; set; } = string.Empty;

    public decimal Cost { get; set; }

    public override string ToString()
    {
        return string.Format("{0}: Abonent-{1}, Cost-{2}, Date-{3}", 
            ServiceDescription, AbonentId, Cost, ServiceDate);
    }
}
