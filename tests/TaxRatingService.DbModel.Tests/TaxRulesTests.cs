/*
 * Checks the SureTax request that RateService builds, the parsing of its wrapped answer by
 * Response, the per-subscriber tax exemption, and DBModel.LinkServices against the database
 * process started by SqlServerStandIn. The request test feeds two items and checks account, month,
 * revenue total, line numbers and ZIP split in the JSON that GetRequest returns.
 */
using System.Collections.Generic;
using System.Linq;
using Microsoft.Data.SqlClient;
using Newtonsoft.Json.Linq;
using QuataRo.Tariscope.WebAdministration.SureTax.Models;
using TaxRatingService.DbModel;
using TaxRatingService.Rating;
using Xunit;

public class TaxRulesTests
{
    [Fact]
    public void Request_CarriesAccountMonthAndNumberedItems()
    {
        var service = new RateService();
        // The month and account are kept where the charges are read; with no connection string
        // the read itself fails at once.
        try { service.GetChargedServices(false, new System.DateTime(2024, 2, 1), "BU1", "C7", "KEY"); } catch { }
        var first = new SureTaxItem { Revenue = 10.5, TransTypeCode = "010101" };
        // A ZIP+4 value is split at the dash: Zipcode "12345" and Plus4 "6789"; " 54321 " is
        // trimmed and gets an empty Plus4.
        RateService.SetZipCode(first, "12345-6789");
        first.SetInvoiceAndCustomerNumber("42");
        var second = new SureTaxItem { Revenue = 4.5 };
        RateService.SetZipCode(second, " 54321 ");
        // The number passed with each item becomes its LineNumber, here "1" and "2".
        service.AddItem(first, 1);
        service.AddItem(second, 2);

        var request = JObject.Parse(service.GetRequest);

        Assert.Equal("C7", (string)request["ClientNumber"]);
        Assert.Equal("BU1", (string)request["BusinessUnit"]);
        Assert.Equal("KEY", (string)request["ValidationKey"]);
        Assert.Equal("2024", (string)request["DataYear"]);
        Assert.Equal("2", (string)request["DataMonth"]);
        // TotalRevenue is the sum of the item revenues: 10.5 + 4.5 = 15.0.
        Assert.Equal(15.0, (double)request["TotalRevenue"]);
        var items = request["ItemList"].ToArray();
        Assert.Equal(new[] { "1", "2" }, items.Select(x => (string)x["LineNumber"]));
        Assert.Equal("12345", (string)items[0]["Zipcode"]);
        Assert.Equal("6789", (string)items[0]["Plus4"]);
        Assert.Equal("42", (string)items[0]["InvoiceNumber"]);
        Assert.Equal("54321", (string)items[1]["Zipcode"]);
        Assert.Equal("", (string)items[1]["Plus4"]);
    }

    [Fact]
    public void Response_IsReadPerLineFromTheWrappedAnswer()
    {
        var inner = new JObject
        {
            ["Successful"] = "N",
            ["HeaderMessage"] = "Partial",
            ["ItemMessages"] = new JArray(new JObject { ["LineNumber"] = "2", ["Message"] = "Bad zip" }),
            ["GroupList"] = new JArray(new JObject
            {
                ["LineNumber"] = "1",
                ["TaxList"] = new JArray(
                    new JObject { ["TaxTypeCode"] = "035", ["TaxTypeDesc"] = "FEDERAL USF", ["TaxAmount"] = "0.25", ["TaxRate"] = "0.025" },
                    new JObject { ["TaxTypeCode"] = "106", ["TaxTypeDesc"] = "STATE SALES TAX", ["TaxAmount"] = "1.10", ["TaxRate"] = "0.11" })
            })
        };
        // The answer is a JSON string held in property "d", so Parse has to unwrap it and then
        // parse the inner JSON.
        var res = new JObject { ["d"] = inner.ToString() }.ToString();

        var result = Response.Parse(res);

        Assert.Equal("N", result.Successful);
        Assert.Equal("Bad zip", result.ItemMessages.Single().Message);
        var group = result.GroupList.Single();
        Assert.Equal("1", group.LineNumber);
        // Amounts arrive as strings and are read as decimals: 0.25 + 1.10 = 1.35.
        Assert.Equal(1.35M, group.TaxList.Sum(x => x.TaxAmount));
        Assert.Equal(0.11M, group.TaxList[1].TaxRate);
    }

    [Fact]
    public void NonProfitSubscriber_IsFreeOnlyOfItsListedTaxes()
    {
        // Entries may name a tax by its code ("035") or by its description in another case ("state
        // sales tax" against "STATE SALES TAX").
        var abonent = new NonProfitAbonent { ID = 1, TaxeFree = new List<string> { "state sales tax", "035" } };

        Assert.True(Response.IsTaxFree(abonent, new Response.TaxLine { TaxTypeCode = "106", TaxTypeDesc = "STATE SALES TAX" }));
        Assert.True(Response.IsTaxFree(abonent, new Response.TaxLine { TaxTypeCode = "035", TaxTypeDesc = "FEDERAL USF" }));
        Assert.False(Response.IsTaxFree(abonent, new Response.TaxLine { TaxTypeCode = "107", TaxTypeDesc = "COUNTY TAX" }));
        // With no subscriber, no tax counts as free.
        Assert.False(Response.IsTaxFree(null, new Response.TaxLine { TaxTypeCode = "106", TaxTypeDesc = "STATE SALES TAX" }));
    }

    [Fact]
    public void LinkingAnUnknownLocalService_StoresNoLink()
    {
        using var standIn = new SqlServerStandIn();
        // The connection string is static and set before DBModel is created.
        DBModel.ConnectionString = standIn.ConnectionString;
        using var cn = new SqlConnection(DBModel.ConnectionString);
        cn.Open();
        // One SureTax service whose key and description, joined by a space, form the second
        // argument to LinkServices.
        new SqlCommand("INSERT INTO SureTaxServices (ID, TaxKey, DescriptionT) VALUES (5, '010101', 'Local calls')", cn).ExecuteNonQuery();

        new DBModel().LinkServices("No such service", "010101 Local calls");

        // No link row is stored, because the first argument names no local service.
        using var reader = new SqlCommand("SELECT STServiceID FROM SureTaxLink", cn).ExecuteReader();
        Assert.False(reader.Read());
    }
}
