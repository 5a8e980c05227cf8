/*
 * Column sort order; Asc, as the first value, is the default.
 */
using System;

[Serializable]
public enum SortDirection
{
    Asc,
    Desc
}
