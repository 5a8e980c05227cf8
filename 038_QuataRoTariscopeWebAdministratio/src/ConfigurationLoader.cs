using Newtonsoft.Json;
using System.IO;

namespace QuataRo.Tariscope.WebAdministration.Share
{
    /// <summary>
    /// File configuration
    /// </summary>
    public static class ConfigurationLoader
    {
        /// <summary>
        /// Load configuration from file
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="FilePath"></param>
        /// <returns></returns>
        public static T Load<T>(string FilePath) where T : new()
        {
            // A missing file yields a default-constructed T rather than an error; nothing is
            // written back here.
            if (!File.Exists(FilePath))
            {
                return new T();
            }
                
            var json = File.ReadAllText(FilePath);
            // An empty or "null" JSON file deserializes to null, not new T().
            return JsonConvert.DeserializeObject<T>(json);
        }

        /// <summary>
        /// Save configuration to file
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="FilePath"></param>
        /// <param name="model"></param>
        public static void Save<T>(this string FilePath, T model)
        {
            if (File.Exists(FilePath))
            {
                try
                {
                    // A failed delete is ignored; WriteAllText below overwrites the file anyway,
                    // so any real I/O failure surfaces there.
                    File.Delete(FilePath);
                }
                catch
                {
                }
            }
            File.WriteAllText(FilePath, JsonConvert.SerializeObject(model));            
        }
    }
}
