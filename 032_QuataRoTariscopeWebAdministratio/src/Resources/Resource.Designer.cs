namespace QuataRo.Tariscope.WebAdministration.Reporting.Resources {
    /// <summary>
    ///   Clasa de resurså solidă, pentru căutarea șirurilor localizate etc.
    /// </summary>
    // Această clasă a fost generată automat de clasa StronglyTypedResourceBuilder
    // prin intermediul unui instrument cum ar fi ResGen sau Visual Studio.
    // Pentru a adăuga sau a elimina un membru, editați fișierul .ResX, apoi rulați din nou ResGen
    // cu opțiunea /str sau recompilați proiectul VS.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resource {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resource() {
        }
        
        /// <summary>
        ///   Returnează instanța memorată în cache de ResourceManager utilizată de această clasă.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("QuataRo.Tariscope.WebAdministration.Reporting.Resources.Resource", typeof(Resource).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Înlocuiți proprietatea CurrentUICulture a thread-ului curent pentru toate
        ///   căutările de resurse utilizând această clasă de resurse solidă.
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
        ///   Caută un șir localizat asemănător cu Data curenta.
        /// </summary>
        internal static string CurrentDate {
            get {
                return ResourceManager.GetString("CurrentDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Inceputul zilei curente.
        /// </summary>
        internal static string CurrentDayBeginDate {
            get {
                return ResourceManager.GetString("CurrentDayBeginDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Sfarsitul zilei curente.
        /// </summary>
        internal static string CurrentDayEndDate {
            get {
                return ResourceManager.GetString("CurrentDayEndDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Ziua în luna Curentă.
        /// </summary>
        internal static string CurrentDayNumber {
            get {
                return ResourceManager.GetString("CurrentDayNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Inceputul lunii curente.
        /// </summary>
        internal static string CurrentMonthBeginDate {
            get {
                return ResourceManager.GetString("CurrentMonthBeginDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Sfarsitul lunii curente.
        /// </summary>
        internal static string CurrentMonthEndDate {
            get {
                return ResourceManager.GetString("CurrentMonthEndDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Luna in an curenta.
        /// </summary>
        internal static string CurrentMonthNumber {
            get {
                return ResourceManager.GetString("CurrentMonthNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Inceputul saptamanii curente.
        /// </summary>
        internal static string CurrentWeekBeginDate {
            get {
                return ResourceManager.GetString("CurrentWeekBeginDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Sfarsitul saptamanii curente.
        /// </summary>
        internal static string CurrentWeekEndDate {
            get {
                return ResourceManager.GetString("CurrentWeekEndDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Inceputul anului curent.
        /// </summary>
        internal static string CurrentYearBeginDate {
            get {
                return ResourceManager.GetString("CurrentYearBeginDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Sfarsitul anului curent.
        /// </summary>
        internal static string CurrentYearEndDate {
            get {
                return ResourceManager.GetString("CurrentYearEndDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Anul curent.
        /// </summary>
        internal static string CurrentYearNumber {
            get {
                return ResourceManager.GetString("CurrentYearNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Inceputul zilei precendente.
        /// </summary>
        internal static string PrevDayBeginDate {
            get {
                return ResourceManager.GetString("PrevDayBeginDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Sfarsitul zileI precendente.
        /// </summary>
        internal static string PrevDayEndDate {
            get {
                return ResourceManager.GetString("PrevDayEndDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Ziua in luna precedenta.
        /// </summary>
        internal static string PrevDayNumber {
            get {
                return ResourceManager.GetString("PrevDayNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Inceputul lunii precedente.
        /// </summary>
        internal static string PrevMonthBeginDate {
            get {
                return ResourceManager.GetString("PrevMonthBeginDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Sfarsitul lunii precendente.
        /// </summary>
        internal static string PrevMonthEndDate {
            get {
                return ResourceManager.GetString("PrevMonthEndDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Luna in anul precedent.
        /// </summary>
        internal static string PrevMonthNumber {
            get {
                return ResourceManager.GetString("PrevMonthNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Inceputul saptamanii precendente.
        /// </summary>
        internal static string PrevWeekBeginDate {
            get {
                return ResourceManager.GetString("PrevWeekBeginDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Sfarsitul saptamanii precendente.
        /// </summary>
        internal static string PrevWeekEndDate {
            get {
                return ResourceManager.GetString("PrevWeekEndDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Inceputul anului precedent.
        /// </summary>
        internal static string PrevYearBeginDate {
            get {
                return ResourceManager.GetString("PrevYearBeginDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Sfarsitul anului precedent.
        /// </summary>
        internal static string PrevYearEndDate {
            get {
                return ResourceManager.GetString("PrevYearEndDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Anul precedent.
        /// </summary>
        internal static string PrevYearNumber {
            get {
                return ResourceManager.GetString("PrevYearNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Call center.
        /// </summary>
        internal static string ReportFolder_CallCenter {
            get {
                return ResourceManager.GetString("ReportFolder_CallCenter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu CUCM.
        /// </summary>
        internal static string ReportFolder_Cucm {
            get {
                return ResourceManager.GetString("ReportFolder_Cucm", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Rapoarte detaliate.
        /// </summary>
        internal static string ReportFolder_Detailed {
            get {
                return ResourceManager.GetString("ReportFolder_Detailed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Date externe.
        /// </summary>
        internal static string ReportFolder_External_data {
            get {
                return ResourceManager.GetString("ReportFolder_External_data", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Rapoarte act.
        /// </summary>
        internal static string ReportFolder_Generalized {
            get {
                return ResourceManager.GetString("ReportFolder_Generalized", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Rapoarte limitative.
        /// </summary>
        internal static string ReportFolder_Limiting {
            get {
                return ResourceManager.GetString("ReportFolder_Limiting", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Operări.
        /// </summary>
        internal static string ReportFolder_Operations {
            get {
                return ResourceManager.GetString("ReportFolder_Operations", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Provider.
        /// </summary>
        internal static string ReportFolder_Provider {
            get {
                return ResourceManager.GetString("ReportFolder_Provider", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Serviciu.
        /// </summary>
        internal static string ReportFolder_Service {
            get {
                return ResourceManager.GetString("ReportFolder_Service", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Caută un șir localizat asemănător cu Statistici.
        /// </summary>
        internal static string ReportFolder_Statistical {
            get {
                return ResourceManager.GetString("ReportFolder_Statistical", resourceCulture);
            }
        }
    }
}
