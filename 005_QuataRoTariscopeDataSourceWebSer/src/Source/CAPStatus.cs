namespace QuataRo.Tariscope.DataSource.WebServicesOXO.Source {
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="urn:com:alcatel:cap")]
    public enum CAPStatus {
        
        /// <remarks/>
        OK,
        
        /// <remarks/>
        BadPassword,
        
        /// <remarks/>
        BadLicence,
        
        /// <remarks/>
        IPOutputNotReady,
        
        /// <remarks/>
        LinkAlreadyUsed,
        
        /// <remarks/>
        UnknownSession,
        
        /// <remarks/>
        ClosedSession,
        
        /// <remarks/>
        NoTicketAvailable,
        
        /// <remarks/>
        SystemError,
    }
}
