using System;
using System.Drawing;

[Serializable]
public class SerializableFont
{
    /// <summary>
    /// Название
    /// </summary>
    public string FontFamily { get; set; }

    /// <summary>
    /// Единицы измерения
    /// </summary>
    public GraphicsUnit GraphicsUnit { get; set; }

    /// <summary>
    /// Размер
    /// </summary>
    public float Size { get; set; }

    /// <summary>
    /// Стиль
    /// </summary>
    public FontStyle Style { get; set; }

    public SerializableFont()
    {}

    public SerializableFont(Font font)
    {
        // Stores only the family name; the Font constructor looks it up again when rebuilt.
        FontFamily    = font.FontFamily.Name;
        GraphicsUnit = font.Unit;
        Size      = font.Size;
        Style    = font.Style;
    }

    /// <summary>
    /// Получить сериализуемый шрифт из обычного
    /// </summary>
    /// <param name="font">Обычный шрифт</param>
    /// <returns>Сериализуемый шрифт</returns>
    public static SerializableFont FromFont(Font font)
    {
        // A null font gives null instead of throwing in the constructor.
        return font != null ? new SerializableFont(font) : null;
    }

    /// <summary>
    /// Получить шрифт
    /// </summary>
    /// <returns>Шрифт</returns>
    public Font ToFont()
    {
        // Needs FontFamily set; a default-constructed instance has a null name and size zero.
        return new Font(FontFamily, Size, Style, GraphicsUnit);
    }
}
