/*
 * Represents one equipment tree item for JSON. Newtonsoft.Json maps each property to a camel-case
 * name, so client code reads id, name, type, address, displayId, hasChildren and parentId.
 * DisplayId and HasChildren are value types, so they are never null.
 */
using Newtonsoft.Json;
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class EquipmentSelectionModel
    {
        [JsonProperty(PropertyName ="id")]
        public string Id { get; set; }
        [JsonProperty(PropertyName ="name")]
        public string Name { get; set; }
        [JsonProperty(PropertyName ="type")]
        public string Type { get; set; }
        [JsonProperty(PropertyName ="address")]
        public string Address { get; set; }
        [JsonProperty(PropertyName ="displayId")]
        public int DisplayId { get; set; }
        [JsonProperty(PropertyName ="hasChildren")]
        public bool HasChildren { get; set; }
        [JsonProperty(PropertyName ="parentId")]
        public string ParentId { get; set; }

    }
}
