/*
 * Thin wrappers that open a connection per call for global notification records, a stored build
 * property and fraud-analysis data. The new-year congratulation and calendar work as once-per-year
 * flags: each check looks for a resolved record of its type whose Data is "NY" followed by the
 * current year, and each setter writes one only when none exists. The fraud and call-duration
 * methods catch every exception, log it through Logger and fall back to null, false or -1.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Fraud.Models;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
	public class GlobalNotificationsManager
	{
		public bool IsCongratulatedNewYear()
		{
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				var globalNotifications = GlobalNotifications.Instance(conn);
				// The year comes from DateTime.Now, so a flag set in one local calendar year no
				// longer counts once the year changes.
				return globalNotifications.IsExistResolved(GlobalNotificationType.NewYearCongratulation, string.Format(NEW_YEAR_DATA, DateTime.Now.Year));
			}
		}

		public bool CongratulateNewYear()
		{
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				var globalNotifications = GlobalNotifications.Instance(conn);
				// Returns false when this year's record already exists. Otherwise it returns true
				// only when Save reports a positive result.
				if (globalNotifications.IsExistResolved(GlobalNotificationType.NewYearCongratulation, string.Format(NEW_YEAR_DATA, DateTime.Now.Year))) return false;

				return globalNotifications.Save(new GlobalNotification()
				{
					Resolved = true,
					Type = GlobalNotificationType.NewYearCongratulation,
					Data = string.Format(NEW_YEAR_DATA, DateTime.Now.Year)
				}) > 0;
			}
		}

        public bool IsShowedCalendar()
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var globalNotifications = GlobalNotifications.Instance(conn);
                return globalNotifications.IsExistResolved(GlobalNotificationType.NewYearCalendar, string.Format(NEW_YEAR_DATA, DateTime.Now.Year));
            }
        }

        public bool ShowCalendar()
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var globalNotifications = GlobalNotifications.Instance(conn);
                // Uses the same NEW_YEAR_DATA text as the congratulation, so the two flags are
                // told apart only by notification type.
                if (globalNotifications.IsExistResolved(GlobalNotificationType.NewYearCalendar, string.Format(NEW_YEAR_DATA, DateTime.Now.Year))) return false;

                return globalNotifications.Save(new GlobalNotification()
                {
                    Resolved = true,
                    Type = GlobalNotificationType.NewYearCalendar,
                    Data = string.Format(NEW_YEAR_DATA, DateTime.Now.Year)
                }) > 0;
            }
        }

        public string GetLastBuildDate()
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {

                // Reads the LASTBUILDDATE property, which SetLastBuildDate writes from
                // CurrentVersion.Release.
                return Properties.GetProperty(conn, "LASTBUILDDATE");

            }
        }
        public void SetLastBuildDate()
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {

                Properties.SetProperty(conn, "LASTBUILDDATE", CurrentVersion.Release, "LASTBUILDDATE");
                
            }
        }

        public void ResolveNotification(int ID)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var globalNotifications = GlobalNotifications.Instance(conn);
                GlobalNotification globalNotification = globalNotifications.Details(ID);
                // Saves only when the notification is still unresolved, so repeated calls for the
                // same ID write once.
                if (!globalNotification.Resolved)
                {
                    globalNotification.Resolved = true;
                    globalNotifications.Save(globalNotification);
                }
            }
        }

		public GlobalNotification GetWatchdogNotification()
		{
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				// The parameterless overload returns the first unresolved Watchdog notification.
				return GlobalNotifications.Instance(conn).FirstUnresolved(GlobalNotificationType.Watchdog);
			}
		}
		/// <summary>
		/// This overload fetches any notification by ID and does not check that its type is
		/// Watchdog.
		/// </summary>
		public GlobalNotification GetWatchdogNotification(int Id)
		{
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				return GlobalNotifications.Instance(conn).Details(Id);
			}
		}
		public void Update(GlobalNotification item)
		{
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				GlobalNotifications.Instance(conn).Save(item);
			}
		}

		public List<GlobalNotification> GetFraudNotifications()
		{
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				// Returns every unresolved Fraud notification, in whatever order AllUnresolved
				// gives.
				return GlobalNotifications.Instance(conn).AllUnresolved(GlobalNotificationType.Fraud);
			}
		}

		public GlobalNotification GetNotification(int ID)
		{
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				return GlobalNotifications.Instance(conn).Details(ID);
			}
		}

		public AnalyticData GetFraudData(int AbonentID, int DID)
		{
			try
			{
				using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
				using (SqlCommand cmd = MSSQL.NewQuery(conn, $"select * from FraudAnalyzationData where AbonentId = {AbonentID} and DestinationIdentity = {DID}", 30))
				using (SqlDataReader r = cmd.ExecuteReader())
				{
					// Only the first matching row is read. No match, or an exception, ends in the
					// null return.
					if (r.HasRows && r.Read())
					{
						return new AnalyticData(r);
					}
				}
			}
			catch (Exception e)
			{
				Logger.Exception(e);
			}
			return null;

		}

		public bool UpdateFraudData(AnalyticData data)
		{
			try
			{
				using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
				using (SqlCommand cmd = MSSQL.NewCommand(conn, "ab_fraud_analyzationsave", true))
				{
					cmd.Parameters["@abonentid"].Value = data.AbonentId;
					cmd.Parameters["@did"].Value = data.DestinationIdentity;
					cmd.Parameters["@count"].Value = data.Count;
					cmd.Parameters["@current"].Value = data.CurrentCount;
					cmd.Parameters["@dur"].Value = data.MaxDuration;
					cmd.ExecuteNonQuery();
					// Success is read from Parameters[0] after execution: its value is cast to int
					// and counts as success when above zero. Any exception, including a failed
					// cast, is logged and gives false.
					return (int)cmd.Parameters[0].Value > 0;
				}
			}
			catch (Exception e)
			{
				Logger.Exception(e);
				return false;
			}
		}

		public int GetCallDuration(long CallID)
		{
			try
			{
				using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
				using (SqlCommand cmd = MSSQL.NewQuery(conn, $"select CallSeconds from Calls where ID = {CallID}", 30))
				{
					// ExecuteScalar gives null when no call has that ID, which leads to -1. A
					// database NULL fails the int cast, is logged, and also gives -1.
					var val = cmd.ExecuteScalar();
					if (val != null)
					{
						return (int)val;
					}
				}
			}
			catch (Exception e)
			{
				Logger.Exception(e);
			}
			return -1;

		}

		/// <summary>
		/// Format template whose {0} receives the current year for both new-year flags.
		/// </summary>
		private const string NEW_YEAR_DATA = "NY{0}";
	}
}
