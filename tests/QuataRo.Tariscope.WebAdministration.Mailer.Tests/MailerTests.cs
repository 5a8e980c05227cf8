/*
 * Tests Mailer against a scripted SMTP listener on loopback. ReceiveOneAsync accepts one
 * connection, answers with fixed reply codes and collects every command line and message line into
 * one list, running alongside SendAsync. One test sends to two addresses separated by ';' and
 * checks the sender, both recipients and the subject. The other uses a closed port and expects the
 * failure in the result, not as an exception.
 */
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using QuataRo.Tariscope.WebAdministration.Mailer.Enums;
using QuataRo.Tariscope.WebAdministration.Mailer.Models;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Mailer.Tests
{
    public class MailerTests
    {
        /// <summary>
        /// A one-message SMTP listener on loopback; returns the commands and the message it got.
        /// </summary>
        private static async Task<List<string>> ReceiveOneAsync(TcpListener listener)
        {
            var lines = new List<string>();
            using (var client = await listener.AcceptTcpClientAsync())
            using (var stream = client.GetStream())
            using (var reader = new StreamReader(stream, Encoding.ASCII))
            using (var writer = new StreamWriter(stream, Encoding.ASCII) { NewLine = "\r\n", AutoFlush = true })
            {
                // The greeting is written first, before any command is read.
                await writer.WriteLineAsync("220 localhost ready");
                string line;
                while ((line = await reader.ReadLineAsync()) != null)
                {
                    lines.Add(line);
                    string command = line.ToUpperInvariant();
                    if (command.StartsWith("EHLO") || command.StartsWith("HELO"))
                        await writer.WriteLineAsync("250 localhost");
                    else if (command.StartsWith("DATA"))
                    {
                        await writer.WriteLineAsync("354 end with .");
                        // Message lines up to the lone "." go into the same list, so headers such
                        // as Subject can be found there.
                        while ((line = await reader.ReadLineAsync()) != null && line != ".")
                            lines.Add(line);
                        await writer.WriteLineAsync("250 queued");
                        // The client keeps its connection for the next message: one is enough here.
                        break;
                    }
                    else if (command.StartsWith("QUIT"))
                    {
                        await writer.WriteLineAsync("221 bye");
                        break;
                    }
                    else
                        await writer.WriteLineAsync("250 ok");
                }
            }
            return lines;
        }

        [Fact]
        public async Task SendsOneMessageToEveryRecipient()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            // Not awaited yet: the accept is already pending when the mailer connects.
            var received = ReceiveOneAsync(listener);

            var mailer = new Mailer(new MailerConfiguration
            {
                SmtpServer = "127.0.0.1",
                SmtpPort = ((IPEndPoint)listener.LocalEndpoint).Port,
                SmtpAuthenticationType = SMTPAuthenticationType.None,
                SenderAddress = "server@example.com",
                MessageTemplate = "<p>{0}</p>"
            });

            // Both recipients are given in one string, separated by ';'.
            var result = await mailer.SendAsync("one@example.com;two@example.com", "Daily report", "All calls billed");
            var lines = await received;
            listener.Stop();

            Assert.True(result.IsSuccess, result.Exception?.ToString());
            Assert.Contains(lines, x => x.StartsWith("MAIL FROM:<server@example.com>"));
            Assert.Contains(lines, x => x.StartsWith("RCPT TO:<one@example.com>"));
            Assert.Contains(lines, x => x.StartsWith("RCPT TO:<two@example.com>"));
            // The subject is found among the collected message lines.
            Assert.Contains(lines, x => x.Contains("Daily report"));
        }

        [Fact]
        public async Task RefusedConnectionIsReportedInTheResult()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            // The port is taken and then released, so nothing listens on it and the connection is
            // refused.
            listener.Stop();

            var mailer = new Mailer(new MailerConfiguration { SmtpServer = "127.0.0.1", SmtpPort = port });

            var result = await mailer.SendAsync("one@example.com", "Subject", "Body");

            // The failure is returned in the result with its exception, not thrown.
            Assert.False(result.IsSuccess);
            Assert.NotNull(result.Exception);
        }
    }
}
