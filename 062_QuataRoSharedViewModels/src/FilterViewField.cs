/*
 * Describes one grid column: FullName is the SQL expression selected, ShortName is its alias and
 * lookup key, and the rest are display, visibility, type and grouping settings. Create fills in
 * defaults, and each Set method changes one property and returns the same instance, so calls
 * chain. GetGroupFunction resolves which aggregate applies when a view is grouped, and Clone
 * copies every property into a new instance.
 */
using System.Data;

namespace QuataRo.Shared.ViewModels
{
    public class FilterViewField
    {
        /// <summary>
        /// When empty, FullDisplayName falls back to DisplayName and then to ShortName.
        /// </summary>
        private string _fullDisplayName = string.Empty;

        /// <summary>
        /// Width sentinel that Create assigns as the initial width.
        /// </summary>
        public const int AutomaticWidth = -1;

        public GroupFunction GroupFunction { get; set; }
        public SortDirection SortDirection { get; set; }
        public bool IsSortedBy { get; set; }
        /// <summary>
        /// Used as the SQL alias and matched by GROUP BY, ORDER BY, sort names and coloring rules.
        /// </summary>
        public string ShortName { get; set; }
        public string FormatTemplate { get; set; }
        public string FullName { get; set; }
        public string DisplayName { get; set; }
        public bool IsPrimaryKey { get; set; }
        public string FullDisplayName { 
            // Example: with no explicit value, an empty DisplayName and ShortName "Qty", this
            // returns "Qty".
            get
            {
                if (!string.IsNullOrEmpty(_fullDisplayName))
                {
                    return _fullDisplayName;
                }

                return !string.IsNullOrEmpty(DisplayName) ? DisplayName : ShortName;
            }
            set
            {
                _fullDisplayName = value;
            }
        }
        public bool Visible { get; set; }
        public int Width { get; set; }
        public bool AlwaysInclude { get; set; }
        public SqlDbType DataType { get; set; }
        public string ContentType { get; set; }

        /// <summary>
        /// Uses shortName for all three names. The Text type with an empty ContentType makes
        /// GetGroupFunction yield Min unless a function is set.
        /// </summary>
        public static FilterViewField Create(string shortName)
        {
            return new FilterViewField
            {
                ShortName = shortName,
                FullName = shortName,
                DisplayName = shortName,
                Visible = true,
                Width = AutomaticWidth,
                DataType = SqlDbType.Text,
                ContentType = string.Empty,
                FormatTemplate = string.Empty
            };
        }

        /// <summary>
        /// Mutates this instance, e.g. Create("Total").SetFullName("Price * Qty").Hide().
        /// </summary>
        public FilterViewField SetFullName(string fullName)
        {
            FullName = fullName;
            return this;
        }


        public FilterViewField SetDisplayName(string displayName)
        {
            DisplayName = displayName;
            return this;
        }

        public FilterViewField SetFullDisplayName(string displayName)
        {
            FullDisplayName = displayName;
            return this;
        }

        public FilterViewField SetVisible(bool visible)
        {
            Visible = visible;
            return this;
        }

        /// <summary>
        /// Same as SetVisible(false).
        /// </summary>
        public FilterViewField Hide()
        {
            Visible = false;
            return this;
        }

        public FilterViewField SetWidth(int width)
        {
            Width = width;
            return this;
        }

        public FilterViewField SetDataType(SqlDbType dataType)
        {
            DataType = dataType;
            return this;
        }

        public FilterViewField SetContentType(string contentType)
        {
            ContentType = contentType;
            return this;
        }

        public FilterViewField SetFormatTemplate(string formatTemplate)
        {
            FormatTemplate = formatTemplate;
            return this;
        }

        /// <summary>
        /// Keeps the field in the SELECT list even while it is hidden.
        /// </summary>
        public FilterViewField SetAlwaysInclude()
        {
            AlwaysInclude = true;
            return this;
        }

        public FilterViewField SetPrimaryKey()
        {
            IsPrimaryKey = true;
            return this;
        }

        public FilterViewField SetGroupFunction(GroupFunction function)
        {
            GroupFunction = function;
            return this;
        }

        /// <summary>
        /// Returns the aggregate that GetSelectSqlPart wraps the column in.
        /// </summary>
        public GroupFunction GetGroupFunction()
        {
            GroupFunction result = GroupFunction.Default;

            // An explicit choice, including Grouped, wins over the type-based default.
            if (GroupFunction != GroupFunction.Default)
            {
                return GroupFunction;
            }

            // With no ContentType, the listed text, date, time, bit and similar types get MIN, and
            // every other type, such as Int or Decimal, gets AVG. Any ContentType gives COUNT.
            if (string.IsNullOrEmpty(ContentType))
            {
                switch (DataType)
                {
                    case SqlDbType.Bit:
                    case SqlDbType.Char:
                    case SqlDbType.DateTime:
                    case SqlDbType.Image:
                    case SqlDbType.NChar:
                    case SqlDbType.NText:
                    case SqlDbType.NVarChar:
                    case SqlDbType.UniqueIdentifier:
                    case SqlDbType.SmallDateTime:
                    case SqlDbType.Text:
                    case SqlDbType.Timestamp:
                    case SqlDbType.VarChar:
                    case SqlDbType.Variant:
                    case SqlDbType.Xml:
                    case SqlDbType.Udt:
                    case SqlDbType.Structured:
                    case SqlDbType.Date:
                    case SqlDbType.Time:
                    case SqlDbType.DateTime2:
                    case SqlDbType.DateTimeOffset:
                        result = GroupFunction.Min;
                        break;

                    default:
                        result = GroupFunction.Avg;
                        break;
                }
            }
            else
            {
                result = GroupFunction.Count;
            }

            return result;
        }

        /// <summary>
        /// FullDisplayName is read through its getter, so a fallback name becomes an explicit value
        /// in the copy and no longer follows later DisplayName changes.
        /// </summary>
        public object Clone()
        {
            return new FilterViewField
            {
                AlwaysInclude = AlwaysInclude,
                ContentType = ContentType,
                DataType = DataType,
                DisplayName = DisplayName,
                FormatTemplate = FormatTemplate,
                FullDisplayName = FullDisplayName,
                FullName = FullName,
                GroupFunction = GroupFunction,
                IsPrimaryKey = IsPrimaryKey,
                IsSortedBy = IsSortedBy,
                ShortName = ShortName,
                SortDirection = SortDirection,
                Visible = Visible,
                Width = Width
            };
        }
    }
}
