/*
 * Lists the folders and files of a SharePoint site through the SiteData web service's
 * EnumerateFolder. The private EnumerateFolder is the single call point: it checks credentials,
 * points the service at the site's SiteData.asmx and applies the shared request settings.
 * GetFolderContents normalizes a URL or site path, enumerates it and builds TemplateFile instances
 * with a moniker and, for files, a backing descriptor. DoesMonikerExistInDocLib enumerates the
 * parent folder and looks for an entry matching the full path, ignoring case.
 */
using System;
using System.Collections.Generic;
using System.IO;

using Bentley.EC.Persistence;
using Bentley.EC.Persistence.FileSystemResource;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem.Repository;
using Bentley.Exceptions;
using Bentley.SharePoint.WebServices;

namespace Bentley.ECOM.SharePointPlugin
{
    /// <summary>
    /// Folder listings of the site through the SiteData web service: the files and folders of a folder as TemplateFile
    /// instances, and whether a path exists.
    /// </summary>
    internal class SPSiteData
    {
        /// <summary>
        /// Connection whose location, credentials and credential hash every service call uses.
        /// </summary>
        private readonly RepositoryConnection m_connection;

        internal SPSiteData(RepositoryConnection connection)
        {
            m_connection = connection;
        }

        private _sFPUrl[] EnumerateFolder(string folderUrl)
        {
            // Missing credentials raise ClosedRepositoryException before any request is made.
            System.Net.ICredentials credentials = SharePointRepositoryProvider.GetNetworkCredentials(m_connection);
            if (credentials == null)
                throw ThrowingPolicy.Apply(new ClosedRepositoryException(m_connection.Session, m_connection.RepositoryIdentifier));
            using (SiteData service = new SiteData())
            {
                service.Url = m_connection.RepositoryIdentifier.Location + "/_vti_bin/SiteData.asmx";
                string credentialsHash = null;
                if (m_connection.ExtendedData.ContainsKey(SPConstants.ECSESSION_CREDENTIALHASH))
                    credentialsHash = m_connection.ExtendedData[SPConstants.ECSESSION_CREDENTIALHASH] as string;
                WebRequestConfiguration.ApplySettings(service, credentialsHash, credentials);
                _sFPUrl[] entries;
                service.EnumerateFolder(folderUrl, out entries);
                // A null output array becomes an empty one, so callers can loop without checks.
                return entries ?? new _sFPUrl[0];
            }
        }

        /// <summary>The files and folders in a folder given by its URL or its path within the site.</summary>
        internal List<IECInstance> GetFolderContents(RepositoryConnection connection, string folderUrl, LoadModifiers loadModifiers)
        {
            string location = connection.RepositoryIdentifier.Location;
            string path = folderUrl.Replace('\\', '/');
            if (path.StartsWith(location, StringComparison.OrdinalIgnoreCase))
                path = path.Substring(location.Length);
            path = path.Trim('/');

            object context = PersistenceServiceFactory.GetService().GetSchemaContext(connection);
            IECSchema schema = Bentley.ECObjects.ECObjects.LocateSchema(SPConstants.SCHEMA_NAME, SPConstants.SCHEMA_MAJOR_VERSION, SPConstants.SCHEMA_MINOR_VERSION, SchemaMatchType.Latest, null, context);
            IECClass fileClass = schema.GetClass(SPConstants.CLASS_TEMPLATE_FILE);

            List<IECInstance> instances = new List<IECInstance>();
            foreach (_sFPUrl entry in EnumerateFolder(path))
            {
                string url = entry.Url.Trim('/');
                IECInstance instance = fileClass.CreateInstance();
                // Id and Url are the site-relative path without outer slashes; only files get a
                // backing descriptor, with the path in backslash form.
                instance.InstanceId = url;
                instance[SPConstants.PROP_URL].StringValue = url;
                instance[SPConstants.PROP_IS_FOLDER].NativeValue = entry.IsFolder;
                instance[SPConstants.PROP_MODIFIED].NativeValue = entry.LastModified;
                LocationMonikerDescriptorAccessor.SetIn(instance, new MonikerDescriptor(location + "/" + url));
                if (!entry.IsFolder)
                    FileBackedDescriptor.SetIn(instance, new FileBackedDescriptor(SPConstants.PLUGINID, url.Replace('/', '\\'), entry.LastModified));
                instances.Add(instance);
            }
            return instances;
        }

        /// <summary>Whether a path within the site names a file or folder, and which.</summary>
        internal bool DoesMonikerExistInDocLib(string pathInDocLib, out bool isFolder)
        {
            isFolder = false;
            string path = pathInDocLib.Replace('\\', '/').Trim('/');
            // The parent is enumerated and its entries are compared with the full path;
            // "Lib/a.txt" enumerates "Lib", and a path without a slash enumerates the root "".
            int cut = path.LastIndexOf('/');
            _sFPUrl[] entries;
            try
            {
                entries = EnumerateFolder(cut < 0 ? "" : path.Substring(0, cut));
            }
            catch (System.Web.Services.Protocols.SoapException)
            {
                // Any SOAP fault from the enumeration counts as not existing; other exceptions
                // propagate.
                return false;
            }
            foreach (_sFPUrl entry in entries)
            {
                if (string.Compare(entry.Url.Trim('/'), path, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
                {
                    isFolder = entry.IsFolder;
                    return true;
                }
            }
            return false;
        }
    }
}
