/*
 * Turns a cell's text into a typed value for the spreadsheet. If the requested type is one of the
 * handled numeric, date or boolean types and the text parses under the current culture, the parsed
 * value is returned; otherwise the original text comes back unchanged.
 */
using System;
using OfficeOpenXml;
using OfficeOpenXml.Style;

public class CellStyle
{
	/// <summary>
	/// A null type or string returns the text as is, and any unlisted type, such as byte, also
	/// falls through to the text. For example, "12" with typeof(int) gives the boxed int 12, while
	/// "12a" gives the string "12a".
	/// </summary>
	public static object GetValue(string text, Type type)
	{
		if(type == null || type == typeof(string))
		{
			return text;
		}

		if(type == typeof(short))
		{
			if(short.TryParse(text, out short result))
			{
				return result;
			}

			return text;
		}

		if(type == typeof(int))
		{
			if(int.TryParse(text, out int result))
			{
				return result;
			}

			return text;
		}

		if(type == typeof(long))
		{
			if(long.TryParse(text, out long result))
			{
				return result;
			}

			return text;
		}

		if(type == typeof(decimal))
		{
			if(decimal.TryParse(text, out decimal result))
			{
				return result;
			}

			return text;
		}

		if(type == typeof(float))
		{
			if(float.TryParse(text, out float result))
			{
				return result;
			}

			return text;
		}

		if(type == typeof(double))
		{
			if(double.TryParse(text, out double result))
			{
				return result;
			}

			return text;
		}

		if(type == typeof(DateTime))
		{
			if(DateTime.TryParse(text, out DateTime result))
			{
				return result;
			}

			return text;
		}

		if(type == typeof(bool))
		{
			if(bool.TryParse(text, out bool result))
			{
				return result;
			}

			return text;
		}

		return text;
	}
}
