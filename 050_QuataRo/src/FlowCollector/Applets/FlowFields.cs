/*
 * Builds the list of available template fields from an XML description in the executable's folder.
 * Each entry becomes an AggregateTemplateItem whose Version label is derived by its constructor.
 */
using System.Collections.Generic;
using QuataRo.Shared.Extensions;
using IPCollector;
using System.IO;
using System.Windows.Forms;
using System.Globalization;

namespace FlowCollector.Applets
{
    public class FlowFields
    {
        public static IEnumerable<AggregateTemplateItem> GetAllFields()
        {
            FieldsInfo fieldsInfo = new FieldsInfo();
            try
            {
                // Prefers a file for the current UI culture, so culture de-DE gives
                // fieldsinfo.de-DE.xml, and falls back to fieldsinfo.xml when that file is absent.
                string filaname = string.Format(Path.Combine(Application.StartupPath, "fieldsinfo.{0}.xml"), CultureInfo.CurrentUICulture.Name);
                if (!File.Exists(filaname))
                {
                    filaname = Path.Combine(Application.StartupPath, "fieldsinfo.xml");
                }
                // Any load failure is swallowed and the freshly constructed FieldsInfo is used
                // instead.
                fieldsInfo = Serializer.FromXmlFile<FieldsInfo>(fieldsInfo, filaname);
            }
            catch
            {

            }
            List<AggregateTemplateItem> lst = new List<AggregateTemplateItem>();
            foreach (FieldInfo fld in fieldsInfo.Fields)
            {
                AggregateTemplateItem item = new AggregateTemplateItem((TemplateType)fld.FlowFieldType);
                item.Description = fld.Description;
                // Code serves as both the display name and the target column; AggregationRuleType
                // is left at its default.
                item.DisplayName = fld.Code;

                item.TargetColumn = fld.Code;
                item.TargetColumnType = fld.DataType;
                lst.Add(item);
            }

            return lst;
        }
    }
}
