/*
 * Represents an installed dashboard widget with its owner, title, UID, behaviour flags and one
 * DimensionModel for each screen size class. The reader constructor fills ID, owner, title, UID,
 * the draggable and removable flags and the four sizes from one SqlDataReader row. SetSize builds
 * the size column names from a fixed scheme, so the query must return sixteen size columns besides
 * the scalar ones.
 */
using Microsoft.Data.SqlClient;

using QuataRo.Shared.Components;
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Models
{
    public class InstalledWidgetModel : EntityBase
    {
        public string Title { get; set; }
        public string Owner { get; set; }
        public string UID { get; set; }
        public bool Draggable { get; set; }
        public bool Removable { get; set; }
        public bool HasConfiguration { get; set; }
        public bool IsAlwaysAutoRefresh { get; set; }
        public bool HasUpdateAnimation { get; set; }
        public DimensionModel SizeXS { get; set; }
        public DimensionModel SizeSM { get; set; }
        public DimensionModel SizeMD { get; set; }
        public DimensionModel SizeLG { get; set; }

        public InstalledWidgetModel()
        {
        }

        public InstalledWidgetModel(SqlDataReader rs)
        {
            ID = DataReader.GetInt32(rs, "ID");
            Owner = DataReader.GetString(rs, "Owner");
            Title = DataReader.GetString(rs, "Title");
            UID = DataReader.GetString(rs, "UID");
            // The flag columns are read as integers, and only the value 1 means true; 0, 2 or any
            // other number gives false.
            Draggable = DataReader.GetInt32(rs, "Draggable") == 1;
            Removable = DataReader.GetInt32(rs, "Removable") == 1;
            SizeXS = SetSize("SizeXS", rs);
            SizeSM = SetSize("SizeSM", rs);
            SizeMD = SetSize("SizeMD", rs);
            SizeLG = SetSize("SizeLG", rs);
        }

        /// <summary>
        /// Builds column names by appending Left, Top, Width and Height to the prefix, so "SizeMD"
        /// reads SizeMDLeft, SizeMDTop, SizeMDWidth and SizeMDHeight.
        /// </summary>
        private DimensionModel SetSize(string Size, SqlDataReader rs)
        {
            return new DimensionModel()
            {
                Left = DataReader.GetInt32(rs, $"{ Size }Left"),
                Top = DataReader.GetInt32(rs, $"{ Size }Top"),
                Width = DataReader.GetInt32(rs, $"{ Size }Width"),
                Height = DataReader.GetInt32(rs, $"{ Size }Height"),
            };
        }
    }
}
