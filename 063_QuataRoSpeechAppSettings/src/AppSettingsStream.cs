using System;
using System.IO;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace QuataRo.Speech.AppSettings;

/// <summary>
/// Typed values in a JSON settings file (such as appsettings.Production.json), either at the top
/// level or one level down in a section ("Startup", "ConnectionStrings"). The file is read when
/// the stream is opened and written whole on every Write; Dispose writes nothing, so a stream that
/// is only read from (one kept open around the whole program) never puts back a stale copy.
/// </summary>
public class AppSettingsStream : IDisposable
{
    private readonly string _path;
    private JObject _settings;

    public AppSettingsStream(string path)
    {
        _path = path;
        // A missing or empty file reads as an empty object; the first Write creates it.
        var text = File.Exists(path) ? File.ReadAllText(path) : string.Empty;
        _settings = string.IsNullOrWhiteSpace(text) ? new JObject() : JObject.Parse(text);
    }

    /// <summary>
    /// Returns defaultValue only when the key is missing; a key that is present with null reads
    /// as null.
    /// </summary>
    public T Read<T>(string key, T defaultValue)
    {
        return _settings.TryGetValue(key, out var token) ? token.ToObject<T>() : defaultValue;
    }

    public T Read<T>(string section, string key, T defaultValue)
    {
        return _settings[section] is JObject values && values.TryGetValue(key, out var token) ? token.ToObject<T>() : defaultValue;
    }

    public void Write<T>(string key, T value)
    {
        _settings[key] = value is null ? JValue.CreateNull() : JToken.FromObject(value);
        Save();
    }

    public void Write<T>(string section, string key, T value)
    {
        if (_settings[section] is not JObject values)
        {
            values = new JObject();
            _settings[section] = values;
        }

        values[key] = value is null ? JValue.CreateNull() : JToken.FromObject(value);
        Save();
    }

    private void Save()
    {
        File.WriteAllText(_path, _settings.ToString(Formatting.Indented));
    }

    public void Dispose()
    {
        _settings = null;
    }
}
