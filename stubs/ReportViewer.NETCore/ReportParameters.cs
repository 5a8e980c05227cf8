// Stand-in for the report parameter types of the ReportViewer renderer (Microsoft.Reporting.NETCore),
// which is not served: a parameter set by the caller, and the parameters a report definition
// declares with their data type and current values. Only the members the reporting library calls.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Microsoft.Reporting.NETCore
{
    /// <summary>The data types a report definition gives its parameters.</summary>
    public enum ParameterDataType
    {
        Boolean,
        DateTime,
        Integer,
        Float,
        String
    }

    /// <summary>A parameter value handed to a report.</summary>
    public class ReportParameter
    {
        public ReportParameter(string name, string value) : this(name, new[] { value })
        {
        }

        public ReportParameter(string name, string[] values)
        {
            Name = name;
            Values = new List<string>(values);
        }

        public string Name { get; set; }

        public IList<string> Values { get; }
    }

    /// <summary>A parameter declared by the report definition, with the values it holds now.</summary>
    public class ReportParameterInfo
    {
        internal ReportParameterInfo(string name, ParameterDataType dataType, IList<string> values)
        {
            Name = name;
            DataType = dataType;
            Values = values;
        }

        public string Name { get; }

        public ParameterDataType DataType { get; }

        public IList<string> Values { get; }
    }

    /// <summary>The declared parameters, by position or by name.</summary>
    public class ReportParameterInfoCollection : ReadOnlyCollection<ReportParameterInfo>
    {
        internal ReportParameterInfoCollection(IList<ReportParameterInfo> list) : base(list)
        {
        }

        /// <summary>The parameter of that name (case-insensitive), or null.</summary>
        public ReportParameterInfo this[string name] =>
            this.FirstOrDefault(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
    }
}
