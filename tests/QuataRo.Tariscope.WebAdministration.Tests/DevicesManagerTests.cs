/*
 * Checks DevicesManager's sample preview, which cuts each row of a fixed-width file into the
 * fields of a JSON-serialised FileFormat. It also checks how a parser name maps to its
 * configuration type.
 */
using System.IO;
using Newtonsoft.Json;
using QuataRo.Tariscope.Parser.Model.FixedText;
using QuataRo.Tariscope.WebAdministration.Managers;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    public class DevicesManagerTests
    {
        [Fact]
        public void FileFormatSample_SplitsRowsIntoTheFormatsFields()
        {
            // The first row holds column headers, so it is skipped and only the two data rows are
            // returned.
            var format = new FileFormat { FirstRowContent = EnumFirstRowContent.ColumnHeaders, RowDelimiter = EnumRowDelimiter.CRLF };
            format.Fields.Add(new Field { Name = "Date", StartPos = 0, Length = 8 });
            format.Fields.Add(new Field { Name = "Ext", StartPos = 9, Length = 4 });
            format.Fields.Add(new Field { Name = "Number", StartPos = 14, Length = 12 });
            string path = Path.GetTempFileName();
            // The second data row ends inside the Ext field. Ext reads four characters from
            // position 9, and Number, which starts past the end, comes back empty.
            File.WriteAllText(path, "DATE     EXT  NUMBER\r\n20240131 201  0441234567\r\n20240201 2021\r\n");
            try
            {
                var rows = new DevicesManager().GetSampleDataInvoke(path, JsonConvert.SerializeObject(format));

                Assert.Equal(2, rows.Count);
                // Values are trimmed, so the padded Ext value comes back without its trailing
                // space.
                Assert.Equal(new[] { "20240131", "201", "0441234567" }, rows[0]);
                Assert.Equal(new[] { "20240201", "2021", "" }, rows[1]);
            }
            finally
            {
                File.Delete(path);
            }
        }

        [Fact]
        public void ParserConfigurationType_FollowsTheParserName()
        {
            // A fixed-text PBX parser gets FileFormat as its configuration type, and "Empty" is
            // reported as having no configuration.
            Assert.Equal(typeof(QuataRo.Tariscope.Parser.TCXConfiguration), DevicesManager.GET_PBX_CONFIG_TYPE("3CX Phone System"));
            Assert.Equal(typeof(FileFormat), DevicesManager.GET_PBX_CONFIG_TYPE("Avaya Definity"));
            Assert.False(DevicesManager.IsSupportConfig("Empty"));
        }
    }
}
