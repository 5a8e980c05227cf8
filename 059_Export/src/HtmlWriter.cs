/*
 * Writes the export table as one HTML page. Save first collects CSS rules for table, td/th and
 * td.td into _htmlClasses, then GetTable streams the table markup row by row into a temporary
 * file. Only after that succeeds is the target written: the head with the style block, the temp
 * file copied in as raw bytes, then the closing tags. Each cell repeats only the style properties
 * that differ from the table style, so the table rule carries the defaults. On cancellation
 * GetTable returns null, and Save deletes the output and reports failure.
 */
using System;
using System.Text;
using System.IO;
using System.Linq;
using System.Drawing;
using System.Collections.Generic;
using System.Web;

public class HtmlWriter : TariscopeExportBase
{
	private List<HtmlClass> _htmlClasses;

	protected override string DefaultExtension => ".html";

	#region PUBLIC

	public HtmlWriter(ITariscopeExportTable table) : base(table)
	{
		_htmlClasses = new List<HtmlClass>();
	}

	public override void Save(string path)
	{
		try
		{
			ValidateExtension(ref path);

			// These three calls must run before the head is built, because the style block is
			// assembled from _htmlClasses.
			TableStyle();
			TdThStyle();
			TdClassStyle();

			string tablePath = GetTable();
			if(tablePath == null)
			{
				throw new OperationCanceledException();
			}

			// FileMode.Create truncates any existing file at path.
			using(StreamWriter file = new StreamWriter(new FileStream(path, FileMode.Create), Encoding))
			{
				StringBuilder head = new StringBuilder(Head());

				foreach(HtmlClass item in _htmlClasses)
				{
					head.Append(item.ToString());
				}

				head.Append(HeadEnd());
				head.Append("<body>\n");

				file.Write(head);
				// Flushing pushes the buffered head into the stream before raw bytes are copied
				// into BaseStream; without it, the table bytes would land ahead of the head.
				file.Flush();

				// The copied table bytes are always UTF-8, whatever Encoding holds.
				using(FileStream fileStream = File.Open(tablePath, FileMode.Open))
				{
					fileStream.CopyTo(file.BaseStream);
				}

				File.Delete(tablePath);

				head.Clear();
				head.Append("</body>\n</html>");

				file.Write(head);

				file.Flush();
				file.Close();

				OnSaveFinished(new SaveEventArgs(true));
			}
		}
		catch(Exception)
		{
			File.Delete(path);

			OnSaveFinished(new SaveEventArgs(false));
		}
	}

	private string Head()
	{
		return
@"<!DOCTYPE html>
<html>
<head>
<meta http-equiv=""Content-Type"" content=""text/html;charset=utf-8"">
<meta name=""Generator"" content=""QuataRo HTML Generator"">
<title></title>
<style type=""text/css"">
";
	}

	private string HeadEnd()
	{
		return
@"</style>
</head>
";
	}

	private void TableStyle()
	{
		string tableBody;
		string className = "table";

		ExportStyle style = _table.GetTableStyle();
		StringBuilder resultBuilder = new StringBuilder("{\n");

		// For a table style in Arial 10pt, this builds a body such as "{ border-width: 1pt;
		// border-collapse: collapse; ... font-size: 10pt; ...}", which HtmlClass prefixes with
		// "table".
		resultBuilder.Append($"\t{HtmlStyle.BORDER_WIDTH} {1}pt;\n");
		resultBuilder.Append($"\t{HtmlStyle.BORDER_COLLAPSE} {"collapse"};\n");
		resultBuilder.Append($"\t{HtmlStyle.BORDER_COLOR} {GetHexColor(Color.Black)};\n");
		resultBuilder.Append($"\t{HtmlStyle.FONT_FAMILY} {style.Font.FontFamily.Name};\n");
		resultBuilder.Append($"\t{HtmlStyle.FONT_SIZE} {(int)style.Font.Size}pt;\n");
		resultBuilder.Append($"\t{HtmlStyle.FONT_COLOR} \"{GetHexColor(style.ForeColor)}\";\n");
		resultBuilder.Append($"\t{GetTextAlling(style.HorizontalAlignment)}\n");
		resultBuilder.Append($"}}\n");

		tableBody = resultBuilder.ToString();

		_htmlClasses.Add(new HtmlClass(className, tableBody));
	}

	private void TdThStyle()
	{
		string classBody = 
@"{
	border: 1pt solid black;
}
";
		HtmlClass item = new HtmlClass("td", classBody);
		// Adding th makes the rule's selector "td,th".
		item.Names.Add("th");

		_htmlClasses.Add(item);
	}

	private void TdClassStyle()
	{
		string classBody =
@"{
	text-align:justify;
 	white-space:nowrap;
 	overflow:hidden;
 	text-overflow: ellipsis;
}
";
		// Matches the class="td" that ColumnStyle puts on every cell, header cells included.
		HtmlClass item = new HtmlClass("td.td", classBody);
		
		_htmlClasses.Add(item);
	}

	private string GetTable()
	{
		// GetTempFileName creates an empty file; FileMode.Create below overwrites it.
		string tmpFile = Path.GetTempFileName();

		using(FileStream file = new FileStream(tmpFile, FileMode.Create))
		{
			DateTime date = DateTime.Now;
			// Header cells follow the opening table tag directly. Each row is encoded and written
			// separately so the whole table never sits in memory. GetBytes emits no byte-order
			// mark.
			byte[] headBuffer = 
				new UTF8Encoding(true).GetBytes(
					$"<table class=\"table\" style=\"table-layout:fixed; width:30px;\">\n" +
					$"{CreateTableHead()}"
				);

			file.Write(headBuffer, 0, headBuffer.Count());

			for(int i = 0; i < _table.RowsCount; i++)
			{
				// Null tells Save that the export was cancelled.
				if(_cancelled)
				{
					return null;
				}

				ShowProgressTimer(ref date, i);

				StringBuilder bodyRowBuilder =
					new StringBuilder(
						$"{CreateRow(i)}\n"
					);

				// Hidden columns are skipped here just as in CreateTableHead, so body and header
				// cells line up.
				for(int j = 0; j < _table.ColumnsCount; j++)
				{
					if(_table.GetColumnVisible(j))
					{
						bodyRowBuilder.Append(
							$"\t{CreateCell(i, j)}"
						);
					}
				}

				bodyRowBuilder.Append($"</tr>\n");

				byte[] bodyRowBuffer = new UTF8Encoding(true).GetBytes(bodyRowBuilder.ToString());
				file.Write(bodyRowBuffer, 0, bodyRowBuffer.Count());
			}

			byte[] endBuffer = 
				new UTF8Encoding(true).GetBytes("</table>\n");

			file.Write(endBuffer, 0, endBuffer.Count());
		}

		return tmpFile;
	}

	private string CreateTableHead()
	{
		StringBuilder result = new StringBuilder();

		for(int i = 0; i < _table.ColumnsCount; i++)
		{
			if(_table.GetColumnVisible(i))
			{
				result.Append(CreateColumn(i));
			}
		}

		return result.ToString();
	}
	#endregion

	#region PRIVATE

	private string CreateCell(int row, int column)
	{
		// A null cell text throws at value.ToString, and Save's catch turns that into a failed
		// save.
		string value = _table.GetCellText(row, column);
		ExportStyle cellStyle = _table.GetCellStyle(row, column);

		return $"{ColumnStyle(cellStyle)}{ReplaceHtmlSymbols(value.ToString())}</td>\n";
	}

	private string ReplaceHtmlSymbols(string value)
	{
		// HtmlEncode escapes markup characters, so "a<b & c" becomes "a&lt;b &amp; c".
		return HttpUtility.HtmlEncode(value);
	}

	private string CreateColumn(int column)
	{
		// Row -1 requests the header style, and its fill is forced to light gray.
		ExportStyle columnStyle = _table.GetCellStyle(-1, column);
		columnStyle.BackColor = Color.LightGray;

		StringBuilder result = new StringBuilder(ColumnStyle(columnStyle, column));

		result.Append(ReplaceHtmlSymbols(_table.GetColumnName(column)));
		result.Append("</td>\n");

		return result.ToString();
	}

	/// <summary>
	/// Builds an opening td tag whose inline style lists only what differs from the table style,
	/// plus a width when a column is given, which only header cells pass. Empty colors are skipped.
	/// Example: a bold cell in the table font with a red fore color yields &lt;td class="td"
	/// style="color: #FF0000;font-weight: bold;"&gt;.
	/// </summary>
	private string ColumnStyle(ExportStyle style, int column = -1)
	{
		ExportStyle tableStyle = _table.GetTableStyle();

		StringBuilder builder = new StringBuilder("<td class=\"td\" style=\"");

		if(column != -1)
		{
			// The raw column width from the table is written in points, unlike the scaled width in
			// the Excel export.
			builder.AppendFormat("{0} {1}pt;", HtmlStyle.WIDTH, _table.GetColumnWidth(column));
		}

		if(style.Font.FontFamily.Name != tableStyle.Font.FontFamily.Name)
		{
			builder.AppendFormat("{0} {1};", HtmlStyle.FONT_FAMILY, style.Font.FontFamily.Name);
		}

		if(style.Font.Size != tableStyle.Font.Size)
		{
			builder.Append($"{HtmlStyle.FONT_SIZE} {(int)style.Font.Size}pt;");
		}

		if(style.ForeColor != tableStyle.ForeColor && style.ForeColor != Color.Empty)
		{
			builder.Append($"{HtmlStyle.COLOR} {GetHexColor(style.ForeColor)};");
		}

		if(style.BackColor != tableStyle.BackColor && style.BackColor != Color.Empty)
		{
			builder.Append($"{HtmlStyle.BACKGROUND_COLOR} {GetHexColor(style.BackColor)};");
		}

		if(style.HorizontalAlignment != tableStyle.HorizontalAlignment)
		{
			builder.Append(GetTextAlling(style.HorizontalAlignment));
		}

		if(style.Font.Bold)
		{
			builder.Append($"font-weight: bold;");
		}

		if(style.Font.Italic)
		{
			builder.Append($"font-style: italic;");
		}

		if(style.Font.Underline)
		{
			builder.Append($"text-decoration: underline;");
		}

		if(style.Font.Strikeout)
		{
			builder.Append($"text-decoration:line-through");
		}

		builder.Append($"\">");

		return builder.ToString();
	}

	private string CreateRow(int row)
	{
		// Row height is written in points.
		return $"<tr style=\"{HtmlStyle.HEIGHT} {_table.GetRowHeight(row)}pt; line-height: 0.01em;\">";
	}

	/// <summary>
	/// Values other than Left, Center and Right yield an empty string, so no text-align is written.
	/// </summary>
	private string GetTextAlling(CellAlignmentHorizontal alignment)
	{
		switch(alignment)
		{
			case CellAlignmentHorizontal.Left:   return $"{HtmlStyle.TEXT_ALIGN} {"left"};";
			case CellAlignmentHorizontal.Center: return $"{HtmlStyle.TEXT_ALIGN} {"center"};";
			case CellAlignmentHorizontal.Right:  return $"{HtmlStyle.TEXT_ALIGN} {"right"};";
		}

		return string.Empty;
	}

	private string GetHexColor(Color color)
	{
		// Alpha is dropped, so Color.Orange (255, 165, 0) gives #FFA500.
		return "#" + color.R.ToString("X2") + color.G.ToString("X2") + color.B.ToString("X2");
	}

	private string GetHTMLColor(int ole)
	{
		// OLE colors store red in the low byte, so 255 converts to #FF0000.
		return GetHexColor(ColorTranslator.FromOle(ole));
	}
	#endregion
}

/// <summary>
/// A CSS rule: Names are joined by commas to form the selector, and Body, which must carry its own
/// braces, follows directly.
/// </summary>
public class HtmlClass
{
	public List<string> Names { get; set; }
	public string Body { get; set; }

	public HtmlClass(string name, string body)
	{
		Names = new List<string> { name };
		Body = body;
	}

	public override string ToString()
	{
		StringBuilder builder = new StringBuilder();

		foreach(string name in Names)
		{
			builder.Append($"{name},");
		}

		// Drops the trailing comma; if Names were emptied, Length would become -1 and throw.
		builder.Length -= 1;
		builder.Append(Body);

		return builder.ToString();
	}
}

/// <summary>
/// CSS property prefixes that each end in a colon, so callers append a space and the value;
/// FONT_COLOR ends in an equals sign instead.
/// </summary>
public class HtmlStyle
{
	public static readonly string WIDTH = "width:";
	public static readonly string HEIGHT = "height:";
	public static readonly string FONT_WEIGHT = "font-weight:";
	public static readonly string FONT_SIZE = "font-size:";
	public static readonly string FONT_FAMILY = "font-family:";
	public static readonly string FONT_COLOR = "font color=";
	public static readonly string TEXT_OVERFLOW = "text-overflow:";
	public static readonly string TEXT_ALIGN = "text-align:";
	public static readonly string BORDER_WIDTH = "border-width:";
	public static readonly string BORDER_SPACING = "border-spacing:";
	public static readonly string BORDER_COLOR = "border-color:";
	public static readonly string TABLE_LAYOUT = "table-layout:";
	public static readonly string BACKGROUND_COLOR = "background-color:";
	public static readonly string COLOR = "color:";
	public static readonly string MARGIN = "margin:";
	public static readonly string PADDING = "padding:";
	public static readonly string OVERFLOW = "overflow:";
	public static readonly string WHITE_SPACE = "white-space:";
	public static readonly string BORDER_COLLAPSE = "border-collapse:";
	public static readonly string BORDER = "border:";
	public static readonly string VERTICAL_ALIGN = "vertical-align:";
	public static readonly string ALIGN = "align:";
}
