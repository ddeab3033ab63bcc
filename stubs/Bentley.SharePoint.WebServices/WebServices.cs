// Replacement for the document-library server's SOAP web-service proxies (Lists, Webs, Dws, Views, UserGroup,
// SiteData, Authentication): SOAP 1.1 client classes over SoapHttpClientProtocol that send each call to the
// service URL they are given and return what the server answers. Only the methods the plug-in calls.
using System;
using System.ComponentModel;
using System.Web.Services;
using System.Web.Services.Description;
using System.Web.Services.Protocols;
using System.Xml;
using System.Xml.Serialization;

[WebServiceBinding(Name = "ListsSoap", Namespace = Bentley.SharePoint.WebServices.Soap.NS)]
[DesignerCategory("code")]
public class Lists : SoapHttpClientProtocol
{
    [SoapDocumentMethod(Bentley.SharePoint.WebServices.Soap.NS + "GetListCollection", RequestNamespace = Bentley.SharePoint.WebServices.Soap.NS, ResponseNamespace = Bentley.SharePoint.WebServices.Soap.NS, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
    public XmlNode GetListCollection() { return (XmlNode)Invoke("GetListCollection", new object[0])[0]; }

    [SoapDocumentMethod(Bentley.SharePoint.WebServices.Soap.NS + "GetList", RequestNamespace = Bentley.SharePoint.WebServices.Soap.NS, ResponseNamespace = Bentley.SharePoint.WebServices.Soap.NS, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
    public XmlNode GetList(string listName) { return (XmlNode)Invoke("GetList", new object[] { listName })[0]; }

    [SoapDocumentMethod(Bentley.SharePoint.WebServices.Soap.NS + "GetListAndView", RequestNamespace = Bentley.SharePoint.WebServices.Soap.NS, ResponseNamespace = Bentley.SharePoint.WebServices.Soap.NS, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
    public XmlNode GetListAndView(string listName, string viewName) { return (XmlNode)Invoke("GetListAndView", new object[] { listName, viewName })[0]; }

    [SoapDocumentMethod(Bentley.SharePoint.WebServices.Soap.NS + "GetListItems", RequestNamespace = Bentley.SharePoint.WebServices.Soap.NS, ResponseNamespace = Bentley.SharePoint.WebServices.Soap.NS, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
    public XmlNode GetListItems(string listName, string viewName, XmlNode query, XmlNode viewFields, string rowLimit, XmlNode queryOptions, string webID)
    {
        return (XmlNode)Invoke("GetListItems", new object[] { listName, viewName, query, viewFields, rowLimit, queryOptions, webID })[0];
    }

    [SoapDocumentMethod(Bentley.SharePoint.WebServices.Soap.NS + "UpdateListItems", RequestNamespace = Bentley.SharePoint.WebServices.Soap.NS, ResponseNamespace = Bentley.SharePoint.WebServices.Soap.NS, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
    public XmlNode UpdateListItems(string listName, XmlNode updates) { return (XmlNode)Invoke("UpdateListItems", new object[] { listName, updates })[0]; }

    [SoapDocumentMethod(Bentley.SharePoint.WebServices.Soap.NS + "CheckInFile", RequestNamespace = Bentley.SharePoint.WebServices.Soap.NS, ResponseNamespace = Bentley.SharePoint.WebServices.Soap.NS, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
    public bool CheckInFile(string pageUrl, string comment, string CheckinType) { return (bool)Invoke("CheckInFile", new object[] { pageUrl, comment, CheckinType })[0]; }
}

public enum AuthenticationMode { Windows, Passport, Forms, None }

[WebServiceBinding(Name = "AuthenticationSoap", Namespace = Bentley.SharePoint.WebServices.Soap.NS)]
[DesignerCategory("code")]
public class Authentication : SoapHttpClientProtocol
{
    /// <summary>The Authentication service of the site at siteUrl.</summary>
    public Authentication(string siteUrl) { Url = siteUrl.TrimEnd('/') + "/_vti_bin/Authentication.asmx"; }

    [SoapDocumentMethod(Bentley.SharePoint.WebServices.Soap.NS + "Mode", RequestNamespace = Bentley.SharePoint.WebServices.Soap.NS, ResponseNamespace = Bentley.SharePoint.WebServices.Soap.NS, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
    public AuthenticationMode Mode() { return (AuthenticationMode)Invoke("Mode", new object[0])[0]; }
}

namespace Bentley.SharePoint.WebServices
{
    public static class Soap
    {
        public const string NS = "http://schemas.microsoft.com/sharepoint/soap/";
        public const string DWS = NS + "dws/";
        public const string DIRECTORY = NS + "directory/";
    }

    /// <summary>Base types of lists: 1 is a document library.</summary>
    public enum SPBaseType { GenericList = 0, DocumentLibrary = 1, Unused = 2, DiscussionBoard = 3, Survey = 4, Issue = 5 }

    [WebServiceBinding(Name = "WebsSoap", Namespace = Soap.NS)]
    [DesignerCategory("code")]
    public class Webs : SoapHttpClientProtocol
    {
        [SoapDocumentMethod(Soap.NS + "GetWeb", RequestNamespace = Soap.NS, ResponseNamespace = Soap.NS, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public XmlNode GetWeb(string webUrl) { return (XmlNode)Invoke("GetWeb", new object[] { webUrl })[0]; }

        [SoapDocumentMethod(Soap.NS + "WebUrlFromPageUrl", RequestNamespace = Soap.NS, ResponseNamespace = Soap.NS, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string WebUrlFromPageUrl(string pageUrl) { return (string)Invoke("WebUrlFromPageUrl", new object[] { pageUrl })[0]; }

        [SoapDocumentMethod(Soap.NS + "GetContentType", RequestNamespace = Soap.NS, ResponseNamespace = Soap.NS, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public XmlNode GetContentType(string contentTypeId) { return (XmlNode)Invoke("GetContentType", new object[] { contentTypeId })[0]; }
    }

    [WebServiceBinding(Name = "DwsSoap", Namespace = Soap.DWS)]
    [DesignerCategory("code")]
    public class Dws : SoapHttpClientProtocol
    {
        [SoapDocumentMethod(Soap.DWS + "GetDwsData", RequestNamespace = Soap.DWS, ResponseNamespace = Soap.DWS, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string GetDwsData(string document, string lastUpdate) { return (string)Invoke("GetDwsData", new object[] { document, lastUpdate })[0]; }
    }

    [WebServiceBinding(Name = "ViewsSoap", Namespace = Soap.NS)]
    [DesignerCategory("code")]
    public class Views : SoapHttpClientProtocol
    {
        [SoapDocumentMethod(Soap.NS + "GetViewCollection", RequestNamespace = Soap.NS, ResponseNamespace = Soap.NS, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public XmlNode GetViewCollection(string listName) { return (XmlNode)Invoke("GetViewCollection", new object[] { listName })[0]; }
    }

    [WebServiceBinding(Name = "UserGroupSoap", Namespace = Soap.DIRECTORY)]
    [DesignerCategory("code")]
    public class UserGroup : SoapHttpClientProtocol
    {
        [SoapDocumentMethod(Soap.DIRECTORY + "GetUserCollectionFromSite", RequestNamespace = Soap.DIRECTORY, ResponseNamespace = Soap.DIRECTORY, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public XmlNode GetUserCollectionFromSite() { return (XmlNode)Invoke("GetUserCollectionFromSite", new object[0])[0]; }
    }

    [XmlType(Namespace = Soap.NS)]
    public class _sFPUrl
    {
        public string Url;
        public DateTime LastModified;
        public bool IsFolder;
    }

    [WebServiceBinding(Name = "SiteDataSoap", Namespace = Soap.NS)]
    [DesignerCategory("code")]
    public class SiteData : SoapHttpClientProtocol
    {
        [SoapDocumentMethod(Soap.NS + "EnumerateFolder", RequestNamespace = Soap.NS, ResponseNamespace = Soap.NS, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlElement("EnumerateFolderResult")]
        public uint EnumerateFolder(string strFolderUrl, out _sFPUrl[] vUrls)
        {
            object[] results = Invoke("EnumerateFolder", new object[] { strFolderUrl });
            vUrls = (_sFPUrl[])results[1];
            return (uint)results[0];
        }
    }
}
