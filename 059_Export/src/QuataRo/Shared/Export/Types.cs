/*
 * Page settings enums for orientation and A-series paper size, which PdfWriter maps to iText page
 * sizes.
 */
using System;

namespace QuataRo.Shared.Export
{
    [Serializable]
    public enum PageOrientation
    {
        Portrait,
        Landscape
    }

    [Serializable]
    public enum PageSize
    {
        A0,
        A1,
        A2,
        A3,
        A4,
        A5,
        A6,
    }
}
