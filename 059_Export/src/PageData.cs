/*
 * Holds page layout settings that XmlSerializer can store: four margins, an orientation and a
 * paper size. Width and Height are computed from the size and are excluded from serialization. The
 * constructor defaults to portrait A4 with zero margins.
 */
using System;
using System.Drawing.Printing;
using System.Xml.Serialization;

#region PAGESIZE MEASUREMENT STRUCT
[Serializable]
public class PageData
{
	public double MarginLeft { get; set; }
	public double MarginRight { get; set; }
	public double MarginBottom { get; set; }
	public double MarginTop { get; set; }
	public PageOrientation Orientation { get; set; }
	public PageSize Size { get; set; }

	[XmlIgnore]
	public double Width
	{
		get
		{
			double[] portraitSizes = { 33.1, 23.4, 16.5, 11.7, 8.3, 5.8, 4.1 };
			double[] landscapeSizes = { 46.8, 33.1, 23.4, 16.5, 11.7, 8.3, 5.8 };

			// Size is used as an array index, so its integer value must be 0 to 6. Landscape swaps
			// the two tables, so for index 4, portrait gives width 8.3 and height 11.7.
			if(Orientation == PageOrientation.Portrait) return portraitSizes[(int)Size]; 
			if(Orientation == PageOrientation.Landscape) return landscapeSizes[(int)Size];
			// Any other orientation gives 0.
			return 0;
		}
	}

	[XmlIgnore]
	public double Height
	{
		get
		{
			double[] portraitSizes = { 33.1, 23.4, 16.5, 11.7, 8.3, 5.8, 4.1 };
			double[] landscapeSizes = { 46.8, 33.1, 23.4, 16.5, 11.7, 8.3, 5.8 };

			if(Orientation == PageOrientation.Portrait) return landscapeSizes[(int)Size];
			if(Orientation == PageOrientation.Landscape) return portraitSizes[(int)Size];
			return 0;
		}
	}

	public PageData()
	{
		MarginLeft = 0;
		MarginRight = 0;
		MarginTop = 0;
		MarginBottom = 0;
		Size = PageSize.A4;
		Orientation = PageOrientation.Portrait;
	}
}
#endregion
