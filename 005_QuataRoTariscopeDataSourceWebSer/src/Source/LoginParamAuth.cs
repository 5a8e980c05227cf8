namespace QuataRo.Tariscope.DataSource.WebServicesOXO.Source {
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="urn:com:alcatel:cap")]
    public partial class LoginParamAuth {
        
        private string appliLoginField;
        
        private string appliPasswdField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string appliLogin {
            get {
                return this.appliLoginField;
            }
            set {
                this.appliLoginField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string appliPasswd {
            get {
                return this.appliPasswdField;
            }
            set {
                this.appliPasswdField = value;
            }
        }
    }
}
