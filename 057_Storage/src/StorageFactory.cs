/*
 * Creates the storage implementation for the configured type and attaches the configuration to it.
 * The configuration must be in place first, because Connect and every writer read it.
 */
using QuataRo.FlowCollector.Storage;

public static class StorageFactory
{
    public static StorageBase GetStorage(StorageProperties config)
    {
        StorageBase storage = null;

        switch (config.Type)
        {
            case StorageType.MsSql:
                storage = new MsSqlStorage();
                break;

            case StorageType.MySql:
                storage = new MySqlStorage();
                break;

            case StorageType.TextFile:
                storage = new FileStorage();
                break;
        }

        // And assign the proper configuration
        storage.Configuration = config;
        return storage;
    }
}
