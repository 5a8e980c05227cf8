/*
 * Runs the call-billing engine's database reads and writes over one shared SqlConnection. Each
 * data method builds a single command through the MSSQL helper, binds its arguments, executes it,
 * and maps output parameters, a scalar or the first row into a model object. Stored-procedure
 * calls set parameters by name and read output or in-out parameters back after execution. Ad hoc
 * queries add their parameters with AddWithValue. The connection is the only state, and Dispose
 * closes and releases it.
 */
using System;
using System.Data;
using System.Globalization;
using System.Threading.Tasks;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Extensions;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Interfaces;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Models;
using QuataRo.Tariscope.WebAdministration.Share;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Legacy
{
	/// <summary>
	/// Wraps an injected SqlConnection. Every method uses that one connection, so calls must be
	/// awaited one at a time, because SqlConnection does not support concurrent commands.
	/// </summary>
	public class ClassicDataAccesLayer : IDataAccess, IDisposable
	{
		/// <summary>
		/// Owned by this instance from construction onward, because Dispose closes and disposes it.
		/// </summary>
		private readonly SqlConnection cn;

		/// <summary>
		/// Stores the connection as given; nothing here opens it or checks it for null.
		/// </summary>
		public ClassicDataAccesLayer(SqlConnection cn)
		{
			this.cn = cn;
		}

		#region Procedures

		/// <summary>
		/// Passes the charge and the used amount to ab_engine_addcosttoaccount for one
		/// account-history record. Parameters are indexed by name rather than added, so the command
		/// from MSSQL.NewCommand must already contain them; an unknown name throws
		/// IndexOutOfRangeException.
		/// </summary>
		public async Task AddCostToAccountAsync(int AccountHistoryID, int Usage, decimal Cost)
		{
			using (var cmd = MSSQL.NewCommand(cn, "ab_engine_addcosttoaccount", true))
			{
				cmd.Parameters["@id"].Value = AccountHistoryID;
				cmd.Parameters["@charge"].Value = Cost;
				cmd.Parameters["@serviceusedamount"].Value = Usage;
				await cmd.ExecuteNonQueryAsync();
			}
		}

		/// <summary>
		/// Sends one call's cost and duration to ab_engine_limiting_add under the given limiting
		/// type; RemoveLimitingAsync sends the same set to the matching remove procedure.
		/// </summary>
		public async Task AddLimitingAsync(int PBXID, int AbonentID, int CategoryID, string Trunk, decimal Cost, int CallSeconds, int LimitingType)
		{
			using (var cmd = MSSQL.NewCommand(cn, "ab_engine_limiting_add", true))
			{
				cmd.Parameters["@pbxid"].Value = PBXID;
				cmd.Parameters["@abonentid"].Value = AbonentID;
				cmd.Parameters["@categoryid"].Value = CategoryID;
				cmd.Parameters["@trunk"].Value = Trunk;
				cmd.Parameters["@cost"].Value = Cost;
				cmd.Parameters["@durationseconds"].Value = CallSeconds;
				cmd.Parameters["@updatetype"].Value = LimitingType;
				await cmd.ExecuteNonQueryAsync();
			}
		}

		/// <summary>
		/// Stores a number-to-code mapping per provider in TelephoneCodesCache, stamped with local
		/// server time from DateTime.Now; GetTelephoneFromCacheAsync reads the same table by
		/// telephone and provider.
		/// </summary>
		public async Task AddTelephoneToCacheAsync(string Telephone, int ProviderID, int TelephoneID)
		{
			using (var cmd = MSSQL.NewQuery(cn, "INSERT INTO [dbo].[TelephoneCodesCache] (Telephone, CodeID, ProviderID, OriginDate) values(@telephone, @telephoneID, @providerID, @dt)"))
			{
				cmd.Parameters.AddWithValue("@telephone", Telephone);
				cmd.Parameters.AddWithValue("@telephoneID", TelephoneID);
				cmd.Parameters.AddWithValue("@providerID", ProviderID);
				cmd.Parameters.AddWithValue("@dt", DateTime.Now);
				await cmd.ExecuteNonQueryAsync();
			}
		}

		/// <summary>
		/// Asks ab_engine_gettarif for the code and rate of a number. A null provider is sent as
		/// provider 1.
		/// </summary>
		public async Task<TelephoneRateData> FindTelephoneAndRateAsync(string Telephone, int? ProviderID)
		{
			using (var cmd = MSSQL.NewCommand(cn, "ab_engine_gettarif", true))
			{
				cmd.Parameters["@providerid"].Value = ProviderID ?? 1;
				cmd.Parameters["@telephone"].Value = Telephone;
				// Seeds the two output parameters, -1 for the telephone ID and DBNull for the rate
				// ID, before the procedure fills them in.
				cmd.Parameters["@telephoneid"].Value = -1;
				cmd.Parameters["@tariftelephonesid"].Value = DBNull.Value;
				await cmd.ExecuteNonQueryAsync();

				// Both IDs are read back from the parameters after execution, and either may come
				// back as null.
				return new TelephoneRateData()
				{
					TelephoneID = cmd.Parameters.ToNullableInt32("@telephoneid"),
					RateID = cmd.Parameters.ToNullableInt32("@tariftelephonesid"),
				};
			}
		}

		/// <summary>
		/// Resolves the subscriber and plan for a number on a PBX at the call time by running
		/// ab_engine_getabonent. The IDs are read back from its output parameters.
		/// </summary>
		public async Task<AbonentData> GetAbonentAsync(int PBXID, string Telephone, string AuxID,
			DateTime CallDateTime, string AuthCode)
		{
			using (var cmd = MSSQL.NewCommand(cn, "ab_engine_getabonent", true))
			{
				cmd.Parameters["@pbxid"].Value = PBXID;
				cmd.Parameters["@dn"].Value = Telephone;
				cmd.Parameters["@auxid"].Value = AuxID;
				cmd.Parameters["@calldatetime"].Value = CallDateTime;
				cmd.Parameters["@authcode"].Value = AuthCode;
				// Both outputs are seeded with -1. A null read back becomes 0 in the result, so
				// callers see 0 for "not found" when the procedure yields NULL.
				cmd.Parameters["@abonentid"].Value = -1;
				cmd.Parameters["@abonentplaneid"].Value = -1;
				await cmd.ExecuteNonQueryAsync();

				return new AbonentData()
				{
					ID = cmd.Parameters.ToNullableInt32("@abonentid") ?? 0,
					PlanID = cmd.Parameters.ToNullableInt32("@abonentplaneid") ?? 0
				};
			}
		}

		/// <summary>
		/// Returns the category bound to this subscriber and number through the Destinations table.
		/// When no row matches, ExecuteScalarAsync yields null and the method returns 1.
		/// </summary>
		public async Task<int> GetAbonentCategoryAsync(int AbonentID, string Telephone)
		{
			using (var cmd = MSSQL.NewQuery(cn, "SELECT TOP 1 C.CategoryID FROM dbo.[AbonentCategories] AS C(NOLOCK) INNER JOIN Destinations AS D(NOLOCK) ON D.ID = C.DestinationID WHERE D.Destination = @telephone AND C.AbonentID = @abonentID"))
			{
				cmd.Parameters.AddWithValue("@abonentID", AbonentID);
				cmd.Parameters.AddWithValue("@telephone", Telephone);
				return Convert.ToInt32(await cmd.ExecuteScalarAsync() ?? 1);
			}
		}

		/// <summary>
		/// Evaluates the scalar function dbo.GetPlanForAbonent for the call time. Both a missing
		/// row and SQL NULL map to 0.
		/// </summary>
		public async Task<int> GetAbonentPlanAsync(int AbonentID, DateTime CallDateTime)
		{
			using (var cmd = MSSQL.NewQuery(cn, "SELECT dbo.GetPlanForAbonent(@id, @dt)"))
			{
				cmd.Parameters.AddWithValue("@id", AbonentID);
				cmd.Parameters.AddWithValue("@dt", CallDateTime);
				var rz = await cmd.ExecuteScalarAsync();
				return rz == null || rz is DBNull ? 0 : Convert.ToInt32(rz);
			}
		}

		public async Task<AccountHistoryData> GetAccountHistoryRecordAsync(int AbonentID, string ServiceDescription,
			DateTime ServiceDate, int? DNID)
		{
			using (var cmd = MSSQL.NewCommand(cn, "ab_engine_getaccountrecord", true))
			{
				cmd.Parameters["@abonentid"].Value = AbonentID;
				cmd.Parameters["@accountdescription"].Value = ServiceDescription;
				cmd.Parameters["@dnid"].Value = DNID;
				cmd.Parameters["@servicedate"].Value = ServiceDate;
				await cmd.ExecuteNonQueryAsync();

				return new AccountHistoryData()
				{
					ID = Convert.ToInt32(cmd.Parameters["@RETURN_VALUE"].Value),
					Usage = Convert.ToInt64(cmd.Parameters["@outtraffic"].Value)
				};
			}
		}

		/// <summary>
		/// Loads one call by ID. It returns null when no row exists. Otherwise it maps the single
		/// TOP 1 row, so the loop body runs at most once.
		/// </summary>
		public async Task<CallData> GetCallDataAsync(long CallID)
		{
			using var cmd = MSSQL.NewQuery(cn,
												   @"SELECT TOP 1 PBXID,RecType,CallType,CallDirection,OriginatorID,
								TerminatorID,OriginatorAuxID,TerminatorAuxID,
								CallDateTime,CallSeconds,OriginalDialnumberID,OriginalClidID,
								AuthCode,Cost,Cost2,FromAbonentID,ToAbonentID,TarifSettingID,
								TarifSettingId2,CategoryID,ParentCallID
							FROM Calls WHERE ID=@id");

			cmd.Parameters.AddWithValue("@id", CallID);
			using var rs = await cmd.ExecuteReaderAsync();
			if (rs.HasRows)
			{
				while (await rs.ReadAsync())
				{
					// Nullable columns (costs, subscriber IDs, tariff settings) go through the
					// null-aware reader helpers. The other columns use Convert directly, and the
					// integer codes are cast to their enums.
					return new CallData()
					{
						AuthCode = rs["AuthCode"].ToString(),
						CallDateTime = Convert.ToDateTime(rs["CallDateTime"]),
						CallSeconds = Convert.ToInt32(rs["CallSeconds"]),
						CategoryID = Convert.ToInt32(rs["CategoryID"]),
						Cost = rs.ToNullableDecimal("Cost"),
						Cost2 = rs.ToNullableDecimal("Cost2"),
						Direction = (CallDirection)Convert.ToInt32(rs["CallDirection"]),
						CallType = (EnumCallType)Convert.ToInt32(rs["CallType"]),
						FromAbonentID = rs.ToNullableInt32("FromAbonentID"),
						ID = CallID,
						ParentID = Convert.ToInt32(rs["ParentCallID"]),
						PBXID = Convert.ToInt32(rs["PBXID"]),
						RecType = (RecordTypeEnum)Convert.ToInt32(rs["RecType"]),
						TarifSettingID = rs.ToNullableInt32("TarifSettingID"),
						TarifSettingID2 = rs.ToNullableInt32("TarifSettingID2"),
						ToAbonentID = rs.ToNullableInt32("ToAbonentID"),
					};
				}
			}

			return null;
		}

		/// <summary>
		/// Reads a fixed list of keys from Settings into one object. A key absent from the table
		/// leaves that property as ConstantSettings was constructed.
		/// </summary>
		public async Task<ConstantSettings> GetConstantSettingsAsync()
		{
			var settings = new ConstantSettings();
			using var cmd = MSSQL.NewQuery(cn,
				"SELECT [Key], [Value] FROM Settings WHERE [Key] IN ('UPDATEACCOUNTS','UPDATEDEBITS','TARIFF','LOCKACCOUNTSBEFORE', 'useroriginallocal', 'AddZeroToCLID', 'convertinternaltolocal', 'billingkernelname', 'MainCurrency')");
			using var rs = await cmd.ExecuteReaderAsync();
			if (rs.HasRows)
			{
				while (await rs.ReadAsync())
				{
					// The switch is case-sensitive and uses the exact casing of the SQL IN list,
					// so a key stored with different casing still passes a case-insensitive SQL
					// filter but is ignored here.
					switch (rs["Key"].ToString())
					{
						case "UPDATEACCOUNTS":
							// Flag settings are true only for the exact string "1"; "true", "01"
							// or an empty value all give false.
							settings.UpdateAccounts = rs["Value"].ToString() == "1";
							break;
						case "UPDATEDEBITS":
							settings.Limiting = Convert.ToInt32(rs["Value"]);
							break;
						case "TARIFF":
							settings.Tariffication = Convert.ToInt32(rs["Value"]);
							break;
						case "LOCKACCOUNTSBEFORE":
							// Expects a four-digit year, two-digit month and two-digit day with no
							// separators. Any other form throws FormatException and aborts the
							// whole settings load.
							settings.LockDate = DateTime.ParseExact(rs["Value"].ToString(), "yyyyMMdd", CultureInfo.InvariantCulture);
							break;
						case "useroriginallocal":
							settings.UserOriginalForLocalSearch = rs["Value"].ToString() == "1";
							break;
						case "AddZeroToCLID":
							settings.AddZeroToCLID = rs["Value"].ToString() == "1";
							break;
						case "convertinternaltolocal":
							settings.ConvertInternalToLocal = rs["Value"].ToString() == "1";
							break;
						case "billingkernelname":
							settings.KernelName = rs["Value"].ToString();
							break;
						case "MainCurrency":
							settings.MainCurrency = Convert.ToInt32(rs["Value"]);
							break;
					}
				}
			}

			return settings;
		}

		/// <summary>
		/// Resolves all six destination IDs of a call to their text in one query and returns null
		/// when the call does not exist.
		/// </summary>
		public async Task<DestinationsData> GetDestinationsDataAsync(long CallID)
		{
			using var cmd = MSSQL.NewQuery(cn,
				@"SELECT  DOriginator.Destination        AS Originator
						,DOrigAux.Destination           AS OriginatorAux
						,DTerminator.Destination        AS Terminator
						,DTermAux.Destination           AS TerminatorAux
						,DOrigDialnumber.Destination    AS OriginalDialnumber
						,DOrigCLID.Destination          AS OriginalCLID
						,C.OriginatorID
						,C.OriginatorAuxID
						,C.TerminatorID
						,C.TerminatorAuxID
						,C.OriginalDialnumberID
						,C.OriginalClidID
				 FROM dbo.Calls AS C
					LEFT OUTER JOIN dbo.Destinations AS DOriginator WITH (NOLOCK) ON C.OriginatorID = DOriginator.ID
					LEFT OUTER JOIN dbo.Destinations AS DTerminator WITH (NOLOCK) ON C.TerminatorID = DTerminator.ID
					LEFT OUTER JOIN dbo.Destinations AS DOrigDialnumber WITH (NOLOCK) ON C.OriginalDialnumberID = DOrigDialnumber.ID
					LEFT OUTER JOIN dbo.Destinations AS DOrigCLID WITH (NOLOCK) ON C.OriginalClidID = DOrigCLID.ID
					LEFT OUTER JOIN dbo.Destinations AS DOrigAux WITH (NOLOCK) ON C.OriginatorAuxID = DOrigAux.ID
					LEFT OUTER JOIN dbo.Destinations AS DTermAux WITH (NOLOCK) ON C.TerminatorAuxID = DTermAux.ID
				 WHERE C.ID = @id");
			cmd.Parameters.AddWithValue("@id", CallID);
			using var rs = await cmd.ExecuteReaderAsync();
			if (rs.HasRows)
			{
				while (await rs.ReadAsync())
				{
					// Because of the LEFT JOINs, a destination text may be DBNull, and
					// DBNull.ToString() yields an empty string. The ID columns are converted
					// directly.
					return new DestinationsData()
					{
						CallID = CallID,
						OriginalCLID = rs["OriginalCLID"].ToString(),
						OriginalCLIDID = Convert.ToInt32(rs["OriginalClidID"]),
						OriginalDialnumber = rs["OriginalDialnumber"].ToString(),
						OriginalDialnumberID = Convert.ToInt32(rs["OriginalDialnumberID"]),
						Originator = rs["Originator"].ToString(),
						OriginatorAux = rs["OriginatorAux"].ToString(),
						OriginatorAuxID = Convert.ToInt32(rs["OriginatorAuxID"]),
						OriginatorID = Convert.ToInt32(rs["OriginatorID"]),
						Terminator = rs["Terminator"].ToString(),
						TerminatorAux = rs["TerminatorAux"].ToString(),
						TerminatorAuxID = Convert.ToInt32(rs["TerminatorAuxID"]),
						TerminatorID = Convert.ToInt32(rs["TerminatorID"])
					};
				}
			}

			return null;
		}

		/// <summary>
		/// Returns the amount of the named service for the subscriber, or null when the subscriber
		/// has no such service. With several rows, ExecuteScalarAsync takes the first column of the
		/// first row.
		/// </summary>
		public async Task<decimal?> GetFactorForServiceAsync(int AbonentID, string ServiceName)
		{
			using (var cmd = MSSQL.NewQuery(cn, "SELECT AbS.Amount FROM AbonentServices AS AbS INNER JOIN Services AS S ON AbS.ServiceID = S.ID WHERE S.Name = @servicename AND AbS.AbonentID = @abonentid"))
			{
				cmd.Parameters.AddWithValue("@abonentid", AbonentID);
				cmd.Parameters.AddWithValue("@servicename", ServiceName);
				var rz = await cmd.ExecuteScalarAsync();
				return rz != null ? (decimal?)Convert.ToDecimal(rz) : null;
			}
		}

		/// <summary>
		/// Calls ab_engine_getlinesettings for one line and direction, then builds the settings
		/// from its in-out parameters.
		/// </summary>
		public async Task<LineSettings> GetLineSettingsAsync(int PBXID, string Line, bool IsOutgoing)
		{
			using (var cmd = MSSQL.NewCommand(cn, "ab_engine_getlinesettings", true))
			{
				cmd.Parameters["@pbxid"].Value = PBXID;
				cmd.Parameters["@line"].Value = Line;
				cmd.Parameters["@isoutgoing"].Value = IsOutgoing ? 1 : 0;
				// These values are the defaults sent in: empty access code, Unknown call type,
				// provider 1 and DBNull for the rest. The procedure overwrites the ones it
				// resolves.
				cmd.Parameters["@accesscode"].Value = "";
				cmd.Parameters["@calltype"].Value = EnumCallType.Unknown;
				cmd.Parameters["@providerid"].Value = 1;
				cmd.Parameters["@providerid2"].Value = DBNull.Value;
				cmd.Parameters["@linkedpbx"].Value = DBNull.Value;
				cmd.Parameters["@abonentid"].Value = DBNull.Value;
				await cmd.ExecuteNonQueryAsync();

				// The provider and subscriber outputs go through ToNullableInt32If with the
				// literal 1 or 0 that was sent in, while the linked PBX uses plain
				// ToNullableInt32.
				return new LineSettings()
				{
					AccessCode = cmd.Parameters["@accesscode"].Value.ToString(),
					CallType = (EnumCallType)Convert.ToInt32(cmd.Parameters["@calltype"].Value),
					ProviderID = cmd.Parameters.ToNullableInt32If("@providerid", 1),
					ProviderID2 = cmd.Parameters.ToNullableInt32If("@providerid2", 1),
					LinkedPBXID = cmd.Parameters.ToNullableInt32("@linkedpbx"),
					VirtualAbonentID = cmd.Parameters.ToNullableInt32If("@abonentid", 0)
				};
			}
		}

		/// <summary>
		/// Loads the dialing codes and prefix length limits for one PBX, or null when the ID is
		/// unknown. MaxPrefixLength is the only nullable column read here.
		/// </summary>
		public async Task<PBXData> GetPBXDataAsync(int PBXID)
		{
			using var cmd = MSSQL.NewQuery(cn,
				@"SELECT TOP 1 InternalTarifID, InternationalCode, LongDistanceCode, RegionalCode, CountryCode,
				 MinPrefixLength, MaxPrefixLength FROM PBXs (NOLOCK) WHERE ID=@id");
			cmd.Parameters.AddWithValue("@id", PBXID);
			using var rs = await cmd.ExecuteReaderAsync();
			if (rs.HasRows)
			{
				while (await rs.ReadAsync())
				{
					return new PBXData()
					{
						ID = PBXID,
						CountryCode = rs["CountryCode"].ToString(),
						InternalTarifID = Convert.ToInt32(rs["InternalTarifID"]),
						MinPrefixLength = Convert.ToInt32(rs["MinPrefixLength"]),
						MaxPrefixLength = rs.ToNullableInt32("MaxPrefixLength"),
						InternationalCode = rs["InternationalCode"].ToString(),
						LongDistanceCode = rs["LongDistanceCode"].ToString(),
						RegionalCode = rs["RegionalCode"].ToString()
					};
				}
			}

			return null;
		}

		/// <summary>
		/// Reads the tariff, category and call type configured for a code and provider, with a null
		/// provider treated as 1. Returns null when nothing is configured, and the first row when
		/// several exist.
		/// </summary>
		public async Task<RateSettingsData> GetRateSettingsAsync(int TelephoneID, int? ProviderID)
		{
			using var cmd = MSSQL.NewQuery(cn, "SELECT TariffID,CategoryID,CallType FROM TelephoneCodeSettings WHERE CodeID=@telephoneid AND CallProviderID=@providerid");
			cmd.Parameters.AddWithValue("@telephoneid", TelephoneID);
			cmd.Parameters.AddWithValue("@providerid", ProviderID ?? 1);
			using var rs = await cmd.ExecuteReaderAsync();
			if (rs.HasRows)
			{
				while (await rs.ReadAsync())
				{
					return new RateSettingsData()
					{
						CallType = (EnumCallType)Convert.ToInt32(rs["CallType"]),
						CategoryID = Convert.ToInt32(rs["CategoryID"]),
						RateID = Convert.ToInt32(rs["TariffID"])
					};
				}
			}

			return null;
		}

		/// <summary>
		/// Returns the cached code ID, or 0 when the number is not cached for that provider, since
		/// a missing row gives null and the fallback is 0.
		/// </summary>
		public async Task<int> GetTelephoneFromCacheAsync(string Telephone, int ProviderID)
		{
			using (var cmd = MSSQL.NewQuery(cn, "select CodeID from TelephoneCodesCache where Telephone=@telephone and ProviderID=@providerid"))
			{
				cmd.Parameters.AddWithValue("@telephone", Telephone);
				cmd.Parameters.AddWithValue("@providerid", ProviderID);
				return Convert.ToInt32(await cmd.ExecuteScalarAsync() ?? 0);
			}
		}

		/// <summary>
		/// Tests whether the number falls inside any Type 0 range of the PBX's numbering plan, with
		/// both bounds inclusive through BETWEEN. The number must parse as a BIGINT on the server,
		/// otherwise SQL Server raises a conversion error.
		/// </summary>
		public async Task<bool> InNumberingPlanAsync(int PBXID, string Telephone)
		{
			using (var cmd = MSSQL.NewQuery(cn, "SELECT count(id) FROM dbo.DNPlanes  WHERE  CAST(@dn AS BIGINT) BETWEEN FromBinary AND ToBinary AND PBXID=@pbxid AND Type=0"))
			{
				cmd.Parameters.AddWithValue("@dn", Telephone);
				cmd.Parameters.AddWithValue("@pbxid", PBXID);
				return Convert.ToInt32(await cmd.ExecuteScalarAsync()) > 0;
			}
		}

		public async Task<PrefixesData> ProcessPrefixesAsync(PBXData PBX, DateTime CallDateTime,
										string Telephone, bool IsIncoming)
		{
			using (var cmd = MSSQL.NewCommand(cn, "ab_engine_getprefixes", true))
			{
				cmd.Parameters["@pbxid"].Value = PBX.ID;
				cmd.Parameters["@isincoming"].Value = IsIncoming ? 1 : 0;
				cmd.Parameters["@longdistancecode"].Value = PBX.LongDistanceCode;
				cmd.Parameters["@regionalcode"].Value = PBX.RegionalCode;
				cmd.Parameters["@minprefixlen"].Value = PBX.MinPrefixLength;
				cmd.Parameters["@recdate"].Value = CallDateTime;
				cmd.Parameters["@telephone"].Value = Telephone;
				cmd.Parameters["@maxprefixlen"].Value = PBX.MaxPrefixLength;
				await cmd.ExecuteNonQueryAsync();

				// IsSave is true for any positive @issaved; the provider may come back null.
				return new PrefixesData
				{
					IsSave = Convert.ToInt32(cmd.Parameters["@issaved"].Value) > 0,
					ProviderID = cmd.Parameters.ToNullableInt32("@providerid"),
					NewTelephone = cmd.Parameters["@telephone"].Value.ToString()
				};
			}
		}

		/// <summary>
		/// Passes a call's cost, duration, tariff setting, number and PBX for the subscriber to
		/// ab_engine_removecost.
		/// </summary>
		public async Task RemoveCostAsync(int AbonentID, DateTime CallDateTime, decimal Cost, int CallSeconds, int? TarifSettingID, string DN, int PBXID)
		{
			using (var cmd = MSSQL.NewCommand(cn, "ab_engine_removecost", true))
			{
				cmd.Parameters["@abonentid"].Value = AbonentID;
				cmd.Parameters["@recdate"].Value = CallDateTime;
				cmd.Parameters["@cost"].Value = Cost;
				cmd.Parameters["@durationseconds"].Value = CallSeconds;
				cmd.Parameters["@tariffsettingid"].Value = TarifSettingID;
				cmd.Parameters["@dn"].Value = DN;
				cmd.Parameters["@pbxid"].Value = PBXID;
				await cmd.ExecuteNonQueryAsync();
			}
		}

		public async Task RemoveLimitingAsync(int PBXID, int AbonentID, int CategoryID, string Trunk, decimal Cost, int CallSeconds, int LimitingType)
		{
			using (var cmd = MSSQL.NewCommand(cn, "ab_engine_limiting_remove", true))
			{
				cmd.Parameters["@pbxid"].Value = PBXID;
				cmd.Parameters["@abonentid"].Value = AbonentID;
				cmd.Parameters["@categoryid"].Value = CategoryID;
				cmd.Parameters["@trunk"].Value = Trunk;
				cmd.Parameters["@cost"].Value = Cost;
				cmd.Parameters["@durationseconds"].Value = CallSeconds;
				cmd.Parameters["@updatedebits"].Value = LimitingType;
				await cmd.ExecuteNonQueryAsync();
			}
		}
		#endregion

		#region Functions

		/// <summary>
		/// Calls ab_engine_getdestination with the number and returns the procedure's return value
		/// as the destination ID.
		/// </summary>
		public async Task<int> GetDestinationIDAsync(string Telephone)
		{
			using (var cmd = MSSQL.NewCommand(cn, "ab_engine_getdestination", true))
			{
				cmd.Parameters["@number"].Value = Telephone;
				await cmd.ExecuteNonQueryAsync();
				return Convert.ToInt32(cmd.Parameters["@RETURN_VALUE"].Value);
			}
		}

		/// <summary>
		/// Writes the billing results back into one Calls row. The dial-number and CLID IDs come
		/// from Destinations, and everything else comes from UpdatedFields.
		/// </summary>
		public async Task UpdateCallAsync(UpdatedCallData UpdatedFields, DestinationsData Destinations)
		{
			using (var cmd = MSSQL.NewQuery(cn,
					@"UPDATE Calls
							SET
							DialnumberId=@dialnumberid,
							AccessCode=@accesscode,
							ClidId=@clidid,
							CallType=@calltype,
							CallDirection=@calldirection,
							FromAbonentId=@fromabonentid,
							FromAbonentPlaneId=@fromabonentplaneid,
							ToAbonentId=@toabonentid,
							ToAbonentPlaneId=@toabonentplaneid,
							FromTelephoneId=@fromtelephoneid,
							ToTelephoneId=@totelephoneid,
							CategoryId=ISNULL(@categoryid,1),
							Tarif=@tarif,
							Cost=@cost,
							TarifSettingId=@tariffsettingid,
							Cost2=@cost2,
							TarifSettingId2=@tariffsettingid2,
							ProviderID=@provider,
							ProviderID2=@provider2
							WHERE
							ID=@id"))
			{
				// Each parameter gets an explicit SqlDbType so that DBNull values still carry a
				// type. BigInt for @id matches the long call IDs, and Money holds the rate and
				// costs.
				cmd.Parameters.Add("@dialnumberid", SqlDbType.Int); cmd.Parameters["@dialnumberid"].Value = Destinations.OriginalDialnumberID;
				cmd.Parameters.Add("@accesscode", SqlDbType.NVarChar); cmd.Parameters["@accesscode"].Value = UpdatedFields.AccessCode;
				cmd.Parameters.Add("@clidid", SqlDbType.Int); cmd.Parameters["@clidid"].Value = Destinations.OriginalCLIDID;
				cmd.Parameters.Add("@calltype", SqlDbType.SmallInt); cmd.Parameters["@calltype"].Value = UpdatedFields.CallType;
				cmd.Parameters.Add("@calldirection", SqlDbType.TinyInt); cmd.Parameters["@calldirection"].Value = UpdatedFields.Direction;
				// Each nullable field is sent as DBNull when it has no value, which writes NULL
				// into the matching column.
				cmd.Parameters.Add("@fromabonentid", SqlDbType.Int); if (UpdatedFields.FromAbonentID.HasValue) { cmd.Parameters["@fromabonentid"].Value = UpdatedFields.FromAbonentID; } else { cmd.Parameters["@fromabonentid"].Value = DBNull.Value; }
				cmd.Parameters.Add("@fromabonentplaneid", SqlDbType.Int); if (UpdatedFields.FromAbonentPlanID.HasValue) { cmd.Parameters["@fromabonentplaneid"].Value = UpdatedFields.FromAbonentPlanID; } else { cmd.Parameters["@fromabonentplaneid"].Value = DBNull.Value; }
				cmd.Parameters.Add("@toabonentid", SqlDbType.Int); if (UpdatedFields.ToAbonentID.HasValue) { cmd.Parameters["@toabonentid"].Value = UpdatedFields.ToAbonentID; } else { cmd.Parameters["@toabonentid"].Value = DBNull.Value; }
				cmd.Parameters.Add("@toabonentplaneid", SqlDbType.Int); if (UpdatedFields.ToAbonentPlanID.HasValue) { cmd.Parameters["@toabonentplaneid"].Value = UpdatedFields.ToAbonentPlanID; } else { cmd.Parameters["@toabonentplaneid"].Value = DBNull.Value; }
				cmd.Parameters.Add("@fromtelephoneid", SqlDbType.Int); if (UpdatedFields.FromTelephoneID.HasValue) { cmd.Parameters["@fromtelephoneid"].Value = UpdatedFields.FromTelephoneID; } else { cmd.Parameters["@fromtelephoneid"].Value = DBNull.Value; }
				cmd.Parameters.Add("@totelephoneid", SqlDbType.Int); if (UpdatedFields.ToTelephoneID.HasValue) { cmd.Parameters["@totelephoneid"].Value = UpdatedFields.ToTelephoneID; } else { cmd.Parameters["@totelephoneid"].Value = DBNull.Value; }
				// A NULL category reaching the server is stored as 1 through ISNULL(@categoryid,1)
				// in the UPDATE.
				cmd.Parameters.Add("@categoryid", SqlDbType.Int); cmd.Parameters["@categoryid"].Value = UpdatedFields.CategoryID;
				cmd.Parameters.Add("@tarif", SqlDbType.Money); cmd.Parameters["@tarif"].Value = UpdatedFields.Tarif;
				cmd.Parameters.Add("@cost", SqlDbType.Money); cmd.Parameters["@cost"].Value = UpdatedFields.Cost;
				cmd.Parameters.Add("@cost2", SqlDbType.Money); if (UpdatedFields.Cost2.HasValue) { cmd.Parameters["@cost2"].Value = UpdatedFields.Cost2; } else { cmd.Parameters["@cost2"].Value = DBNull.Value; }
				cmd.Parameters.Add("@tariffsettingid", SqlDbType.Int); if (UpdatedFields.RateSettingID.HasValue) { cmd.Parameters["@tariffsettingid"].Value = UpdatedFields.RateSettingID; } else { cmd.Parameters["@tariffsettingid"].Value = DBNull.Value; }
				cmd.Parameters.Add("@tariffsettingid2", SqlDbType.Int); if (UpdatedFields.RateSettingID2.HasValue) { cmd.Parameters["@tariffsettingid2"].Value = UpdatedFields.RateSettingID2; } else { cmd.Parameters["@tariffsettingid2"].Value = DBNull.Value; }
				cmd.Parameters.Add("@provider", SqlDbType.Int); if (UpdatedFields.ProviderID.HasValue) { cmd.Parameters["@provider"].Value = UpdatedFields.ProviderID; } else { cmd.Parameters["@provider"].Value = DBNull.Value; }
				cmd.Parameters.Add("@provider2", SqlDbType.Int); if (UpdatedFields.ProviderID2.HasValue) { cmd.Parameters["@provider2"].Value = UpdatedFields.ProviderID2; } else { cmd.Parameters["@provider2"].Value = DBNull.Value; }
				cmd.Parameters.Add("@id", SqlDbType.BigInt); cmd.Parameters["@id"].Value = UpdatedFields.CallID;
				await cmd.ExecuteNonQueryAsync();
			}
		}
		#endregion

		#region More Common logic methods

		/// <summary>
		/// Returns the call provider of the first TelephoneCodeSettings row with this tariff, or 0
		/// when none exists. The query has no ORDER BY, so when several rows match, which row is
		/// used is not fixed.
		/// </summary>
		public async Task<int> GetCallProviderIDForRateSettingAsync(int RateSettingID)
		{
			using var cmd = MSSQL.NewQuery(cn,
										"SELECT CallProviderID FROM TelephoneCodeSettings where TariffID = @tariftelephineid");
			cmd.Parameters.AddWithValue("@tariftelephineid", RateSettingID);
			return Convert.ToInt32(await cmd.ExecuteScalarAsync() ?? 0);
		}

		public async Task<int> GetDayTypeAsync(int CallProviderID, DateTime CallDateTime)
		{
			using (var cmd = MSSQL.NewCommand(cn, "ab_engine_getdaytype", true))
			{
				cmd.Parameters["@providerid"].Value = CallProviderID;
				cmd.Parameters["@calldate"].Value = CallDateTime;
				cmd.Parameters["@daytype"].Value = 1;
				await cmd.ExecuteNonQueryAsync();
				return Convert.ToInt32(cmd.Parameters["@daytype"].Value);
			}
		}

		/// <summary>
		/// Finds the DNs row that assigns the number to the subscriber on the PBX at the call time,
		/// with the FromDate and ToDate bounds inclusive. Convert.ToInt32(null) is 0, so the result
		/// is 0 when no row matches.
		/// </summary>
		public async Task<int> GetDNIDAsync(int AbonentID, string Telephone, DateTime CallDateTime, int PBXID)
		{
			using (var cmd = MSSQL.NewQuery(cn, "SELECT TOP 1 ID FROM dbo.DNs WHERE AbonentID=@abonentid AND DN=@dn AND @calldatetime BETWEEN FromDate AND ToDate AND PBXID=@pbxid"))
			{
				cmd.Parameters.AddWithValue("@abonentid", AbonentID);
				cmd.Parameters.AddWithValue("@dn", Telephone);
				cmd.Parameters.AddWithValue("@calldatetime", CallDateTime);
				cmd.Parameters.AddWithValue("@pbxid", PBXID);
				return Convert.ToInt32(await cmd.ExecuteScalarAsync());
			}
		}

		public async Task<decimal> ConvertToMainCurrency(DateTime CallDateTime, int CurrencyID, decimal Value)
		{
			using (var cmd = MSSQL.NewCommand(cn, "ab_engine_getratevalue", true))
			{
				cmd.Parameters["@recdate"].Value = CallDateTime;
				cmd.Parameters["@fromcurrencyid"].Value = CurrencyID;
				cmd.Parameters["@amount"].Value = Value;
				await cmd.ExecuteNonQueryAsync();
				return Convert.ToDecimal(cmd.Parameters["@amount"].Value);
			}
		}

		/// <summary>
		/// Picks the tariff stage with the smallest MaxAmount strictly above the usage. For
		/// example, with stages of 60, 300 and 600, a usage of 60 or 120 selects 300, and a usage
		/// of 600 matches nothing, so the result keeps its default Factor and MaxAmount.
		/// </summary>
		public async Task<StageSettingData> GetRateStageSettingAsync(int RateSettingID, long Usage)
		{
			var result = new StageSettingData();
			using var cmd = MSSQL.NewQuery(cn,
				@"SELECT TOP 1 MaxAmount, ScaleFactor FROM dbo.TarifStages WHERE TarifID=@tarifsettingid
				AND MaxAmount>@serviceusedamount ORDER BY MaxAmount ASC");
			cmd.Parameters.AddWithValue("@tarifsettingid", RateSettingID);
			cmd.Parameters.AddWithValue("@serviceusedamount", Usage);
			using var rs = await cmd.ExecuteReaderAsync();
			if (rs.HasRows)
			{
				while (await rs.ReadAsync())
				{
					result.Factor = Convert.ToDecimal(rs["ScaleFactor"]);
					result.MaxAmount = Convert.ToInt64(rs["MaxAmount"]);
				}
			}

			return result;
		}

		/// <summary>
		/// Loads the newest TarifSettings record of the subscriber plan and tariff whose RecDate is
		/// on or before the call. The tariff is reached through TelephoneCodeSettings.TariffID, so
		/// the RateSettingID argument is compared with a tariff ID.
		/// </summary>
		public async Task<RateSettingsFullData> GetRateFullSettingsAsync(int AbonentPlanID, int RateSettingID, DateTime CallDateTime, int DayType)
		{
			var result = new RateSettingsFullData();
			// NoAccounts is bit-inverted in SQL, so UseAccounts is true when the stored NoAccounts
			// is 0. In the modifier subquery, TimeFrom equal to TimeTo covers the whole day. With
			// 8 and 20, hours 8 through 19 match. With 22 and 6, hours 22, 23 and 0 through 5
			// match.
			using var cmd = MSSQL.NewQuery(cn,
										@"SELECT TOP 1 
											TarifSettings.ID,
											(~TarifSettings.NoAccounts) as NoAccounts,
											TarifSettings.AccountsDescription,
											Tarifs.Name,
											TarifSettings.RecDate,
											TarifSettings.AccountsDNs,
											TarifSettings.Tarif,
											TarifSettings.CurrencyID,
											TarifSettings.RoundTo,
											TarifSettings.FreeSeconds,
											TarifSettings.SubstractSeconds,
											TarifSettings.RoundCostTo,
											TarifSettings.ConnectionCostBefore,
											TarifSettings.ConnectionCostAfter,
											TarifSettings.ConnectionCostBound,
											TarifSettings.RoundDurationDown,
											TarifSettings.RoundCostDown,
											TarifSettings.MinimumDuration,
											(SELECT TOP 1 Tarif
													FROM dbo.TarifModifiers AS TM (NOLOCK)
													WHERE TM.TarifID=TarifSettings.ID AND
															TM.DayType=@dtype AND
															(
																(TimeFrom=TimeTo) OR			
																(TimeTo>TimeFrom AND @timeHour BETWEEN TimeFrom AND TimeTo-1) OR 
																(TimeTo<TimeFrom AND (@timeHour>=TimeFrom OR @timeHour<TimeTo))
															)
											) as TarifModifier,
											iif(EXISTS(SELECT TST.ID FROM dbo.TarifStages AS TST (NOLOCK) WHERE TST.TarifID=TarifSettings.ID), 1, 0) as ExistsStages,
											TarifSettings.Stages
										 FROM TelephoneCodeSettings(NOLOCK) 
										 inner join Tarifs on Tarifs.ID = TelephoneCodeSettings.TariffID
										 inner join TarifSettings on TarifSettings.TarifID = Tarifs.ID
										 WHERE
											TarifSettings.PlaneID=@abonentplaneid AND    
											TelephoneCodeSettings.TariffID=@tariftelephineid AND                         
											TarifSettings.RecDate<=@calldatetime
										 ORDER BY TarifSettings.RecDate DESC");
			cmd.Parameters.AddWithValue("@calldatetime", CallDateTime);
			cmd.Parameters.AddWithValue("@abonentplaneid", AbonentPlanID);
			cmd.Parameters.AddWithValue("@tariftelephineid", RateSettingID);
			// Only the hour is compared, so a call at 19:59 still falls in an 8 to 20 window, and
			// a call at 20:00 does not.
			cmd.Parameters.AddWithValue("@timeHour", CallDateTime.Hour);
			// С 2023-04-24 может существовать понедельный модификатор
			// ключ и тип дней определяем по типу провайдера через DayTypes
			cmd.Parameters.AddWithValue("@dtype", DayType);

			// When nothing matches, the method returns a RateSettingsFullData with default fields
			// rather than null, so callers must check its contents, for example RateSettingsID.
			using var rs = await cmd.ExecuteReaderAsync();
			if (rs.HasRows)
			{
				while (await rs.ReadAsync())
				{
					result.RateSettingsID = Convert.ToInt32(rs["ID"]);
					result.UseAccounts = Convert.ToInt32(rs["NoAccounts"]) > 0;
					result.AccountDescription = rs["AccountsDescription"].ToString();
					result.TarifName = rs["Name"].ToString();
					result.DNs = Convert.ToInt32(rs["AccountsDNs"]) > 0;
					result.RateValue = Convert.ToDecimal(rs["Tarif"]);
					result.CurrencyID = Convert.ToInt32(rs["CurrencyID"]);
					result.RoundToSeconds = Convert.ToInt32(rs["RoundTo"]);
					result.FreeSeconds = Convert.ToInt32(rs["FreeSeconds"]);
					result.SubstractSeconds = Convert.ToInt32(rs["SubstractSeconds"]);
					result.RoundCostTo = Convert.ToInt32(rs["RoundCostTo"]);
					// Connection costs are stored as absolute values, so a negative amount in the
					// table becomes positive here.
					result.ConnectionCostAfter = Math.Abs(Convert.ToDecimal(rs["ConnectionCostAfter"]));
					result.ConnectionCostBefore = Math.Abs(Convert.ToDecimal(rs["ConnectionCostBefore"]));
					result.ConnectionCostBound = Math.Abs(Convert.ToDecimal(rs["ConnectionCostBound"]));
					result.RoundDurationDown = Convert.ToInt32(rs["RoundDurationDown"]) > 0;
					result.RoundCostDown = Convert.ToInt32(rs["RoundCostDown"]) > 0;
					result.MinimalDuration = Convert.ToInt32(rs["MinimumDuration"]);
					// RateFactor stays null when no modifier matches the day type and hour.
					result.RateFactor = rs.ToNullableDecimal("TarifModifier");
					result.ExistStages = Convert.ToInt32(rs["ExistsStages"]) > 0;
					result.SingleCallStages = Convert.ToInt32(rs["Stages"]) > 0;
					result.RecDate = Convert.ToDateTime(rs["RecDate"]);
				}
			}

			return result;
		}

		/// <param name="AbonentPlanID">Тарифный план абонента</param>
		/// <param name="RateSettingID">Настройки вида тарифа</param>
		/// <param name="CallDateTime">Дата звонка</param>
		/// <param name="DayType">Тип дня для провайдера вызова</param>
		public async Task<RateSettingsFullData> GetRateFullSettingsForInternalAsync(int AbonentPlanID, int RateSettingID, DateTime CallDateTime, int DayType)
		{
			var result = new RateSettingsFullData();
			// If several modifiers match the hour, the LEFT JOIN yields several rows for the same
			// settings, and TOP 1 ordered only by RecDate keeps one of them. MinimumCostModifier
			// falls back to 0 through ISNULL when none matches.
			using var cmd = MSSQL.NewQuery(cn,
										@"SELECT TOP 1 
											TS.ID,
											(~TS.NoAccounts) as NoAccounts,
											TS.AccountsDescription,
											T.Name,
											TS.AccountsDNs,
											TS.Tarif as Tarif,
											TS.CurrencyID,
											TS.RoundTo,
											TS.RecDate,
											TS.FreeSeconds,
											TS.SubstractSeconds,
											TS.RoundCostTo,
											TS.ConnectionCostBefore,
											TS.ConnectionCostAfter,
											TS.ConnectionCostBound,
											TS.RoundDurationDown,
											TS.RoundCostDown,
											TS.MinimumDuration,
											TS.MinimumCost,
											TM.Tarif as TarifModifier,
											ISNULL(TM.MinimumCost,0) as MinimumCostModifier,
											iif(EXISTS(SELECT TST.ID FROM dbo.TarifStages AS TST (NOLOCK) WHERE TST.TarifID=TS.ID), 1, 0) as ExistsStages,
											TS.Stages
										 FROM dbo.TarifSettings AS TS (NOLOCK)
											INNER JOIN dbo.Tarifs AS T						 ON T.ID=TS.TarifID
											LEFT JOIN  dbo.TarifModifiers AS TM (NOLOCK) ON TM.TarifID=TS.ID AND TM.DayType=@dtype AND
												((TM.TimeFrom=TM.TimeTo) OR							
												(TM.TimeTo>TM.TimeFrom AND @timeHour BETWEEN TM.TimeFrom AND TM.TimeTo-1) OR 
												(TM.TimeTo<TM.TimeFrom AND (@timeHour>=TM.TimeFrom OR @timeHour<TM.TimeTo))
											)
										 WHERE
											TS.TarifID=@tarifid AND
											T.ID=TS.TarifID AND
											TS.PlaneID=@abonentplaneid AND     
											TS.RecDate<=@calldatetime
										 ORDER BY TS.RecDate DESC");
			cmd.Parameters.AddWithValue("@calldatetime", CallDateTime);
			cmd.Parameters.AddWithValue("@abonentplaneid", AbonentPlanID);
			cmd.Parameters.AddWithValue("@tarifid", RateSettingID);
			cmd.Parameters.AddWithValue("@timeHour", CallDateTime.Hour);
			// С 2023-04-24 может существовать понедельный модификатор
			// ключ и тип дней определяем по типу провайдера через DayTypes
			cmd.Parameters.AddWithValue("@dtype", DayType);

			// As in GetRateFullSettingsAsync, no match leaves a default-filled object instead of
			// null.
			using var rs = await cmd.ExecuteReaderAsync();
			if (rs.HasRows)
			{
				while (await rs.ReadAsync())
				{
					result.RateSettingsID = Convert.ToInt32(rs["ID"]);
					result.UseAccounts = Convert.ToInt32(rs["NoAccounts"]) > 0;
					result.AccountDescription = rs["AccountsDescription"].ToString();
					result.TarifName = rs["Name"].ToString();
					result.DNs = Convert.ToInt32(rs["AccountsDNs"]) > 0;
					result.RateValue = Convert.ToDecimal(rs["Tarif"]);
					result.CurrencyID = Convert.ToInt32(rs["CurrencyID"]);
					result.RoundToSeconds = Convert.ToInt32(rs["RoundTo"]);
					result.FreeSeconds = Convert.ToInt32(rs["FreeSeconds"]);
					result.SubstractSeconds = Convert.ToInt32(rs["SubstractSeconds"]);
					result.RoundCostTo = Convert.ToInt32(rs["RoundCostTo"]);
					result.ConnectionCostAfter = Math.Abs(Convert.ToDecimal(rs["ConnectionCostAfter"]));
					result.ConnectionCostBefore = Math.Abs(Convert.ToDecimal(rs["ConnectionCostBefore"]));
					result.ConnectionCostBound = Math.Abs(Convert.ToDecimal(rs["ConnectionCostBound"]));
					result.RoundDurationDown = Convert.ToInt32(rs["RoundDurationDown"]) > 0;
					result.RoundCostDown = Convert.ToInt32(rs["RoundCostDown"]) > 0;
					result.MinimalDuration = Convert.ToInt32(rs["MinimumDuration"]);
					result.MinimumCost = Convert.ToDecimal(rs["MinimumCost"]);
					result.RateFactor = rs.ToNullableDecimal("TarifModifier");
					// Unlike RateFactor, this value is never null, because the query replaces a
					// missing modifier cost with 0.
					result.MinimumCostFactor = Convert.ToDecimal(rs["MinimumCostModifier"]);
					result.ExistStages = Convert.ToInt32(rs["ExistsStages"]) > 0;
					result.SingleCallStages = Convert.ToInt32(rs["Stages"]) > 0;
					result.RecDate = Convert.ToDateTime(rs["RecDate"]);
				}
			}

			return result;
		}

		/// <summary>
		/// Maps a provider ID to the CallProvider row that uses it as either the incoming or the
		/// outgoing provider. No row gives 0 through Convert.ToInt32(null).
		/// </summary>
		public async Task<int> GetProviderByCallProviderIDAsync(int CallProviderID)
		{
			using var cmd = MSSQL.NewQuery(cn, "select top 1 ID from CallProvider where IncomingProviderID = @providerID or OutgoingProviderID = @providerID");
			cmd.Parameters.AddWithValue("@providerID", CallProviderID);
			return Convert.ToInt32(await cmd.ExecuteScalarAsync());
		}

		#endregion
		/// <summary>
		/// Closes and disposes the injected connection, so the caller must not use that connection
		/// again after disposing this instance.
		/// </summary>
		public void Dispose()
		{
			cn.Close();
			cn.Dispose();
		}
	}
}
