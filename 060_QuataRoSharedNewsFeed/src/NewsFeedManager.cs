/*
 * Downloads a news feed over HTTP and turns the response body into a News object through the XML
 * serializer. The URI template's {0} placeholder receives a culture code. If the localized request
 * or its parsing throws, the error is logged and the English feed is tried. If that also fails, an
 * empty News is returned, so GetNewsAsync never throws.
 */
using QuataRo.Shared.Extensions;
using QuataRo.Shared.Logger;
using System;
using System.Threading;
using System.Threading.Tasks;

namespace QuataRo.Shared.NewsFeed
{
    public class NewsFeedManager
    {
        private readonly string _uri;
        private readonly string _currentCulture;

        public NewsFeedManager(string uriTemplate)
        {
            _uri = uriTemplate;
            // Read once here, so later culture changes on the thread have no effect; yields codes
            // such as "de".
            _currentCulture = System.Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName;
        }

        public NewsFeedManager(string uriTemplate, string culture)
        {
            _uri = uriTemplate;
            _currentCulture = culture;
        }

        public async Task<News> GetNewsAsync(CancellationToken cancellationToken)
        {
            try
            {
                // Example: template "feed_{0}.xml" with culture "de" requests "feed_de.xml".
                return await GetLocalizedNewsAsync(string.Format(_uri, _currentCulture), cancellationToken);
            }
            catch (Exception ex)
            {
                // Cancellation is caught here too, so a cancelled call also falls through to the
                // English attempt.
                try
                {
                    Logger.Logger.Exception(ex);
                    return await GetLocalizedNewsAsync(string.Format(_uri, "en"), cancellationToken);
                }
                catch (Exception exn)
                {
                    Logger.Logger.Exception(exn);
                    // An empty list rather than null lets callers enumerate Articles without a
                    // null check.
                    return new News(new System.Collections.Generic.List<Article>());
                }
            }
        }

        private static async Task<News> GetLocalizedNewsAsync(string uri, CancellationToken cancellationToken)
        {
            using var client = new System.Net.Http.HttpClient();
            // The status code is not checked; any body is parsed, and any request or parse
            // exception propagates to GetNewsAsync.
            var response = await client.GetAsync(uri, cancellationToken);
            var news = new News();
            var content = await response.Content.ReadAsStringAsync();
            return Serializer.FromXml(news, content);
        }
    }
}
