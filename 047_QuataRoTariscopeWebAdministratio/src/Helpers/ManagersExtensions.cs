/*
 * Resolves Identity user ids into display strings through the UserManager. Each method awaits
 * FindByIdAsync for one id at a time, so a list of n ids makes n sequential lookups. Ids with no
 * matching user are skipped, or give an empty string in the single-id case.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

using Microsoft.AspNetCore.Identity;

using QuataRo.Tariscope.WebAdministration.Database.Context;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    public static class ManagersExtensions
    {
        public static async Task<string> GetEmails(this UserManager<TariscopeUser> manager, List<string> Ids)
        {
            List<string> Emails = new List<string>();

            foreach (var item in Ids)
            {
                var user = await manager.FindByIdAsync(item);
                if (user != null)
                {
                    Emails.Add(user.Email);
                }
            }

            // Emails are joined with semicolons and no trailing separator. An empty or fully
            // unmatched list yields an empty string.
            return string.Join(";", Emails.ToArray());
        }

        public static async Task<string> GetEmail(this UserManager<TariscopeUser> manager, string Id)
        {
            var user = await manager.FindByIdAsync(Id);
            return user != null ? user.Email : string.Empty;
        }

        public static async Task<string> GetNames(this UserManager<TariscopeUser> manager, List<string> Ids)
        {
            List<string> Names = new List<string>();

            foreach (var item in Ids)
            {
                var user = await manager.FindByIdAsync(item);
                if (user != null)
                {
                    // A user without a Name appears as the email, followed by the same email in
                    // parentheses.
                    Names.Add((user.Name ?? user.Email) + " (" + user.Email + ")");
                }
            }

            // Entries are separated by a comma and a space.
            return string.Join(", ", Names.ToArray());
        }
    }
}
