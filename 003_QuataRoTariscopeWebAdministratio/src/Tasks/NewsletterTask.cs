/*
 * Sends a templated email to each row returned by the job's AbonentsListSQL query. In each row,
 * every {column} placeholder in the body (NewsletterText) and the subject (Tasks) is replaced with
 * that row's value. Start queues TaskThreadMethod on the thread pool with a fresh cancellation
 * token. Sends happen one at a time, and the token is checked before each row, so Stop takes
 * effect between messages. A failure for one recipient is reported through OnMessage and the loop
 * goes on. Query or connection errors end the run with a failed completion.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using System.Linq;
using System.Collections.Generic;
using System.Text;
using System.Data;

using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Share;

using QuataRo.Tariscope.WebAdministration.Scheduler.Interfaces;
using QuataRo.Tariscope.WebAdministration.Scheduler.Enums;
using QuataRo.Tariscope.WebAdministration.Scheduler.Events;

using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Tasks
{
    class NewsletterTask : ITariscopeTask
    {
        public event TaskMessageEventHandler OnMessage;
        public event TaskCompletedEventHandler OnCompleted;

        public ISchedulerService MainService { get; set; }
        public TariscopeTaskState State { get; set; }
        public Job CurrentTask { get; set; }

        // internal needs
        public CancellationTokenSource TokenSource { get; set; }

        // must call to avoid memory leaks
        public void Dispose()
        {
            TokenSource?.Dispose();
        }

        public void SetMainService(ISchedulerService MainService) 
        {
            this.MainService = MainService;
        }

        // starts the scheduler threads
        public void Start()
        {
            State = TariscopeTaskState.Running;

            // creo l'oggetto per il controllo della scchedulazionemessage
            TokenSource = new CancellationTokenSource();

            // create the thread that will execute the tasks
            ThreadPool.QueueUserWorkItem(TaskThreadMethod, TokenSource.Token);

            // Run and the "start" message are set after queuing, so the worker may already be
            // running or done by then.
            State = TariscopeTaskState.Run;

            OnMessage?.Invoke(this, new TaskMessageEventArgs("start"));
        }

        // signal that the schedulazer threadshould be stopped
        public void Stop()
        {
            State = TariscopeTaskState.Stopping;

            if (TokenSource != null)
            {
                TokenSource.Cancel();
            }

            // Cancellation is only requested. The worker leaves at its next token check, and State
            // is not touched again by the worker here.
            State = TariscopeTaskState.Stop;
        }


        // ------------------------------exec
        private async Task SendEmail(IEnumerable<string> Columns, SqlDataReader rs)
        {
            // leggo il campo email...
            string email = rs.IsDBNull(rs.GetOrdinal("email")) ? null : rs.GetString("email");

            // Rows with a null, empty or blank email are skipped silently and are not counted as
            // failures.
            if (!string.IsNullOrWhiteSpace(email))
            {
                // invio la mail
                try
                {

                    // prepare the email text
                    string EmailText = CurrentTask.NewsletterText;
                    string EmailSubject = CurrentTask.Tasks;
                    // Column names arrive lowercased, and Replace is case-sensitive, so templates
                    // must use lowercase keys. With column Name = "Ann", "Hello {name}" becomes
                    // "Hello Ann", while "{Name}" is left unchanged. A DBNull value becomes an
                    // empty string.
                    foreach (string k in Columns)
                    {
                        EmailText = EmailText.Replace("{" + k + "}", rs.GetValue(k).ToString());
                        EmailSubject = EmailSubject.Replace("{" + k + "}", rs.GetValue(k).ToString());
                    }


                    // send the email, waiting to compleate the operation
                    await MainService.SendMessageAsync(email, false, EmailSubject, EmailText);

                }
                catch (Exception ex)
                {
                    // Catches only send and templating errors for this row, so one bad address
                    // does not end the newsletter.
                    OnMessage?.Invoke(this, new TaskMessageEventArgs("Unable to send the mail to " + email + ", error: " + ex.Message));
                }

            }
        }

        // eseguzione di un singolo task
        private async void TaskThreadMethod(Object state)
        {
            // Because this is async void, every exception must be caught here. An uncaught one
            // could not be observed by the caller.
            try
            {
                // check for cancellation
                CancellationToken Token = (CancellationToken)state;
                // The token is checked here and before each send in the loop.
                Token.ThrowIfCancellationRequested();

                using (SqlConnection cn = MSSQL.GetNewConnection(MainService.ConnectionString))
                {
                    using (SqlCommand cmd = MSSQL.NewQuery(cn, CurrentTask.AbonentsListSQL))
                    {
                        // ESEGUO LA QUERY DATI UTENTI
                        using (SqlDataReader rs = cmd.ExecuteReader())
                        {
                            // leggo i nomi delle colonne del cursore, tutti minuscoli
                            var cols = Enumerable.Range(0, rs.FieldCount).Select(x => rs.GetName(x).ToLower());

                            // CONTROLLO del cursore C
                            if (!rs.HasRows)
                            {
                                // Both this case and the missing-email-column case still end with
                                // a successful completion.
                                OnMessage?.Invoke(this, new TaskMessageEventArgs("There is no one to send the newsletter to"));
                            }
                            else if (cols.Contains("email"))
                            {
                                // ciclo x l invio
                                while (rs.Read())
                                {
                                    // Checked before each send, so a message already being sent
                                    // finishes before cancellation applies.
                                    Token.ThrowIfCancellationRequested();
                                    await SendEmail(cols, rs);
                                }
                            }
                            else
                            {
                                OnMessage?.Invoke(this, new TaskMessageEventArgs("The newsletter sql does not contain the Email field"));
                            }

                            // fine OK
                            OnCompleted?.Invoke(this, new TaskCompletedEventArgs(true));
                        }
                    }
                }
            }
            #region catch exceptions
            catch (OperationCanceledException)
            {
                // Sends made before cancellation are not undone, and the caller receives only
                // "cancel", not a count.
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "cancel"));
            }
            catch (Exception ex)
            {
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "Error sending the emails: " + ex.Message, ex));
            }
            #endregion
        }
    }
}
