/*
 * Plain data for one feed entry: title, text, tag, date, link, like count, importance flag and its
 * comments, serializable as part of News.
 */
using System;
using System.Collections.Generic;

namespace QuataRo.Shared.NewsFeed
{
    [Serializable]
    public class Article
    {
        public string Title { get; set; }
        public string Text { get; set; }
        public string Tag { get; set; }
        public DateTime Date { get; set; }
        public string Uri { get; set; }
        public int CountLikes { get; set; }
        public bool Important { get; set; }
        public List<Comment> Comments { get; set; }
    }
}
