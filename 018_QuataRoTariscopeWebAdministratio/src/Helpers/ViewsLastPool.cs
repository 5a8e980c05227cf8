/*
 * Keeps, for each user key, a bounded list of recently opened views with the time each was last
 * opened. Add refreshes a view already in the list or appends a new one, evicting the oldest when
 * the list is full. All lookups match views through ViewModel.Equals.
 */
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Helpers
{
    public class ViewsLastPool
    {
        /// <summary>
        /// Keys use the default string comparer, so emails that differ only in letter case get
        /// separate lists.
        /// </summary>
        public Dictionary<string, List<ViewsLastModel>> Views { get; set; }

        public ViewsLastPool()
        {
            Views = new Dictionary<string, List<ViewsLastModel>>();
        }

        public void Add(string UserEmail, ViewModel vm, int size, DateTime? LO = default)
        {
            if (Views.ContainsKey(UserEmail))
            {
                var i = Views[UserEmail].Find(x => x.View.Equals(vm));
                if (i == null) 
                {
                    // Size is checked only for users already present, so a new user's first entry
                    // is added unchecked, even with size 0. With size 3 and three entries, the
                    // oldest is removed before the fourth is added.
                    if (Views[UserEmail].Count >= size)
                        DeleteLast(UserEmail);

                    Views[UserEmail].Add(new ViewsLastModel() { View = vm, LastOpened = LO ?? DateTime.Now });
                }
                else
                {
                    i.UpdateDate();
                }
            }
            else 
            {
                Views.Add(UserEmail, new List<ViewsLastModel>());
                Views[UserEmail].Add(new ViewsLastModel() { View = vm, LastOpened = LO ?? DateTime.Now });
            }
        }

        public DateTime Delete(string UserEmail, ViewModel vm)
        {
            if (Views.ContainsKey(UserEmail)) 
            {
                var i = Views[UserEmail].Find(x => x.View.Equals(vm));
                if(i != null)
                    Views[UserEmail].Remove(i);

                // Returns the removed entry's last-open time, or the current time if the user or
                // view was not found.
                return i != null ? i.LastOpened : DateTime.Now;
            }
            return DateTime.Now;
        }

        public bool Exist(string UserEmail, ViewModel vm) 
        {
            if (!Views.ContainsKey(UserEmail))
                return false;

            return Views[UserEmail].Find(x => x.View.Equals(vm)) != null;
        }

        public void Sort() 
        {
            foreach (var vm in Views)
            {
                vm.Value.Sort(delegate (ViewsLastModel x, ViewsLastModel y) {
                    return x.LastOpened.CompareTo(y.LastOpened);
                });
            }
        }

        private void DeleteLast(string UserEmail)
        {
            if (Views[UserEmail].Count > 0) 
            {
                // Sorting ascending puts the oldest entry first, so First is the one evicted; the
                // list stays in this order afterwards.
                Views[UserEmail].Sort(delegate (ViewsLastModel x, ViewsLastModel y) {
                    return x.LastOpened.CompareTo(y.LastOpened);
                });

                Views[UserEmail].Remove(Views[UserEmail].First());
            }
        }
    }
}
