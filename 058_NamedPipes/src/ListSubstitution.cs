using System.Collections.Generic;

namespace QuataRo.Shared
{
  /// <summary>
  /// Display texts for the raw values of one list column: Values maps a raw value to its text.
  /// </summary>
  public class ListSubstitution
  {
    public Dictionary<string, string> Values { get; } = new Dictionary<string, string>();
  }
}
