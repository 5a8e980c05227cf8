/*
 * Tests NBU's rate loading against a loopback HttpListener that answers exactly one request, with
 * NBU's static URL fields pointed at it before each load. The served JSON has two rows, code 840
 * at 40 and code 978 at 50. The tests check the query string sent, the rates for a UAH base and
 * for a USD base, and the message on a failed load. The URL fields are static, so each test sets
 * the one its load uses.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using QuataRo.Tariscope.WebAdministrator.Exchange;
using Xunit;

namespace QuataRo.Tariscope.WebAdministrator.Exchange.Tests
{
    public class NBUTests
    {
        private const string RATES = "[{\"r030\":840,\"txt\":\"US Dollar\",\"rate\":40,\"cc\":\"USD\",\"exchangedate\":\"30.06.2020\"}," +
                                     "{\"r030\":978,\"txt\":\"Euro\",\"rate\":50,\"cc\":\"EUR\",\"exchangedate\":\"30.06.2020\"}]";

        /// <summary>
        /// Serves the rates once on loopback and returns the address and the request that came.
        /// </summary>
        private static (string Url, Task<string> Request) Serve(string Body)
        {
            // Binding port 0 lets the system choose a free port; it is released so HttpListener
            // can take it.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();

            var listener = new HttpListener();
            string url = $"http://127.0.0.1:{port}/";
            listener.Prefixes.Add(url);
            listener.Start();

            // Answers the first request with Body, stops the listener and returns the query the
            // request had.
            var request = Task.Run(async () =>
            {
                var context = await listener.GetContextAsync();
                string query = context.Request.Url.Query;
                byte[] data = Encoding.UTF8.GetBytes(Body);
                context.Response.ContentType = "application/json";
                context.Response.OutputStream.Write(data, 0, data.Length);
                context.Response.Close();
                listener.Stop();
                return query;
            });

            return (url, request);
        }

        [Fact]
        public async Task LoadsTodaysRatesInHryvnia()
        {
            var (url, request) = Serve(RATES);
            // A load without a date uses this URL as given; the expected query "?json" proves it.
            NBU.NBU_EXCHANGE_URL = url + "exchange?json";

            var nbu = new NBU("UAH", 980);

            Assert.True(nbu.Load(), nbu.Message);
            Assert.Equal(40M, nbu.GetRateTo("USD"));
            Assert.Equal(50M, nbu.GetRateFrom(978));
            Assert.Equal("?json", await request);
        }

        [Fact]
        public async Task LoadsRatesOfADateAndConvertsToAnotherBase()
        {
            var (url, request) = Serve(RATES);
            // {0} receives the requested date as year, month and day digits with no separators, as
            // the expected query shows.
            NBU.NBU_EXCHANGE_BY_DATE_URL = url + "exchange?date={0}&json";

            var nbu = new NBU("USD", 840);

            Assert.True(nbu.Load(new DateTime(2020, 6, 30)), nbu.Message);
            Assert.Equal("?date=20200630&json", await request);
            // For a USD base each rate is divided by the USD rate: EUR gives 50 / 40 = 1.25 for
            // GetRateFrom and 40 / 50 = 0.8 for GetRateTo.
            Assert.Equal(0.8M, nbu.GetRateTo("EUR"));
            Assert.Equal(1.25M, nbu.GetRateFrom(978));
            // A currency missing from the list gives zero.
            Assert.Equal(0M, nbu.GetRateTo("GBP"));
        }

        [Fact]
        public void FailedLoadKeepsTheMessage()
        {
            // The response is not JSON, so Load returns false; the request task is not awaited.
            var (url, _) = Serve("not json");
            NBU.NBU_EXCHANGE_BY_DATE_URL = url + "exchange?date={0}&json";

            var nbu = new NBU("UAH", 980);

            Assert.False(nbu.Load(DateTime.Today));
            Assert.False(string.IsNullOrEmpty(nbu.Message));
        }
    }
}
