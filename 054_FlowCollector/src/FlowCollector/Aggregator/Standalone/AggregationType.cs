namespace FlowCollector.Aggregator.Standalone
{
    /// <summary>
    /// How a field of a record merged into a buffered record with the same key is combined:
    /// None keeps the buffered value, Sum adds the two values.
    /// </summary>
    public enum AggregationType
    {
        None,
        Sum
    }
}
