/*
 * Fetches site schema XML by sending HTTP GET requests to the owssvr.dll endpoint under a site's
 * _vti_bin path. Set Credentials and ConnectionGroup before calling either public method, because
 * each request copies them through WebRequestConfiguration.ApplySettings. The public methods build
 * the query string, load the response stream into an XmlDocument, and return it. A failure to get
 * the response is rethrown as WSSRPCException.
 */
using System;
using System.IO;
using System.Xml;
using System.Net;
using Bentley.ECOM.SharePointPlugin;

namespace Bentley.WSSRPC
{
    public class WSSRPC
    {
        private const string OWSSVR_URL = "/_vti_bin/owssvr.dll?";

        public WSSRPC()
        {
        }

        private System.Net.ICredentials _credentials = null;

        public System.Net.ICredentials Credentials
        {
            get { return _credentials; }
            set { _credentials = value; }
        }

        private string _connectionGroup;

        /// <summary>
        /// Returns or sets the connection group name.
        /// </summary>
        public string ConnectionGroup
        {
            get
            {
                return _connectionGroup;
            }
            set
            {
                _connectionGroup = value;
            }
        }

        public XmlDocument GetSiteSchema(string siteUrl)
        {
            XmlDocument xmlDoc = new XmlDocument();
            // With no resolver, Load does not fetch external DTDs or entities that the response
            // refers to.
            xmlDoc.XmlResolver = null;
            // The path is appended without checks, so a siteUrl ending in '/' gives a doubled
            // slash. A null stream leaves the returned document empty.
            using (Stream streamDoc = SendURLRequest(siteUrl + OWSSVR_URL + "Cmd=GetProjSchema"))
            if (streamDoc != null)
                xmlDoc.Load(streamDoc);

            return xmlDoc;            
        }

        public XmlDocument GetDocIconFile(string siteUrl)
        {
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.XmlResolver = null;
            // Same command as GetSiteSchema, with SiteTemplate=docicon added to the query.
            using (Stream streamDoc = SendURLRequest(siteUrl + OWSSVR_URL + "Cmd=GetProjSchema&SiteTemplate=docicon"))
            if (streamDoc != null)
                xmlDoc.Load(streamDoc);
            
            return xmlDoc;

        }

        private Stream SendURLRequest(string requestUrl)
        {
            Uri reqID = new Uri(requestUrl);

            HttpWebRequest httpReq = (HttpWebRequest) WebRequest.CreateDefault(reqID);
            // This also turns on pre-authentication and connection sharing, and applies any
            // configured timeout.
            WebRequestConfiguration.ApplySettings(httpReq, ConnectionGroup, Credentials);
            httpReq.Method          = "GET";

            System.Net.WebResponse httpResp = null;
            Stream streamDoc = null;

            try
            {
                httpResp            = httpReq.GetResponse();
                streamDoc           = httpResp.GetResponseStream();
            }
            catch (Exception ex)
            {
                // Only the original message is kept; the request URL and the inner exception are
                // not passed on.
                throw new WSSRPCException(ex.Message);
            }

            // The caller owns and disposes this stream, as both public methods do with using.
            return streamDoc;
        }
    }
}
