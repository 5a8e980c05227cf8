/*
 * Wraps the web API of one PBX device, reusing the base URL and session cookie that
 * ConnectionCollector keeps for each device ID. Login reuses the stored cookie, or it reads the
 * address and credentials from the device configuration in the database, posts them to api/login
 * and stores the cookies that come back. Every public query goes through the private GET or POST
 * methods, which attach the current cookies. GET and POST never throw: they report failures
 * through the RequestError event and return an empty string or a default PostResponseModel. The
 * public methods turn those failure results, and any JSON error, into empty models, so a caller
 * gets an empty result rather than an exception.
 */
using Microsoft.Data.SqlClient;
using Newtonsoft.Json;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TCX.Helpers;
using QuataRo.Tariscope.WebAdministration.TCX.Models;
using QuataRo.Tariscope.WebAdministration.TCX.Models.TCX;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.TCX
{
   /// <summary>
   /// Wraps one PBX device's web API; the base URL and session cookie come from
   /// ConnectionCollector, which keeps them per device.
   /// </summary>
   public class TCXConnection : IDisposable
   {
      /// <summary>
      /// Session cookies sent with each request. The value is null when the collector has nothing
      /// stored for the device.
      /// </summary>
      private CookieCollection cookieCollection;
      private readonly int DeviceID;
      /// <summary>
      /// Host and port prefix that "/{API}" is appended to. GetCredentials replaces it from the
      /// configuration, and TestConnection can also replace it.
      /// </summary>
      private string BaseURL;

      public event TCXConnectionEventHandler RequestError;

      static TCXConnection()
      {
         // The static constructor runs once, before the type is first used. It sets protocols for
         // the whole process, so it affects every HttpWebRequest, not only the ones made here.
         ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
      }

      /// <summary>
      /// HttpWebRequest.Timeout is in milliseconds, so GET and POST each wait up to 30 seconds.
      /// </summary>
      private int RequestTimeout = 30000;

      internal TCXConnection(int DeviceID)
      {
         this.DeviceID = DeviceID;
         BaseURL = ConnectionCollector.GetBaseURL(DeviceID);
         cookieCollection = ConnectionCollector.GetCookie(DeviceID);
      }

      /// <summary>
      ///    Login to the API. Uses the stored session cookie or makes a POST request
      ///    with the username and password and stores the active session cookie.
      /// </summary>
      /// <returns>true if an active session cookie is available</returns>
      public bool Login()
      {
         // Re-reads the collector instead of trusting the value fetched in the constructor, so a
         // cookie stored or changed since then is used.
         cookieCollection = ConnectionCollector.GetCookie(DeviceID);
         if (cookieCollection == null || cookieCollection.Count == 0)
         {
            // When nothing is stored or the stored collection is empty.
            UpdateCookie();
         }

         // The lifted comparison gives false when cookieCollection is null. A login that returns
         // no cookies therefore counts as failed.
         bool result = cookieCollection?.Count > 0;
         if (!result)
         {
            // This event is raised with Unauthorized whatever the cause. A transport or HTTP
            // failure during login has already been reported once by POST.
            RequestError?.Invoke(this, new TCXConnectionEventArgs("api/login", HttpStatusCode.Unauthorized,
               "Cannot login to the 3CX Phone System. Incorrect credentials"));
         }

         return result;
      }

      public PostResponseModel TestConnection(CredentialsModel credentials, string BaseURL)
      {
         // Replaces this instance's BaseURL and logs in without storing the cookie in the
         // collector. The caller judges success from the returned Cookie collection.
         this.BaseURL = BaseURL;
         return POST("api/login", JsonConvert.SerializeObject(credentials));
      }

      /// <summary>
      ///    Get the list of active calls.
      ///    Requires a valid session login(see the Login method)
      /// </summary>
      /// <returns>ActvieCalls object that holds an array of current calls</returns>
      public ActvieCallsListModel GetActiveCalls()
      {
         try
         {
            // On failure GET returns an empty string, for which JsonConvert returns null. The ??
            // then gives an empty model. The catch below only handles malformed JSON, because GET
            // catches its own errors.
            return JsonConvert.DeserializeObject<ActvieCallsListModel>(GET("api/activeCalls", "")) ?? new ActvieCallsListModel();
         }
         catch
         {
            RequestError?.Invoke(this, new TCXConnectionEventArgs("api/activeCalls", 0, 
               "Can not convert received data from the 3CX to the active calls"));
         }
         return new ActvieCallsListModel();
      }

      public void DropCall(int CallID)
      {
         // The response is ignored, so a failed drop shows up only through RequestError.
         POST("api/activeCalls/drop", JsonConvert.SerializeObject(new TCXIDModel { Id = CallID.ToString() }));
      }

      public SystemStatusModel GetSystemStatus()
      {
         try
         {
            return JsonConvert.DeserializeObject<SystemStatusModel>(GET("api/SystemStatus", "")) ?? new SystemStatusModel();
         }
         catch
         {
            RequestError?.Invoke(this, new TCXConnectionEventArgs("api/SystemStatus", 0,
               "Can not convert received data from the 3CX to a system status"));
         }
         return new SystemStatusModel();
      }

      public ExtensionListModel GetExtensions()
      {
         try
         {
            // Phones whose ExtensionNumber matches no extension Id are appended, with the number
            // used as Id and the phone name as FirstName. For example, extensions 100 and 101 plus
            // phones 101 and 102 add only 102.
            var extensions = JsonConvert.DeserializeObject<ExtensionListModel>(GET("api/ExtensionList", "")) ?? new ExtensionListModel();
            foreach (var phone in GetPhoneList())
            {
               if (extensions.list.FirstOrDefault(x => x.Id == phone.ExtensionNumber) == null)
               {
                  extensions.list.Add(new ExtensionModel()
                  {
                     Id = phone.ExtensionNumber,
                     Number = phone.ExtensionNumber,
                     FirstName = phone.Name
                  });
               }
            }

            return extensions;
         }
         catch
         {
            RequestError?.Invoke(this, new TCXConnectionEventArgs("api/ExtensionList", 0,
               "Can not convert received data from the 3CX to an extenisons list"));
         }
         return new ExtensionListModel();
      }
      public ExtensionModel GetExtension(string Extension)
      {
         try
         {
            // The "set" endpoint returns the object's details as ActiveObject fields. Each field's
            // data is in _value.
            var get_extension_details = POST("api/ExtensionList/set", JsonConvert.SerializeObject(new TCXIDModel { Id = Extension }));
            if (get_extension_details.Status == HttpStatusCode.OK)
            {
               var res = JsonConvert.DeserializeObject<ActiveObjectResponseModel>(get_extension_details.Data);
               return new ExtensionModel
               {
                  Id = Extension,
                  Number = Extension,
                  FirstName = res.ActiveObject.FirstName._value,
                  LastName = res.ActiveObject.LastName._value,
                  Email = res.ActiveObject.Email._value
               };
            }

            // When the detail request does not return OK, the phone list is used as a fallback,
            // and it supplies only the number and name.
            var phone = GetPhoneList().FirstOrDefault(x => x.ExtensionNumber == Extension);
            if (phone != null)
            {
               return new ExtensionModel
               {
                  Id = phone.ExtensionNumber,
                  Number = phone.ExtensionNumber,
                  FirstName = phone.Name
               };
            }
         }
         catch
         {
            RequestError?.Invoke(this, new TCXConnectionEventArgs("api/ExtensionList/set", 0,
               "Can not convert received data from the 3CX to an extension"));
         }
         // Reached when neither source has the extension or when parsing throws. The caller gets
         // an empty ExtensionModel, not null.
         return new ExtensionModel();
      }

      public List<Phone> GetPhoneList()
      {
         try
         {
            return JsonConvert.DeserializeObject<List<Phone>>(GET("api/PhoneList", "")) ?? new List<Phone>();
         }
         catch
         {
            RequestError?.Invoke(this, new TCXConnectionEventArgs("api/PhoneList", 0,
               "Can not convert received data from the 3CX to an phone list"));
         }
         return new List<Phone>();
      }

      public CallLogModel GetCallsLog(string Extension)
      {
         try
         {
            // Asks for today's calls from the given extension, matched by number, starting at row
            // 0. At most 200 rows are requested, so any further calls made today are not returned.
            var query = new Dictionary<string, object>
            {
               { "callState", "All" }, { "dateRangeType", "Today" },
               { "fromFilter", Extension }, { "fromFilterType", "MatchNumber" },
               { "numberOfRows", 200 }, { "startRow", 0 }
            };
            return JsonConvert.DeserializeObject<CallLogModel>(GET("api/CallLog", Utils.GetParams(query))) ?? new CallLogModel();
         }
         catch
         {
            RequestError?.Invoke(this, new TCXConnectionEventArgs("api/CallLog", 0,
            "Can not convert received data from the 3CX to a call log data"));
         }
         return new CallLogModel();
      }

      public QueuesListModel GetQueuesList()
      {
         try
         {
            return JsonConvert.DeserializeObject<QueuesListModel>(GET("api/QueueList", "")) ?? new QueuesListModel();
         }
         catch
         {
            RequestError?.Invoke(this, new TCXConnectionEventArgs("api/QueueList", 0,
               "Can not convert received data from the 3CX to an queues list"));
         }
         return new QueuesListModel();
      }

      public List<QueueMemberModel> GetQueueMembers(string QueueID)
      {
         List<QueueMemberModel> Members = new List<QueueMemberModel>();

         try
         {
            // The queue details list the selected member Ids separately from the possibleValues
            // objects. Each selected Id is resolved to its object, and Ids with no match are
            // dropped. The result keeps the order of the selected list.
            var get_queue_members = POST("api/QueueList/set", JsonConvert.SerializeObject(new TCXIDModel { Id = QueueID }));
            if (get_queue_members.Status == HttpStatusCode.OK)
            {
               var result = JsonConvert.DeserializeObject<QueueMemebersModel>(get_queue_members.Data);
               foreach (var selected in result.ActiveObject.Members.selected)
               {
                  var possibleMember = result.ActiveObject.Members.possibleValues.FirstOrDefault(x => x.Id == selected);
                  if (possibleMember != null)
                     Members.Add(possibleMember);
               }
            }
         }
         catch
         {
            RequestError?.Invoke(this, new TCXConnectionEventArgs("api/QueueList/set", 0,
               "Can not convert received data from the 3CX to the queue members"));
         }

         // If parsing throws partway through, the members collected so far are still returned.
         return Members;
      }

      /// <summary>
      /// Besides returning the credentials, this reloads BaseURL from the device configuration and
      /// pushes it to the collector. A changed address therefore takes effect at the next login.
      /// </summary>
      private CredentialsModel GetCredentials()
      {
         using (SqlConnection sql = TariscopeSettings.Connection.GetConnection())
         {
            TCXConfiguration configuration = new TCXConfiguration();
            // The parsed configuration replaces the empty instance created on the line above.
            configuration = (configuration as object).FromXml<TCXConfiguration>(PBXs.Instance(sql).GetConfiguration(DeviceID));
            BaseURL = $"{configuration.FQDN}:{configuration.Port}";
            ConnectionCollector.UpdateBaseURL(DeviceID, BaseURL);
            return new CredentialsModel
            {
               Username = configuration.Username,
               Password = configuration.Password
            };
         }
      }

      private void UpdateCookie()
      {
         // GetCredentials must run before the POST, because it sets the BaseURL that Authorization
         // posts to. A failed login yields the default model's empty Cookie collection, which is
         // stored as well, so Login sees Count 0.
         cookieCollection = Authorization(GetCredentials());
         ConnectionCollector.UpdateCookie(DeviceID, cookieCollection.DeepClone());
      }

      private CookieCollection Authorization(CredentialsModel credentials)
      {
         return POST("api/login", JsonConvert.SerializeObject(credentials)).Cookie;
      }

      private string GET(string API, string Params = "")
      {
         try
         {
            // A "?" is always appended, even when Params is empty.
            var request = (HttpWebRequest)WebRequest.Create($"{BaseURL}/{API}?{Params}");
            request.Timeout = RequestTimeout;
            // A new container is built for each request, so cookies returned by a GET are not
            // kept.
            request.CookieContainer = new CookieContainer();
            request.CookieContainer.Add(cookieCollection);
            request.AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;
            // GetResponse throws a WebException for 4xx and 5xx statuses. Those end up in the
            // catch with status 0, so this branch sees only other non-OK statuses.
            using (var response = (HttpWebResponse)request.GetResponse())
            {
               if (response.StatusCode == HttpStatusCode.OK)
               {
                  using (var receiveStream = response.GetResponseStream())
                  using (var readStream = new StreamReader(receiveStream, Encoding.UTF8))
                  {
                     return readStream.ReadToEnd();
                  }
               }

               RequestError?.Invoke(this, new TCXConnectionEventArgs(API, response.StatusCode,
                  Utils.GetResponseData(response)));
               // An empty string is the failure signal the public methods rely on.
               return string.Empty;
            }
         }
         catch (Exception e)
         {
            RequestError?.Invoke(this, new TCXConnectionEventArgs(API, 0, e.Message));
            return string.Empty;
         }
      }

      private PostResponseModel POST(string API, string Content)
      {
         try
         {
            // The cookies are optional here, so an unauthenticated login request can still be
            // sent.
            var Cookies = new CookieContainer();
            var request = WebRequest.Create($"{BaseURL}/{API}");
            request.Timeout = RequestTimeout;
            request.Method = "POST";
            if (cookieCollection != null)
            {
               Cookies.Add(cookieCollection);
            }

            (request as HttpWebRequest).CookieContainer = Cookies;
            // ContentLength is set from the encoded byte count, not the string length, because the
            // header counts bytes.
            byte[] byteArray = Utils.GetUTF8ByteArray(Content);

            request.ContentType = "application/json";
            request.ContentLength = byteArray.Length;

            Stream dataStream = request.GetRequestStream();
            dataStream.Write(byteArray, 0, byteArray.Length);
            dataStream.Close();
            var response = (request.GetResponse() as HttpWebResponse);
            if (response.StatusCode == HttpStatusCode.OK)
            {
               return new PostResponseModel
               {
                  Status = response.StatusCode,
                  Data = Utils.GetResponseData(response),
                  Cookie = response.Cookies
               };
            }

            RequestError?.Invoke(this, new TCXConnectionEventArgs(API, 
               response.StatusCode, Utils.GetResponseData(response)));
         }
         catch (Exception e)
         {
            RequestError?.Invoke(this, new TCXConnectionEventArgs(API, 0, e.Message));
         }
         // Both a non-OK status and an exception end here, so callers receive the default model:
         // empty Data and cookies, and a status that is not OK.
         return new PostResponseModel();
      }

      /// <summary>
      /// Removes every subscribed handler, including the factory's logger, so the connection keeps
      /// no references to subscribers.
      /// </summary>
      public void Dispose()
      {
         if (RequestError != null)
         {
            foreach (Delegate d in RequestError.GetInvocationList())
               RequestError -= d as TCXConnectionEventHandler;
         }
      }
   }
}
