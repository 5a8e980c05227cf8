/// <summary>
/// Carries the index of the row being written when progress is reported.
/// </summary>
public class ProgressDataEventArgs
{
	public int Info { get; set; }
}
