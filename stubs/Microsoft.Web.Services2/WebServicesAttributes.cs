// Small replacement of the System.Web.Services client attributes (not in .NET 10): the attributes
// and enums that a wsdl.exe generated proxy carries. WebServicesClientProtocol reads them to build
// each SOAP call.
using System;

namespace System.Web.Services
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface, AllowMultiple = true)]
    public sealed class WebServiceBindingAttribute : Attribute
    {
        public string Name { get; set; }
        public string Namespace { get; set; }
    }
}

namespace System.Web.Services.Description
{
    public enum SoapBindingUse
    {
        Default,
        Encoded,
        Literal
    }
}

namespace System.Web.Services.Protocols
{
    public enum SoapParameterStyle
    {
        Default,
        Bare,
        Wrapped
    }

    /// <summary>SOAPAction and namespaces of one document-style SOAP method.</summary>
    [AttributeUsage(AttributeTargets.Method)]
    public sealed class SoapDocumentMethodAttribute : Attribute
    {
        public SoapDocumentMethodAttribute()
        {
        }

        public SoapDocumentMethodAttribute(string action)
        {
            Action = action;
        }

        public string Action { get; set; }
        public string RequestNamespace { get; set; }
        public string ResponseNamespace { get; set; }
        public string RequestElementName { get; set; }
        public string ResponseElementName { get; set; }
        public System.Web.Services.Description.SoapBindingUse Use { get; set; }
        public SoapParameterStyle ParameterStyle { get; set; }
    }
}
