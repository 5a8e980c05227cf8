/*
 * Fetches the newest entry of a news feed and copies its title, date, tag and link into properties
 * that the dashboard view reads. Update blocks on the asynchronous GetNews, which builds a
 * NewsFeedManager for the current culture's two-letter language code and returns either the first
 * article or a blank placeholder. A blank title together with a blank link marks the placeholder;
 * in that case LoadedNews is false and the other properties keep their previous values.
 */
using QuataRo.Shared.NewsFeed;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using System;
using System.Globalization;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Serialization;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class LastNewsArticle : WidgetBase
    {
        public bool LoadedNews { get; set; }
        public string ArticleTitle { get; set; }
        public DateTime ArticleDate { get; set; }
        public string ArticleType { get; set; }
        public string FullURL { get; set; }
        public LastNewsArticle() : this(-1) { }

        public LastNewsArticle(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resources.Resource.LastNewsArticleName;
            Title = Name;
            Description = Resources.Resource.LastNewsArticleDescription;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = false;
            IsService = false;
            HasUpdateAnimation = true;
        }

        public override string GetUID()
        {
            return "{CE0CE735-84B0-4546-ACC0-FADE5892E87E}";
        }

        public override void Update()
        {
            // Result waits synchronously on the async call, and an exception from the feed is
            // surfaced wrapped in an AggregateException.
            var clipping = GetNews().Result;
            // Both fields must be blank for the entry to count as no news, so an article with only
            // a title or only a link is still shown.
            if(string.IsNullOrWhiteSpace(clipping.Title) && string.IsNullOrWhiteSpace(clipping.Uri))
            {
                LoadedNews = false;
                return;
            }
            LoadedNews = true;
            ArticleTitle = clipping.Title;
            ArticleDate = clipping.Date;
            ArticleType = clipping.Tag;
            FullURL = clipping.Uri;
        }

        private async Task<Article> GetNews()
        {
            using (CancellationTokenSource token = new CancellationTokenSource())
            {
                // The language code fills the {0} placeholder of the feed address, so each culture
                // reads its own feed file. The token source is not cancelled in this method.
                News news = await new NewsFeedManager("http://news.example/info/news.{0}.xml",
                                                        CultureInfo.CurrentCulture.TwoLetterISOLanguageName)
                                                        .GetNewsAsync(token.Token);
                if(news.Articles.Count == 0)
                {
                    return new Article { Title = "", Date = DateTime.Now, Uri = "", Tag = "" };
                }

                // The first article in the list is taken as the latest, which depends on the order
                // the feed manager returns.
                return news.Articles[0];
            }
        }
    }
}
