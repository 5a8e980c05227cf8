/*
 * Reads and writes appSettings entries in the configuration file of the executable at a given
 * path, storing each written value as Base64 text of Windows DPAPI output under machine scope.
 * Each method opens the configuration again, so the only shared state is the path and the fixed
 * entropy bytes. Setters save the changes, then refresh the section so later reads in this process
 * see them. Booleans are stored as encrypted "1" or "0".
 */
using System;
using System.Configuration;
using System.Security.Cryptography;
using System.Text;

namespace QuataRo.Speech.AppSettings;

public class ExeConfig
{
    public const string PORT_SEPARATOR = ";";
    public const string HTTP = "HTTPPorts";
    public const string HTTPS = "HTTPSPorts";
    public const string ENABLED = "EnabledHttps";
    public const string REDIRECTION = "EnabledHttpsRedirection";
    public const string SSL = "STTLanguage";
    public const string PASSWORD = "URIAddress";
    public const string STORE = "SecondName";
    public const string STORE_LOCATION = "EmailAddress";
    public const string CN = "WindowPosition";
    /// <summary>
    /// Entropy passed to both Protect and Unprotect; data protected with other entropy fails to
    /// decrypt and reads as an empty string.
    /// </summary>
    private static readonly byte[] RZVersion = Encoding.UTF8.GetBytes("<DPAPI_ENTROPY_PLACEHOLDER>");
    private readonly string ServicePath;

    private ExeConfig()
    {
    }

    public ExeConfig(string ServicePath)
    {
        this.ServicePath = ServicePath;
    }

    public string GetString(string key, string defaultValue = "")
    {
        var settings = ConfigurationManager.OpenExeConfiguration(ServicePath).AppSettings.Settings;
        // A present key whose value cannot be decrypted yields an empty string, not defaultValue.
        if (settings[key] is not null)
        {
            return DecryptString(settings[key].Value);
        }

        return defaultValue;
    }

    public void SetString(string key, string value)
    {
        try
        {
            var config = ConfigurationManager.OpenExeConfiguration(ServicePath);
            var settings = config.AppSettings.Settings;
            if (settings[key] is null)
            {
                settings.Add(key, EncryptString(value));
            }
            else
            {
                settings[key].Value = EncryptString(value);
            }

            config.Save(ConfigurationSaveMode.Modified);
            // Without this refresh, ConfigurationManager could keep serving the cached section to
            // this process.
            ConfigurationManager.RefreshSection(config.AppSettings.SectionInformation.Name);
        }
        catch (ConfigurationErrorsException)
        {
            throw;
        }
    }

    public bool GetBoolean(string key, bool defaultValue = false)
    {
        var settings = ConfigurationManager.OpenExeConfiguration(ServicePath).AppSettings.Settings;
        if (settings[key] is not null)
        {
            // Any other text reads as false, including the empty string from a failed decryption,
            // so defaultValue applies only when the key is absent.
            return DecryptString(settings[key].Value) == "1";
        }

        return defaultValue;
    }

    public void SetBoolean(string key, bool value)
    {
        try
        {
            var config = ConfigurationManager.OpenExeConfiguration(ServicePath);
            var settings = config.AppSettings.Settings;
            if (settings[key] is null)
            {
                settings.Add(key, EncryptString(value ? "1" : "0"));
            }
            else
            {
                settings[key].Value = EncryptString(value ? "1" : "0");
            }

            config.Save(ConfigurationSaveMode.Modified);
            ConfigurationManager.RefreshSection(config.AppSettings.SectionInformation.Name);
        }
        catch (ConfigurationErrorsException)
        {
            throw;
        }
    }

    private static string EncryptString(string input)
    {
        // LocalMachine scope lets any account on this machine decrypt the value, but not another
        // machine.
        return Convert.ToBase64String(
            ProtectedData.Protect(Encoding.UTF8.GetBytes(input), RZVersion, DataProtectionScope.LocalMachine));
    }

    private static string DecryptString(string encryptedData)
    {
        try
        {
            var decryptedData = ProtectedData.Unprotect(Convert.FromBase64String(encryptedData), RZVersion,
                DataProtectionScope.LocalMachine);
            return Encoding.UTF8.GetString(decryptedData);
        }
        catch
        {
            // Invalid Base64 and failed unprotection both end here, so a corrupt value looks the
            // same as an empty one.
            return string.Empty;
        }
    }
}
