using System.Collections.Generic;

namespace QuataRo.FlowCollector.Storage
{
    /// <summary>
    /// Where and how the standalone aggregator writes its records. For a text file the connection
    /// string is the file path (with %y%, %m%, %d%, %h%, %dev% placeholders) and the command text
    /// the line template; for the databases the command is the insert statement or "bulk". Both
    /// name fields as "$" plus the field code.
    /// </summary>
    public class StorageProperties
    {
        public StorageType Type { get; set; }

        public string ConnectionString { get; set; } = string.Empty;

        public string CommandText { get; set; } = string.Empty;

        public string TargetTableName { get; set; } = string.Empty;

        public string ColumnDelimiter { get; set; } = string.Empty;

        /// <summary>The field set chosen in the management console; the selection is in Fields.</summary>
        public int PresetType { get; set; }

        /// <summary>Field type numbers (TemplateType) written to the storage.</summary>
        public List<int> Fields { get; set; } = new List<int>();

        /// <summary>Largest size of a text file in megabytes before it is started anew; 0 keeps the default.</summary>
        public long MaxStorageSize { get; set; }
    }
}
