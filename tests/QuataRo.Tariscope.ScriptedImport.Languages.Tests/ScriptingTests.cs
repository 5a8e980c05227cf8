/*
 * Compiles an import script written as a user would write it, runs it against temporary CSV files
 * and checks what reaches a LanguageExtender host. The script is also checked for how it honours
 * cancelling and deferring, along with a script that fails to compile and the host's property
 * lookup. Each run follows the same order: Scripting.Init turns the source into an assembly,
 * InitializeScriptFromAssembly prepares the script, and ProcessFromFile passes the CSV path to the
 * script's Main as its parameter. ItemAdded handlers on the host decide which calls are kept in
 * host.Calls.
 */
using System;
using System.IO;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.ScriptedImport.Languages;
using Xunit;

namespace QuataRo.Tariscope.ScriptedImport.Languages.Tests
{
    public class ScriptingTests
    {
        // An import script as a user writes one: reads the file given to Main, splits each line
        // with CsvHelper and hands one call per line to the host.
        private const string ImportScript = @"
using System;
using System.IO;

public class CsvCallsImport : IScript
{
    private IScriptHost _host;

    public void Init(IScriptHost host, IScriptDatabaseHelper dbHelper) { _host = host; }

    public void Main(object parameters)
    {
        foreach (var line in File.ReadAllLines((string)parameters))
        {
            if (_host.IsCancelling) break;
            var f = CsvHelper.SplitCSV(line, ';');
            _host.AddCall(new CallModel
            {
                CallDateTime = DateTime.Parse(f[0]),
                Originator = f[1],
                DialNumber = f[2],
                CallDuration = int.Parse(f[3]),
                ServiceName = f[4]
            });
        }
        _host.AddEvent(""imported"", LogLevels.Info);
    }
}";

        /// <summary>
        /// Writes the lines to a randomly named .csv file in the temp folder and returns its path;
        /// each test deletes that file at its end.
        /// </summary>
        private static string WriteCsv(params string[] lines)
        {
            string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".csv");
            File.WriteAllLines(path, lines);
            return path;
        }

        [Fact]
        public void ImportScriptCompilesAndHandsTheCsvCallsToTheHost()
        {
            // The first row's fifth field is quoted and holds both the separator and doubled
            // quotes, so SplitCSV must return it as the single field Fax; line "A".
            string csv = WriteCsv("2024-03-15 10:00:00;201;5551234;150;\"Fax; line \"\"A\"\"\"",
                                  "2024-03-15 11:30:00;202;5559876;30;Voice");
            var host = new LanguageExtender();
            string logged = null;
            host.Log += (s, e) => logged = e.Message;
            // Every item is marked Deferred, which the cancel test shows is what keeps a call in
            // host.Calls.
            host.ItemAdded += (s, e) => e.Deferred = true;

            var scripting = new Scripting(host, host);
            var assembly = scripting.Init(ImportScript);
            Assert.NotNull(assembly);
            // The assembly from Init has to be handed in here before ProcessFromFile can run the
            // script.
            scripting.InitializeScriptFromAssembly(assembly);
            scripting.ProcessFromFile(csv);

            Assert.Equal(2, host.Calls.Count);
            var first = host.Calls[0];
            Assert.Equal(new DateTime(2024, 3, 15, 10, 0, 0), first.CallDateTime);
            Assert.Equal("201", first.Originator);
            Assert.Equal("5551234", first.DialNumber);
            Assert.Equal(150, first.CallDuration);
            Assert.Equal("Fax; line \"A\"", first.ServiceName);
            // The script never sets RecordType, so Regular here comes from the model or the host.
            Assert.Equal(RecordTypeEnum.Regular, first.RecordType);
            Assert.Equal("Voice", host.Calls[1].ServiceName);
            // The Log handler keeps only the last message, so "imported" shows that AddEvent ran
            // after the loop.
            Assert.Equal("imported", logged);
            File.Delete(csv);
        }

        [Fact]
        public void AnEmptyQuotedFirstFieldKeepsTheFieldsAfterIt()
        {
            // A quoted empty first field must come out as an empty string without swallowing or
            // shifting the two fields after it.
            Assert.Equal(new[] { "", "201", "5551234" }, CsvHelper.SplitCSV("\"\";201;5551234", ';'));
        }

        [Fact]
        public void OnlyDeferredItemsAreKept_AndACancelStopsTheScript()
        {
            string csv = WriteCsv("2024-03-15 10:00:00;201;5551;1;A",
                                  "2024-03-15 10:01:00;202;5552;2;B",
                                  "2024-03-15 10:02:00;203;5553;3;C");
            var host = new LanguageExtender();
            int seen = 0;
            host.ItemAdded += (s, e) =>
            {
                seen++;
                e.Deferred = seen == 2;
                e.Cancel = seen == 2;
            };

            var scripting = new Scripting(host, host);
            scripting.InitializeScriptFromAssembly(scripting.Init(ImportScript));
            scripting.ProcessFromFile(csv);

            Assert.Equal(2, seen);
            Assert.Equal("202", Assert.Single(host.Calls).Originator);
            Assert.True(host.IsCancelling);
            File.Delete(csv);
        }

        [Fact]
        public void AScriptThatDoesNotCompileGivesNoAssembly()
        {
            var scripting = new Scripting(new LanguageExtender(), new LanguageExtender());

            // The class implements none of IScript's members, so compiling fails and Init returns
            // null instead of throwing.
            Assert.Null(scripting.Init("public class Broken : IScript { }"));
        }

        [Fact]
        public void PropertiesAreKeptByName_AndTheConnectionStringIsAlwaysTheHostOne()
        {
            var host = new LanguageExtender { ConnectionString = "Server=a" };
            // The lookup is case-sensitive: "PBXID" is stored, while a read of "pbxid" falls back
            // to the default "none".
            host.SetProperty("PBXID", 7);
            host.SetProperty("connectionstring", "Server=b");

            Assert.Equal(7, host.GetProperty("PBXID"));
            Assert.Equal("none", host.GetProperty("pbxid", "none"));
            // Although "Server=b" was set under connectionstring, the read returns the host's own
            // ConnectionString.
            Assert.Equal("Server=a", host.GetProperty("connectionstring"));
        }
    }
}
