using System;
using System.Net;
using System.Configuration;
using System.Xml.XPath;
using System.Web.Services.Protocols;
using Bentley.Logging;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;
using Bentley.Exceptions;

namespace Bentley.ECOM.SharePointPlugin
{
    internal class WebRequestConfiguration
    {
        private static int s_timeout = -1;

        static WebRequestConfiguration()
        {
            //The same timeout configuration mechanism is used in SharePoint Generic Provider.
            //So I use the same way here to make the configuration consistent across the whole solution.
            string timeoutThrough = Environment.GetEnvironmentVariable("SPHttpTimeout");
            if (timeoutThrough == null || timeoutThrough.Trim().Length == 0)
            {
                timeoutThrough = ConfigurationManager.AppSettings["SPHttpTimeout"];
            }

            //The value is given in seconds.
            if (timeoutThrough != null)
            {
                timeoutThrough = timeoutThrough.Trim();
                try
                {
                    s_timeout =int.Parse(timeoutThrough)*1000;
                }
                catch (Exception)
                {
                    //This may be configuration error.
                    //But don't want interrupt the main logic and ignore this error.
                }
            }
        }

        public static void ApplySettings(HttpWebRequest request, string connectionGroupName, ICredentials credentials)
        {
            if (request == null)
            {
                throw new ArgumentNullException("request");
            }
            //Use same connection group for whole SharePoint plugin. Because this make the re-use of connections possible,
            //and lead to improved performance.
            request.ConnectionGroupName = connectionGroupName;
            request.Credentials = credentials;
            request.UnsafeAuthenticatedConnectionSharing = true;
            request.PreAuthenticate = true;

            if (s_timeout>-1)
            {
                request.Timeout = s_timeout;
            }
        }

        public static void ApplySettings(SoapHttpClientProtocol request, string connectionGroupName, ICredentials credentials)
        {
            if (request == null)
            {
                throw new ArgumentNullException("request");
            }
            //Use same connection group for whole SharePoint plugin. Because this make the re-use of connections possible,
            //and lead to improved performance.
            request.ConnectionGroupName = connectionGroupName;
            request.Credentials = credentials;
            request.UnsafeAuthenticatedConnectionSharing = true;
            request.PreAuthenticate = true;

            if (s_timeout > -1)
            {
                request.Timeout = s_timeout;
            }
        }
    }
}
