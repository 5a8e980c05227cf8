/*
 * Defines a row-coloring rule: the colors to apply, the column it tests by short name, a
 * comparison Condition and a value. GetSelectSqlPart always selects any field that a rule names.
 */
namespace QuataRo.Shared.ViewModels
{
    public enum Condition
    {
        Equal,
        More,
        MoreOrEqual,
        Less,
        LessOrEqual,
        NotEqual,
        Like
    }

    public class ColoringData
    {
        public string BackgroundColor { get; set; } = string.Empty;
        public string ForeColor { get; set; } = string.Empty;
        public string ColumnShortName { get; set; } = string.Empty;
        public Condition Operator { get; set; }
        public string Value { get; set; } = string.Empty;
    }
}
