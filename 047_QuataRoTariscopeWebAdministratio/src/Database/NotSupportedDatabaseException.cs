/*
 * Thrown by TariscopeDatabaseInitializer when the Settings "Version" row is missing, is not an
 * integer, or is too old.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Database
{
    public class NotSupportedDatabaseException: Exception
    {

        public NotSupportedDatabaseException(string message): base(message)
        {

        }
    }
}
