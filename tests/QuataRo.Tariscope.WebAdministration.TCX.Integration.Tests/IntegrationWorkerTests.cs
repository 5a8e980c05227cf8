using System;
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministration.TCX.Integration.Managers;
using QuataRo.Tariscope.WebAdministration.TCX.Integration.Models;
using Xunit;

public class IntegrationWorkerTests
{
    private static readonly DateTime T0 = new DateTime(2024, 5, 10, 12, 0, 0);

    private static TCXResponse Leg(string dn, int ring, double talk) =>
        new TCXResponse { DN = dn, StartTime = T0, AnswerTime = T0.AddSeconds(ring), EndTime = T0.AddSeconds(ring + talk) };

    [Fact]
    public void LinkCalls_GivesEachBillingLegTheDurationsOfItsCallLogLeg()
    {
        var worker = new IntegrationWorker(null, new Settings { TerminatorPrefix = "9" });
        var tcx = new List<TCXResponse> { Leg("101", 5, 30), Leg("102", 3, 12.9), Leg("101", 1, 1) };
        var ts = new List<TSResponse>
        {
            new TSResponse { ID = 1, Terminator = "101" },
            new TSResponse { ID = 2, Terminator = "9102" },
            new TSResponse { ID = 3, Terminator = "103" },
        };

        var linked = worker.LinkCalls(tcx, ts);

        Assert.Equal(2, linked.Count);
        Assert.Equal((1L, 30, 5), (linked[0].ID, linked[0].Duration, linked[0].Ring));
        Assert.Equal((2L, 12, 3), (linked[1].ID, linked[1].Duration, linked[1].Ring));
        // Matched call-log legs are used up; the second leg of 101 is left.
        Assert.Single(tcx);
    }

    [Fact]
    public void FixCLID_RewritesInternationalAndLongDistancePrefixes()
    {
        var worker = new IntegrationWorker(null, new Settings { LongDistanceCode = "0", InternationalCode = "0", CountryCode = "7" });

        Assert.Equal("012345", worker.FixCLID("0012345"));
        Assert.Equal("70812345", worker.FixCLID("0812345"));
        Assert.Equal("812345", worker.FixCLID("812345"));
    }
}
