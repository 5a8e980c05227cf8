using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.Observer.Controllers;
using QuataRo.Tariscope.WebAdministration.Observer.Services;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Threading;

namespace QuataRo.Tariscope.WebAdministration.Observer.Scripting
{
    /// <summary>
    /// One queued run: the prepared script (none when the action has no script), what its Main
    /// receives and what runs after it.
    /// </summary>
    class QueuedScript
    {
        public ScriptController Script { get; init; }
        public object Parameters { get; init; }
        public Action<object> Callback { get; init; }
    }

    /// <summary>
    /// Prepares the scripts of the profile's actions and runs the queued ones one at a time, on one
    /// worker thread, so that only one script talks to the data source at a time.
    /// </summary>
    static class Extensions
    {
        private static readonly ConditionalWeakTable<MediationAction, ScriptController> Prepared = new ConditionalWeakTable<MediationAction, ScriptController>();
        private static readonly BlockingCollection<QueuedScript> Queue = new BlockingCollection<QueuedScript>();
        private static readonly object LockWorker = new object();
        private static Thread Worker;

        /// <summary>
        /// The script that runs now; the observer hands it the data the source receives.
        /// </summary>
        public static QueuedScript RunningScript { get; private set; }

        /// <summary>
        /// Compiles the action's script; an action whose script does not compile stays unprepared.
        /// </summary>
        public static void PrepareScript(this MediationAction action, ObserverService observer)
        {
            if (string.IsNullOrWhiteSpace(action.ScriptPath))
            {
                return;
            }

            var script = new ScriptController(observer);
            if (script.Init(action.ScriptPath))
            {
                Prepared.AddOrUpdate(action, script);
            }
        }

        /// <summary>
        /// Queues the first action of the list (the one InitScripts prepares). The callback runs
        /// after the script with the same parameters, and also when the action has no prepared
        /// script.
        /// </summary>
        public static void QueueScript(this List<MediationAction> actions, Action<object> callback = null, object parameters = null)
        {
            ScriptController script = null;
            if (actions != null && actions.Count > 0)
            {
                Prepared.TryGetValue(actions[0], out script);
            }

            if (script == null && callback == null)
            {
                return;
            }

            lock (LockWorker)
            {
                if (Worker == null)
                {
                    Worker = new Thread(RunQueue) { IsBackground = true, Name = "Observer scripts" };
                    Worker.Start();
                }
            }

            Queue.Add(new QueuedScript { Script = script, Parameters = parameters, Callback = callback });
        }

        private static void RunQueue()
        {
            foreach (var item in Queue.GetConsumingEnumerable())
            {
                if (item.Script != null)
                {
                    RunningScript = item;
                    try
                    {
                        item.Script.CurrentScript.Main(item.Parameters);
                    }
                    catch (Exception ex)
                    {
                        Logger.Error("Script error:");
                        Logger.Exception("Script queue", ex);
                    }
                    finally
                    {
                        RunningScript = null;
                    }
                }

                try
                {
                    item.Callback?.Invoke(item.Parameters);
                }
                catch (Exception ex)
                {
                    Logger.Exception("Script queue", ex);
                }
            }
        }
    }
}
