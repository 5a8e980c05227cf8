/*
 * Manages per-observer JSON configuration files in the configured observers folder: reading,
 * replacing, deleting, renaming and loading them. Every public method first resolves the observer
 * name to a file path through one shared check, which throws if that path falls outside the
 * folder. The generic methods convert between JSON input, XML text and the data source section of
 * a stored configuration, and each can be called with a runtime Type through reflection.
 */
using System;
using System.Globalization;
using System.IO;

using Newtonsoft.Json;

using QuataRo.Shared.Extensions;
using QuataRo.Shared.Logger;

using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Share;

namespace QuataRo.Tariscope.WebAdministration.Observer.Managers
{
  public class ObserverManager
  {
    private static string GetConfigurationFilePath(string ObserverName)
    {
      string ConfigPath = TariscopeSettings.Configurations.ObserversConfigPath;
      string FilePath = Path.Combine(ConfigPath, ObserverName + ".json");

      // An empty setting falls back to the working directory; the trailing separator stops a
      // sibling folder such as "ObserversOld" from matching the prefix "Observers".
      string BaseFullPath = Path.GetFullPath(string.IsNullOrEmpty(ConfigPath) ? "." : ConfigPath);
      if (!BaseFullPath.EndsWith(Path.DirectorySeparatorChar.ToString()))
      {
        BaseFullPath += Path.DirectorySeparatorChar;
      }

      // The comparison ignores case, and a name such as "..\x" resolves above the folder, so it
      // throws here before any file is touched.
      if (!Path.GetFullPath(FilePath).StartsWith(BaseFullPath, StringComparison.OrdinalIgnoreCase))
      {
        throw new ArgumentException("Observer name does not resolve to a path inside the configuration folder.", nameof(ObserverName));
      }

      return FilePath;
    }

    public string GetRemoteConfiguration(string ObserverName)
    {
      string FilePath = GetConfigurationFilePath(ObserverName);

      if (File.Exists(FilePath))
      {
        ObserverConfiguration Configuration = ConfigurationLoader.Load<ObserverConfiguration>(FilePath);

        // The raw file text is returned only when the loaded configuration is marked remote; a
        // missing file or a local one both give an empty string.
        if (Configuration.IsRemote)
        {
          return File.ReadAllText(FilePath);
        }
      }

      return string.Empty;
    }

    public void UpdateConfiguration(string ObserverName, string Configuration)
    {
      string FilePath = GetConfigurationFilePath(ObserverName);

      if (File.Exists(FilePath))
      {
        File.Delete(FilePath);
      }

      // The whole file is replaced by the given text, which is written without any validation.
      File.WriteAllText(FilePath, Configuration);
    }

    public void DeleteConfiguration(string ObserverName)
    {
      string FilePath = GetConfigurationFilePath(ObserverName);

      if (File.Exists(FilePath))
      {
        File.Delete(FilePath);
      }
    }

    public bool RenameConfiguration(string ObserverName, string NewObserverName)
    {
      string FilePath = GetConfigurationFilePath(ObserverName);
      string NewFilePath = GetConfigurationFilePath(NewObserverName);

      // Both names pass the folder check first, so either one can throw; an existing target or a
      // missing source gives false and nothing is moved.
      if (File.Exists(FilePath) && !File.Exists(NewFilePath))
      {
        File.Move(FilePath, NewFilePath);
        return true;
      }

      return false;
    }

    public ObserverConfiguration GetConfiguration(string ObserverName)
    {
      string FilePath = GetConfigurationFilePath(ObserverName);

      if (File.Exists(FilePath))
      {
        ObserverConfiguration Configuration = ConfigurationLoader.Load<ObserverConfiguration>(FilePath);
        // Only a configuration loaded from disk is decrypted; a missing file yields a fresh
        // default instance.
        Configuration.Decrypt();
        return Configuration;
      }
      return new ObserverConfiguration();
    }

    public object CompileConfigurationInvoke(Type type, string Json)
    {
      // The method is found by its name string, so renaming CompileConfigurationGeneric makes
      // GetMethod return null and this call fail.
      return this.GetType().GetMethod("CompileConfigurationGeneric").MakeGenericMethod(type).Invoke(this, new object[] { Json });
    }

    public string CompileConfigurationGeneric<T>(string Json)
    {
      try
      {
        // Dates are parsed with the current culture's short date and short time patterns, so the
        // same JSON can parse differently under another server culture.
        JsonSerializerSettings Settings = new JsonSerializerSettings
        {
          DateFormatString = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern + " " + CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern
        };

        T Configuration = JsonConvert.DeserializeObject<T>(Json, Settings);
        return Configuration.ToXml();
      }
      catch (Exception ex)
      {
        Logger.Exception(ex);
        // Errors are logged and an empty string is returned, matching the empty result callers
        // already get from GetRemoteConfiguration.
        return string.Empty;
      }
    }

    public object GetConfigurationInvoke(Type type, string ProfileName)
    {
      return this.GetType().GetMethod("GetConfigurationGeneric").MakeGenericMethod(type).Invoke(this, new object[] { ProfileName });
    }

    public T GetConfigurationGeneric<T>(string ProfileName) where T : class, new()
    {
      // If loading or XML parsing throws, this fresh default instance is returned after the error
      // is logged.
      T Result = new T();

      try
      {
        ObserverConfiguration config = GetConfiguration(ProfileName);
        Result = Result.FromXml(config.DataSourceConfiguration);
      }
      catch (Exception ex)
      {
        Logger.Exception(ex);
      }

      return Result;
    }
  }
}
