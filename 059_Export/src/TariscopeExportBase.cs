/*
 * Shared base for the writers. It holds the table and the cancellation flag, raises Progress and
 * SaveFinished, and fixes file extensions. Subclasses set DefaultExtension, check _cancelled while
 * writing, and call ShowProgressTimer for each row.
 */
using System;
using System.Text;
using System.IO;

public abstract class TariscopeExportBase : IExportTo
{
	protected bool _cancelled;
	protected ITariscopeExportTable _table;

	protected virtual string DefaultExtension { get; }

	public PageData PageSizeInfo { get; set; }
	public Encoding Encoding = Encoding.UTF8;

	public event EventHandler<ProgressDataEventArgs> Progress;
	/// <summary>
	/// Starts with an empty delegate, so OnSaveFinished can invoke it without a null check.
	/// </summary>
	public event EventHandler<SaveEventArgs> SaveFinished = delegate { };

	protected void OnProgress(ProgressDataEventArgs e)
	{
		Progress?.Invoke(this, e);
	}

	protected virtual void OnSaveFinished(SaveEventArgs e)
	{
		SaveFinished(this, e);
	}

	public TariscopeExportBase(ITariscopeExportTable table)
	{
		_table = table;
	}

	public virtual void Cancel()
	{
		_cancelled = true;
	}

	public virtual void Save(string path)
	{
	}

	protected void ValidateExtension(ref string filePath)
	{
		// The comparison is case-sensitive, so "report.XLSX" becomes "report.XLSX.xlsx".
		if(Path.GetExtension(filePath) != DefaultExtension)
		{
			filePath += DefaultExtension;
		}
	}

	protected void ShowProgressTimer(ref DateTime date, int row)
	{
		DateTime now = DateTime.Now;

		// TimeSpan(100) is 100 ticks, which is 10 microseconds, so progress fires on nearly every
		// row.
		if(now.Subtract(date) >= new TimeSpan(100))
		{
			date = now;
			OnProgress(new ProgressDataEventArgs { Info = row });
		}
	}
}
