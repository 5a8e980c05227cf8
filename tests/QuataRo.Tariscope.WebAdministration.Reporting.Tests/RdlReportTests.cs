/*
 * Reads an RDL report definition written to a temporary file and checks three readers.
 * RdlReportMetadataInfo exposes the data sets and sources, ReportsManager.LoadReportInfo turns
 * report parameters into variables, and ConstantManager evaluates date and year constants. The
 * definition holds two data sources, one with the SQL provider and one with POSTGRESQL, and two
 * data sets, each bound to one of them. It also has two parameters that differ in type,
 * nullability and default. The constructor writes the file and Dispose deletes it, once per test.
 */
using System;
using System.IO;
using System.Linq;
using QuataRo.Tariscope.WebAdministration.Reporting.Enums;
using QuataRo.Tariscope.WebAdministration.Reporting.Managers;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Tests
{
    public class RdlReportTests : IDisposable
    {
        /// <summary>
        /// The "&amp;gt;" in the CommandText is XML escaping and is expected back as "&gt;" when
        /// read.
        /// </summary>
        private const string RDL = @"<?xml version=""1.0"" encoding=""utf-8""?>
<Report xmlns=""http://schemas.microsoft.com/sqlserver/reporting/2016/01/reportdefinition"" xmlns:rd=""http://schemas.microsoft.com/SQLServer/reporting/reportdesigner"">
  <DataSources>
    <DataSource Name=""Tariscope"">
      <ConnectionProperties><DataProvider>SQL</DataProvider><ConnectString>Data Source=.;Initial Catalog=Tariscope</ConnectString></ConnectionProperties>
    </DataSource>
    <DataSource Name=""NPGSQL_Pbx"">
      <ConnectionProperties><DataProvider>POSTGRESQL</DataProvider><ConnectString>Host=127.0.0.1;Database=cdr</ConnectString></ConnectionProperties>
    </DataSource>
  </DataSources>
  <DataSets>
    <DataSet Name=""Calls"">
      <Query>
        <DataSourceName>Tariscope</DataSourceName>
        <QueryParameters>
          <QueryParameter Name=""@From""><Value>=Parameters!From.Value</Value></QueryParameter>
        </QueryParameters>
        <CommandText>SELECT * FROM Calls WHERE CallDate &gt;= @From</CommandText>
        <Timeout>5</Timeout>
      </Query>
    </DataSet>
    <DataSet Name=""Extensions"">
      <Query>
        <DataSourceName>NPGSQL_Pbx</DataSourceName>
        <CommandText>SELECT name FROM extensions</CommandText>
      </Query>
    </DataSet>
  </DataSets>
  <ReportParameters>
    <ReportParameter Name=""From"">
      <DataType>DateTime</DataType>
      <Prompt>From date</Prompt>
    </ReportParameter>
    <ReportParameter Name=""Detailed"">
      <DataType>Boolean</DataType>
      <Nullable>true</Nullable>
      <DefaultValue><Values><Value>true</Value></Values></DefaultValue>
      <Prompt>Detailed</Prompt>
    </ReportParameter>
  </ReportParameters>
  <Language>en-US</Language>
</Report>";

        /// <summary>
        /// A GUID name per test instance keeps runs from sharing or deleting each other's file.
        /// </summary>
        private readonly string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".rdl");

        public RdlReportTests()
        {
            File.WriteAllText(file, RDL);
        }

        public void Dispose()
        {
            File.Delete(file);
        }

        [Fact]
        public void DataSetsAndSourcesAreReadFromTheDefinition()
        {
            var info = new RdlReportMetadataInfo(file);

            // Data sets are keyed by their Name attribute.
            Assert.Equal(2, info.DataSets.Count);
            var calls = info.DataSets["Calls"];
            Assert.Equal("Tariscope", calls.DataSourceName);
            Assert.Equal("SELECT * FROM Calls WHERE CallDate >= @From", calls.Query);
            // The Priority of 5 matches the Timeout element of the Calls query.
            Assert.Equal(5, calls.Priority);
            Assert.Equal("=Parameters!From.Value", calls.QueryParameters.Single(x => x.Key == "@From").Value);
            // A data set with no QueryParameters element yields null, not an empty collection.
            Assert.Null(info.DataSets["Extensions"].QueryParameters);
            // Equals the ConnectString of NPGSQL_Pbx, the source with the POSTGRESQL provider.
            Assert.Equal("Host=127.0.0.1;Database=cdr", info.GetPostgreeConnectionString);
        }

        [Fact]
        public void ReportParametersBecomeVariables()
        {
            var info = new ReportsManager().LoadReportInfo(file);

            Assert.Equal("en-US", info.Language);
            var from = info.Variables.Single(x => x.Name == "From");
            // DateTime maps to VariableType.Date and Boolean to VariableType.Bool.
            Assert.Equal(VariableType.Date, from.Type);
            // From has no Nullable element and counts as required; Detailed, marked Nullable true,
            // does not.
            Assert.True(from.IsRequired);
            var detailed = info.Variables.Single(x => x.Name == "Detailed");
            Assert.Equal(VariableType.Bool, detailed.Type);
            Assert.False(detailed.IsRequired);
            // The default value comes back as the text "true", not as a bool.
            Assert.Equal("true", detailed.GetDefaultValue());
        }

        [Fact]
        public void DateConstantsEvaluateToTheirPeriodBounds()
        {
            var constants = new QuataRo.Tariscope.WebAdministration.Reporting.Managers.ConstantManager();
            // Constants come back as strings parsed with DateTime.Parse; a month beginning on the
            // 1st at midnight ends on its last day at 23:59:59.
            var monthEnd = DateTime.Parse(constants.GetValue("CurrentMonthEndDate"));
            var monthBegin = DateTime.Parse(constants.GetValue("CurrentMonthBeginDate"));
            Assert.Equal(1, monthBegin.Day);
            Assert.Equal(monthBegin.AddMonths(1).AddSeconds(-1), monthEnd);
            // PrevYearNumber is the year before the current one, as digits.
            Assert.Equal(DateTime.Now.AddYears(-1).Year.ToString(), constants.GetValue("PrevYearNumber"));
            Assert.Contains("PrevWeekEndDate", constants.GetConstants(QuataRo.Tariscope.WebAdministration.Reporting.Enums.ConstantType.Date).Keys);
            // An unknown constant name yields an empty string rather than an exception.
            Assert.Equal(string.Empty, constants.GetValue("NoSuchConstant"));
        }
    }
}
