/*
 * Polls an Alcatel CAP SOAP service for call tickets and raises each one as received data. Open
 * builds the SOAP proxy and starts a one-shot timer. Each tick logs in when there is no session,
 * then asks for a ticket. It reads the ticket's XML attachment, deletes the ticket on the server,
 * passes the indented XML on through OnReceiveData, and then logs out. The timer is re-armed after
 * each tick, and the field sessionId, where -1 means no session, carries the login state from one
 * tick to the next.
 */
using QuataRo.Shared.DataSources;
using QuataRo.Shared.Extensions;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.DataSource.WebServicesOXO.Source;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Security;
using System.Text;
using System.Threading;
using System.Xml;

namespace QuataRo.Tariscope.DataSource.WebServicesOXO
{
    public class WebServiceSource : StreamDataSource, IDisposable
    {
        #region Private fiels

        /// <summary>
        /// Returned as both the interface name and its description.
        /// </summary>
        private const string SOURCE_NAME = "Alcatel OXO";
        private WebServiceSourceSettings configuration;
        private Timer timer;

        private bool disposedValue;
        private AlcXmlCAPServiceSoap proxy;
        /// <summary>
        /// -1 means no open session, and TimerElased logs in first when it sees it; Login, a
        /// successful Logout, Close and Dispose set it.
        /// </summary>
        private int sessionId = -1;

        #endregion Private fiels

        #region Public Visible Properties

        public override string InterfaceName { get { return SOURCE_NAME; } }

        public override string InterfaceDescription { get { return SOURCE_NAME; } }

        /// <summary>
        /// Always null, because data reaches consumers only through OnReceiveData events.
        /// </summary>
        public override Stream DataStream { get { return null; } }

        /// <summary>
        /// A new list is built on each read, so callers may change it without affecting later
        /// reads.
        /// </summary>
        public override List<StreamDataSourceCaps> Capabilities { get { return new List<StreamDataSourceCaps> { StreamDataSourceCaps.Custom, StreamDataSourceCaps.Settings }; } }

        public override string Configuration
        {
            get
            {
                return configuration.ToString();
            }
            set
            {
                // A blank value resets to defaults. Any exception is passed on to the caller;
                // an unparsable value leaves the previous settings in place and skips the
                // restart.
                configuration = string.IsNullOrWhiteSpace(value) ? new WebServiceSourceSettings() : Serializer.FromXml(configuration, value);
                ApplyConfiguration();
            }
        }

        public override Type ConfigurationType { get { return typeof(WebServiceSourceSettings); } }

        #endregion Public Visible Properties

        /// <summary>
        /// Initializes a new instance of the <see cref="WebServiceSource"/> class.
        /// </summary>
        public WebServiceSource()
        {
            configuration = new WebServiceSourceSettings();
        }

        /// <summary>
        /// Closes this instance.
        /// </summary>
        public override void Close()
        {
            // Disposing the timer first keeps ticks from starting while the proxy is torn down. A
            // tick that is already running may still reach its finally block; there the null timer
            // causes an exception that is caught and logged.
            if (timer != null)
            {
                timer.Dispose();
                timer = null;
            }
            if (proxy != null)
            {
                // The session is dropped only on the client side, because no Logout request is
                // sent.
                proxy.Dispose();
                sessionId = -1;
                proxy = null;
            }
            OnConnectionChanged(this, new DataSourceConnectionEventArgs(DataSourceConnectionState.Closed));
        }

        /// <summary>
        /// Opens interface for read.
        /// </summary>
        public override void Open()
        {
            InitProxy();

            // The timer is one-shot: a due time of 1 ms fires the first poll almost at once, and
            // TimerElased schedules each later poll.
            timer = new Timer(TimerElased);
            timer.Change(1, Timeout.Infinite);

            Logger.Info($"Alcatel OXO scanner opened with update interval: {configuration.RefreshInterval}");
            OnConnectionChanged(this, new DataSourceConnectionEventArgs(DataSourceConnectionState.Connected));
        }

        /// <summary>
        /// Determines whether this instance is opened.
        /// </summary>
        /// <returns></returns>
        public override bool IsOpened()
        {
            // The timer is used as the open flag because Open creates it and Close clears it.
            return (timer != null);
        }

        /// <summary>
        /// Applies the configuration.
        /// </summary>
        private void ApplyConfiguration()
        {
            // New settings reach the proxy only when the source is restarted, because the proxy
            // copies the server URL and credentials when it is built; a closed source picks them
            // up on its next Open.
            if (IsOpened())
            {
                Close();
                Open();
            }
        }

        /// <summary>
        /// Inits the proxy.
        /// </summary>
        private void InitProxy()
        {
            try
            {
                Logger.Info("Start init proxy, server: " + configuration.Server);

                // These ServicePointManager settings apply to the whole process, not just this
                // proxy.
                ServicePointManager.Expect100Continue = false;
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;

                proxy = new AlcXmlCAPServiceSoap(configuration);

                Logger.Info("Init proxy status: successfully.");
            }
            catch (Exception e)
            {
                // A failure is only logged, which leaves proxy null. The next Login then fails
                // inside its own catch and returns false, so polling goes on without a connection.
                Logger.Exception(e);
            }
        }

        /// <summary>
        /// Logins this instance.
        /// </summary>
        /// <returns><c>true</c> if success, <c>false</c> otherwise.</returns>
        private bool Login()
        {
            Logger.Info("Try to login to the server");
            LoginRes loginRes = null;
            try
            {
                // poolingTimeout is sent as 10 whatever the settings say.
                loginRes = proxy.Login(new LoginParamAuth() { appliLogin = configuration.Login, appliPasswd = configuration.Password }, new LoginParamTimer() { poolingTimeout = 10 });
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }

            if (loginRes != null && loginRes.status == CAPStatus.OK)
            {
                sessionId = loginRes.sessionId;
                Logger.Info($"Logging to {configuration.Server}: successfully. SessionID: {sessionId}");
                return true;
            }
            else
            {
                sessionId = -1;
                // If the call threw, loginRes is null and the reason is logged as blank.
                Logger.Info($"Logging to {configuration.Server}: failure. Reasone: {loginRes?.status.ToString()}");
                return false;
            }
        }

        /// <summary>
        /// Logouts this instance.
        /// </summary>
        /// <returns><c>true</c> if success, <c>false</c> otherwise.</returns>
        private bool Logout()
        {
            Logger.Info("Logout from the server");
            LogoutRes logoutRes = null;
            try
            {
                logoutRes = proxy.Logout(new LogoutParam() { sessionId = sessionId });
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }

            // sessionId is reset only on success; after a failed logout the next tick reuses the
            // old session and goes straight to GetTicket.
            if (logoutRes != null && logoutRes.status == CAPStatus.OK)
            {
                sessionId = -1;
                Logger.Info($"Logout from the server is successfully. SessionID: {sessionId}");
                return true;
            }
            else
            {
                Logger.Info($"Logout from the server is failure. Reasone: {logoutRes?.status.ToString()}");
                return false;
            }
        }

        /// <summary>
        /// Deletes the ticket.
        /// </summary>
        /// <param name="TicketID">The ticket ID.</param>
        /// <exception cref="Exception">
        /// </exception>
        private void DeleteTicket(int TicketID)
        {
            try
            {
                Logger.Info($"Try to delete a ticket. The ticket ID is {TicketID}");
                DeleteCurrentTicketRes delCurrentTicket = proxy.DeleteCurrentTicket(new DeleteCurrentTicketParam()
                {
                    sessionId = sessionId,
                    ticketId = TicketID
                });
                // The status is only logged, so a ticket that was not deleted does not stop it
                // from being delivered afterwards.
                if (delCurrentTicket.status == CAPStatus.OK)
                    Logger.Info($"The ticket (id: {TicketID}) deleted successfully.");
                else
                    Logger.Info($"The ticket (id: {TicketID}) not deleted. Reasone: {delCurrentTicket.status.ToString()}");
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Gets the ticket.
        /// </summary>
        private void GetTicket()
        {
            Logger.Info("Try to get a ticket...");
            GetTicketRes ticketRes = proxy.GetTicket(new GetTicketParam() { sessionId = sessionId });

            Logger.Info($"Get ticket: {ticketRes.status}");
            // On an expired session it logs in again and retries once through recursion; if that
            // login fails it waits 5 seconds inside the tick, which delays the next poll by the
            // same amount.
            if (ticketRes.status == CAPStatus.UnknownSession || ticketRes.status == CAPStatus.ClosedSession)
            {
                if (Login())
                    GetTicket();
                else
                {
                    Thread.Sleep(5000); //Pause 5000
                    Logger.Info("Wait 5 seconds...");
                }

            }
            else if (ticketRes.status == CAPStatus.OK)
            {
                // GetStream also clears the response attachments, so it must be called just once
                // for each GetTicket response.
                var result = proxy.GetStream();
                if (result != null)
                {
                    Logger.Info("Try to get a ticket content...");

                    XmlDocument doc = new XmlDocument();
                    doc.Load(result);
                    result.Dispose();

                    var checksumList = doc.GetElementsByTagName("Checksum");
                    // The ticket id is taken from the first Checksum element, so the ticket is
                    // deleted before its data is raised. A non-numeric value makes int.Parse
                    // throw, which skips both the delivery and the logout; TimerElased then logs
                    // the exception and re-arms the timer.
                    if (checksumList != null && checksumList.Count > 0)
                        DeleteTicket(int.Parse(checksumList[0].InnerText));

                    // The document is written with two-space indents and CRLF line breaks, then
                    // encoded with the system default code page.
                    OnReceiveData(this, new DataSourceReceiveEventArgs(Encoding.Default.GetBytes(doc.Beautify())));
                }
                else
                {
                    Logger.Info("A ticket stream are null.");
                }

                // Logging out after each ticket sets sessionId to -1, so the next tick starts with
                // a fresh login.
                Logout();
            }
            else
            {
                Logger.Info($"No tickets available. Status: {ticketRes.status}");
                Logout();
            }
        }

        /// <summary>
        /// Handles the timer tick: logs in if needed and reads the next ticket.
        /// </summary>
        /// <param name="state">The timer state.</param>
        private void TimerElased(object state)
        {
            // The timer is stopped first so that a slow tick, held up by network calls or the
            // 5-second wait, cannot overlap the next one.
            timer.Change(Timeout.Infinite, Timeout.Infinite); //Timer stop
            try
            {
                if (sessionId == -1) //Login
                {
                    if (Login())
                        GetTicket();
                }
                else //Next ticket
                {
                    GetTicket();
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            finally
            {
                try
                {
                    // The next poll is scheduled relative to the end of this tick. For example, a
                    // RefreshInterval of 10 gives 10 × 1000 = 10000 ms after the work finishes.
                    // The try block catches the exception raised when Close has cleared or
                    // disposed the timer in the meantime.
                    timer.Change(configuration.RefreshInterval * 1000, Timeout.Infinite); //Timer restart
                }
                catch (Exception e)
                {
                    Logger.Exception(e);
                }
            }
        }

        /// <summary>
        /// Unlike Close, this does not raise the Closed connection event. Each resource is released
        /// inside its own empty catch, so a failure on one still lets the others be released.
        /// </summary>
        public virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    if (timer != null)
                    {
                        try
                        {
                            timer.Dispose();
                            timer = null;
                        }
                        catch { }
                    }
                    if (proxy != null)
                    {
                        try
                        {
                            proxy.Dispose();
                            sessionId = -1;
                            proxy = null;
                        }
                        catch { }
                    }
                }
                // After this, reading Configuration throws, because the getter calls ToString on a
                // null value.
                configuration = null;
            }
            disposedValue = true;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
