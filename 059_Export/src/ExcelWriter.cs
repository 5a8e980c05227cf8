/*
 * Writes the export table to an .xlsx workbook through EPPlus. Save fixes the extension, fills one
 * worksheet with a bold, auto-filtered header row and then the data rows, and reports the outcome
 * through SaveFinished. Only visible source columns are written, packed left to right from
 * worksheet column 1, so a source index and its worksheet column differ once a column is hidden.
 * Data rows start at worksheet row 2. Cancel is checked for every cell, and a cancelled save
 * reports failure instead of saving.
 */
using System;
using System.IO;
using System.Globalization;
using System.Reflection;
using OfficeOpenXml;
using OfficeOpenXml.Style;
using System.Drawing;

public class ExcelWriter : TariscopeExportBase
{
	protected override string DefaultExtension => ".xlsx";

	public ExcelWriter(ITariscopeExportTable table) : base(table)
	{
	}

	public override void Save(string path)
	{
		try
		{
			// Appends .xlsx when the path has another extension, so path now names the file that
			// the catch block deletes.
			ValidateExtension(ref path);

			using (ExcelPackage excel = new ExcelPackage())
			{
				ExcelWorksheet ws = excel.Workbook.Worksheets.Add("Tariscope Export");

				SetTableHead(ws);
				SetTable(ws);

				// SetTable returns early on cancellation without throwing; this throw sends
				// control to the catch so the workbook is never saved.
				if(_cancelled)
				{
					throw new OperationCanceledException();
				}

				ws.View.ShowGridLines = false;

				excel.Workbook.Properties.Author = "Tariscope billing system";
				excel.Workbook.Properties.Company = "QuataRo";
				excel.Workbook.Properties.SetCustomPropertyValue("AssemblyName", "Tariscope");

				excel.SaveAs(new FileInfo(path));
			}

			OnSaveFinished(new SaveEventArgs(true));
		}
		catch(Exception)
		{
			// Any failure, cancellation included, removes whatever exists at path; File.Delete
			// does nothing when the file is absent.
			File.Delete(path);

			OnSaveFinished(new SaveEventArgs(false));
		}
	}

	private void SetTableHead(ExcelWorksheet ws)
	{
		ws.Row(1).Height = _table.GetColumnHeadersHeight();
		int lastVisiblePos = 0;

		// j walks source columns, while i counts worksheet columns and advances only for visible
		// ones.
		int j = 0, i = 1;
		for(; j < _table.ColumnsCount; j++)
		{
			if(_table.GetColumnVisible(j))
			{
				ExcelColumn wsCol = ws.Column(i);
				ExcelRange wsCell = ws.Cells[1, i];

				wsCell.Value = _table.GetColumnName(j);

				// Row -1 is passed to get the style for a header cell.
				ExportStyle style = _table.GetCellStyle(-1, j);

				// Converts the table's column width to Excel width units: subtract 12, divide by
				// 7, add 1, so 82 gives (82 - 12) / 7 + 1 = 11.
				wsCol.Width = (_table.GetColumnWidth(j) - 12) / 7.0 + 1;
				// The header fill is forced to light gray whatever back color the table style
				// holds.
				style.BackColor = Color.LightGray;

				SetCellStyle(wsCell, style);
				i++;
			}
		}

		// lastVisiblePos ends as the count of visible columns; for example, 5 columns with 2
		// hidden gives 3, so the filter and bold span A1:C1.
		for(int k = 0; k < _table.ColumnsCount; k++)
		{
			if(_table.GetColumnVisible(k))
			{
				lastVisiblePos++;
			}
		}

		ws.Cells[1, 1, 1, lastVisiblePos].AutoFilter = true;
		ws.Cells[1, 1, 1, lastVisiblePos].Style.Font.Bold = true;
	}

	private void SetTable(ExcelWorksheet ws)
	{
		DateTime date = DateTime.Now;

		for(int i = 0; i < _table.RowsCount; i++)
		{
			// Raises Progress with row i when enough time has passed since the last report,
			// updating date.
			ShowProgressTimer(ref date, i);

			// Source row i goes to worksheet row i + 2 because row 1 holds the header.
			ws.Row(i + 2).Height = _table.GetRowHeight(i);

			for(int j = 0, k = 1; j < _table.ColumnsCount; j++)
			{
				if(_cancelled)
				{
					OnSaveFinished(new SaveEventArgs(false));
					return;
				}

				if(_table.GetColumnVisible(j))
				{
					ExcelRange cell = ws.Cells[i + 2, k];

					cell.Value = CellStyle.GetValue(_table.GetCellText(i, j), _table.GetCellType(i, j));

					// A date at exactly midnight shows only the current culture's short date
					// pattern; any other time appends the long time pattern, so 5 Mar 14:30 shows
					// date and time.
					if(cell.Value is DateTime)
					{
						DateTime d = (DateTime)cell.Value;
						if(d.Hour == 0 && d.Minute == 0 && d.Second == 0)
						{
							cell.Style.Numberformat.Format = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern;
						}
						else
						{
							cell.Style.Numberformat.Format = 
								CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern + " " + 
								CultureInfo.CurrentCulture.DateTimeFormat.LongTimePattern;
						}
					}

					else if(cell.Value is int)
					{
						// Only int gets the integer format here; short and long values keep the
						// cell's default format.
						cell.Style.Numberformat.Format = "0";
					}
					else if(cell.Value is double || cell.Value is float || cell.Value is decimal)
					{
						// Floating and decimal values show two decimals, so 3.14159 displays as
						// 3.14 while the cell keeps the full value.
						cell.Style.Numberformat.Format = "0.00";
					}
					else if(cell.Value is bool)
					{
						cell.Style.Numberformat.Format = "BOOLEAN";
					}

					SetCellStyle(cell, _table.GetCellStyle(i, j));
					k++;
				}
			}
		}
	}

	private void SetCellStyle(ExcelRange cell, ExportStyle style)
	{
		// Every cell gets a thin border on all sides and a solid fill, which stand in for the
		// gridlines hidden in Save.
		cell.Style.Font.SetFromFont(style.Font);

		cell.Style.Border.BorderAround(ExcelBorderStyle.Thin);
		cell.Style.Fill.PatternType = ExcelFillStyle.Solid;

		cell.Style.Fill.BackgroundColor.SetColor(style.BackColor);
		cell.Style.Font.Color.SetColor(style.ForeColor);

		cell.Style.VerticalAlignment = ConvertAlignmentV(style.VerticalAlignment);
		cell.Style.HorizontalAlignment = ConvertAlignmentH(style.HorizontalAlignment);
	}

	/// <summary>
	/// Any value other than Center, Left or Right maps to Distributed.
	/// </summary>
	private ExcelHorizontalAlignment ConvertAlignmentH(CellAlignmentHorizontal alignment)
	{
		switch(alignment)
		{
			case CellAlignmentHorizontal.Center: return ExcelHorizontalAlignment.Center;
			case CellAlignmentHorizontal.Left:   return ExcelHorizontalAlignment.Left;
			case CellAlignmentHorizontal.Right:  return ExcelHorizontalAlignment.Right;
			default:                             return ExcelHorizontalAlignment.Distributed;
		}
	}

	/// <summary>
	/// Middle maps to EPPlus Center, and any unlisted value maps to Distributed.
	/// </summary>
	private ExcelVerticalAlignment ConvertAlignmentV(CellAlignmentVertical alignment)
	{
		switch(alignment)
		{
			case CellAlignmentVertical.Bottom: return ExcelVerticalAlignment.Bottom;
			case CellAlignmentVertical.Middle: return ExcelVerticalAlignment.Center;
			case CellAlignmentVertical.Top:    return ExcelVerticalAlignment.Top;
			default:                           return ExcelVerticalAlignment.Distributed;
		}
	}
}
