namespace QuataRo.Shared.Logger
{
  /// <summary>
  /// The global Logger under the QuataRo.Shared.Logger namespace, for callers that name it in full
  /// (QuataRo.Shared.Logger.Logger.Exception(ex)). All members are the global Logger's.
  /// </summary>
  public sealed class Logger : global::Logger
  {
    private Logger()
    {
    }
  }
}
