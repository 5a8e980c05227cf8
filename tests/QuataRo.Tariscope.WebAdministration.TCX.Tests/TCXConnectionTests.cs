/*
 * Checks the PBX web client against an HttpListener server on loopback that logs each request and
 * answers it through a per-test handler. The first test checks that TestConnection posts the
 * credentials to the login path and reports success or a message. The next two preset a base URL
 * and session cookie for a device id in the static ConnectionCollector, then call TCXConnection.
 * They clear that state afterwards so it does not reach other tests. The last test needs no server
 * and checks how call parties are turned into numbers and directions.
 */
namespace QuataRo.Tariscope.WebAdministration.TCX.Tests
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Net;
    using System.Net.Sockets;
    using System.Text;
    using System.Threading.Tasks;
    using QuataRo.Tariscope.Common;
    using QuataRo.Tariscope.WebAdministration.TCX.Models.TCX;
    using Xunit;

    /// <summary>
    /// The PBX web API is played by an HttpListener on loopback; each handler answers one path.
    /// </summary>
    public class TCXConnectionTests
    {
        /// <summary>
        /// Binds a free loopback port, runs one serving loop until disposed, and records a line for
        /// every request it receives.
        /// </summary>
        private sealed class FakePbx : IDisposable
        {
            private readonly HttpListener listener = new HttpListener();
            /// <summary>
            /// Gets the request and its already-read body; returns the status, the response text
            /// and a Set-Cookie value, or null to send no cookie.
            /// </summary>
            private readonly Func<HttpListenerRequest, string, (int Status, string Body, string Cookie)> answer;
            private readonly Task loop;
            /// <summary>
            /// One entry per request, in the order the loop took them, as "METHOD path body
            /// cookie:header", which the tests match by prefix or suffix.
            /// </summary>
            public readonly List<string> Requests = new List<string>();
            /// <summary>
            /// Has no trailing slash; the listener prefix adds one, because HttpListener prefixes
            /// must end in "/".
            /// </summary>
            public string Url { get; }
            public int Port { get; }

            public FakePbx(Func<HttpListenerRequest, string, (int, string, string)> answer)
            {
                // Binding to port 0 makes the OS pick a free port. The probe then releases it so
                // the HttpListener can claim the same number.
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                Port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
                Url = "http://127.0.0.1:" + Port;
                this.answer = answer;
                listener.Prefixes.Add(Url + "/");
                listener.Start();
                loop = Task.Run(Serve);
            }

            /// <summary>
            /// Serves requests one at a time, so the handler never runs for two requests at once.
            /// </summary>
            private async Task Serve()
            {
                while (listener.IsListening)
                {
                    HttpListenerContext context;
                    // After Dispose stops the listener, the pending GetContextAsync throws, and
                    // returning here ends the loop.
                    try { context = await listener.GetContextAsync(); } catch { return; }
                    // The body is read in full before the handler runs so the handler can match on
                    // its text.
                    string body = new StreamReader(context.Request.InputStream).ReadToEnd();
                    // The loop runs on a pool thread while the test thread reads the list, so each
                    // entry is added under a lock on it.
                    lock (Requests)
                        Requests.Add(context.Request.HttpMethod + " " + context.Request.Url.AbsolutePath + " " + body + " cookie:" + context.Request.Headers["Cookie"]);
                    var (status, text, cookie) = answer(context.Request, body);
                    context.Response.StatusCode = status;
                    // The cookie header is added only when the handler returns one, so failed
                    // logins set no session.
                    if (cookie != null)
                        context.Response.Headers.Add("Set-Cookie", cookie);
                    byte[] bytes = Encoding.UTF8.GetBytes(text);
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    // Closing the response sends it and frees the context before the next
                    // GetContextAsync.
                    context.Response.Close();
                }
            }

            /// <summary>
            /// Stopping the listener is what ends Serve.
            /// </summary>
            public void Dispose()
            {
                listener.Stop();
                listener.Close();
            }
        }

        [Fact]
        public void TestConnectionLogsInWithTheCredentials()
        {
            // Only a login body carrying the expected password field gets 200 with a session
            // cookie; any other body gets 401.
            using var pbx = new FakePbx((request, body) => body.Contains("\"Password\":\"secret\"")
                ? (200, "AuthSuccess", "session=abc; path=/")
                : (401, "Bad credentials", null));

            // The host is passed without a port and the port separately, so the client must
            // combine them to reach the listener.
            var accepted = TCXConnectionFactory.TestConnection("http://127.0.0.1", pbx.Port, "admin", "secret");
            var refused = TCXConnectionFactory.TestConnection("http://127.0.0.1", pbx.Port, "admin", "wrong");

            Assert.True(accepted.Success);
            Assert.StartsWith("POST /api/login {\"Username\":\"admin\"", pbx.Requests[0]);
            Assert.False(refused.Success);
            // A refused login must report a non-blank message and not only fail.
            Assert.False(string.IsNullOrWhiteSpace(refused.Message));
        }

        [Fact]
        public void GetExtensionsSendsTheSessionAndAddsPhonesMissingFromTheList()
        {
            // Each API path gets its own canned JSON; any other path answers 404 with an empty
            // body.
            using var pbx = new FakePbx((request, body) => request.Url.AbsolutePath switch
            {
                "/api/ExtensionList" => (200, "{\"list\":[{\"Id\":\"101\",\"Number\":\"101\",\"FirstName\":\"Ann\",\"LastName\":\"Lee\"}]}", null),
                "/api/PhoneList" => (200, "[{\"ExtensionNumber\":\"101\",\"Name\":\"Ann's phone\"},{\"ExtensionNumber\":\"102\",\"Name\":\"Lobby\"}]", null),
                _ => (404, "", null)
            });
            // Each test uses its own device id because ConnectionCollector state is keyed by
            // device and static.
            const int deviceId = 4711;
            ConnectionCollector.UpdateBaseURL(deviceId, pbx.Url);
            // Presetting the cookie lets the connection call the API without a login request. The
            // domain matches the listener host so the cookie is sent.
            ConnectionCollector.UpdateCookie(deviceId, new CookieCollection { new Cookie("session", "abc", "/", "127.0.0.1") });

            ExtensionListModel extensions;
            using (var connection = new TCXConnection(deviceId))
                extensions = connection.GetExtensions();
            // Clears this device's URL and cookie so static state does not carry into other tests.
            ConnectionCollector.ResetData(deviceId);

            // The extension list has only 101. Phone 102 is in the phone list alone and must be
            // appended after it.
            Assert.Equal(new[] { "101", "102" }, extensions.list.ConvertAll(x => x.Id));
            Assert.Equal("Lee", extensions.list[0].LastName);
            // For a phone with no extension entry, the phone's Name ends up in FirstName.
            Assert.Equal("Lobby", extensions.list[1].FirstName);
            // Every request, to both endpoints, must carry the preset session cookie.
            Assert.All(pbx.Requests, r => Assert.EndsWith("cookie:session=abc", r));
        }

        [Fact]
        public void ExtensionOfACallCarriesTheNumberThatAbonentsAreMatchedBy()
        {
            // This endpoint's ActiveObject wraps the name fields in objects with a _value member
            // and has an Id but no Number.
            using var pbx = new FakePbx((request, body) => request.Url.AbsolutePath switch
            {
                "/api/ExtensionList/set" => (200, "{\"Id\":7,\"ActiveObject\":{\"Id\":\"101\",\"FirstName\":{\"_value\":\"Ann\"},\"LastName\":{\"_value\":\"Lee\"},\"Email\":{\"_value\":\"\"}}}", null),
                _ => (404, "", null)
            });
            const int deviceId = 4712;
            ConnectionCollector.UpdateBaseURL(deviceId, pbx.Url);
            ConnectionCollector.UpdateCookie(deviceId, new CookieCollection { new Cookie("session", "abc", "/", "127.0.0.1") });

            ExtensionModel extension;
            using (var connection = new TCXConnection(deviceId))
                extension = connection.GetExtension("101");
            ConnectionCollector.ResetData(deviceId);

            // The response has no Number field, yet the model must give the id asked for, since
            // abonents are matched by this number.
            Assert.Equal("101", extension.Number);
            Assert.Equal("Lee", extension.LastName);
        }

        [Fact]
        public void ActiveCallsAreReadAsNumbersAndDirections()
        {
            // The number sits in parentheses on the caller and after a space on the callee;
            // GetNumber(true) reads the caller and GetNumber(false) the callee.
            var call = new ActiveCallModel { Caller = "John Smith (101)", Callee = "Desk 5551234" };

            Assert.Equal("101", call.GetNumber(true));
            Assert.Equal("5551234", call.GetNumber(false));
            // Covers the four mixes of a short and a long number as first and second party.
            Assert.Equal(CallDirection.Outgoing, ActiveConnectionProcessor.GetDirection("101", "5551234"));
            Assert.Equal(CallDirection.Incoming, ActiveConnectionProcessor.GetDirection("5551234", "101"));
            Assert.Equal(CallDirection.Internal, ActiveConnectionProcessor.GetDirection("101", "102"));
            Assert.Equal(CallDirection.Unknown, ActiveConnectionProcessor.GetDirection("5551234", "5559876"));
        }
    }
}
