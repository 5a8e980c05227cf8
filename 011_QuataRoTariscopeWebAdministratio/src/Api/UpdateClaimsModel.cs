/*
 * Maps API permission names to on/off flags. The constructor pre-fills all twenty-three known
 * names with false, so a new instance grants nothing until entries are set to true.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class UpdateClaimsModel
    {
        public Dictionary<string, bool> Claims { get; set; }

        public UpdateClaimsModel()
        {
            // Keys are dotted names grouped by area and compared case-sensitively by the default
            // comparer. The collection initializer calls Add, so a name listed twice would throw
            // ArgumentException at construction.
            Claims = new Dictionary<string, bool>
            {
                { "accounts.summary", false },
                { "accounts.charges", false },
                { "accounts.payment", false },
                { "accounts.payments", false },
                { "calls.info", false },
                { "services.list", false },
                { "sql", false },
                { "providers.list", false },
                { "subscriber.get", false },
                { "subscriber.create", false },
                { "subscriber.dnadd", false },
                { "subscriber.list.department", false },
                { "subscriber.list.node", false },
                { "subscriber.update", false },
                { "tariffs.plans", false },
                { "tariffs.details", false },
                { "tariffs.time", false },
                { "tariscope.version", false },
                { "tariscope.database", false },
                { "tariscope.build", false },
                { "tariscope.serial", false },
                { "tariscope.edition", false },
                { "tariscope.summary", false }
            };
        }
    }
}
