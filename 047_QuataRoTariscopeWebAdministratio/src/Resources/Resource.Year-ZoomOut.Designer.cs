namespace QuataRo.Tariscope.WebAdministration.Resources {
    public partial class Resource {
        
        public static string Year {
            get {
                return ResourceManager.GetString("Year", resourceCulture);
            }
        }
        
        public static string Year_1 {
            get {
                return ResourceManager.GetString("Year_1", resourceCulture);
            }
        }
        
        public static string Year2 {
            get {
                return ResourceManager.GetString("Year2", resourceCulture);
            }
        }
        
        public static string Yes {
            get {
                return ResourceManager.GetString("Yes", resourceCulture);
            }
        }
        
        public static string YouEmployee {
            get {
                return ResourceManager.GetString("YouEmployee", resourceCulture);
            }
        }
        
        public static string YourVersion {
            get {
                return ResourceManager.GetString("YourVersion", resourceCulture);
            }
        }
        
        public static string YourWorkOrder {
            get {
                return ResourceManager.GetString("YourWorkOrder", resourceCulture);
            }
        }
        
        public static string YouShouldKnowThis {
            get {
                return ResourceManager.GetString("YouShouldKnowThis", resourceCulture);
            }
        }
        
        public static string ZeroDurationMissed {
            get {
                return ResourceManager.GetString("ZeroDurationMissed", resourceCulture);
            }
        }
        
        public static string ZipCode {
            get {
                return ResourceManager.GetString("ZipCode", resourceCulture);
            }
        }
        
        public static string ZipCodePlaceholder {
            get {
                return ResourceManager.GetString("ZipCodePlaceholder", resourceCulture);
            }
        }
        
        public static string ZipeCode {
            get {
                return ResourceManager.GetString("ZipeCode", resourceCulture);
            }
        }
        
        public static string ZoomIn {
            get {
                return ResourceManager.GetString("ZoomIn", resourceCulture);
            }
        }
        
        public static string ZoomOut {
            get {
                return ResourceManager.GetString("ZoomOut", resourceCulture);
            }
        }
        
        public static string СhooseActivationKeyFile {
            get {
                return ResourceManager.GetString("СhooseActivationKeyFile", resourceCulture);
            }
        }
    }
}
