// Replacement for the document-library server: the state of one site kept in a folder. Each top-level folder is a
// document library, its files are documents and its subfolders are folders; .site/site.xml keeps users, list ids,
// item ids, titles, authors, versions and check-out state; .site/versions keeps earlier versions of documents and
// .site/checkout the checked-in copy of each checked-out document.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace SharePointServer
{
    public class User
    {
        public int Id;
        public string Login;
        public string Password;
        public bool CanWrite;
    }

    public class SiteList
    {
        public string Id;
        public string Folder;       // library folder name; null for a list without files
        public string Title;
        public string ViewId;
        public bool IsLibrary { get { return Folder != null; } }
    }

    public class Item
    {
        public string ListId;
        public int Id;
        public string Path;         // within the site, "Library/Folder/name"; null for a list item without a file
        public bool IsFolder;
        public string Title = "";
        public string Author = "";
        public string Editor = "";
        public DateTime Created;
        public DateTime Modified;
        public string Version = "1.0";
        public string CheckoutUser = "";
        public Dictionary<string, string> Fields = new Dictionary<string, string>();
        public string Name { get { return Path == null ? Title : Path.Substring(Path.LastIndexOf('/') + 1); } }
        public string DirPath { get { return Path == null ? null : (Path.Contains("/") ? Path.Substring(0, Path.LastIndexOf('/')) : ""); } }
    }

    public class Site
    {
        public readonly string Root;
        public readonly string SitePath;     // "/sites/demo"
        public string Title = "Demo site";
        public List<User> Users = new List<User>();
        public List<SiteList> Lists = new List<SiteList>();
        public List<Item> Items = new List<Item>();
        private int m_nextId = 1;

        private string StateFile { get { return System.IO.Path.Combine(Root, ".site", "site.xml"); } }

        public Site(string root, string sitePath)
        {
            Root = System.IO.Path.GetFullPath(root);
            SitePath = "/" + sitePath.Trim('/');
            Directory.CreateDirectory(System.IO.Path.Combine(Root, ".site"));
            Load();
            if (Users.Count == 0)
                Users.Add(new User { Id = 1, Login = "DEMO\\alice", Password = "secret", CanWrite = true });
            if (!LibraryFolders().Any())
                Directory.CreateDirectory(System.IO.Path.Combine(Root, "Shared Documents"));
            Icons.EnsureImages(Root);
            Sync();
        }

        public string FullPath(string sitePath) { return System.IO.Path.Combine(Root, sitePath.Replace('/', System.IO.Path.DirectorySeparatorChar)); }

        private IEnumerable<string> LibraryFolders()
        {
            return Directory.GetDirectories(Root).Select(System.IO.Path.GetFileName).Where(n => !n.StartsWith(".") && !n.StartsWith("_"));
        }

        public SiteList FindList(string nameOrId)
        {
            return Lists.FirstOrDefault(l => string.Equals(l.Id, nameOrId, StringComparison.OrdinalIgnoreCase) || string.Equals(l.Title, nameOrId, StringComparison.OrdinalIgnoreCase)
                                          || string.Equals(l.Folder, nameOrId, StringComparison.OrdinalIgnoreCase));
        }

        public SiteList ListOfPath(string path)
        {
            string first = path.Split('/')[0];
            return Lists.FirstOrDefault(l => l.IsLibrary && string.Equals(l.Folder, first, StringComparison.OrdinalIgnoreCase));
        }

        public Item FindItem(string path)
        {
            string p = path.Trim('/');
            return Items.FirstOrDefault(i => i.Path != null && string.Equals(i.Path, p, StringComparison.OrdinalIgnoreCase));
        }

        public User FindUser(string login) { return Users.FirstOrDefault(u => string.Equals(u.Login, login, StringComparison.OrdinalIgnoreCase)); }

        public int NewId() { return m_nextId++; }

        /// <summary>Brings the state in line with the folder: new libraries, files and folders get ids; removed ones are dropped.</summary>
        public void Sync()
        {
            foreach (string folder in LibraryFolders())
                if (!Lists.Any(l => l.Folder == folder))
                    Lists.Add(new SiteList { Id = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}", Folder = folder, Title = folder, ViewId = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}" });
            Lists.RemoveAll(l => l.IsLibrary && !Directory.Exists(FullPath(l.Folder)));
            Items.RemoveAll(i => !Lists.Any(l => l.Id == i.ListId) || (i.Path != null && !(i.IsFolder ? Directory.Exists(FullPath(i.Path)) : File.Exists(FullPath(i.Path)))));
            foreach (SiteList list in Lists.Where(l => l.IsLibrary))
            {
                string libraryRoot = FullPath(list.Folder);
                foreach (string entry in Directory.GetFileSystemEntries(libraryRoot, "*", SearchOption.AllDirectories))
                {
                    string relative = entry.Substring(Root.Length + 1).Replace(System.IO.Path.DirectorySeparatorChar, '/');
                    if (relative.Split('/').Skip(1).Any(s => s.StartsWith(".")) || string.Equals(relative.Split('/').ElementAtOrDefault(1), "Forms", StringComparison.OrdinalIgnoreCase))
                        continue;
                    if (FindItem(relative) != null)
                        continue;
                    bool isFolder = Directory.Exists(entry);
                    DateTime time = isFolder ? Directory.GetLastWriteTime(entry) : File.GetLastWriteTime(entry);
                    // Entries found on disk are credited to the first user and dated by their last
                    // write time, whereas the server records the account and the time of each
                    // upload.
                    Items.Add(new Item { ListId = list.Id, Id = NewId(), Path = relative, IsFolder = isFolder, Author = Users[0].Login, Editor = Users[0].Login, Created = time, Modified = time });
                }
            }
            Save();
        }

        private void Load()
        {
            if (!File.Exists(StateFile)) return;
            XElement site = XElement.Load(StateFile);
            Title = (string)site.Attribute("title") ?? Title;
            m_nextId = (int)site.Attribute("nextId");
            foreach (XElement u in site.Elements("User"))
                Users.Add(new User { Id = (int)u.Attribute("id"), Login = (string)u.Attribute("login"), Password = (string)u.Attribute("password"), CanWrite = (bool)u.Attribute("canWrite") });
            foreach (XElement l in site.Elements("List"))
                Lists.Add(new SiteList { Id = (string)l.Attribute("id"), Folder = (string)l.Attribute("folder"), Title = (string)l.Attribute("title"), ViewId = (string)l.Attribute("viewId") });
            foreach (XElement i in site.Elements("Item"))
            {
                Item item = new Item
                {
                    ListId = (string)i.Attribute("list"), Id = (int)i.Attribute("id"), Path = (string)i.Attribute("path"), IsFolder = (bool)i.Attribute("folder"),
                    Title = (string)i.Attribute("title"), Author = (string)i.Attribute("author"), Editor = (string)i.Attribute("editor"),
                    Created = DateTime.Parse((string)i.Attribute("created"), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind),
                    Modified = DateTime.Parse((string)i.Attribute("modified"), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind),
                    Version = (string)i.Attribute("version"), CheckoutUser = (string)i.Attribute("checkoutUser")
                };
                foreach (XElement f in i.Elements("Field")) item.Fields[(string)f.Attribute("name")] = f.Value;
                Items.Add(item);
            }
        }

        public void Save()
        {
            XElement site = new XElement("Site", new XAttribute("title", Title), new XAttribute("nextId", m_nextId),
                Users.Select(u => new XElement("User", new XAttribute("id", u.Id), new XAttribute("login", u.Login), new XAttribute("password", u.Password), new XAttribute("canWrite", u.CanWrite))),
                Lists.Select(l => new XElement("List", new XAttribute("id", l.Id), l.Folder == null ? null : new XAttribute("folder", l.Folder), new XAttribute("title", l.Title), new XAttribute("viewId", l.ViewId))),
                Items.Select(i => new XElement("Item", new XAttribute("list", i.ListId), new XAttribute("id", i.Id), i.Path == null ? null : new XAttribute("path", i.Path),
                    new XAttribute("folder", i.IsFolder), new XAttribute("title", i.Title), new XAttribute("author", i.Author), new XAttribute("editor", i.Editor),
                    new XAttribute("created", i.Created.ToString("o")), new XAttribute("modified", i.Modified.ToString("o")), new XAttribute("version", i.Version),
                    new XAttribute("checkoutUser", i.CheckoutUser), i.Fields.Select(f => new XElement("Field", new XAttribute("name", f.Key), f.Value)))));
            site.Save(StateFile);
        }

        private string VersionDir(Item item) { return System.IO.Path.Combine(Root, ".site", "versions", item.ListId.Trim('{', '}'), item.Id.ToString(CultureInfo.InvariantCulture)); }
        private string CheckoutCopy(Item item) { return System.IO.Path.Combine(Root, ".site", "checkout", item.ListId.Trim('{', '}'), item.Id.ToString(CultureInfo.InvariantCulture)); }

        /// <summary>Keeps the present file as the item's present version before it changes.</summary>
        public void KeepVersion(Item item)
        {
            string dir = System.IO.Path.Combine(VersionDir(item), item.Version);
            Directory.CreateDirectory(dir);
            File.Copy(FullPath(item.Path), System.IO.Path.Combine(dir, item.Name), true);
        }

        public static string NextVersion(string version, bool major)
        {
            string[] parts = version.Split('.');
            int ma = int.Parse(parts[0], CultureInfo.InvariantCulture), mi = parts.Length > 1 ? int.Parse(parts[1], CultureInfo.InvariantCulture) : 0;
            return major ? (ma + 1) + ".0" : ma + "." + (mi + 1);
        }

        public void CheckOut(Item item, string login)
        {
            item.CheckoutUser = login;
            string copy = CheckoutCopy(item);
            Directory.CreateDirectory(System.IO.Path.GetDirectoryName(copy));
            File.Copy(FullPath(item.Path), copy, true);
            Save();
        }

        /// <summary>Checks a document in: the checked-in copy becomes a version and the version number goes up (none for overwrite).</summary>
        public void CheckIn(Item item, string login, bool major, bool overwrite)
        {
            string copy = CheckoutCopy(item);
            if (!overwrite)
            {
                string dir = System.IO.Path.Combine(VersionDir(item), item.Version);
                Directory.CreateDirectory(dir);
                if (File.Exists(copy)) File.Copy(copy, System.IO.Path.Combine(dir, item.Name), true);
                item.Version = NextVersion(item.Version, major);
            }
            if (File.Exists(copy)) File.Delete(copy);
            item.CheckoutUser = "";
            item.Editor = login;
            item.Modified = DateTime.Now;
            Save();
        }

        public void UndoCheckOut(Item item)
        {
            string copy = CheckoutCopy(item);
            if (File.Exists(copy)) { File.Copy(copy, FullPath(item.Path), true); File.Delete(copy); }
            item.CheckoutUser = "";
            Save();
        }

        public void Delete(Item item)
        {
            if (item.Path != null)
            {
                if (item.IsFolder) Directory.Delete(FullPath(item.Path), true);
                else File.Delete(FullPath(item.Path));
            }
            foreach (string dir in new[] { VersionDir(item), CheckoutCopy(item) })
            {
                if (Directory.Exists(dir)) Directory.Delete(dir, true);
                if (File.Exists(dir)) File.Delete(dir);
            }
            Items.RemoveAll(i => i == item || (item.IsFolder && i.Path != null && i.Path.StartsWith(item.Path + "/", StringComparison.OrdinalIgnoreCase)));
            Save();
        }
    }

    /// <summary>The server's image folder (_layouts/images) and the document-icon map made from the icons in it.</summary>
    public static class Icons
    {
        private static readonly byte[] BlankGif = Convert.FromBase64String("R0lGODdhEAAQAIAAAPj4+AAAACwAAAAAEAAQAID4+PgAAAACDoSPqcvtD6OctNqLsz4FADs=");
        private static readonly string[] Standard =
        {
            "icgen.gif", "lg_icgen.gif", "ictxt.gif", "lg_ictxt.gif", "icdoc.gif", "lg_icdoc.gif", "icpng.gif", "lg_icpng.gif", "checkoutoverlay.gif",
            "folder.gif", "fldrnew.gif", "itdl.gif", "ltdl.gif", "stsicon.gif", "titlegraphic.gif", "perusr.gif", "person.gif", "itgen.gif", "ITUSER.gif", "itil.gif", "ltil.gif"
        };

        public static string ImageDir(string root) { return Path.Combine(root, "_layouts", "images"); }

        public static void EnsureImages(string root)
        {
            string dir = ImageDir(root);
            // An image folder that already exists is left as it is. Otherwise every standard name
            // gets the same bytes, whereas the server's image folder holds a distinct picture for
            // each icon.
            if (Directory.Exists(dir)) return;
            Directory.CreateDirectory(dir);
            foreach (string name in Standard) File.WriteAllBytes(Path.Combine(dir, name), BlankGif);
        }

        /// <summary>ic&lt;ext&gt;.gif maps extension ext; icgen.gif is the default.</summary>
        public static XElement DocIconMap(string root)
        {
            XElement byExtension = new XElement("ByExtension");
            foreach (string file in Directory.GetFiles(ImageDir(root), "ic*.gif").Select(Path.GetFileName).OrderBy(n => n))
            {
                string ext = file.Substring(2, file.Length - 6).ToLowerInvariant();
                if (ext != "gen") byExtension.Add(new XElement("Mapping", new XAttribute("Key", ext), new XAttribute("Value", file)));
            }
            // The ByProgID section stays empty and the extension mappings come only from the
            // ic*.gif names found on disk, whereas the server's DOCICON.XML lists its mappings
            // explicitly, program ids included.
            return new XElement("DocIcons", new XElement("ByProgID"), byExtension, new XElement("Default", new XElement("Mapping", new XAttribute("Value", "icgen.gif"))));
        }
    }
}
