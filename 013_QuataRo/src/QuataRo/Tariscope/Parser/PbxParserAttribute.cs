using System;

namespace QuataRo.Tariscope.Parser
{
    /// <summary>
    /// Names a parser class of the assembly together with its numeric id.
    /// </summary>
    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = true)]
    public sealed class PbxParserAttribute : Attribute
    {
        public PbxParserAttribute(Type parserType)
        {
            ParserType = parserType;
        }

        public Type ParserType { get; }

        public int Id { get; set; }
    }

    /// <summary>
    /// Features beyond PbxParserFeature, asked for through a cast to it; the values lie above
    /// every PbxParserFeature member.
    /// </summary>
    public enum PbxParserFeatureMore
    {
        /// <summary>
        /// The parser reads records as they arrive from the PBX.
        /// </summary>
        OnlineParser = 1000
    }
}
