using Microsoft.Extensions.Caching.Distributed;
using Newtonsoft.Json;
using System.Text;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Share.Extensions
{
    /// <summary>
    /// Métodos de extensión para la caché distribuída
    /// </summary>
    public static class  IDistributedCacheExtensions
    {
        /// <summary>
        /// Gets an obkect from caché
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="cache"></param>
        /// <param name="Key"></param>
        /// <returns></returns>
        public static async Task<T> Get<T>(this IDistributedCache cache, string Key)
        {
            byte[] option = await cache.GetAsync(Key);
            if (option == null)
            {
                // A missing key returns default(T), null for reference types, so callers cannot
                // tell a miss from a stored default.
                return default(T);
            }                

            return JsonConvert.DeserializeObject<T>(Encoding.UTF8.GetString(option));
        }

        /// <summary>
        /// Puts an object to caché
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="cache"></param>
        /// <param name="Key"></param>
        /// <param name="Obj"></param>
        /// <param name="options"></param>
        /// <returns></returns>
        public static async Task Set<T>(this IDistributedCache cache, string Key, T Obj, DistributedCacheEntryOptions options)
        {
            // The object is stored as UTF-8 JSON, the same format Get expects when reading it
            // back.
            await cache.SetAsync(Key, Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(Obj)), options);
        }
    }
}
