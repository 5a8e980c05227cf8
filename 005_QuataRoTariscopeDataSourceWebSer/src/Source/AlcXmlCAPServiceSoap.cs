namespace QuataRo.Tariscope.DataSource.WebServicesOXO.Source {
    using System;
    using System.Net;
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using System.ComponentModel;
    using Microsoft.Web.Services2;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="AlcXmlCAPServiceSoap", Namespace="urn:com:alcatel:cap")]
    public partial class AlcXmlCAPServiceSoap : Microsoft.Web.Services2.WebServicesClientProtocol {
        
        /// <remarks/>
        public AlcXmlCAPServiceSoap() {
            this.Url = "http://localhost:56002";
        }

        /// <remarks/>
        public AlcXmlCAPServiceSoap(WebServiceSourceSettings settings) {
            this.Url = settings.Server;

            CredentialCache credentialCache = new CredentialCache();
            credentialCache.Add(new Uri(settings.Server), "Basic", new NetworkCredential(settings.Login, settings.Password));

            this.PreAuthenticate = true;
            this.UnsafeAuthenticatedConnectionSharing = true;
            this.UseDefaultCredentials = false;
            this.Credentials = credentialCache;
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:com:alcatel:cap/Login", RequestNamespace="urn:com:alcatel:cap", ResponseNamespace="urn:com:alcatel:cap", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
        public LoginRes Login([System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)] LoginParamAuth invoke1, [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)] LoginParamTimer invoke2) {
            object[] results = this.Invoke("Login", new object[] {
                        invoke1,
                        invoke2});
            return ((LoginRes)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:com:alcatel:cap/Logout", RequestNamespace="urn:com:alcatel:cap", ResponseNamespace="urn:com:alcatel:cap", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
        public LogoutRes Logout([System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)] LogoutParam invoke) {
            object[] results = this.Invoke("Logout", new object[] {
                        invoke});
            return ((LogoutRes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:com:alcatel:cap/GetTicket", RequestNamespace="urn:com:alcatel:cap", ResponseNamespace="urn:com:alcatel:cap", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
        public GetTicketRes GetTicket([System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)] GetTicketParam invoke) {
            object[] results = this.Invoke("GetTicket", new object[] {
                        invoke});
            return ((GetTicketRes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:com:alcatel:cap/DeleteCurrentTicket", RequestNamespace="urn:com:alcatel:cap", ResponseNamespace="urn:com:alcatel:cap", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
        public DeleteCurrentTicketRes DeleteCurrentTicket([System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)] DeleteCurrentTicketParam invoke) {
            object[] results = this.Invoke("DeleteCurrentTicket", new object[] {
                        invoke});
            return ((DeleteCurrentTicketRes)(results[0]));
        }

        public System.IO.Stream GetStream()
        {
            System.IO.Stream stream = null;
            if (ResponseSoapContext.Attachments.Count > 0)
            {
                stream = ResponseSoapContext.Attachments[0].Stream;
            }

            ResponseSoapContext.Attachments.Clear();
            return stream;
        }
    }
}
