/*
 * Adds typed Set and Get helpers to IDistributedCache that store objects as JSON strings. Set
 * writes with an absolute expiry, and Get returns default(T) when the key is missing, holds only
 * whitespace, or reading or parsing throws.
 */
using System.Threading.Tasks;
using Microsoft.Extensions.Caching.Distributed;
using Newtonsoft.Json;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Extensions
{
    public static class CacheExtensions
    {
        public static async Task Set<T>(this IDistributedCache cache, string Key, T obj, int ExpirationMinutes)
        {
            // Expiry is local now plus ExpirationMinutes, so 30 makes the entry expire half an
            // hour after this write.
            await cache.SetStringAsync(
                Key,
                JsonConvert.SerializeObject(obj),
                new DistributedCacheEntryOptions()
                {
                    AbsoluteExpiration = System.DateTimeOffset.Now.AddMinutes(ExpirationMinutes)
                });
        }

        public async static Task<T> Get<T>(this IDistributedCache cache, string Key)
        {
            try
            {
                string encodedValue = await cache.GetStringAsync(Key);
                if (!string.IsNullOrWhiteSpace(encodedValue))
                    return JsonConvert.DeserializeObject<T>(encodedValue);
            }
            catch
            {

            }
            return default(T);
        }
    }
}
