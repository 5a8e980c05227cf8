/*
 * Serializable holder for a list of Mediant record strings, created empty.
 */
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.Parser.Parsers.Mediant
{
    [Serializable]
    public class MediantParserStoreData
    {
        public List<string> Records { get; set; }

        public MediantParserStoreData()
        {
            Records = new List<string>();
        }
    }
}
