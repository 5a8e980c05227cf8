/*
 * Holds one cell coloring rule: a column short name, a comparison operator, a value, and
 * background and font colors. The colors are skipped by XML and stored instead through integer
 * ARGB properties that are hidden from property grids.
 */
using System.Xml.Serialization;
using System.ComponentModel;
using System.Drawing;

[System.Serializable]
public class ColoringData
{
    public string ColumnShortName { get; set; }
    public Condition Operator { get; set; }
    public string Value { get; set; }
    [XmlIgnore] public Color BackgroundColor { get; set; }

    [XmlElement(ElementName = "BackgroundColor")]
    [Browsable(false)]
    public int BackgroundColorValue
    {
        // ToArgb and FromArgb round-trip only the ARGB value, so a named color comes back as an
        // unnamed one.
        get => BackgroundColor.ToArgb();
        set => BackgroundColor = Color.FromArgb(value);
    }

    [XmlIgnore]
    public Color FontColor { get; set; }

    [XmlElement(ElementName = "FontColor")]
    [Browsable(false)]
    public int ForeColorValue
    {
        get => FontColor.ToArgb();
        set => FontColor = Color.FromArgb(value);
    }

    public ColoringData()
    { }
}
