/*
 * Describes one flow template field for aggregation: its enum value, display text, target column
 * and aggregation rule, plus a protocol Version label that the field-type constructor derives from
 * the field value. Two lazily built static lists of TemplateV5Fields and TemplateSFlowFields
 * integer values drive that label. Equality and hashing rest on the field type alone, so items
 * with the same field compare equal whatever their other properties hold.
 */
using System;
using System.Linq;
using System.ComponentModel;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace FlowCollector.Applets
{
    public class AggregateTemplateItem
    {
        private TemplateType _flowFieldType;

        private string m_Version;

        public TemplateType FlowField
        {
            get
            {
                return this._flowFieldType;
            }
            set
            {
                this._flowFieldType = value;
            }
        }

        /// <summary>
        /// Read-only integer form of FlowField; it has no setter, so it changes only when FlowField
        /// does.
        /// </summary>
        public int FlowFieldType
        {
            get
            {
                return (int)this._flowFieldType;
            }
        }

        public string Version
        {
            get
            {
                return this.m_Version;
            }
            set
            {
                this.m_Version = value;
            }
        }

        public string DisplayName { get; set; }

        public string Description { get; set; }

        public string TargetColumn { get; set; }

        public string TargetColumnType { get; set; }

        public FlowCollector.Aggregator.Standalone.AggregationType AggregationRuleType { get; set; }

        public object Tag { get; set; }

        /// <summary>
        /// Leaves FlowField at the enum's default and Version null, since only the other
        /// constructor derives Version.
        /// </summary>
        public AggregateTemplateItem()
        {
        }

        private static List<int> V5;

        private static List<int> sFlow;

        public AggregateTemplateItem(TemplateType Fieldtype)
        {
            this._flowFieldType = Fieldtype;
            // The static lists are filled on the first construction and reused by every later
            // item.
            if (AggregateTemplateItem.V5 == null)
                AggregateTemplateItem.V5 = (from x in Enum.GetValues(typeof(TemplateV5Fields)).AsQueryable().OfType<TemplateV5Fields>() select Convert.ToInt32(x)).ToList<int>();
            if (AggregateTemplateItem.sFlow == null)
                AggregateTemplateItem.sFlow = (from x in Enum.GetValues(typeof(TemplateSFlowFields)).AsQueryable().OfType<TemplateSFlowFields>() select Convert.ToInt32(x)).ToList<int>();

            // The checks run in order. A TemplateV5Fields value, or 65000, 130 or 131, gets the
            // widest label. Any other value below 128 is NetFlow v9/IpFix. From 128 up,
            // TemplateSFlowFields members are sFlow and the rest IpFix, so a value of 140 found
            // only in the sFlow list gives sFlow and one found in neither list gives IpFix.
            if (AggregateTemplateItem.V5.Contains(Convert.ToInt32(this.FlowField)) || (int)this.FlowField == 65000 || (int)this.FlowField == 130 || (int)this.FlowField == 131)
            {
                this.m_Version = "NetFlow v5/NetFlow v9/IpFix";
            }
            else if ((int)this.FlowField < 128)
            {
                this.m_Version = "NetFlow v9/IpFix";
            }
            else if (AggregateTemplateItem.sFlow.Contains(Convert.ToInt32(this.FlowField)))
            {
                this.m_Version = "sFlow";
            }
            else
            {
                this.m_Version = "IpFix";
            }
        }

        public override string ToString()
        {
            return string.Format("{0} {1} ", this.Version, this.DisplayName);
        }

        public override bool Equals(object obj)
        {
            AggregateTemplateItem comparableTemplateItem = (AggregateTemplateItem)obj;
            // Compares only the field type, matching GetHashCode, so DisplayName, Version and the
            // other properties are ignored.
            return this._flowFieldType.Equals(comparableTemplateItem._flowFieldType);
        }

        public override int GetHashCode()
        {
            return this.FlowField.GetHashCode();
        }
    }
}
