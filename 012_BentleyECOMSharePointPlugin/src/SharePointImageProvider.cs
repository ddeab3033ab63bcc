using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using System.Xml;
using static Bentley.ECOM.SharePointPlugin.Resources;
using System;
using System.Drawing;
using System.IO;
using Bentley.EC.Persistence.Query;
using Bentley.EC.Plugin;
using Bentley.EC.Presentation.Image;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem;
using Bentley.ECSystem.Extensibility;
using Bentley.ECSystem.Repository;
using Bentley.ECSystem.Session;
using Bentley.Exceptions;


namespace Bentley.ECOM.SharePointPlugin
{
    /// <summary>
    /// Provides SharePoint-specific image services.
    /// </summary>
    [ECExtension]
    public class SharePointImageProvider : ImageProvider
    {
        #region Constants
        private const string GETPROJSCHEMA_URL = "_vti_bin/owssvr.dll?Cmd=GetProjSchema&SiteTemplate=docicon";

        private const string IMAGE_PATH = "_layouts/images/";
        private const string CLASS_IMAGE_USER = "perusr.gif";
        private const string CLASS_IMAGE_USER_LG = "person.gif";
        private const string CLASS_IMAGE_SITE = "stsicon.gif";
        private const string CLASS_IMAGE_SITE_LG = "titlegraphic.gif";
        private const string CLASS_IMAGE_VIEW = "itgen.gif";
        private const string CLASS_IMAGE_VIEW_LG = "ITUSER.gif";
        private const string CLASS_IMAGE_DOCLIB = "itdl.gif";
        private const string CLASS_IMAGE_DOCLIB_LG = "ltdl.gif";
        private const string CLASS_IMAGE_DOCUMENT = "icgen.gif";
        private const string CLASS_IMAGE_DOCUMENT_LG = "lg_icgen.gif";
        private const string CLASS_IMAGE_PIC_LIB = "itil.gif";
        private const string CLASS_IMAGE_PIC_LIB_LG = "ltil.gif";
        private const string CLASS_IMAGE_PICTURE = "icpng.gif";
        private const string CLASS_IMAGE_PICTURE_LG = "lg_icpng.gif";
        private const string CLASS_IMAGE_TITLEBLOCK_LIST = "bentley\\ITDL_pwsp.gif";
        private const string CLASS_IMAGE_TITLEBLOCK_LIST_LG = "lg_bentley\\LTDL_pwsp.gif";
        private const string CLASS_IMAGE_FOLDER = "folder.gif";
        private const string CLASS_IMAGE_FOLDER_LG = "fldrnew.gif";
        #endregion Constants

        private Hashtable m_htIconTables = new Hashtable();

        #region Public Methods

        /// <SUMMARY>
        /// Returns an identifier and datasource name for the SharePointPlugin.
        /// </SUMMARY>
        /// <DESCRIPTION>
        /// Returns an identifier and datasource name for the SharePointPlugin.
        /// </DESCRIPTION>
        public override ECPluginIdentifier GetECPluginIdentifier(ECSession session)
        {
            // Culture param could be null, in which case use the DLL's base language.
            System.Globalization.CultureInfo culture = (null == session) ? System.Globalization.CultureInfo.CurrentCulture : session.Culture;

            return new ECPluginIdentifier(SPConstants.PLUGINID, LocalizedStrings.GetString("ProviderDisplayName", culture));
        }

        /// <summary>
        /// Gets an image based on an image key.
        /// </summary>
        /// <remarks>
        /// Gets an image based on an image key.
        /// </remarks>
        /// <param name="connection">The RepositoryConnection associated with the keys.  If this is null this may be a general image request.</param>
        public override ECImage GetImage(RepositoryConnection connection, ImageKey imageKey, Bentley.Collections.IExtendedParameters extendedParameters)
        {
            if (imageKey == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException());

            // check for null ID, not valid for sharepoint
            if (imageKey.ID == null)
                return null;

            // if we have a specific repository connection, then make sure it's a sharepoint connection first
            if (connection != null)
            {
                SharePointRepositoryProvider tempProvider = new SharePointRepositoryProvider();
                if (!tempProvider.SupportsConnection(connection))
                    return null;
            }

            Logger.Instance.trace("ENTER: SharePointImageProvider - GetImage");

            QueryPerfCounter perfCtr = null;
            ECImage img = null;

            try
            {
                if (Logger.Instance.isSeverityEnabled(Bentley.Logging.SEVERITY.TRACE))
                {
                    perfCtr = new QueryPerfCounter();
                    perfCtr.Start();
                }

                if (imageKey.Type == SPConstants.IMAGE_CLASS_TYPE)
                {
                    return this.GetClassImage(connection, imageKey);
                }
                else if (imageKey.Type == SPConstants.IMAGE_TYPE && imageKey.ID == SPConstants.PLUGINID)
                {
                    return this.GetProviderImage(imageKey);
                }
                else if (imageKey.ID == null || (imageKey.Type != "spicon" && imageKey.Type != "docicon" && imageKey.Type != "customicon"))
                {
                    return null;
                }
                //attempt to get a dynamic image if that's available
                else if (imageKey.Type == "docicon" || imageKey.Type == "customicon")
                {
                    img = GetTypeImage(connection, imageKey);
                }
                else
                {
                    img = this.GetEmbeddedImage(imageKey.Type, imageKey.ID); //"spicon", "tl_icgen"
                }

                if (img == null || img.Image == null)
                {
                    img = this.GetUnknownImage();
                }
            }
            finally
            {
                if (null != perfCtr)
                {
                    perfCtr.Stop();
                    Logger.Instance.trace("PERF: SPImageProvider.GetImage() execution time = " + perfCtr.Duration());
                }
                Logger.Instance.trace("EXIT: SPImageProvider.GetImage");
            }
            return img;
        }

        /// <summary>
        /// Returns the standard key for an image for an instance (or class).
        /// </summary>
        /// <remarks>
        /// Returns the standard key for an image for an instance (or class).
        /// </remarks>
        public override ImageKey GetKeyFromClass(RepositoryConnection connection, IECClass ecClass, System.Drawing.Size size, Bentley.Collections.IExtendedParameters extendedParameters)
        {
            if (ecClass == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecClass"));

            switch (ecClass.Name)
            {
                case "Web":
                    return new ImageKey(SPConstants.IMAGE_TYPE, connection.RepositoryIdentifier.ECPluginID);
                case "View":
                case "User":
                case "DocumentLibrary":
                case "Document":
                case "Picture":
                case "TitleBlockList":
                case "Folder":
                    return new ImageKey(SPConstants.IMAGE_CLASS_TYPE, ecClass.Name);
                default:
                    return null;
            }
        }

        /// <summary>
        /// Gets the SharePointPlugin policy.
        /// </summary>
        /// <remarks>
        /// Gets the SharePointPlugin policy.
        /// </remarks>
        /// <param name="policy" >The policy supplied to the source, which may modify it.</param>
        /// <param name="policyAssertions">the policy assertions.</param>
        public override void GetProviderPolicy(ImageServicePolicy policy, System.Collections.Generic.ICollection<string> policyAssertions, Bentley.Collections.IExtendedParameters extendedParameters)
        {
        }

        /// <summary>
        /// Gets the policy for all images that come from the source of the repository.
        /// </summary>
        /// <remarks>
        /// Gets the SharePointPlugin policy.
        /// </remarks>
        /// <param name="policy" >The policy supplied to the source, which may modify it.</param>
        /// <param name="repositoryIdentifier">The identifier of the repository.</param>
        /// <param name="policyAssertions">the policy assertions.</param>
        public override void GetRepositoryPolicy(ImageServicePolicy policy, RepositoryIdentifier repositoryIdentifier, System.Collections.Generic.ICollection<string> policyAssertions, Bentley.Collections.IExtendedParameters extendedParameters)
        {
        }

        /// <summary>
        /// Gets the policy for all images that come from the source of the repository.
        /// </summary>
        /// <remarks>
        /// Gets the SharePointPlugin policy.
        /// </remarks>
        /// <param name="policy" >The policy supplied to the source, which may modify it.</param>
        /// <param name="policyAssertions">the policy assertions.</param>
        public override void GetRepositoryConnectionPolicy(ImageServicePolicy policy, RepositoryConnection repositoryConnection, System.Collections.Generic.ICollection<string> policyAssertions, Bentley.Collections.IExtendedParameters extendedParameters)
        {
        }

        /// <SUMMARY>
        /// Gets the SharePointPlugin policy.
        /// </SUMMARY>
        /// <DESCRIPTION>
        /// Gets the SharePointPlugin policy.
        /// </DESCRIPTION>
        /// <param name="policy" >The policy supplied to the source, which may modify it.</param>
        /// <param name="ecClass">The class whose parameters are to be modified.</param>
        /// <param name="policyAssertions">the policy assertions.</param>
        public override void GetClassPolicy(ImageServicePolicy policy, RepositoryConnection repositoryConnection, IECClass ecClass, System.Collections.Generic.ICollection<string> policyAssertions, Bentley.Collections.IExtendedParameters extendedParameters)
        {
        }


        /// <SUMMARY>
        /// Gets the SharePointPlugin policy.
        /// </SUMMARY>
        /// <DESCRIPTION>
        /// Gets the SharePointPlugin policy.
        /// </DESCRIPTION>
        /// <param name="policy" >The policy supplied to the source, which may modify it.</param>
        /// <param name="instance">The instance whose parameters are to be modified.</param>
        /// <param name="policyAssertions">the policy assertions.</param>
        public override void GetInstancePolicy(ImageServicePolicy policy, RepositoryConnection repositoryConnection, IECInstance instance, System.Collections.Generic.ICollection<string> policyAssertions, Bentley.Collections.IExtendedParameters extendedParameters)
        {
        }

        /// <SUMMARY>
        /// Gets the SharePointPlugin policy.
        /// </SUMMARY>
        /// <DESCRIPTION>
        /// Gets the SharePointPlugin policy.
        /// </DESCRIPTION>
        /// <param name="policy" >The policy supplied to the source, which may modify it.</param>
        /// <param name="typedKey">The key of the instance whose parameters are to be modified.</param>
        /// <param name="policyAssertions">the policy assertions.</param>
        public override void GetInstancePolicy(ImageServicePolicy policy, RepositoryConnection repositoryConnection, ECTypedKey typedKey, System.Collections.Generic.ICollection<string> policyAssertions, Bentley.Collections.IExtendedParameters extendedParameters)
        {
        }
        #endregion            

        #region private methods

        private ECImage GetProviderImage(ImageKey imageKey)
        {
            const string file = "spsite.gif";
            ECImage image = new ECImage(imageKey.Type, imageKey.ID);
            image.Image = GetEmbeddedBitmap(file);
            image.SuggestedFileName = file;
            image.IsDefault = true;

            return image;
        }

        private ECImage GetClassImage(RepositoryConnection connection, ImageKey imageKey)
        {
            string fileName = null;
            ECImage img = new ECImage(imageKey.Type, imageKey.ID);
            switch (imageKey.ID)
            {
                case "View":
                    fileName = (16 < imageKey.Size.Width) ? CLASS_IMAGE_VIEW_LG : CLASS_IMAGE_VIEW;
                    break;
                case "User":
                    fileName = (16 < imageKey.Size.Width) ? CLASS_IMAGE_USER_LG : CLASS_IMAGE_USER;
                    break;
                case "Web":
                    fileName = (16 < imageKey.Size.Width) ? CLASS_IMAGE_SITE_LG : CLASS_IMAGE_SITE;
                    break;
                case "DocumentLibrary":
                    fileName = (16 < imageKey.Size.Width) ? CLASS_IMAGE_DOCLIB_LG : CLASS_IMAGE_DOCLIB;
                    break;
                case "Document":
                    fileName = (16 < imageKey.Size.Width) ? CLASS_IMAGE_DOCUMENT_LG : CLASS_IMAGE_DOCUMENT;
                    break;
                case "Picture":
                    fileName = (16 < imageKey.Size.Width) ? CLASS_IMAGE_PICTURE_LG : CLASS_IMAGE_PICTURE;
                    break;
                case "TitleBlockList":
                    fileName = (16 < imageKey.Size.Width) ? CLASS_IMAGE_TITLEBLOCK_LIST_LG : CLASS_IMAGE_TITLEBLOCK_LIST;
                    break;
                case "Folder":
                    fileName = (16 < imageKey.Size.Width) ? CLASS_IMAGE_FOLDER_LG : CLASS_IMAGE_FOLDER;
                    break;
            }

            if (fileName == null || connection == null)
            {
                return img;
            }

            img.SuggestedFileName = fileName;
            img.Image = GetImageFromServer(connection, GetServerUrl(connection) + "/" + IMAGE_PATH + fileName);

            return img;
        }

        private ECImage GetTypeImage(RepositoryConnection connection, ImageKey imageKey)
        {
            if (connection == null)
                return null;

            string iconType = imageKey.Type;
            string iconTypeID = imageKey.ID;

            bool checkedOut = false;

            // annotations added in icon type id strings by classes need to be parsed out
            int annotationLocation = -1;
            if ((annotationLocation = iconTypeID.IndexOf("|")) != -1)
            {
                checkedOut = string.Equals(iconTypeID.Substring(annotationLocation + 1), "1");
                iconTypeID = iconTypeID.Substring(0, annotationLocation);
            }

            SharePointRepositoryProvider tempProvider = new SharePointRepositoryProvider();
            if (tempProvider.CheckSessionState(connection) != ConnectionState.Available)
            {
                return null;
            }

            string hostUrl = GetServerUrl(connection);
            Hashtable iconTable = new Hashtable();

            // we cache url of each icon in the icon table, indexed by site url.
            // So first check if site url is in icon table of iconTable
            if (m_htIconTables.Contains(hostUrl))
            {
                iconTable = m_htIconTables[hostUrl] as Hashtable;
            }

            string imageUrl = null;

            // then check if iconTable contains type of icon we're looking for and return that url in the url with suggested size
            if (iconTable.Contains(iconTypeID + imageKey.Size.Width.ToString()))
            {
                imageUrl = iconTable[iconTypeID + imageKey.Size.Width.ToString()] as string;
            }
            // if not, build it up
            else
            {
                string fileName = null;
                if (iconType == "docicon")
                {
                    fileName = this.GetIconFileNameByExtension(connection, iconTypeID);
                    fileName = ((16 < imageKey.Size.Width) ? "lg_" : "") + fileName; // "lg_" for larger file names, for large icons
                }
                else
                {
                    fileName = iconTypeID.Substring((@"/" + IMAGE_PATH).Length);
                }

                imageUrl = hostUrl + "/" + IMAGE_PATH + fileName;

                iconTable.Add(iconTypeID + imageKey.Size.Width.ToString(), imageUrl);
                if (m_htIconTables.Contains(hostUrl))
                {
                    m_htIconTables[hostUrl] = iconTable;
                }
                else
                {
                    m_htIconTables.Add(hostUrl, iconTable);
                }
            }

            ECImage image = new ECImage(imageKey.Type, imageKey.ID);
            Image img = GetImageFromServer(connection, imageUrl);
            if (img != null)
            {
                if ((iconType == "docicon" && checkedOut == true))
                {
                    imageUrl = hostUrl + "/" + IMAGE_PATH + "checkoutoverlay.gif";
                    Image overlaidImage = GetImageFromServer(connection, imageUrl);
                    Bitmap finalImg = CombineImages(new Bitmap(img), new Bitmap(overlaidImage));
                    image.Image = finalImg;
                }
                else
                {
                    image.Image = img;
                }
            }
            image.IsDefault = true;
            image.SuggestedFileName = iconTypeID + ".gif";
            return image;
        }

        private String GetServerUrl(RepositoryConnection connection)
        {
            string iconFolderRefUrl = connection.RepositoryIdentifier.Location;

            Uri serverUrl = new Uri(iconFolderRefUrl);
            return serverUrl.Scheme + Uri.SchemeDelimiter + serverUrl.Authority;
        }

        private Image GetImageFromServer(RepositoryConnection connection, String fileUrl)
        {
            System.Net.HttpWebRequest webReq = (System.Net.HttpWebRequest)System.Net.WebRequest.Create(fileUrl);

            string credHash = null;
            if (connection.ExtendedData.ContainsKey(SPConstants.ECSESSION_CREDENTIALHASH))
            {
                credHash = connection.ExtendedData[SPConstants.ECSESSION_CREDENTIALHASH] as string;
            }

            WebRequestConfiguration.ApplySettings(webReq, credHash, SharePointRepositoryProvider.GetNetworkCredentials(connection));

            System.Net.WebResponse webResp = null;
            Stream stream = null;

            try
            {
                webResp = webReq.GetResponse();
                stream = webResp.GetResponseStream();
            }
            catch (Exception ex)
            {
                Logger.Instance.error(ex.Message);
            }

            if (stream != null)
                using (webResp)
                {
                    // the image is read whole so that the response can be closed: an open one holds its connection
                    MemoryStream imageData = new MemoryStream();
                    stream.CopyTo(imageData);
                    return Image.FromStream(imageData, true);
                }

            return null;
        }

        /// <summary>
        /// Gets an unknown image
        /// </summary>
        private ECImage GetUnknownImage()
        {
            const string file = "GenericDocument.gif";
            ECImage img = new ECImage();
            img.Image = GetEmbeddedBitmap(file);
            img.IsDefault = true;
            img.SuggestedFileName = file;
            return img;
        }

        private ECImage GetEmbeddedImage(string iconType, string iconTypeID)
        {
            string fileName = iconTypeID + ".gif";

            ECImage img = new ECImage(iconType, iconTypeID);
            Assembly _assembly = Assembly.GetExecutingAssembly();
            Stream _imageStream = _assembly.GetManifestResourceStream(fileName);
            if (_imageStream == null)
                return null;

            Bitmap image = new Bitmap(_imageStream);
            img.Image = image;
            img.IsDefault = true;
            img.SuggestedFileName = fileName;
            return img;
        }

        private Bitmap GetEmbeddedBitmap(string iconTypeID)
        {
            Assembly _assembly = Assembly.GetExecutingAssembly();
            Stream _imageStream = _assembly.GetManifestResourceStream(iconTypeID);
            if (_imageStream == null)
                return null;

            Bitmap image = new Bitmap(_imageStream);
            return image;
        }

        /// <summary>
        /// Gets the icon file name from the given key by "extension".  The result table is called 'ByExtension'
        /// </summary>
        private string GetIconFileNameByExtension(RepositoryConnection connection, string key)
        {
            if (key == null)
                return null;

            XmlDocument xmlDoc = new XmlDocument();

            Bentley.WSSRPC.WSSRPC webRpc = new Bentley.WSSRPC.WSSRPC();

            if (connection.ExtendedData.ContainsKey(SPConstants.ECSESSION_CREDENTIALHASH))
            {
                webRpc.ConnectionGroup = connection.ExtendedData[SPConstants.ECSESSION_CREDENTIALHASH] as string;
            }
            webRpc.Credentials = SharePointRepositoryProvider.GetNetworkCredentials(connection);

            xmlDoc = webRpc.GetDocIconFile(connection.RepositoryIdentifier.Location); 

            XmlNode topNode = xmlDoc.DocumentElement;

            XmlNode byExtNode = topNode.SelectSingleNode("ByExtension");
            XmlNode mappedNode = byExtNode.SelectSingleNode("Mapping[@Key='" + key.ToLowerInvariant() + "']");
            if (mappedNode == null)
            {
                XmlNode defNode = topNode.SelectSingleNode("Default");
                if (defNode != null)
                {
                    mappedNode = defNode.SelectSingleNode("Mapping");
                }
            }
            string value = mappedNode.Attributes["Value"].Value;

            return value;
        }

        private Bitmap CombineImages(Bitmap underlaidImage, Bitmap overlaidImage)
        {
            Graphics g = System.Drawing.Graphics.FromImage(underlaidImage);
            g.DrawImage(overlaidImage, new Point(underlaidImage.Width - 9, underlaidImage.Height - 9));
            g.Dispose();

            return underlaidImage;
        }
#endregion
    }
}
