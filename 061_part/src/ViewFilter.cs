/*
 * A named saved filter with an owner, a change date and a view type. Every constructor first runs
 * the parameterless one, so strings start empty, ViewType starts as "Empty" and ChangeDate starts
 * as the local time.
 */
using System;

public class ViewFilter
{
    /// <summary>
    /// The same "Empty" literal that FilterGridView uses as its default ViewType.
    /// </summary>
    private const string NormalViewType = "Empty";

    /// <summary>
    /// Название
    /// </summary>
    public string Name { get; set; }
    /// <summary>
    /// Фильтр
    /// </summary>
    public string Filter { get; set; }
    /// <summary>
    /// Владелец
    /// </summary>
    public string Owner { get; set; }
    /// <summary>
    /// дата изминения
    /// </summary>
    public DateTime? ChangeDate { get; set; }
    /// <summary>
    /// Тип преставления доступных данных
    /// </summary>
    public string ViewType { get; set; }

    public ViewFilter()
    {
        Name = string.Empty;
        ChangeDate = DateTime.Now;
        ViewType = NormalViewType;
        Filter = string.Empty;
        Owner = string.Empty;
    }

    public ViewFilter(string name, string type)
        : this()
    {
        // Filter and Owner keep the empty defaults set by this().
        Name = name;
        ViewType = type;
    }

    public ViewFilter(string name, string filter, string view, string owner)
        : this()
    {
        Name = name;
        Filter = filter;
        ViewType = view;
        Owner = owner;
        // Stamps the local time again, a moment after this() has already set it.
        ChangeDate = DateTime.Now;
    }
}
