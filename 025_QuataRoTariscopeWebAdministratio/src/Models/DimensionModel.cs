/*
 * Value type holding a widget's grid position and size. Newtonsoft.Json serializes it under the
 * short keys x, y, w and h rather than the property names, and ToString spells out all four
 * values.
 */
using System;
using Newtonsoft.Json;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Models
{
    [Serializable]
    public struct DimensionModel
    {
        [JsonProperty(PropertyName = "x")]
        public int Left { get; set; }
        [JsonProperty(PropertyName = "y")]
        public int Top { get; set; }
        [JsonProperty(PropertyName = "w")]
        public int Width { get; set; }
        [JsonProperty(PropertyName = "h")]
        public int Height { get; set; }

        public override string ToString()
        {
            return $"Left: {Left}, Top: {Top}, Width: {Width}, Height: {Height}";
        }
    }
}
