/*
 * Wraps the article list of one feed; the parameterless constructor leaves Articles null until it
 * is assigned.
 */
using System;
using System.Collections.Generic;

namespace QuataRo.Shared.NewsFeed
{
    [Serializable]
    public class News
    {
        public List<Article> Articles { get; set; }

        public News()
        {

        }

        public News(List<Article> articles)
        {
            Articles = articles;
        }
    }
}
