/*
 * Fetches currency exchange rates and stores one dated rate per matched currency, running the work
 * on a thread-pool thread so that Start returns at once. Start creates a fresh
 * CancellationTokenSource and queues TaskThreadMethod with its token. Stop cancels that token, and
 * the worker only notices at its ThrowIfCancellationRequested checks. A job ProfileName of "-2"
 * selects the NBU path, which saves only USD and EUR. Any other name loads a CurrencyConfiguration
 * profile and saves each of its items through RateLoader. Every run ends with exactly one
 * OnCompleted: true on success, or false with "cancel" or the error text.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;

using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Share;

using QuataRo.Tariscope.WebAdministration.Scheduler.Interfaces;
using QuataRo.Tariscope.WebAdministration.Scheduler.Enums;
using QuataRo.Tariscope.WebAdministration.Scheduler.Events;
using QuataRo.Tariscope.WebAdministration.Scheduler.Exchange;

using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministrator.Exchange;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.Scheduler.Helpers;


namespace QuataRo.Tariscope.WebAdministration.Scheduler.Tasks
{
    class CurrencyUpdateTask : ITariscopeTask
    {

        /// <summary>
        /// Joins the Settings row whose Key is 'MainCurrency' to CurrencyNames by ID, so column 0
        /// is the code and column 1 is the name. "top 1" keeps at most one row, and the reader
        /// reads both columns with GetString.
        /// </summary>
        private const string GET_MAIN_CURRENCY = "select top 1 CurrencyNames.Code, CurrencyNames.Name from Settings join CurrencyNames on CurrencyNames.ID = Settings.Value where [Key] = 'MainCurrency'";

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
            // Start assigns a new source on each call, so this disposes only the source from the
            // latest run.
            TokenSource?.Dispose();
        }


        public void SetMainService(ISchedulerService MainService) 
        {
            this.MainService = MainService;
        }


        // starts the scheduler threads
        public void Start()
        {

            OnMessage?.Invoke(this, new TaskMessageEventArgs("running"));

            // The state moves from Running to Run once the work item is queued, not when the work
            // finishes.
            State = TariscopeTaskState.Running;

            // creo l'oggetto per il controllo della scchedulazionemessage
            TokenSource = new CancellationTokenSource();

            // create the thread that will execute the tasks
            System.Threading.ThreadPool.QueueUserWorkItem(TaskThreadMethod, TokenSource.Token);

            State = TariscopeTaskState.Run;
        }

        // signal that the schedulazer threadshould be stopped
        public void Stop()
        {
            OnMessage?.Invoke(this, new TaskMessageEventArgs("stopping"));

            State = TariscopeTaskState.Stopping;

            if (TokenSource != null)
            {
                // This only requests cancellation. A database call or rate download already in
                // progress runs to its end before the next token check throws.
                TokenSource.Cancel();
            }

            // Set right away, before the worker has seen the cancellation. The worker's finally
            // block sets Stop again when it actually exits.
            State = TariscopeTaskState.Stop;
        }


        // the threaded method that runs the task and when finished sends message
        private void TaskThreadMethod(Object state)
        {
            try
            {
                // check for cancellation
                CancellationToken Token = (CancellationToken)state;
                Token.ThrowIfCancellationRequested();

                // all good, talk again
                int Loaded = 0;
                using (SqlConnection cn = MSSQL.GetNewConnection(MainService.ConnectionString))
                {
                    Token.ThrowIfCancellationRequested();

                    //note: sembra che vengano caricate solo le valute presenti nel database
                    // resto in attesa del caricamento...
                    List<CurrencyName> LCNames = CurrencyNames.Instance(cn).Load();

                    // The literal "-2" is compared as a string. Every other profile name,
                    // including null, goes to the configuration-file branch.
                    if (CurrentTask.ProfileName == "-2")
                    {

                        OnMessage?.Invoke(this, new TaskMessageEventArgs(@"Profile Name: NBU (new api)"));

                        // verfico quale record di CurrencyNames rappresenta la moneta legale
                        int MainCurrencyId = 980;
                        // Defaults used when the settings query returns no row; the short-circuit
                        // below then leaves both values unchanged.
                        string MainCurrencyName = "UAH";

                        // find database main currency, if any
                        Token.ThrowIfCancellationRequested();
                        using (SqlCommand cmd = MSSQL.NewQuery(cn, GET_MAIN_CURRENCY))
                        {
                            // resto in attesa dei dati...
                            using (SqlDataReader rs = cmd.ExecuteReader())
                            {
                                // If a row exists but its code is not numeric, TryParse still
                                // writes 0 to MainCurrencyId while the name keeps its default. For
                                // example, code "x1" gives id 0 and name "UAH".
                                if (rs.Read() && int.TryParse(rs.GetString(0), out MainCurrencyId))
                                {
                                    MainCurrencyName = rs.GetString(1);
                                }
                            }
                        }


                        // prelevo i dati da NBU
                        Token.ThrowIfCancellationRequested();
                        NBU Rates = new NBU(MainCurrencyName, MainCurrencyId);
                        // Nothing is saved when Load returns false, and the run still completes
                        // with success and a count of 0.
                        if (Rates.Load())
                        {

                            // new rate to save
                            CurrencyRates Crs = CurrencyRates.Instance(cn);

                            // Only these two names are tried, and each must match a CurrencyNames
                            // entry's Name exactly (case-sensitive).
                            List<String> Currencies = new List<string>();
                            Currencies.Add("USD");
                            Currencies.Add("EUR");

                            //scorro le valute
                            foreach (string Currnames in Currencies)
                            {
                                // verico se devo caricare il valore...
                                Token.ThrowIfCancellationRequested();

                                // trovo la definizione delme valuta...
                                CurrencyName CurName = LCNames.FirstOrDefault(x => x.Name == Currnames);


                                // The matched entry's Code must parse as an integer, because the
                                // rate is looked up by that number, not by the name.
                                if (CurName != null && int.TryParse(CurName.Code, out int CurId))
                                {
                                    //prelevoil tasso di conversione
                                    decimal Rate = Rates.GetRateTo(CurId);
                                    if (Rate > 0)
                                    {
                                        // Saved under today's local date at midnight, keyed by the
                                        // CurrencyNames row ID. For example, USD found with rate
                                        // 41.2 and EUR missing from LCNames gives Loaded = 1.
                                        Crs.Add(CurName.ID, DateTime.Now.Date, Rate);
                                        Loaded++;
                                    }

                                }
                            }
                        }
                    }
                    else
                    {
                        // check for cancellazione
                        Token.ThrowIfCancellationRequested();

                        // leggo la configurazione su tasso di cambio chiesta
                        CurrencyConfiguration.SetConfigurationFolder(TariscopeCommonPath.GetTariscopeCommonFolder());
                        // The configuration folder is set before the profile is read from it.
                        CurrencyConfiguration CC = CurrencyConfiguration.GetProfile(CurrentTask.ProfileName);

                        OnMessage?.Invoke(this, new TaskMessageEventArgs(@"Profile Name: " + CurrentTask.ProfileName + " (old approach)"));


                        // An item is skipped unless State is still Run, so after Stop the
                        // remaining items are passed over even between token checks. An item is
                        // saved only if a CurrencyNames entry has Name equal to its CurrencyCode
                        // and its rate is above zero.
                        foreach (CurrencyItem Item in CC.Elements)
                        {
                            // check for cancellazione
                            Token.ThrowIfCancellationRequested();

                            // check if must execute
                            if (State == TariscopeTaskState.Run)
                            {
                                // loading the currency rate
                                decimal rate = RateLoader.LoadValue(Item, CC);

                                // find the currency
                                CurrencyName cnm = LCNames.FirstOrDefault(x => x.Name == Item.CurrencyCode);


                                // cerco di caricare il valore...
                                if (cnm != null && rate > 0)
                                {
                                    // save the currency rate
                                    CurrencyRates.Instance(cn).Add(cnm.ID, DateTime.Now.Date, rate);

                                    // ok caricata
                                    Loaded++;
                                }
                            }
                        }
                    }

                    // talk home
                    OnMessage?.Invoke(this, new TaskMessageEventArgs(string.Format("Currency rate updated for {0} currencies.", Loaded)));
                    // Reached only if no exception was thrown, even when Loaded is 0.
                    OnCompleted?.Invoke(this, new TaskCompletedEventArgs(true));
                }
            }
            #region catch exceptions
            catch (OperationCanceledException)
            {
                // Raised both when the token was already cancelled before work began and when it
                // was cancelled midway. Rates already added stay saved.
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "cancel"));
            }
            catch (Exception ex)
            {
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "Error running currency rate update: " + ex.Message, ex));
            }
            #endregion
            #region set task h un-active
            finally
            {
                // Runs on every exit path, so a finished, failed or cancelled run always leaves
                // the task in Stop.
                State = TariscopeTaskState.Stop;
            }
            #endregion
        }
    }
}
