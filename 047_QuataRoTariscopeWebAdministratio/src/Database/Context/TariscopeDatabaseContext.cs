/*
 * Entity Framework context that combines the ASP.NET Core Identity tables for TariscopeUser with a
 * Settings table of key-value rows. TariscopeDatabaseInitializer reads this context and seeds it.
 */
using Microsoft.AspNetCore.Identity.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore;

namespace QuataRo.Tariscope.WebAdministration.Database.Context
{
    /// <summary>
    /// Контекст базы данных с таблицами администраторов Тарископа
    /// </summary>
    public class TariscopeDatabaseContext : IdentityDbContext<TariscopeUser>
    {
        //Вытаскиваем настройки из базы
        public DbSet<TariscopeDatabaseSettings> Settings { get; set; }

        public TariscopeDatabaseContext(DbContextOptions<TariscopeDatabaseContext> options) : base(options)
        {

        }
        protected override void OnModelCreating(ModelBuilder builder)
        {
            // The base call configures the Identity schema. Put any custom mappings after it so
            // they are not overwritten.
            base.OnModelCreating(builder);
        }
    }
}
