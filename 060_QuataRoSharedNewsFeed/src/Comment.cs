/*
 * Plain data for one reader comment: author, text and date.
 */
using System;

namespace QuataRo.Shared.NewsFeed
{
    public class Comment
    {
        public string Author { get; set; }
        public string Text { get; set; }
        public DateTime Date { get; set; }
    }
}
