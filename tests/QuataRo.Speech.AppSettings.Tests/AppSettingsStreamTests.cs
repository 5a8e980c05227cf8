/*
 * Tests AppSettingsStream on a temporary JSON file. Values written through one instance are read
 * back, typed, through a new instance after the first is disposed, both as top-level keys and
 * inside sections, and existing sections survive. A missing file, key or section yields the given
 * default, while a null that was written reads back as null. Disposing an instance that only read
 * does not undo changes another instance saved in the meantime.
 */
using System;
using System.IO;
using QuataRo.Speech.AppSettings;
using Xunit;

public class AppSettingsStreamTests : IDisposable
{
    /// <summary>
    /// Each test instance uses a fresh file name; File.Delete in Dispose does not throw if the file
    /// was never created.
    /// </summary>
    private readonly string _path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".json");

    public void Dispose()
    {
        File.Delete(_path);
    }

    [Fact]
    public void WrittenValues_ReadBackTypedFromANewStream()
    {
        // The Logging and Startup sections written here must still be readable after the writes
        // below.
        File.WriteAllText(_path, "{ \"Logging\": { \"LogLevel\": \"Warning\" }, \"Startup\": { \"Grpc\": \"5001\" } }");
        using (var settings = new AppSettingsStream(_path))
        {
            settings.Write("StartLang", "de-DE");
            settings.Write("KestrelLoggerPeriod", 2);
            settings.Write("Startup", "HttpsEnabled", true);
            settings.Write("ConnectionStrings", "DefaultConnection", "Data Source=127.0.0.1,1433");
        }

        using (var settings = new AppSettingsStream(_path))
        {
            Assert.Equal("de-DE", settings.Read("StartLang", "en-US"));
            Assert.Equal(2, settings.Read<int>("KestrelLoggerPeriod", 1));
            Assert.True(settings.Read<bool>("Startup", "HttpsEnabled", false));
            Assert.Equal("5001", settings.Read<string>("Startup", "Grpc", ""));
            Assert.Equal("Data Source=127.0.0.1,1433", settings.Read<string>("ConnectionStrings", "DefaultConnection", ""));
            Assert.Equal("Warning", settings.Read<string>("Logging", "LogLevel", ""));
        }
    }

    [Fact]
    public void MissingFileKeyOrSection_GiveTheDefault_ButAStoredNullStaysNull()
    {
        using (var settings = new AppSettingsStream(_path))
        {
            Assert.Equal("8085", settings.Read<string>("Startup", "Http", "8085"));
            Assert.True(settings.Read<bool>("KestrelLogger", true));
            // Writing null stores the key, which differs from leaving it out, as the next block
            // shows.
            settings.Write<string>("Startup", "Http", null);
        }

        using (var settings = new AppSettingsStream(_path))
        {
            Assert.Null(settings.Read<string>("Startup", "Http", "8085"));
        }
    }

    [Fact]
    public void AStreamOnlyReadFrom_DoesNotPutBackAStaleCopy()
    {
        using (var outer = new AppSettingsStream(_path))
        {
            Assert.Equal("en-US", outer.Read("StartLang", "en-US"));
            using (var inner = new AppSettingsStream(_path))
            {
                // The inner instance writes and is disposed while outer is still open; disposing
                // outer afterwards must keep fr-FR.
                inner.Write("StartLang", "fr-FR");
            }
        }

        using var settings = new AppSettingsStream(_path);
        Assert.Equal("fr-FR", settings.Read("StartLang", "en-US"));
    }
}
