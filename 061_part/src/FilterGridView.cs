using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.ComponentModel;
using System.Drawing;

/// <summary>
/// Saved table view; color properties pair an ignored Color with an int ARGB element used by
/// XmlSerializer.
/// </summary>
[Serializable]
public class FilterGridView
{
    /// <summary>
    /// Only excluded from binary serialization; XmlSerializer still writes this public field.
    /// </summary>
    [NonSerialized] public string RelativePath;

    /// <summary>
    /// Название
    /// </summary>
    public string Name { get; set; }
    /// <summary>
    /// Разрешить выбирать строку
    /// </summary>
    public bool RowSelection { get; set; }
    /// <summary>
    /// Цвет шрифта
    /// </summary>
    [XmlIgnore] public Color ForeColor { get; set; } = SystemColors.ControlText;
    /// <summary>
    /// Цвет шрифта
    /// </summary>
    [XmlElement(ElementName = "FontColor")]
    [Browsable(false)]
    public int ForeColorValue
    {
        // A saved value reloads as the same ARGB but loses any system-color link, so theme changes
        // stop applying.
        get => ForeColor.ToArgb();
        set => ForeColor = Color.FromArgb(value);
    }
    /// <summary>
    /// Цвет фона
    /// </summary>
    [XmlIgnore] public Color BackgroundColor { get; set; } = SystemColors.Window;
    /// <summary>
    /// Цвет фона
    /// </summary>
    [XmlElement(ElementName = "BackgroundColor")]
    [Browsable(false)]
    public int BackgroundColorValue
    {
        get => BackgroundColor.ToArgb();
        set => BackgroundColor = Color.FromArgb(value);
    }
    /// <summary>
    /// Цвет альтернативного фона
    /// </summary>
    [XmlIgnore] public Color AlternateBackgroundColor { get; set; } = SystemColors.Window;
    /// <summary>
    /// Цвет альтернативного фона
    /// </summary>
    [XmlElement(ElementName = "AlternateBackgroundColor")]
    [Browsable(false)]
    public int AlternateBackgroundColorValue
    {
        get => AlternateBackgroundColor.ToArgb();
        set => AlternateBackgroundColor = Color.FromArgb(value);
    }
    /// <summary>
    /// Дата создания
    /// </summary>
    public DateTime ModificationDate { get; set; }
    /// <summary>
    /// Кто создал
    /// </summary>
    public string Owner { get; set; }
    /// <summary>
    /// Источник данных
    /// </summary>
    public string Source { get; set; }
    /// <summary>
    /// Список колонок таблицы
    /// </summary>
    public List<FilterViewField> Fields { get; set; }

    /// <summary>
    /// Список раскрашивания ячеек
    /// </summary>
    public List<ColoringData> ColoringRows { get; set; }
    /// <summary>
    /// Список ключей, добавленных в закладки
    /// </summary>
    public List<string> Bookmarks { get; set; }
    /// <summary>
    /// Список колонок сортировки
    /// </summary>
    public List<string> SortedFieldNames { get; set; }

    /// <summary>
    /// Постоянный фильтр
    /// </summary>
    public string ConstantFilter { get; set; }
    /// <summary>
    /// Unlike ConstantFilter, this has no description; both start as empty strings.
    /// </summary>
    public string Filter { get; set; }
    public int RowLimit { get; set; }
    public bool RequestHiddenFields { get; set; }
    public string FontName { get; set; }
    public float FontSize { get; set; }
    public bool UseAlternateBackColor { get; set; }
    public string ViewType { get; set; }

    /// <summary>
    /// Collections start empty rather than null so a fresh view can be filled and saved without
    /// null checks.
    /// </summary>
    public FilterGridView()
    {
        Name = string.Empty;
        RelativePath = string.Empty;
        Source = string.Empty;
        Owner = string.Empty;
        Fields = new List<FilterViewField>();
        ColoringRows = new List<ColoringData>();
        Bookmarks = new List<string>();
        SortedFieldNames = new List<string>();
        ConstantFilter = string.Empty;
        Filter = string.Empty;
        FontName = "Arial";
        FontSize = 10;
        // Local time; the property is named as a modification date while its description says
        // creation.
        ModificationDate = DateTime.Now;
        // Same text as ViewFilter's default view type.
        ViewType = "Empty";
    }

    public FilterGridView(string source, string owner)
        : this()
    {
        Source = source;
        Owner = owner;
    }

    /// <summary>
    /// The font argument is not applied; only the two colors change.
    /// </summary>
    public void SetStyle(Font textFont, Color foreColor, Color backgroundColor)
    {
        ForeColor = foreColor;
        BackgroundColor = backgroundColor;
    }
}
