/*
 * Tests the TCX integration worker's matching of call-log legs to billing legs and its number
 * rewriting on in-memory lists, plus its reading of billing calls from a SqlServerStandIn
 * database. Every leg starts at the same T0, so only the extension and the durations tell legs
 * apart.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.TCX.Integration.Managers;
using QuataRo.Tariscope.WebAdministration.TCX.Integration.Models;
using Xunit;

public class IntegrationWorkerTests
{
    private static readonly DateTime T0 = new DateTime(2024, 5, 10, 12, 0, 0);

    /// <summary>
    /// A call-log leg that is answered after ring seconds and ends talk seconds later; Leg("102",
    /// 3, 12.9) rings for 3 s and talks for 12.9 s.
    /// </summary>
    private static TCXResponse Leg(string dn, int ring, double talk) =>
        new TCXResponse { DN = dn, StartTime = T0, AnswerTime = T0.AddSeconds(ring), EndTime = T0.AddSeconds(ring + talk) };

    [Fact]
    public void LinkCalls_GivesEachBillingLegTheDurationsOfItsCallLogLeg()
    {
        // With TerminatorPrefix "9", billing terminator "9102" is expected to match extension 102.
        // Terminator 103 has no call-log leg and is left out of the result.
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
        // 12.9 s of talk becomes Duration 12, so the fraction is dropped.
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

    private static void AddBillingCall(SqlConnection cn, long id, long parent, string clid, string terminator)
    {
        using var cmd = new SqlCommand("INSERT INTO viCalls (ID, ParentCallID, PBXID, CallDateTime, OriginalCLID, Terminator) VALUES (@id, @parent, @pbx, @time, @clid, @term)", cn);
        cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id;
        cmd.Parameters.Add("@parent", SqlDbType.BigInt).Value = parent;
        cmd.Parameters.Add("@pbx", SqlDbType.Int).Value = 3;
        cmd.Parameters.Add("@time", SqlDbType.DateTime2).Value = T0;
        cmd.Parameters.Add("@clid", SqlDbType.NVarChar, 50).Value = (object)clid ?? DBNull.Value;
        cmd.Parameters.Add("@term", SqlDbType.NVarChar, 50).Value = (object)terminator ?? DBNull.Value;
        cmd.ExecuteNonQuery();
    }

    [Fact]
    public void BillingCallsWithoutCallerNumberOrTerminator_AreSkippedNotFatal()
    {
        // Each run gets its own SqlServerStandIn database, which is disposed when the test ends.
        using var standIn = new SqlServerStandIn();
        using var cn = new SqlConnection(standIn.ConnectionString);
        cn.Open();
        // A call with no caller number, and a chain whose second leg has no terminator.
        AddBillingCall(cn, 700, 700, null, "101");
        AddBillingCall(cn, 710, 710, "5551234", "101");
        AddBillingCall(cn, 711, 710, "5551234", null);
        // PBXID 3 is the same value AddBillingCall writes, so the worker sees these rows.
        var worker = new IntegrationWorker(cn, new Settings { PBXID = 3 });

        // Call 700 has no caller number, and UpdateCalls returns false instead of throwing.
        Assert.False(worker.UpdateCalls(700, null));
        var chain = worker.GetTSCalls(710);
        Assert.Equal(new[] { 710L, 711L }, chain.ConvertAll(x => x.ID));
        // The chain lists parent 710, then leg 711, whose null terminator is read back as an empty
        // string.
        Assert.Equal("", chain[1].Terminator);
    }
}
