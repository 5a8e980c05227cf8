/*
 * Tests NewsFeedManager over HTTP. Each test stores feed XML in _files under a URL path, then asks
 * for news in one language. The cases are a local feed that exists, a missing local feed that
 * falls back to the English file, and no feed at all.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using QuataRo.Shared.NewsFeed;
using Xunit;

/// <summary>
/// The feed is served by an HttpListener on loopback that answers the files it holds and 404 for
/// any other path.
/// </summary>
public class NewsFeedManagerTests : IDisposable
{
    private const string EnglishFeed =
        "<?xml version=\"1.0\" encoding=\"utf-8\"?>" +
        "<News><Articles><Article><Title>Release 5.2</Title><Tag>update</Tag><Date>2024-03-01T00:00:00</Date>" +
        "<Uri>http://127.0.0.1/a/1</Uri><CountLikes>3</CountLikes><Important>true</Important>" +
        "<Comments><Comment><Author>Ann</Author><Text>Good</Text></Comment></Comments></Article></Articles></News>";

    private readonly HttpListener _listener = new HttpListener();
    private readonly Dictionary<string, string> _files = new Dictionary<string, string>();
    private readonly string _template;

    public NewsFeedManagerTests()
    {
        // Port 0 lets the system pick a free port, which is read back and released for the
        // HttpListener.
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();

        // The doubled braces leave a literal {0}, which the manager fills with the language, as in
        // news.de.xml.
        _template = $"http://127.0.0.1:{port}/info/news.{{0}}.xml";
        _listener.Prefixes.Add($"http://127.0.0.1:{port}/");
        _listener.Start();
        Task.Run(Serve);
    }

    private async Task Serve()
    {
        while (_listener.IsListening)
        {
            HttpListenerContext context;
            // Closing the listener in Dispose makes this call throw, which ends the loop.
            try { context = await _listener.GetContextAsync(); }
            catch { return; }

            bool found = _files.TryGetValue(context.Request.Url.AbsolutePath, out string body);
            context.Response.StatusCode = found ? 200 : 404;
            byte[] bytes = Encoding.UTF8.GetBytes(found ? body : "<html><body>Not found</body></html>");
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }
    }

    public void Dispose()
    {
        _listener.Close();
    }

    [Fact]
    public async Task LocalFeed_IsFetchedAndParsed()
    {
        // The changed title tells the German file apart from the English one.
        _files["/info/news.de.xml"] = EnglishFeed.Replace("Release 5.2", "Version 5.2");

        News news = await new NewsFeedManager(_template, "de").GetNewsAsync(CancellationToken.None);

        var article = Assert.Single(news.Articles);
        Assert.Equal("Version 5.2", article.Title);
        Assert.Equal(new DateTime(2024, 3, 1), article.Date);
        Assert.True(article.Important);
        Assert.Equal("Ann", Assert.Single(article.Comments).Author);
    }

    [Fact]
    public async Task MissingLocalFeed_FallsBackToEnglish()
    {
        _files["/info/news.en.xml"] = EnglishFeed;

        // news.uk.xml gets a 404, so the article comes from news.en.xml.
        News news = await new NewsFeedManager(_template, "uk").GetNewsAsync(CancellationToken.None);

        Assert.Equal("Release 5.2", Assert.Single(news.Articles).Title);
    }

    [Fact]
    public async Task NoFeedAtAll_GivesAnEmptyList()
    {
        // Both files answer 404, yet a News with an empty Articles list comes back.
        News news = await new NewsFeedManager(_template, "uk").GetNewsAsync(CancellationToken.None);

        Assert.Empty(news.Articles);
    }
}
