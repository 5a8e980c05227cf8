/*
 * Lets EF Core design-time tools build a TariscopeDatabaseContext outside the running application.
 * It reads appsettings.json from the current working directory, takes the "DefaultConnection"
 * connection string and configures SQL Server with it. The args parameter is ignored.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Design;
using Microsoft.Extensions.Configuration;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using System.IO;

namespace QuataRo.Tariscope.WebAdministration.Database
{
    //Добавлено для миграции
    public class TariscopeDatabaseContextFactory : IDesignTimeDbContextFactory<TariscopeDatabaseContext>
    {
        public TariscopeDatabaseContext CreateDbContext(string[] args)
        {
            // AddJsonFile is called without optional: true, so Build throws if appsettings.json is
            // not in the directory the tool runs from.
            IConfigurationRoot configuration = new ConfigurationBuilder()
               .SetBasePath(Directory.GetCurrentDirectory())
               .AddJsonFile("appsettings.json")
               .Build();
            var builder = new DbContextOptionsBuilder<TariscopeDatabaseContext>();
            var connectionString = configuration.GetConnectionString("DefaultConnection");
            builder.UseSqlServer(connectionString);
            return new TariscopeDatabaseContext(builder.Options);
        }
    }
}
