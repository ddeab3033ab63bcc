// Replacement for the FrontPage RPC client (Bentley.FrontPageRPC): sends the RPC methods the plug-in uses
// (server version, url to web url, getDocsMetaInfo, checkout/uncheckout/checkin document, put document) as
// form-encoded POSTs to the server's _vti_rpc and author.dll endpoints, and parses the "vermeer RPC packet" answers.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;

namespace Bentley.FrontPageRPC
{
    public delegate bool TransferDelegate(int fileSize, int bytesTransferred, object data);

    [Serializable]
    public class FrontPageRPCException : ApplicationException
    {
        public FrontPageRPCException(string message, string errorCode, string url) : base(message) { ErrorCode = errorCode; Url = url; }
        public string ErrorCode { get; private set; }
        public string Url { get; private set; }
    }

    public class DocumentProperty
    {
        public enum PropertyAccessLevel { ReadOnly, ReadWrite }
        public DocumentProperty(string name, object value) { PropertyName = name; PropertyValue = value; PropertyAccess = PropertyAccessLevel.ReadOnly; }
        public string PropertyName { get; set; }
        public object PropertyValue { get; set; }
        public PropertyAccessLevel PropertyAccess { get; set; }
    }

    public class WebUrlInfo
    {
        public WebUrlInfo(string siteUrl, string fileUrl) { SiteUrl = siteUrl; FileUrl = fileUrl; }
        public string SiteUrl { get; private set; }
        public string FileUrl { get; private set; }
    }

    public class FrontPageRPC
    {
        public enum PutDocumentOptions { PutDocumentJustCreating, Overwrite, CreateDirectories }

        private const string VERSION = "12.0.0.0";
        private const string RPC = "/_vti_bin/shtml.dll/_vti_rpc";
        private const string AUTHOR = "/_vti_bin/_vti_aut/author.dll";

        public ICredentials Credentials { get; set; }
        public string ConnectionGroup { get; set; }

        private static string Esc(string value) { return Uri.EscapeDataString(value ?? ""); }

        private static string ServerOf(string url) { Uri u = new Uri(url); return u.GetLeftPart(UriPartial.Authority); }
        private static string PathOf(string url) { return new Uri(url).AbsolutePath.TrimEnd('/'); }

        /// <summary>Posts one RPC method and returns the answer's lines; a status block in the answer is thrown as FrontPageRPCException.</summary>
        private List<string> Call(string endpoint, string body, Stream content, TransferDelegate callback, object data)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(endpoint);
            request.Method = "POST";
            request.ContentType = "application/x-vermeer-urlencoded";
            request.Headers["X-Vermeer-Content-Type"] = "application/x-vermeer-urlencoded";
            request.ConnectionGroupName = ConnectionGroup;
            request.Credentials = Credentials;
            request.UnsafeAuthenticatedConnectionSharing = true;
            request.PreAuthenticate = true;
            byte[] head = Encoding.UTF8.GetBytes(body + "\n");
            long length = head.Length + (content == null ? 0 : content.Length - content.Position);
            request.ContentLength = length;
            using (Stream s = request.GetRequestStream())
            {
                s.Write(head, 0, head.Length);
                if (content != null)
                {
                    byte[] buffer = new byte[65536];
                    int total = (int)(content.Length - content.Position), sent = 0, n;
                    while ((n = content.Read(buffer, 0, buffer.Length)) > 0)
                    {
                        s.Write(buffer, 0, n);
                        sent += n;
                        if (callback != null && !callback(total, sent, data))
                        {
                            request.Abort();
                            throw new FrontPageRPCException("The transfer was canceled", WebExceptionStatus.RequestCanceled.ToString(), endpoint);
                        }
                    }
                }
            }
            string answer;
            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            using (StreamReader reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
                answer = reader.ReadToEnd();
            List<string> lines = answer.Split('\n').Select(l => l.TrimEnd('\r')).ToList();
            int status = lines.FindIndex(l => l == "<p>status=");
            if (status >= 0)
            {
                string code = Value(lines, "<li>status=", status), msg = Value(lines, "<li>msg=", status);
                throw new FrontPageRPCException(msg, code, Value(lines, "<li>url=", status) ?? endpoint);
            }
            return lines;
        }

        private static string Value(List<string> lines, string prefix, int from)
        {
            for (int i = Math.Max(from, 0); i < lines.Count; i++)
                if (lines[i].StartsWith(prefix, StringComparison.Ordinal)) return WebUtility.HtmlDecode(lines[i].Substring(prefix.Length));
            return null;
        }

        /// <summary>The major version the server reports.</summary>
        public int ServerVersion(string siteUrl)
        {
            List<string> lines = Call(siteUrl.TrimEnd('/') + RPC, "method=server version:" + VERSION + "&service_name=/", null, null, null);
            return int.Parse(Value(lines, "<li>major ver=", 0));
        }

        /// <summary>The web (site) that holds a URL, and the URL's path within it.</summary>
        public WebUrlInfo UrlToWebUrl(string url)
        {
            List<string> lines = Call(ServerOf(url) + RPC, "method=url to web url:" + VERSION + "&url=" + Esc(PathOf(url)) + "&flags=0", null, null, null);
            string web = Value(lines, "<p>webUrl=", 0);
            return new WebUrlInfo(web == null ? null : ServerOf(url) + web, Value(lines, "<p>fileUrl=", 0));
        }

        /// <summary>The meta information of a document (vti_etag, vti_title, ...); empty when there is no such document.</summary>
        public Dictionary<string, DocumentProperty> GetDocumentMetaInfo(string siteUrl, string documentUrl)
        {
            List<string> lines = Call(siteUrl.TrimEnd('/') + AUTHOR, "method=getDocsMetaInfo:" + VERSION + "&url_list=[" + Esc(documentUrl) + "]&listHiddenDocs=false&listLinkInfo=false", null, null, null);
            return MetaInfo(lines);
        }

        private static Dictionary<string, DocumentProperty> MetaInfo(List<string> lines)
        {
            Dictionary<string, DocumentProperty> result = new Dictionary<string, DocumentProperty>();
            int i = lines.FindIndex(l => l == "<li>meta_info=");
            if (i < 0) return result;
            for (i += 2; i + 1 < lines.Count && lines[i] != "</ul>"; i += 2)
            {
                string name = WebUtility.HtmlDecode(lines[i].Substring(4));
                string typed = WebUtility.HtmlDecode(lines[i + 1].Substring(4));
                int bar = typed.IndexOf('|');
                DocumentProperty p = new DocumentProperty(name, typed.Substring(bar + 1));
                p.PropertyAccess = typed.Length > 1 && typed[1] == 'W' ? DocumentProperty.PropertyAccessLevel.ReadWrite : DocumentProperty.PropertyAccessLevel.ReadOnly;
                result[name] = p;
            }
            return result;
        }

        private string Service(string siteUrl) { return Esc(PathOf(siteUrl) == "" ? "/" : PathOf(siteUrl)); }

        public void CheckOutDocument(string siteUrl, string documentUrl)
        {
            Call(siteUrl.TrimEnd('/') + AUTHOR, "method=checkout document:" + VERSION + "&service_name=" + Service(siteUrl) + "&document_name=" + Esc(documentUrl) + "&force=0&timeout=0", null, null, null);
        }

        public void UnCheckOutDocument(string siteUrl, string documentUrl)
        {
            Call(siteUrl.TrimEnd('/') + AUTHOR, "method=uncheckout document:" + VERSION + "&service_name=" + Service(siteUrl) + "&document_name=" + Esc(documentUrl) + "&force=false", null, null, null);
        }

        public void CheckInDocument(string siteUrl, string documentUrl, string comment)
        {
            Call(siteUrl.TrimEnd('/') + AUTHOR, "method=checkin document:" + VERSION + "&service_name=" + Service(siteUrl) + "&document_name=" + Esc(documentUrl)
                + "&comment=" + Esc(comment) + "&keep_checked_out=false", null, null, null);
        }

        /// <summary>Uploads a document with its properties; calls back with the bytes sent so far.</summary>
        public void PutDocument(string siteUrl, string documentUrl, Stream content, PutDocumentOptions options, string comment, bool keepCheckedOut,
            Dictionary<string, DocumentProperty> properties, TransferDelegate callback, object data)
        {
            StringBuilder meta = new StringBuilder();
            if (properties != null)
                foreach (DocumentProperty p in properties.Values)
                {
                    if (meta.Length > 0) meta.Append(';');
                    meta.Append(Esc(p.PropertyName)).Append(';').Append(p.PropertyAccess == DocumentProperty.PropertyAccessLevel.ReadWrite ? "SW|" : "SR|")
                        .Append(Esc(Convert.ToString(p.PropertyValue, System.Globalization.CultureInfo.InvariantCulture)));
                }
            string putOption = options == PutDocumentOptions.PutDocumentJustCreating ? "edit" : options == PutDocumentOptions.Overwrite ? "overwrite" : "createdir";
            Call(siteUrl.TrimEnd('/') + AUTHOR, "method=put document:" + VERSION + "&service_name=" + Service(siteUrl) + "&document=[document_name=" + Esc(documentUrl)
                + ";meta_info=[" + meta + "]]&put_option=" + putOption + "&comment=" + Esc(comment) + "&keep_checked_out=" + (keepCheckedOut ? "true" : "false"), content, callback, data);
        }
    }
}
