namespace QuataRo.Tariscope.DataSource.WebServicesOXO.Source {
    using System.ComponentModel;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="urn:com:alcatel:cap")]
    public partial class LoginParamTimer {
        
        private int poolingTimeoutField;
        
        public LoginParamTimer() {
            this.poolingTimeoutField = 10;
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [System.ComponentModel.DefaultValueAttribute(10)]
        public int poolingTimeout {
            get {
                return this.poolingTimeoutField;
            }
            set {
                this.poolingTimeoutField = value;
            }
        }
    }
}
