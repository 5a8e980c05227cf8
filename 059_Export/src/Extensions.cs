/// <summary>
/// Multiplies an int by 2.85 and truncates, so 10 becomes 28.
/// </summary>
public static class Extensions
{
	public static int ToPoints(this int milimiters)
	{
		return (int)(milimiters * 2.85);
	}
}
