/*
 * Keeps per-user table settings in cookies: which columns are shown, which column sorts the list,
 * and in which direction. A subclass fills Columns in InitColumns. ReadCookies then loads each
 * column flag and the sort state from cookies named after ManagerName and the key, and writes back
 * any missing cookie with its default. SetSort writes the next sort state for the following
 * request, and the subclass's Sort works from SortColumnName and IsAsc.
 */
using Microsoft.AspNetCore.Http;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public abstract class CookieBase<T>
    {
        /// <summary>
        /// InitColumns runs before ManagerName is set. Being a virtual call from the base
        /// constructor, it also runs before the subclass constructor body, so an override can only
        /// use what is ready at that point.
        /// </summary>
        public CookieBase(string Name)
        {
            InitColumns();
            SetManagerName(Name);
        }

        public abstract void InitColumns();

        public void SetManagerName(string ManagerName)
        {
            this.ManagerName = ManagerName;
        }

        public string SortColumnName { get; private set; }

        public bool IsAsc { get; private set; }

        /// <summary>
        /// Values come out in the order Columns enumerates its entries, so that order decides which
        /// flag belongs to which table column.
        /// </summary>
        public bool[] GetTableColumns()
        {
            if (Columns == null)
            {
                throw new NullReferenceException("Dctionary<string, bool> Columns must be initialized via InitColumns()");
            }

            return Columns.Select(column => column.Value).ToArray();
        }

        /// <summary>
        /// The cookie name is ManagerName, an underscore and the key, so "calls" and "sortdir" give
        /// "calls_sortdir". A missing cookie is written to the response with a twelve-month expiry
        /// and its default is returned, so later requests find it.
        /// </summary>
        public string ReadCookie(HttpRequest Request, HttpResponse Response, string key, string defaultValue)
        {
            string name = string.Format("{0}_{1}", ManagerName, key);
            string val = Request.Cookies[name];

            // The request's cookie collection leaves out a cookie whose value is empty (an option
            // turned off), so that one is found in the header itself.
            if (val == null && Request.Headers.Cookie.ToString().Split(';').Any(c => c.Trim() == name + "="))
                val = "";

            if (val == null)
            {
                val = SetCookie(Response, string.Format("{0}_{1}", ManagerName, key), defaultValue);
            }

            return val;
        }

        public void ReadCookies(HttpRequest Request, HttpResponse Response)
        {
            if (Columns == null)
            {
                throw new NullReferenceException("Dictionary<string, bool> Columns must be initialized via InitColumns()");
            }

            // Loops over a copy so that Columns can be written inside the loop. The default for
            // each column is its current value, and any cookie text other than true or false makes
            // Convert.ToBoolean throw.
            foreach (var column in new Dictionary<string, bool>(Columns))
            {
                Columns[column.Key] = Convert.ToBoolean(GetCookie(Request, Response, column.Key, column.Value.ToString()));
            }

            // An empty sort name means no sort, and the direction defaults to ascending.
            SortColumnName = Convert.ToString(GetCookie(Request, Response, "sortname", ""));
            IsAsc = Convert.ToBoolean(GetCookie(Request, Response, "sortdir", true.ToString()));
        }

        public abstract List<T> Sort(List<T> list);

        public Dictionary<string, bool> Columns { get; set; }
        public string ManagerName { get; private set; }

        private string GetCookie(HttpRequest Request, HttpResponse Response, string key, string defaultValue)
        {
            return ReadCookie(Request, Response, key, defaultValue);
        }

        private string SetCookie(HttpResponse Response, string key, string value, DateTimeOffset? expires = null)
        {
            CookieOptions option = new CookieOptions();

            if (expires.HasValue)
            {
                option.Expires = expires;
            }
            else
            {
                option.Expires = DateTime.Now.AddMonths(12);
            }

            Response.Cookies.Append(key, value, option);

            return value;
        }

        public void WriteCookie(HttpResponse Response, string key, string value, DateTimeOffset? expires = null)
        {
            SetCookie(Response, string.Format("{0}_{1}", ManagerName, key), value, expires);
        }

        /// <summary>
        /// Needs SortColumnName from ReadCookies, since a null name throws here. Clicking the same
        /// column cycles through ascending, descending and none: with "Name" ascending, a click
        /// writes sortdir False, and the next click clears sortname. A different column starts
        /// ascending.
        /// </summary>
        public virtual void SetSort(HttpResponse Response, string CollName)
        {
            if (this.SortColumnName.ToLower() == CollName.ToLower())
            {
                if (this.IsAsc)
                {
                    WriteCookie(Response, "sortname", CollName);
                    WriteCookie(Response ,"sortdir", false.ToString());
                }
                else
                {
                    WriteCookie(Response, "sortname", "");
                }
            }
            else
            {
                WriteCookie(Response, "sortname", CollName);
                WriteCookie(Response, "sortdir", true.ToString());
            }
        }
    }
}
