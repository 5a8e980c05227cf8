using System;
using System.Data;

/// <summary>
/// Описание колонки таблицы
/// </summary>
[Serializable]
public class FilterViewField
{
    /// <summary>
    /// Width value that asks for automatic sizing; Create uses it for every new column.
    /// </summary>
    public const int AutomaticWidth = -1;

    private string _fullDisplayName = string.Empty;

    /// <summary>
    /// Группирующая функция
    /// </summary>
    public GroupFunction GroupFunction { get; set; }
    /// <summary>
    /// Порядок сортировки
    /// </summary>
    public SortDirection SortDirection { get; set; }
    /// <summary>
    /// Является ли колонка сортирующей
    /// </summary>
    public bool IsSortedBy { get; set; }
    /// <summary>
    /// Короткое имя
    /// </summary>
    public string ShortName { get; set; }
    /// <summary>
    /// Шаблон форматирования
    /// </summary>
    public string FormatTemplate { get; set; }
    /// <summary>
    /// Полное имя
    /// </summary>
    public string FullName { get; set; }
    /// <summary>
    /// Отображаемое имя в заголовке колонки
    /// </summary>
    public string DisplayName { get; set; }
    /// <summary>
    /// Является ли колонка ключом?
    /// </summary>
    public bool IsPrimaryKey { get; set; }
    /// <summary>
    /// Полнное отображаемое имя
    /// </summary>
    public string FullDisplayName
    {
        // Falls back to DisplayName, then ShortName, when the stored value is null or empty.
        get => !string.IsNullOrEmpty(this._fullDisplayName) ? this._fullDisplayName : (!string.IsNullOrEmpty(this.DisplayName) ? this.DisplayName : this.ShortName);
        // Setting null or empty restores the fallback rather than clearing the name.
        set => this._fullDisplayName = value;
    }
    /// <summary>
    /// Видимая?
    /// </summary>
    public bool Visible { get; set; }
    /// <summary>
    /// Ширина
    /// </summary>
    public int Width { get; set; }
    /// <summary>
    /// Всегда включить при выполнении запроса?
    /// </summary>
    public bool AlwaysInclude { get; set; }
    public SqlDbType DataType { get; set; }
    public string ContentType { get; set; }

    /// <summary>
    /// Создать новое поле
    /// </summary>
    public static FilterViewField Create(string shortName)
    {
        // Every name starts as the short name and the type as Text, so GetGroupFunction yields Min
        // until changed.
        return new FilterViewField()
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
    /// Установить полное имя колонки таблицы
    /// </summary>
    /// <returns>Измененную колонку</returns>
    public FilterViewField SetFullName(string fullName)
    {
        FullName = fullName;

        return this;
    }

    /// <summary>
    /// Установить отображаемое имя колонки таблицы
    /// </summary>
    /// <returns>Измененную колонку</returns>
    public FilterViewField SetDisplayName(string displayName)
    {
        DisplayName = displayName;

        return this;
    }

    /// <summary>
    /// Установить полное отображаемое имя колонки таблицы
    /// </summary>
    /// <returns>Измененную колонку</returns>
    public FilterViewField SetFullDisplayName(string displayName)
    {
        FullDisplayName = displayName;

        return this;
    }

    /// <summary>
    /// Установить отображение колонку в таблице
    /// </summary>
    /// <returns>Измененную колонку</returns>
    public FilterViewField SetVisible(bool visible)
    {
        Visible = visible;

        return this;
    }

    /// <summary>
    /// Установить скрытие колонки в таблице
    /// </summary>
    /// <returns>Измененную колонку</returns>
    public FilterViewField Hide()
    {
        Visible = false;

        return this;
    }

    /// <summary>
    /// Установить ширину колонки таблицы
    /// </summary>
    /// <returns>Измененную колонку</returns>
    public FilterViewField SetWidth(int width)
    {
        Width = width;

        return this;
    }

    /// <summary>
    /// Установить тип данных колонки
    /// </summary>
    /// <returns>Измененную колонку</returns>
    public FilterViewField SetDataType(SqlDbType dataType)
    {
        DataType = dataType;

        return this;
    }

    /// <summary>
    /// Установить Content Type
    /// </summary>
    /// <returns>Измененную колонку</returns>
    public FilterViewField SetContentType(string contentType)
    {
        ContentType = contentType;

        return this;
    }

    /// <summary>
    /// Установить шаблон форматирования
    /// </summary>
    /// <returns>Измененную колонку</returns>
    public FilterViewField SetFormatTemplate(string formatTemplate)
    {
        FormatTemplate = formatTemplate;

        return this;
    }

    /// <summary>
    /// Установить всегда добавлять в запрос
    /// </summary>
    /// <returns>Измененную колонку</returns>
    public FilterViewField SetAlwaysInclude()
    {
        AlwaysInclude = true;

        return this;
    }

    /// <summary>
    /// Установить колонку ключом
    /// </summary>
    /// <returns>Измененную колонку</returns>
    public FilterViewField SetPrimaryKey()
    {
        IsPrimaryKey = true;

        return this;
    }

    /// <summary>
    /// Установить тип группирующей функции
    /// </summary>
    /// <param name="function">Тип группирующей функции</param>
    /// <returns>Измененную колонку</returns>
    public FilterViewField SetGroupFunction(GroupFunction function)
    {
        this.GroupFunction = function;

        return this;
    }

    /// <summary>
    /// Returns the explicit function, or picks one from the column's types when it is Default.
    /// </summary>
    public GroupFunction GetGroupFunction()
    {
        GroupFunction groupFunction = GroupFunction.Default;
        // Any explicit choice, including Grouped, wins over the type-based choice.
        if (this.GroupFunction != GroupFunction.Default)
            return this.GroupFunction;
        // A non-empty ContentType forces Count regardless of DataType.
        if (string.IsNullOrEmpty(this.ContentType))
        {
            switch (this.DataType)
            {
                // Text, date, binary and other non-numeric types fall back to Min, which works
                // where averaging does not.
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
                    groupFunction = GroupFunction.Min;
                    break;
                default:
                    // Remaining types, the numeric ones such as Int or Decimal, average by
                    // default.
                    groupFunction = GroupFunction.Avg;
                    break;
            }
        }
        else
            groupFunction = GroupFunction.Count;
        return groupFunction;
    }

    /// <summary>
    /// Сделать клон колонки
    /// </summary>
    /// <returns>Колонку</returns>
    public object Clone()
    {
        // Copies the computed FullDisplayName, so an empty stored value in the source becomes an
        // explicit one in the clone.
        return new FilterViewField()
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
