using System;
using System.IO;
using System.Net;

using Bentley.EC.Persistence;
using Bentley.EC.Persistence.FileSystemResource;
using Bentley.EC.Persistence.Operations;
using Bentley.ECObjects.Instance;
using Bentley.ECSystem.Repository;

namespace Bentley.ECOM.SharePointPlugin
{
    /// <summary>
    /// Fetches the backing file of a document from the server into the working directory (read-only unless the
    /// user holds the document's lock), or to an export path.
    /// </summary>
    internal class SPFileResourceRetrievalController
    {
        private readonly IECInstance m_instance;
        private readonly FileResourceManager m_manager;
        private readonly RetrieveBackingFileOperation m_operation;

        internal SPFileResourceRetrievalController(IECInstance instance, FileResourceManager manager, RetrieveBackingFileOperation operation)
        {
            m_instance = instance;
            m_manager = manager;
            m_operation = operation;
        }

        internal SPBaseClass BaseClass { get; set; }

        internal void Run()
        {
            RepositoryConnection connection = m_manager.Connection;
            FileBackedDescriptor descriptor = FileBackedDescriptor.GetFrom(m_instance.ExtendedData);
            string target = m_manager.GetFileLocation(m_instance);
            Download(connection, descriptor.RelativePath, target);

            bool holdsLock = LockDescriptor.IsContainedIn(m_instance.ExtendedData) && LockDescriptor.GetFrom(m_instance.ExtendedData).ActiveUserHoldsLock;
            if (!holdsLock)
                File.SetAttributes(target, FileAttributes.ReadOnly);
            m_manager.SetAsSynchronizedWithRepository(m_instance, SPConstants.PLUGINID, descriptor.RelativePath, descriptor.LastUpdateTime);
        }

        /// <summary>Copies the instance's backing file to exportPath (a folder, or the file to write).</summary>
        internal static void TransferFile(RepositoryConnection connection, IECInstance instance, string exportPath)
        {
            string relativePath = FileBackedDescriptor.GetFrom(instance.ExtendedData).RelativePath;
            string target = Directory.Exists(exportPath) ? Path.Combine(exportPath, Path.GetFileName(relativePath.Replace('\\', '/'))) : exportPath;
            Download(connection, relativePath, target);
        }

        private static void Download(RepositoryConnection connection, string relativePath, string target)
        {
            string url = connection.RepositoryIdentifier.Location + "/" + Uri.EscapeUriString(relativePath.Replace('\\', '/'));
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            string credentialsHash = null;
            if (connection.ExtendedData.ContainsKey(SPConstants.ECSESSION_CREDENTIALHASH))
                credentialsHash = connection.ExtendedData[SPConstants.ECSESSION_CREDENTIALHASH] as string;
            WebRequestConfiguration.ApplySettings(request, credentialsHash, SharePointRepositoryProvider.GetNetworkCredentials(connection));

            string directory = Path.GetDirectoryName(target);
            if (!string.IsNullOrEmpty(directory))
                Directory.CreateDirectory(directory);
            if (File.Exists(target))
                File.SetAttributes(target, FileAttributes.Normal);
            using (WebResponse response = request.GetResponse())
            using (Stream source = response.GetResponseStream())
            using (FileStream file = File.Create(target))
            {
                source.CopyTo(file);
            }
        }
    }
}
