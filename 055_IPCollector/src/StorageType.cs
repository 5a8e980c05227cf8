/*
 * Declares StorageType outside any namespace, with MsSql as its zero default value.
 */
using QuataRo.FlowCollector.Configuration;

public enum StorageType
{
    MsSql,
    MySql,
    TextFile,
    
} 
