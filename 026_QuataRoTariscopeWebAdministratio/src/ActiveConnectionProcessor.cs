/*
 * Turns active call records into TelephonyConnection objects enriched from the SQL Server billing
 * database. GetTelephonyConnection takes the A and B numbers from GetNumber and classifies the
 * call by number length with GetDirection. It then looks up abonent names over one shared
 * connection, asks BillingEngine for abonent and telephone IDs, and last resolves a tariff through
 * GetTarif, which opens its own connection. The list extension methods map each call through
 * GetTelephonyConnection, and the outgoing variant keeps only Outgoing results. Failures in the
 * billing and tariff steps are swallowed, so a connection is still returned, with those fields
 * unset or with a default tariff.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Shared.Components;
using QuataRo.Shared.Components.DAL;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.TCX.Models.TCX;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.TCX
{
    public static class ActiveConnectionProcessor
    {
        /// <summary>
        /// Each call is fully enriched, database lookups included, before the direction filter is
        /// applied, so filtering saves no lookups.
        /// </summary>
        public static List<TelephonyConnection> GetOutgoingTelephonyConnections(this List<ActiveCallModel> calls, int DeviceID)
        {
            List<TelephonyConnection> resultSet = new ();

            foreach (ActiveCallModel item in calls)
            {
                TelephonyConnection connection = item.GetTelephonyConnection(DeviceID);
                if (connection.Direction == CallDirection.Outgoing)
                {
                    resultSet.Add(connection);
                }
            }

            return resultSet;
        }

        public static List<TelephonyConnection> GetTelephonyConnections(this List<ActiveCallModel> calls, int DeviceID)
        {
            List<TelephonyConnection> resultSet = new ();

            foreach (ActiveCallModel item in calls)
            {
                resultSet.Add(item.GetTelephonyConnection(DeviceID));
            }

            return resultSet;
        }

        /// <summary>
        /// Builds one connection for the given PBX device. The call and connection identifiers are
        /// both the call ID, and StartTime is the moment of conversion. A Status string that names
        /// no ActiveConnectionStatus member falls back to the enum default.
        /// </summary>
        public static TelephonyConnection GetTelephonyConnection(this ActiveCallModel call, int DeviceID)
        {
            TelephonyConnection connection = new()
            {
                CallIdentifier = call.ID.ToString(),
                ConnectionIdentifier = call.ID.ToString(),
                Status = Enum.TryParse(call.Status, out ActiveConnectionStatus status) ? status : default,
                NumberA = call.GetNumber(true),
                NumberB = call.GetNumber(false),
                Direction = GetDirection(call.GetNumber(true), call.GetNumber(false)),
                StartTime = DateTime.Now,
                ConnectTime = call.EstablishedAt,
                AuthCode = string.Empty
            };
            connection.PbxId = DeviceID;
            connection.AuthCode ??= string.Empty;

            using SqlConnection cn = Settings.TariscopeSettings.Connection.GetConnection();
            // Only the local side gets a database name lookup, while the external side keeps its
            // raw number as its name. Internal and Unknown calls look up both sides. The gateway
            // constant goes to FromGateway for incoming calls and to ToGateway for outgoing ones.
            switch (connection.Direction)
            {
                case CallDirection.Incoming:
                    connection.ToAbonentName = GetAbonentName(cn, connection.NumberB);
                    connection.FromAbonentName = connection.NumberA;
                    connection.FromGateway = "L000000";
                    break;
                case CallDirection.Outgoing:
                    connection.FromAbonentName = GetAbonentName(cn, connection.NumberA);
                    connection.ToAbonentName = connection.NumberB;
                    connection.ToGateway = "L000000";
                    break;
                default:
                    connection.ToAbonentName = GetAbonentName(cn, connection.NumberB);
                    connection.FromAbonentName = GetAbonentName(cn, connection.NumberA);
                    break;
            }

            // An exception from the billing lookup is swallowed, leaving FromAbonentID,
            // FromAbonentPlaneID, ToZoneID and ToTelephone at their initial values. ToZoneID
            // receives the telephone ID returned by the engine.
            try
            {
                BillingEngine engine = new(cn);
                var info = engine.GetActualizeInfo(connection.Direction, connection.NumberA, connection.NumberB, connection.ToGateway, Convert.ToDateTime(connection.StartTime), DeviceID, connection.AuthCode);
                // ToTelephone is looked up only for a positive telephone ID, so a zero result
                // leaves it unset.
                if (info.ToTelephoneID > 0)
                {
                    connection.ToTelephone = Telephones.Instance(cn).Details(info.ToTelephoneID).Description;
                }
                connection.FromAbonentID = info.FromAbonentID;
                connection.FromAbonentPlaneID = info.FromAbonentPlaneID;
                connection.ToZoneID = info.ToTelephoneID;
            }
            catch
            {
            }

            // The tariff lookup reads PbxId, Direction, NumberB and FromAbonentPlaneID set above,
            // so this step must stay last.
            connection.Tarif = ToTarifSetting(GetTarif(connection));

            return connection;
        }

        /// <summary>
        /// A number of five characters or fewer counts as an internal extension. For example, A
        /// "101" and B "0441234567" give Outgoing, A "0441234567" and B "205" give Incoming, two
        /// short numbers give Internal, and two long ones give Unknown.
        /// </summary>
        public static CallDirection GetDirection(string numberA, string numberB)
        {
            if (numberA.Length <= 5 && numberB.Length <= 5)
            {
                return CallDirection.Internal;
            }

            if (numberA.Length <= 5 && numberB.Length > 5)
            {
                return CallDirection.Outgoing;
            }

            if (numberA.Length > 5 && numberB.Length <= 5)
            {
                return CallDirection.Incoming;
            }

            return CallDirection.Unknown;
        }

        /// <summary>
        /// With a parenthesis, the last piece after "(" is used with ")" removed, so "Reception
        /// (101)" gives "101". Otherwise the first space-separated token that parses as an int is
        /// taken, so "Ext 205" gives "205"; a token beyond the int range, such as a twelve-digit
        /// number, does not match. If nothing matches, the whole string is returned.
        /// </summary>
        public static string GetNumber(this ActiveCallModel call, bool IsNumberA)
        {
            if (IsNumberA && call.Caller.Contains('('))
            {
                if (call.Caller.Split("(", StringSplitOptions.RemoveEmptyEntries).LastOrDefault().Replace(")", string.Empty) is { } result)
                {
                    return result;
                }
            }
            else if(!IsNumberA && call.Callee.Contains('('))
            {
                if (call.Callee.Split("(", StringSplitOptions.RemoveEmptyEntries).LastOrDefault().Replace(")", string.Empty) is { } result)
                {
                    return result;
                }
            }

            foreach (string item in IsNumberA ? call.Caller.Split(' ') : call.Callee.Split(' '))
            {
                if (int.TryParse(item, out _))
                {
                    return item;
                }
            }

            return IsNumberA ? call.Caller : call.Callee;
        }

        /// <summary>
        /// Returns the FullName from the first row linked to the directory number, or an empty
        /// string when no row matches. A null number is sent as an empty string.
        /// </summary>
        private static string GetAbonentName(SqlConnection cn, string DN)
        {
            using SqlCommand cmd = MSSQL.NewQuery(cn, "SELECT FullName FROM ab_mc_abonents AS A INNER JOIN DNs ON DNs.AbonentID=A.ID WHERE DNs.DN=@DN");
            cmd.Parameters.AddWithValue("@DN", DN ?? string.Empty);
            using SqlDataReader reader = cmd.ExecuteReader();
            while (reader.Read())
            {
                return DataReader.GetString(reader, "FullName");
            }
            return string.Empty;
        }

        private static TarifValues ToTarifSetting(TarifSetting src)
        {
            return new TarifValues()
            {
                ID = src.ID,
                Tarif = src.Tarif,
                RoundTo = src.RoundTo,
                CurrencyID = src.CurrencyID,
                FreeSeconds = src.FreeSeconds,
                SubstractSeconds = src.SubstractSeconds,
                RecDate = src.RecDate
            };
        }

        /// <summary>
        /// Each early exit and any exception produce the same fallback tariff, with RoundTo 1 and
        /// CurrencyID 0.
        /// </summary>
        private static TarifSetting GetTarif(TelephonyConnection? connection)
        {
            using SqlConnection cn = Settings.TariscopeSettings.Connection.GetConnection();
            try
            {
                if (connection == null)
                {
                    return new TarifSetting()
                    {
                        RoundTo = 1,
                        CurrencyID = 0
                    };
                }
                // The route is the first child of route 0 for this PBX, and its call provider
                // decides the provider ID used below.
                Route route = new Routes(cn).GetChilds(0, connection.PbxId).FirstOrDefault();
                if (route == null)
                {
                    return new TarifSetting()
                    {
                        RoundTo = 1,
                        CurrencyID = 0
                    };
                }
                CallProvider provider = CallProviders.Instance(cn).Details(route.CallProviderID);
                if (provider == null)
                {
                    return new TarifSetting()
                    {
                        RoundTo = 1,
                        CurrencyID = 0
                    };
                }
                using (SqlCommand cmd = MSSQL.NewCommand(cn, "ab_engine_gettelephone"))
                {
                    cmd.Parameters.AddWithValue("@pbxId", connection.PbxId);
                    // Outgoing calls use the provider's outgoing ID and Incoming calls its
                    // incoming ID; Internal and Unknown calls use 0.
                    int ProviderID = ((connection.Direction == CallDirection.Outgoing) ? provider.OutgoingProviderID : ((connection.Direction != CallDirection.Incoming) ? 0 : provider.IncomingProviderID));
                    cmd.Parameters.AddWithValue("@providerid", ProviderID);
                    cmd.Parameters.AddWithValue("@telephone", connection.NumberB);
                    cmd.Parameters.AddWithValue("@linkedpbx", route.LinkedPBXID);
                    cmd.Parameters.AddWithValue("@telephoneid", DBNull.Value);
                    cmd.Parameters.AddWithValue("@categoryid", DBNull.Value);
                    // The stored procedure returns the matched tariff telephone through this
                    // output parameter. A DBNull value leads to the fallback tariff.
                    cmd.Parameters.Add(new SqlParameter("@tariftelephonesid", SqlDbType.Int)
                    {
                        Direction = ParameterDirection.Output
                    });
                    cmd.ExecuteNonQuery();
                    SqlParameter parameter = cmd.Parameters["@tariftelephonesid"];
                    if (parameter != null && parameter.Value != DBNull.Value)
                    {
                        // Tariffs are loaded for the calling abonent's plan and the matched
                        // telephone, and only the first one is used.
                        List<TarifSetting> tariffs = new TarifSettings(cn).Load(connection.FromAbonentPlaneID, (int)parameter.Value);
                        if (tariffs.Count > 0)
                        {
                            return tariffs[0];
                        }
                    }
                }
            }
            catch
            {
            }
            return new TarifSetting()
            {
                RoundTo = 1,
                CurrencyID = 0
            };
        }
    }
}
