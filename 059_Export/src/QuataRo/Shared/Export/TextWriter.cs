/*
 * Writes the table's visible columns as delimited text: a header line of column names, then one
 * line per row, each ending in '\n'. Fields containing the quote or the delimiter are wrapped in
 * quotes, with inner quotes doubled. Save reports progress per row. On cancellation it throws
 * OperationCanceledException out of Save without raising SaveFinished.
 */
using System;
using System.Text;
using System.IO;

namespace QuataRo.Shared.Export
{
    public class TextWriter : TariscopeExportBase
    {
        #region Private Fields

        private string _delimiter;
        private string _quote;

        #endregion Private Fields

        #region Public Properties

        public string Delimiter
        {
            get => _delimiter;
            set => _delimiter = value;
        }

        public string Quote
        {
            get => _quote;
            set => _quote = value;
        }

        #endregion Public Properties

        #region Protected Properties

        protected override string DefaultExtension
        {
            get
            {
                return ".txt";
            }
        }

        #endregion Protected Properties

        #region Ctors

        public TextWriter(ITariscopeExportTable table) : base(table)
        {
            _delimiter = ";";
            _quote = "'";
        }

        #endregion Ctors

        #region Public Overriden Methods

        /// <summary>
        /// Creates or overwrites the file at the adjusted path. There is no catch, so cancellation
        /// or any I/O error reaches the caller, and SaveFinished is raised only on success.
        /// </summary>
        public override void Save(string path)
        {
            var timeStamp = DateTime.Now;
            ValidateExtension(ref path);
            using (FileStream file = new FileStream(path, FileMode.Create))
            {
                // Encoding comes from the base class; 10 is the writer's buffer size.
                using (var sw = new StreamWriter(file, Encoding, 10))
                {
                    sw.Write(GetTableHead());
                    for (int row = 0; row < _table.RowsCount; row++)
                    {
                        ShowProgressTimer(ref timeStamp, row);
                        sw.Write(GetTableRow(row));
                        // Checked after each row is written, so a cancelled export leaves the rows
                        // written so far in the file once the writer is disposed.
                        if (_cancelled)
                        {
                            throw new OperationCanceledException();
                        }
                    }
                }
            }
            OnSaveFinished(new SaveEventArgs(true));
        }

        #endregion Public Overriden Methods

        #region Private Methods

        private string GetTableHead()
        {
            var head = new StringBuilder();

            for (var col = 0; col < _table.ColumnsCount; col++)
            {
                if (_table.GetColumnVisible(col))
                {
                    head.AppendFormat("{0}{1}", PickOutSpecialSymbols(_table.GetColumnName(col)), _delimiter);
                }
            }

            // Removes one character, which is the trailing delimiter when it is a single character
            // such as the default ';'. With no visible columns, the line is just the newline.
            if (head.Length > 0)
            {
                head.Length -= 1;
            }

            head.Append("\n");

            return head.ToString();
        }

        private string GetTableRow(int row)
        {
            var head = new StringBuilder();

            for (var col = 0; col < _table.ColumnsCount; col++)
            {
                if (_table.GetColumnVisible(col))
                {
                    head.AppendFormat("{0}{1}", PickOutSpecialSymbols(_table.GetCellText(row, col)), _delimiter);
                }
            }

            // Same trimming rule as the header: one character is taken off.
            if (head.Length > 0)
            {
                head.Length -= 1;
            }

            head.Append("\n");

            return head.ToString();
        }

        /// <summary>
        /// Quotes a value only when needed. With quote ' and delimiter ;, it's becomes 'it''s', a;b
        /// becomes 'a;b', and plain text is unchanged. The quote test comes first, so a value
        /// holding both the quote and the delimiter also gets its quotes doubled.
        /// </summary>
        private string PickOutSpecialSymbols(string value)
        {
            if (value.Contains(_quote))
            {
                value = value.Replace(_quote, String.Format("{0}{0}", _quote));
                value = String.Format("{0}{1}{0}", _quote, value);
            }
            else if (value.Contains(_delimiter))
            {
                value = String.Format("{0}{1}{0}", _quote, value);
            }
            return value;
        }

        #endregion Private Methods
    }
}
