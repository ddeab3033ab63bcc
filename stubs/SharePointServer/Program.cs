// Replacement for the document-library server: answers, on 127.0.0.1 only, the SOAP web services (Lists, Webs,
// Dws, Views, UserGroup, SiteData, Authentication), the FrontPage RPC methods, the owssvr.dll schema and
// document-icon requests and GETs of documents and icons, from the state of the site folder (see Site.cs).
// Users log in with HTTP Basic authentication.
//   mono SharePointServer.exe <port> <site folder> [site path, default /sites/demo]
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml;
using System.Xml.Linq;

namespace SharePointServer
{
    /// <summary>
    /// Requests are handled one at a time in the Main loop, so no two handlers ever touch the site
    /// state at once. Each request first passes Basic authentication against the site's users and
    /// then Site.Sync, and is then routed by path suffix: RPC paths to Rpc, .asmx to Soap,
    /// owssvr.dll to a schema or icon map, and anything else to Get. Soap takes the method name
    /// from the SOAPAction header and hands it to Dispatch; a SoapFault becomes a 500 fault
    /// envelope, and an object[] result puts its first part in the Result element and the rest
    /// beside it. Rpc splits the POST body at its first newline into URL-encoded arguments and file
    /// content, and an RpcError becomes a status list inside the HTML-like answer. UpdateListItems
    /// and put document change the site's items and files and then call Site.Save.
    /// </summary>
    public class Program
    {
        private const string SOAP_NS = "http://schemas.microsoft.com/sharepoint/soap/";
        private static readonly XNamespace Sps = SOAP_NS;
        private static readonly XNamespace Rs = "urn:schemas-microsoft-com:rowset";
        private static readonly XNamespace Z = "#RowsetSchema";

        private readonly Site m_site;
        private readonly string m_server;

        public Program(Site site, int port) { m_site = site; m_server = "http://127.0.0.1:" + port; }

        public static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: SharePointServer.exe <port> <site folder> [site path]");
                return 2;
            }
            int port = int.Parse(args[0], CultureInfo.InvariantCulture);
            Site site = new Site(args[1], args.Length > 2 ? args[2] : "/sites/demo");
            Program program = new Program(site, port);
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            Console.WriteLine("Serving {0} at http://127.0.0.1:{1}{2}", site.Root, port, site.SitePath);
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                try { program.Handle(context); }
                catch (Exception e) { Console.Error.WriteLine(e); try { context.Response.StatusCode = 500; context.Response.Close(); } catch (Exception) { } }
            }
        }

        private void Handle(HttpListenerContext context)
        {
            // Basic authentication, read here so that the login keeps its domain ("DOMAIN\\user")
            string login = null, password = null;
            string authorization = context.Request.Headers["Authorization"];
            // Only Basic credentials are accepted, and any other scheme gets a 401. The Mode
            // answer further down still reports Windows authentication, which on the real server
            // means NTLM or Kerberos negotiation.
            if (authorization != null && authorization.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase))
            {
                string pair = Encoding.UTF8.GetString(Convert.FromBase64String(authorization.Substring(6).Trim()));
                int colon = pair.IndexOf(':');
                if (colon > 0) { login = pair.Substring(0, colon); password = pair.Substring(colon + 1); }
            }
            User user = login == null ? null : m_site.FindUser(login);
            if (user == null || user.Password != password)
            {
                context.Response.StatusCode = 401;
                context.Response.AddHeader("WWW-Authenticate", "Basic realm=\"site\"");
                context.Response.Close();
                return;
            }
            m_site.Sync();
            string path = Uri.UnescapeDataString(context.Request.Url.AbsolutePath);
            string body = null;
            byte[] raw = null;
            if (context.Request.HttpMethod == "POST")
            {
                using (MemoryStream m = new MemoryStream()) { context.Request.InputStream.CopyTo(m); raw = m.ToArray(); }
                body = Encoding.UTF8.GetString(raw);
            }

            if (path.EndsWith("/_vti_rpc", StringComparison.OrdinalIgnoreCase) || path.EndsWith("/author.dll", StringComparison.OrdinalIgnoreCase))
                Send(context, 200, "application/x-vermeer-rpc", Rpc(raw, user));
            else if (path.EndsWith(".asmx", StringComparison.OrdinalIgnoreCase))
                Soap(context, body, user);
            else if (path.EndsWith("/owssvr.dll", StringComparison.OrdinalIgnoreCase))
                Send(context, 200, "text/xml", (context.Request.QueryString["SiteTemplate"] == "docicon" ? Icons.DocIconMap(m_site.Root) : SiteSchema()).ToString());
            else
                Get(context, path);
        }

        private static void Send(HttpListenerContext context, int status, string type, string text) { Send(context, status, type, Encoding.UTF8.GetBytes(text)); }

        private static void Send(HttpListenerContext context, int status, string type, byte[] data)
        {
            context.Response.StatusCode = status;
            context.Response.ContentType = type;
            context.Response.ContentLength64 = data.Length;
            context.Response.OutputStream.Write(data, 0, data.Length);
            context.Response.Close();
        }

        /// <summary>Documents of the site and images of /_layouts/images.</summary>
        private void Get(HttpListenerContext context, string path)
        {
            string file = null;
            int layouts = path.IndexOf("/_layouts/images/", StringComparison.OrdinalIgnoreCase);
            if (layouts >= 0)
                file = Path.Combine(Icons.ImageDir(m_site.Root), path.Substring(layouts + "/_layouts/images/".Length).Replace('\\', '/').Replace('/', Path.DirectorySeparatorChar));
            else if (path.StartsWith(m_site.SitePath + "/", StringComparison.OrdinalIgnoreCase))
            {
                Item item = m_site.FindItem(path.Substring(m_site.SitePath.Length + 1));
                if (item != null && !item.IsFolder) file = m_site.FullPath(item.Path);
            }
            if (file == null || !File.Exists(file) || Path.GetFullPath(file).IndexOf(m_site.Root, StringComparison.Ordinal) != 0)
            {
                Send(context, 404, "text/plain", "Not found");
                return;
            }
            Send(context, 200, file.EndsWith(".gif", StringComparison.OrdinalIgnoreCase) ? "image/gif" : "application/octet-stream", File.ReadAllBytes(file));
        }

        private XElement SiteSchema()
        {
            return new XElement("Project", new XAttribute("Title", m_site.Title), new XAttribute("ListDir", "Lists"),
                new XElement("Lists", m_site.Lists.Select(l => new XElement("List", new XAttribute("Name", l.Id), new XAttribute("Title", l.Title), new XAttribute("Type", l.IsLibrary ? 101 : 100)))));
        }

        // ---------------------------------------------------------------- SOAP

        private class SoapFault : Exception { public SoapFault(string m) : base(m) { } }

        private void Soap(HttpListenerContext context, string body, User user)
        {
            string action = (context.Request.Headers["SOAPAction"] ?? "").Trim('"');
            string method = action.Substring(action.LastIndexOf('/') + 1);
            string ns = action.Substring(0, action.LastIndexOf('/') + 1);
            XElement call = XDocument.Parse(body).Descendants().First(e => e.Name.LocalName == "Body").Elements().First();
            Func<string, string> arg = name => { XElement e = call.Elements().FirstOrDefault(x => x.Name.LocalName == name); return e == null ? null : e.Value; };
            Func<string, XElement> node = name => { XElement e = call.Elements().FirstOrDefault(x => x.Name.LocalName == name); return e == null ? null : e.Elements().FirstOrDefault(); };
            object result;
            try
            {
                result = Dispatch(method, arg, node, user);
            }
            catch (SoapFault fault)
            {
                XNamespace soap = "http://schemas.xmlsoap.org/soap/envelope/";
                XElement envelope = new XElement(soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", soap.NamespaceName),
                    new XElement(soap + "Body", new XElement(soap + "Fault", new XElement("faultcode", "soap:Server"), new XElement("faultstring", fault.Message),
                        new XElement("detail", new XElement(Sps + "errorstring", fault.Message)))));
                Send(context, 500, "text/xml; charset=utf-8", "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + envelope);
                return;
            }
            XNamespace rns = ns;
            XElement response = new XElement(rns + (method + "Response"));
            object[] parts = result as object[] ?? new[] { result };
            response.Add(new XElement(rns + (method + "Result"), parts[0]));
            for (int i = 1; i < parts.Length; i++) response.Add(parts[i]);
            XNamespace env = "http://schemas.xmlsoap.org/soap/envelope/";
            XElement doc = new XElement(env + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", env.NamespaceName), new XElement(env + "Body", response));
            Send(context, 200, "text/xml; charset=utf-8", "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + doc.ToString(SaveOptions.DisableFormatting));
        }

        private string WebUrl { get { return m_server + m_site.SitePath; } }

        private object Dispatch(string method, Func<string, string> arg, Func<string, XElement> node, User user)
        {
            switch (method)
            {
                case "WebUrlFromPageUrl":
                    {
                        Uri page = new Uri(arg("pageUrl"));
                        if (!(page.AbsolutePath.TrimEnd('/') + "/").StartsWith(m_site.SitePath + "/", StringComparison.OrdinalIgnoreCase))
                            throw new SoapFault("Cannot get the subweb object");
                        return WebUrl;
                    }
                case "GetWeb":
                    return new XElement(Sps + "Web", new XAttribute("Title", m_site.Title), new XAttribute("Url", WebUrl), new XAttribute("Description", ""));
                case "GetContentType":
                    // This always faults, for every id. The real Lists service returns the
                    // definition of a content type that exists.
                    throw new SoapFault("The content type " + arg("contentTypeId") + " does not exist");
                case "GetDwsData":
                    return new XElement("Results", new XElement("Title", m_site.Title), new XElement("LastUpdate", DateTime.Now.Ticks),
                        new XElement("User", new XElement("ID", user.Id), new XElement("Name", user.Login), new XElement("LoginName", user.Login), new XElement("IsDomainGroup", "False"))).ToString();
                // This is a fixed answer. The real Authentication service reports the mode the
                // site is actually configured with.
                case "Mode":
                    return "Windows";
                case "GetUserCollectionFromSite":
                    return new XElement(Sps + "GetUserCollectionFromSite", new XElement(Sps + "Users",
                        m_site.Users.Select(u => new XElement(Sps + "User", new XAttribute("ID", u.Id), new XAttribute("Name", u.Login), new XAttribute("LoginName", u.Login), new XAttribute("Email", "")))));
                case "GetListCollection":
                    return new XElement(Sps + "Lists", m_site.Lists.Select(ListElement));
                case "GetList":
                    return ListWithFields(List(arg("listName")));
                case "GetListAndView":
                    {
                        SiteList list = List(arg("listName"));
                        return new XElement(Sps + "ListAndView", ListWithFields(list), ViewElement(list, true));
                    }
                case "GetViewCollection":
                    return new XElement(Sps + "Views", ViewElement(List(arg("listName")), false));
                case "GetListItems":
                    return GetListItems(List(arg("listName")), node("query"), node("queryOptions"));
                case "UpdateListItems":
                    return UpdateListItems(List(arg("listName")), node("updates"), user);
                case "CheckInFile":
                    {
                        Item item = ItemOfUrl(arg("pageUrl"));
                        if (item == null || !string.Equals(item.CheckoutUser, user.Login, StringComparison.OrdinalIgnoreCase)) return false;
                        string type = arg("CheckinType");
                        m_site.CheckIn(item, user.Login, type == "1", type == "2");
                        return true;
                    }
                case "EnumerateFolder":
                    {
                        string folder = (arg("strFolderUrl") ?? "").Replace('\\', '/').Trim('/');
                        if (folder.StartsWith(WebUrl, StringComparison.OrdinalIgnoreCase)) folder = folder.Substring(WebUrl.Length).Trim('/');
                        string dir = folder.Length == 0 ? m_site.Root : m_site.FullPath(folder);
                        if (!Directory.Exists(dir)) throw new SoapFault("The folder " + folder + " does not exist");
                        XElement urls = new XElement(Sps + "vUrls");
                        foreach (string entry in Directory.GetFileSystemEntries(dir).OrderBy(e => e))
                        {
                            string name = Path.GetFileName(entry);
                            if (name.StartsWith(".") || (folder.Length == 0 && name.StartsWith("_"))) continue;
                            bool isFolder = Directory.Exists(entry);
                            urls.Add(new XElement(Sps + "_sFPUrl", new XElement(Sps + "Url", (folder.Length == 0 ? "" : folder + "/") + name),
                                new XElement(Sps + "LastModified", (isFolder ? Directory.GetLastWriteTime(entry) : File.GetLastWriteTime(entry)).ToString("s")),
                                new XElement(Sps + "IsFolder", isFolder ? "true" : "false")));
                        }
                        return new object[] { 0, urls };
                    }
            }
            // Only the operations above are answered. Every other operation of the real Lists,
            // Webs, Dws, Views, UserGroup, SiteData and Authentication services gets this fault.
            throw new SoapFault("Unknown method " + method);
        }

        private SiteList List(string nameOrId)
        {
            SiteList list = nameOrId == null ? null : m_site.FindList(nameOrId);
            if (list == null) throw new SoapFault("List does not exist: " + nameOrId);
            return list;
        }

        private Item ItemOfUrl(string url)
        {
            string path = url;
            if (path.StartsWith(WebUrl, StringComparison.OrdinalIgnoreCase)) path = path.Substring(WebUrl.Length);
            return m_site.FindItem(path.Trim('/'));
        }

        private string ServerRelative(string sitePath) { return m_site.SitePath.TrimStart('/') + (sitePath.Length == 0 ? "" : "/" + sitePath); }

        private XElement ListElement(SiteList l)
        {
            string forms = m_site.SitePath + "/" + (l.IsLibrary ? l.Folder : "Lists/" + l.Title) + "/" + (l.IsLibrary ? "Forms/" : "");
            return new XElement(Sps + "List", new XAttribute("ID", l.Id), new XAttribute("Name", l.Id), new XAttribute("Title", l.Title), new XAttribute("Description", ""),
                new XAttribute("DefaultViewUrl", forms + "AllItems.aspx"), new XAttribute("DocTemplateUrl", l.IsLibrary ? forms + "template.doc" : ""),
                new XAttribute("BaseType", l.IsLibrary ? 1 : 0), new XAttribute("ServerTemplate", l.IsLibrary ? 101 : 100), new XAttribute("Hidden", "False"),
                new XAttribute("ImageUrl", "/_layouts/images/" + (l.IsLibrary ? "itdl.gif" : "itgen.gif")), new XAttribute("ItemCount", m_site.Items.Count(i => i.ListId == l.Id)),
                new XAttribute("WebFullUrl", m_site.SitePath), new XAttribute("EnableVersioning", "True"), new XAttribute("EnableMinorVersion", "True"),
                new XAttribute("RequireCheckout", "False"), new XAttribute("MajorVersionLimit", 0), new XAttribute("MajorWithMinorVersionsLimit", 0));
        }

        private static readonly string[][] DocumentFields =
        {
            new[] { "ID", "ID", "Counter" }, new[] { "Title", "Title", "Text" }, new[] { "DocIcon", "Type", "Computed" }, new[] { "LinkFilename", "Name", "Computed" },
            new[] { "FileLeafRef", "Name", "File" }, new[] { "FileRef", "URL Path", "Lookup" }, new[] { "FileDirRef", "Path", "Lookup" }, new[] { "Modified", "Modified", "DateTime" },
            new[] { "Created", "Created", "DateTime" }, new[] { "Author", "Created By", "User" }, new[] { "Editor", "Modified By", "User" },
            new[] { "CheckoutUser", "Checked Out To", "User" }, new[] { "FileSizeDisplay", "File Size", "Computed" }, new[] { "_UIVersionString", "Version", "Text" }
        };

        private XElement ListWithFields(SiteList list)
        {
            XElement e = ListElement(list);
            IEnumerable<string[]> fields = list.IsLibrary ? DocumentFields
                : DocumentFields.Take(2).Concat(m_site.Items.Where(i => i.ListId == list.Id).SelectMany(i => i.Fields.Keys).Distinct().Select(k => new[] { k, k, "Text" }));
            // Field IDs come from the field's position: the first field gets
            // {00000001-0000-0000-0000-000000000000}. The real server's built-in fields have fixed
            // GUIDs of their own. Every field except Title is reported as read-only.
            e.Add(new XElement(Sps + "Fields", fields.Select((f, n) => new XElement(Sps + "Field", new XAttribute("ID", "{" + new Guid(n + 1, 0, 0, new byte[8]) + "}"),
                new XAttribute("Name", f[0]), new XAttribute("DisplayName", f[1]), new XAttribute("Type", f[2]), new XAttribute("ReadOnly", f[0] != "Title" ? "TRUE" : "FALSE"),
                new XAttribute("Hidden", "FALSE")))));
            return e;
        }

        private XElement ViewElement(SiteList list, bool withFields)
        {
            XElement view = new XElement(Sps + "View", new XAttribute("Name", list.ViewId), new XAttribute("DefaultView", "TRUE"), new XAttribute("DisplayName", "All Documents"),
                new XAttribute("Url", m_site.SitePath + "/" + list.Folder + "/Forms/AllItems.aspx"));
            if (withFields)
                view.Add(new XElement(Sps + "ViewFields", new[] { "DocIcon", "LinkFilename", "Modified", "Editor", "CheckoutUser" }.Select(n => new XElement(Sps + "FieldRef", new XAttribute("Name", n)))));
            return view;
        }

        /// <summary>The fields of an item as the Lists service gives them (lookups as "id;#value").</summary>
        private Dictionary<string, string> Fields(Item item)
        {
            Dictionary<string, string> f = new Dictionary<string, string>();
            string id = item.Id.ToString(CultureInfo.InvariantCulture);
            f["ID"] = id;
            f["Title"] = item.Title;
            f["Modified"] = item.Modified.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
            f["Created"] = item.Created.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
            Func<string, string> user = login => { User u = m_site.FindUser(login); return u == null ? "" : u.Id + ";#" + u.Login; };
            f["Author"] = user(item.Author);
            f["Editor"] = user(item.Editor);
            if (item.Path != null)
            {
                f["FileRef"] = id + ";#" + ServerRelative(item.Path);
                f["FileDirRef"] = id + ";#" + ServerRelative(item.DirPath);
                f["FileLeafRef"] = id + ";#" + item.Name;
                f["LinkFilename"] = item.Name;
                f["ServerUrl"] = "/" + ServerRelative(item.Path);
                f["FSObjType"] = id + ";#" + (item.IsFolder ? "1" : "0");
                f["_UIVersionString"] = item.Version;
                if (!item.IsFolder)
                {
                    f["FileSizeDisplay"] = new FileInfo(m_site.FullPath(item.Path)).Length.ToString(CultureInfo.InvariantCulture);
                    f["DocIcon"] = Path.GetExtension(item.Name).TrimStart('.').ToLowerInvariant();
                    f["CheckoutUser"] = user(item.CheckoutUser);
                    User owner = m_site.FindUser(item.CheckoutUser);
                    f["CheckedOutUserId"] = owner == null ? "" : id + ";#" + owner.Id;
                }
            }
            foreach (var pair in item.Fields) f[pair.Key] = pair.Value;
            return f;
        }

        private object GetListItems(SiteList list, XElement query, XElement queryOptions)
        {
            XElement where = query == null ? null : query.Elements().FirstOrDefault(e => e.Name.LocalName == "Where");
            bool recursive = queryOptions != null && queryOptions.Descendants().Any(e => e.Name.LocalName == "ViewAttributes" && ((string)e.Attribute("Scope") ?? "").StartsWith("Recursive"));
            XElement data = new XElement(Rs + "data");
            foreach (Item item in m_site.Items.Where(i => i.ListId == list.Id).OrderBy(i => i.Id))
            {
                if (!recursive && list.IsLibrary && item.DirPath != list.Folder) continue;
                Dictionary<string, string> fields = Fields(item);
                if (where != null && !Matches(where.Elements().First(), fields)) continue;
                data.Add(new XElement(Z + "row", fields.Where(p => p.Value.Length > 0).Select(p => new XAttribute("ows_" + p.Key, p.Value))));
            }
            data.Add(new XAttribute("ItemCount", data.Elements().Count()));
            return new XElement(Sps + "listitems", new XAttribute(XNamespace.Xmlns + "rs", Rs.NamespaceName), new XAttribute(XNamespace.Xmlns + "z", Z.NamespaceName), data);
        }

        /// <summary>Evaluates a CAML condition (And, Or, Eq, Neq, Gt, Geq, Lt, Leq, Contains, BeginsWith, IsNull, IsNotNull) on an item's fields.</summary>
        public static bool Matches(XElement condition, Dictionary<string, string> fields)
        {
            string op = condition.Name.LocalName;
            if (op == "And") return condition.Elements().All(c => Matches(c, fields));
            if (op == "Or") return condition.Elements().Any(c => Matches(c, fields));
            XElement fieldRef = condition.Elements().First(e => e.Name.LocalName == "FieldRef");
            string value;
            fields.TryGetValue((string)fieldRef.Attribute("Name"), out value);
            if (value != null && value.Contains(";#")) value = value.Substring(value.IndexOf(";#", StringComparison.Ordinal) + 2);
            if (string.IsNullOrEmpty(value)) value = null;
            if (op == "IsNull") return value == null;
            if (op == "IsNotNull") return value != null;
            XElement v = condition.Elements().FirstOrDefault(e => e.Name.LocalName == "Value");
            string expected = v == null ? null : v.Value;
            if (value == null) return op == "Neq" ? !string.IsNullOrEmpty(expected) : string.IsNullOrEmpty(expected) && op == "Eq";
            double a, b;
            // Both values compare as numbers when both parse as doubles, and otherwise as
            // case-insensitive text; the Type attribute of the Value element is ignored, although
            // real CAML uses it. Comparing "10" with "9" gives 10 > 9 here, while a text
            // comparison would put "10" first.
            int cmp = double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out a) && double.TryParse(expected, NumberStyles.Float, CultureInfo.InvariantCulture, out b)
                ? a.CompareTo(b) : string.Compare(value, expected, StringComparison.OrdinalIgnoreCase);
            switch (op)
            {
                case "Eq": return cmp == 0;
                case "Neq": return cmp != 0;
                case "Gt": return cmp > 0;
                case "Geq": return cmp >= 0;
                case "Lt": return cmp < 0;
                case "Leq": return cmp <= 0;
                case "Contains": return value.IndexOf(expected ?? "", StringComparison.OrdinalIgnoreCase) >= 0;
                case "BeginsWith": return value.StartsWith(expected ?? "", StringComparison.OrdinalIgnoreCase);
            }
            // CAML operators outside the list above, such as In, Includes or DateRangesOverlap,
            // which the real server evaluates, end here in a fault.
            throw new SoapFault("Unsupported CAML operator " + op);
        }

        private static readonly string[] ReadOnlyFields = { "ID", "FileRef", "FileDirRef", "FileLeafRef", "LinkFilename", "Modified", "Created", "Author", "Editor", "ServerUrl",
            "FSObjType", "CheckoutUser", "CheckedOutUserId", "FileSizeDisplay", "DocIcon", "_UIVersionString", "BaseName" };

        private XElement UpdateListItems(SiteList list, XElement batch, User user)
        {
            XElement results = new XElement(Sps + "Results");
            foreach (XElement method in batch.Elements().Where(e => e.Name.LocalName == "Method"))
            {
                string cmd = (string)method.Attribute("Cmd");
                Dictionary<string, string> fields = method.Elements().Where(e => e.Name.LocalName == "Field").ToDictionary(e => (string)e.Attribute("Name"), e => e.Value);
                XElement result = new XElement(Sps + "Result", new XAttribute("ID", (string)method.Attribute("ID") + "," + cmd));
                string error = "0x00000000", text = null;
                Item item = null;
                if (!user.CanWrite) { error = "0x80070005"; text = "Access denied."; }
                else if (cmd == "New")
                {
                    if (fields.ContainsKey("FSObjType") && fields["FSObjType"] == "1")
                    {
                        string root = ((string)batch.Attribute("RootFolder") ?? "").Trim('/');
                        string site = m_site.SitePath.Trim('/');
                        if (root.StartsWith(site + "/", StringComparison.OrdinalIgnoreCase)) root = root.Substring(site.Length + 1);
                        string path = (root.Length == 0 ? list.Folder : root) + "/" + fields["BaseName"];
                        if (!list.IsLibrary || m_site.ListOfPath(path) != list) { error = "0x81020030"; text = "Invalid folder " + path; }
                        else if (Directory.Exists(m_site.FullPath(path)) || File.Exists(m_site.FullPath(path))) { error = "0x8107090d"; text = "A folder named " + path + " already exists."; }
                        else
                        {
                            Directory.CreateDirectory(m_site.FullPath(path));
                            item = new Item { ListId = list.Id, Id = m_site.NewId(), Path = path, IsFolder = true, Author = user.Login, Editor = user.Login, Created = DateTime.Now, Modified = DateTime.Now };
                            m_site.Items.Add(item);
                        }
                    }
                    else if (list.IsLibrary) { error = "0x81020030"; text = "Documents are added to a library by uploading them."; }
                    else
                    {
                        item = new Item { ListId = list.Id, Id = m_site.NewId(), Author = user.Login, Editor = user.Login, Created = DateTime.Now, Modified = DateTime.Now };
                        Apply(item, fields);
                        m_site.Items.Add(item);
                    }
                }
                else
                {
                    int id;
                    item = int.TryParse(fields.ContainsKey("ID") ? fields["ID"] : "", out id) ? m_site.Items.FirstOrDefault(i => i.ListId == list.Id && i.Id == id) : null;
                    if (item == null) { error = "0x81020016"; text = "Item does not exist. It may have been deleted by another user."; }
                    else if (item.CheckoutUser.Length > 0 && !string.Equals(item.CheckoutUser, user.Login, StringComparison.OrdinalIgnoreCase))
                    { error = "0x81020015"; text = "The file is checked out by " + item.CheckoutUser + "."; item = null; }
                    else if (cmd == "Delete") { m_site.Delete(item); item = null; }
                    else if (cmd == "Update") { Apply(item, fields); item.Editor = user.Login; item.Modified = DateTime.Now; }
                    else { error = "0x81020030"; text = "Unknown command " + cmd; item = null; }
                }
                m_site.Save();
                result.Add(new XElement(Sps + "ErrorCode", error));
                if (text != null) result.Add(new XElement(Sps + "ErrorText", text));
                if (item != null)
                    result.Add(new XElement(Z + "row", new XAttribute(XNamespace.Xmlns + "z", Z.NamespaceName), Fields(item).Where(p => p.Value.Length > 0).Select(p => new XAttribute("ows_" + p.Key, p.Value))));
                results.Add(result);
            }
            return results;
        }

        private static void Apply(Item item, Dictionary<string, string> fields)
        {
            foreach (var pair in fields)
            {
                if (pair.Key == "Title") item.Title = pair.Value;
                else if (!ReadOnlyFields.Contains(pair.Key)) item.Fields[pair.Key] = pair.Value;
            }
        }

        // ---------------------------------------------------------------- FrontPage RPC

        private class RpcError : Exception
        {
            public readonly string Code;
            public RpcError(string code, string message) : base(message) { Code = code; }
        }

        private static string Html(string s) { return WebUtility.HtmlEncode(s ?? ""); }

        private byte[] Rpc(byte[] raw, User user)
        {
            int newline = Array.IndexOf(raw, (byte)'\n');
            string head = Encoding.UTF8.GetString(raw, 0, newline < 0 ? raw.Length : newline);
            byte[] content = newline < 0 ? new byte[0] : raw.Skip(newline + 1).ToArray();
            Dictionary<string, string> args = new Dictionary<string, string>();
            foreach (string part in head.Split('&'))
            {
                int eq = part.IndexOf('=');
                if (eq > 0) args[part.Substring(0, eq)] = part.Substring(eq + 1);
            }
            string method = args.ContainsKey("method") ? Uri.UnescapeDataString(args["method"]) : "";
            if (method.Contains(":")) method = method.Substring(0, method.IndexOf(':'));
            StringBuilder answer = new StringBuilder("<html><head><title>vermeer RPC packet</title></head>\n<body>\n<p>method=" + Html(method) + "\n");
            try
            {
                Rpc(method, args, content, user, answer);
            }
            catch (RpcError e)
            {
                answer.Append("<p>status=\n<ul>\n<li>status=" + e.Code + "\n<li>osstatus=0\n<li>msg=" + Html(e.Message) + "\n<li>osmsg=\n</ul>\n");
            }
            answer.Append("</body>\n</html>\n");
            return Encoding.UTF8.GetBytes(answer.ToString());
        }

        private static string Unescape(string s) { return Uri.UnescapeDataString(s ?? ""); }

        private void Rpc(string method, Dictionary<string, string> args, byte[] content, User user, StringBuilder answer)
        {
            switch (method)
            {
                case "server version":
                    answer.Append("<p>server version=\n<ul>\n<li>major ver=12\n<li>minor ver=0\n<li>phase ver=0\n<li>ver incr=0\n</ul>\n<p>source control=1\n");
                    return;
                case "url to web url":
                    {
                        string url = Unescape(args["url"]);
                        if (!(url.TrimEnd('/') + "/").StartsWith(m_site.SitePath + "/", StringComparison.OrdinalIgnoreCase)) throw new RpcError("589829", "The URL " + url + " is not in a web.");
                        answer.Append("<p>webUrl=" + Html(m_site.SitePath) + "\n<p>fileUrl=" + Html(url.Length > m_site.SitePath.Length ? url.Substring(m_site.SitePath.Length + 1) : "") + "\n");
                        return;
                    }
                case "getDocsMetaInfo":
                    {
                        string list = Unescape(args["url_list"].Trim('[', ']'));
                        answer.Append("<p>document_list=\n<ul>\n");
                        Item item = m_site.FindItem(list);
                        if (item != null) answer.Append(Document(item));
                        answer.Append("</ul>\n");
                        return;
                    }
                case "checkout document":
                case "uncheckout document":
                case "checkin document":
                    {
                        string name = Unescape(args["document_name"]);
                        Item item = m_site.FindItem(name);
                        if (item == null || item.IsFolder) throw new RpcError("589829", "The file \"" + name + "\" does not exist.");
                        if (!user.CanWrite) throw new RpcError("1966082", "Access denied to \"" + name + "\".");
                        if (method == "checkout document")
                        {
                            if (item.CheckoutUser.Length > 0) throw new RpcError("589838", "The file \"" + name + "\" is checked out for editing by " + item.CheckoutUser + ".");
                            m_site.CheckOut(item, user.Login);
                        }
                        else
                        {
                            if (!string.Equals(item.CheckoutUser, user.Login, StringComparison.OrdinalIgnoreCase))
                                throw new RpcError("589838", item.CheckoutUser.Length == 0 ? "The file \"" + name + "\" is not checked out." : "The file \"" + name + "\" is checked out for editing by " + item.CheckoutUser + ".");
                            if (method == "uncheckout document") m_site.UndoCheckOut(item);
                            else m_site.CheckIn(item, user.Login, false, false);
                        }
                        answer.Append("<p>document=\n<ul>\n" + Document(item).Substring("<ul>\n".Length));
                        return;
                    }
                case "put document":
                    {
                        string document = args["document"];
                        string inner = document.Substring("[document_name=".Length, document.Length - "[document_name=".Length - 1);
                        int metaAt = inner.IndexOf(";meta_info=[", StringComparison.Ordinal);
                        string name = Unescape(inner.Substring(0, metaAt)).Trim('/');
                        string[] meta = inner.Substring(metaAt + ";meta_info=[".Length).TrimEnd(']').Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                        string option = args.ContainsKey("put_option") ? args["put_option"] : "edit";
                        if (!user.CanWrite) throw new RpcError("1966082", "Access denied to \"" + name + "\".");
                        SiteList list = m_site.ListOfPath(name);
                        string dir = name.Contains("/") ? name.Substring(0, name.LastIndexOf('/')) : "";
                        if (list == null || name.IndexOf('/') < 0 || !Directory.Exists(m_site.FullPath(dir)) || name.Split('/').Any(s => s == ".." || s.StartsWith(".")))
                            throw new RpcError("589829", "The folder \"" + dir + "\" does not exist.");
                        Item item = m_site.FindItem(name);
                        if (item != null && option == "edit") throw new RpcError("589826", "A file named \"" + name + "\" already exists.");
                        if (item != null && item.CheckoutUser.Length > 0 && !string.Equals(item.CheckoutUser, user.Login, StringComparison.OrdinalIgnoreCase))
                            throw new RpcError("589838", "The file \"" + name + "\" is checked out for editing by " + item.CheckoutUser + ".");
                        if (item == null)
                        {
                            item = new Item { ListId = list.Id, Id = m_site.NewId(), Path = name, Author = user.Login, Created = DateTime.Now };
                            m_site.Items.Add(item);
                        }
                        else if (item.CheckoutUser.Length == 0)
                        {
                            m_site.KeepVersion(item);
                            item.Version = Site.NextVersion(item.Version, false);
                        }
                        File.WriteAllBytes(m_site.FullPath(name), content);
                        item.Editor = user.Login;
                        item.Modified = DateTime.Now;
                        for (int i = 0; i + 1 < meta.Length; i += 2)
                        {
                            string key = Unescape(meta[i]), value = Unescape(meta[i + 1]);
                            value = value.Substring(value.IndexOf('|') + 1);
                            if (key == "vti_title" || key == "Title") item.Title = value;
                            else if (!key.StartsWith("vti_") && !ReadOnlyFields.Contains(key)) item.Fields[key] = value;
                        }
                        if (args.ContainsKey("keep_checked_out") && args["keep_checked_out"] == "true" && item.CheckoutUser.Length == 0) m_site.CheckOut(item, user.Login);
                        m_site.Save();
                        answer.Append("<p>document=\n<ul>\n" + Document(item).Substring("<ul>\n".Length));
                        return;
                    }
            }
            // Only the methods above are handled. Other FrontPage RPC methods of the real server,
            // such as list documents, get document or remove documents, get status 589935.
            throw new RpcError("589935", "The method " + method + " is not supported.");
        }

        /// <summary>A document's entry with its meta information: name and type/value lines in pairs.</summary>
        private string Document(Item item)
        {
            StringBuilder s = new StringBuilder("<ul>\n<li>document_name=" + Html(item.Path) + "\n<li>meta_info=\n<ul>\n");
            Action<string, string> add = (k, v) => s.Append("<li>" + Html(k) + "\n<li>" + Html(v) + "\n");
            add("vti_etag", "SR|" + item.ListId + "," + item.Id);
            add("vti_title", "SW|" + item.Title);
            add("vti_timelastmodified", "TR|" + item.Modified.ToString("dd MMM yyyy HH:mm:ss", CultureInfo.InvariantCulture));
            add("vti_author", "SR|" + item.Author);
            add("vti_modifiedby", "SR|" + item.Editor);
            add("vti_sourcecontrolversion", "SR|V" + item.Version);
            if (item.CheckoutUser.Length > 0) add("vti_sourcecontrolcheckedoutby", "SR|" + item.CheckoutUser);
            if (!item.IsFolder) add("vti_filesize", "IR|" + new FileInfo(m_site.FullPath(item.Path)).Length);
            s.Append("</ul>\n</ul>\n");
            return s.ToString();
        }
    }
}
