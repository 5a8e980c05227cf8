namespace FlowCollector {
    /// <summary>
    ///   Класс ресурса со строгой типизацией для поиска локализованных строк и пр.
    /// </summary>
    // Этот класс создан автоматически классом StronglyTypedResourceBuilder
    // с помощью такого средства, как ResGen или Visual Studio.
    // Чтобы добавить или удалить член, измените файл .ResX и снова запустите ResGen
    // с параметром /str или перестройте свой проект VS.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Messages {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Messages() {
        }
        
        /// <summary>
        ///   Возвращает кэшированный экземпляр ResourceManager, использованный этим классом.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("FlowCollector.Messages", typeof(Messages).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Перезаписывает свойство CurrentUICulture текущего потока для всех
        ///   обращений к ресурсу с помощью этого класса ресурса со строгой типизацией.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Aggregator started. Статический поиск.
        /// </summary>
        internal static string AggregatorStarted {
            get {
                return ResourceManager.GetString("AggregatorStarted", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Alarms connector started. Статический поиск.
        /// </summary>
        internal static string AlarmsConnectorStarted {
            get {
                return ResourceManager.GetString("AlarmsConnectorStarted", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Collector Netflow filtering status. Статический поиск.
        /// </summary>
        internal static string CollectorNetFlowFilteringStatus {
            get {
                return ResourceManager.GetString("CollectorNetFlowFilteringStatus", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на RESTARTING COLLECTOR. Статический поиск.
        /// </summary>
        internal static string CollectorRestart {
            get {
                return ResourceManager.GetString("CollectorRestart", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Collector restarted. FlowCollector version: {0}. Статический поиск.
        /// </summary>
        internal static string CollectorRestarted {
            get {
                return ResourceManager.GetString("CollectorRestarted", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Collector started. FlowCollector version: {0}. Статический поиск.
        /// </summary>
        internal static string CollectorStarted {
            get {
                return ResourceManager.GetString("CollectorStarted", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Configuration reloaded. Статический поиск.
        /// </summary>
        internal static string ConfigurationLoaded {
            get {
                return ResourceManager.GetString("ConfigurationLoaded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на DISABLED. Статический поиск.
        /// </summary>
        internal static string Disabled {
            get {
                return ResourceManager.GetString("Disabled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на ENABLED. Статический поиск.
        /// </summary>
        internal static string Enabled {
            get {
                return ResourceManager.GetString("Enabled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Log Compression. Статический поиск.
        /// </summary>
        internal static string LogCompression {
            get {
                return ResourceManager.GetString("LogCompression", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Log level status. Статический поиск.
        /// </summary>
        internal static string LogLevelStatus {
            get {
                return ResourceManager.GetString("LogLevelStatus", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Logs folder. Статический поиск.
        /// </summary>
        internal static string LogsFolder {
            get {
                return ResourceManager.GetString("LogsFolder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Named pipe server started. Статический поиск.
        /// </summary>
        internal static string NamedPipeServerStarted {
            get {
                return ResourceManager.GetString("NamedPipeServerStarted", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на No statistics. Статический поиск.
        /// </summary>
        internal static string NoStatistics {
            get {
                return ResourceManager.GetString("NoStatistics", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Refreshing completed. Статический поиск.
        /// </summary>
        internal static string ParametersRefreshed {
            get {
                return ResourceManager.GetString("ParametersRefreshed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Refreshing service settings. Статический поиск.
        /// </summary>
        internal static string RefreshingParameters {
            get {
                return ResourceManager.GetString("RefreshingParameters", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Service continue. Статический поиск.
        /// </summary>
        internal static string ServiceContinue {
            get {
                return ResourceManager.GetString("ServiceContinue", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на QuataRo FlowCollector. Статический поиск.
        /// </summary>
        internal static string ServiceName {
            get {
                return ResourceManager.GetString("ServiceName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Service paused. Статический поиск.
        /// </summary>
        internal static string ServicePaused {
            get {
                return ResourceManager.GetString("ServicePaused", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Service started. Статический поиск.
        /// </summary>
        internal static string ServiceStarted {
            get {
                return ResourceManager.GetString("ServiceStarted", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Service continued. Статический поиск.
        /// </summary>
        internal static string ServiceStartedAfterPause {
            get {
                return ResourceManager.GetString("ServiceStartedAfterPause", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Service stopped. Статический поиск.
        /// </summary>
        internal static string ServiceStopped {
            get {
                return ResourceManager.GetString("ServiceStopped", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на STARTING SERVICE. Статический поиск.
        /// </summary>
        internal static string StartingService {
            get {
                return ResourceManager.GetString("StartingService", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Statistics subsystem status. Статический поиск.
        /// </summary>
        internal static string StatisticsSubsystemEnabled {
            get {
                return ResourceManager.GetString("StatisticsSubsystemEnabled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Stopping aggregator. Статический поиск.
        /// </summary>
        internal static string StoppingAggregator {
            get {
                return ResourceManager.GetString("StoppingAggregator", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Stopping collector. Статический поиск.
        /// </summary>
        internal static string StoppingCollector {
            get {
                return ResourceManager.GetString("StoppingCollector", resourceCulture);
            }
        }
    }
}
