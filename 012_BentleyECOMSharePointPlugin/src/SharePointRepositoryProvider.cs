using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Xml;
using Bentley.Collections;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem;
using Bentley.ECSystem.Extensibility;
using Bentley.ECSystem.Repository;
using Bentley.ECSystem.Session;
using static Bentley.ECOM.SharePointPlugin.Resources;
using Bentley.EC.Persistence.FileSystemResource.WorkingDirectoryManager;
using Bentley.Exceptions;
using Bentley.SelectServer.Client;
using Bentley.SharePoint.WebServices;
using Bentley.EC.Plugin;
using Bentley.Logging;

namespace Bentley.ECOM.SharePointPlugin
	{
	[ECExtension]
	public class SharePointRepositoryProvider : RepositoryConnectionProvider, IEventHookHandler
		{
		// Localized string ids
		private const string LSID_ALREADYAUTHENTICATEDERROR         = "AlreadyAuthenticatedError";
		private const string LSID_INVALIDSHAREPOINTSITEURLERROR     = "InvalidSharepointSiteUrlError";
		private const string LSID_NO_SHAREPOINT_SERVER_SUPPORT      = "NoSharePointServerSupport";
		private const string LSID_AUTHORIZATION_FAILED              = "AuthorizationFailed";

		// The version of the server
		private static string	m_version = null;

		// License control
		private const int SERVER_PRODUCT_CODE = 1571;
		private static Hashtable m_licenseUsageTable = new Hashtable();

		#region Overridden members

		/// <summary>
		/// Gets the hint for what information is required to open a connection to a SharePoint site and what
		/// values are allowed, if known.
		/// </summary>
		/// <param name="session">The session of interest.</param>
		/// <param name="includeValues">Whether to include values or not.</param>
		/// <param name="extendedParameters">Extensible parameter collection.</param>
		/// <returns>Identifies the different fields that are required to create a connection to a SharePoint site.</returns>
		public override ConnectionFormatInfo GetConnectionFormat(ECSession session, bool includeValues, Bentley.Collections.IExtendedParameters extendedParameters)
			{
			CultureInfo currentCulture = (null != session) ? session.Culture : CultureInfo.CurrentCulture;
			var connectionFormatInfo = new ConnectionFormatInfo
				{
				Fields = new[]
					{
						new ConnectionFormatFieldInfo
						{
						DisplayName = LocalizedStrings.GetString("CredentialsUsername", currentCulture),
						ID = SPConstants.CREDENTIALFIELD_USERNAME,
						IsCredential = true,
						IsRequired = true
						},
						new ConnectionFormatFieldInfo
						{
						DisplayName = LocalizedStrings.GetString("CredentialsPassword", currentCulture),
						ID = SPConstants.CREDENTIALFIELD_PASSWORD,
						IsCredential = true,
						Masked = true,
						IsRequired = true
						},
						new ConnectionFormatFieldInfo
						{
						DisplayName = LocalizedStrings.GetString("CredentialsDomain", currentCulture),
						ID = SPConstants.CREDENTIALFIELD_DOMAIN,
						IsCredential = true,
						IsRequired = true
						}
					}
				};
			return connectionFormatInfo;
			}

		public override RepositoryConnection Open(ECSession session, string location, ConnectionInfo connectionInfo, IExtendedParameters extendedParameters)
			{
			if (null == session)
				throw ThrowingPolicy.Apply(new ArgumentNullException("session"));
			if (null == location)
				throw ThrowingPolicy.Apply(new ArgumentNullException("location"));

			# region Authenticate

			SPRepositoryContext repositoryContext = null;
			NamedValueAccessor<SPRepositoryContext, SPRepositoryContext>.TryGetFrom(session, out repositoryContext);

			// See if there is already an identifier for the site.
			// If not then we will create it at the end.
			RepositoryIdentifier repositoryId = null;
			if (null != repositoryContext)
				{
				foreach (RepositoryIdentifier id in repositoryContext.RepositoryList)
					{
					if (id.Location == location)
						{
						repositoryId = id;

						// Throw exception if this a duplicate connection
						foreach (RepositoryConnection connection in repositoryContext.ConnectionList)
							{
							if (connection.RepositoryIdentifier == repositoryId)
								{
								throw ThrowingPolicy.Apply(new FailedToOpenException(connection.RepositoryIdentifier, LocalizedStrings.GetString(LSID_ALREADYAUTHENTICATEDERROR,session.Culture), 0));
								}
							}
						break;
						}
					}
				}

			// Authentication
			SharePointCredentials spCredentials = new SharePointCredentials();
			string connectionHash = spCredentials.SetCredentials(location, connectionInfo, session.ID);

			string siteUrl = null;
			WebResponse lastWebResponse = null;

			QueryPerfCounter perfcounter = null;

		    Logger.Instance.trace("ENTER: SharePointRepositoryProvider.Authenticate");
			if (Logger.Instance.isSeverityEnabled(SEVERITY.PERFORMANCE))
			{
			    perfcounter = new QueryPerfCounter();
			    perfcounter.Start();
			}

			RepositoryConnection newConnection = null;
			try
				{
				siteUrl = GetSiteUrl(location, connectionHash, spCredentials.networkCredential);
				if (siteUrl == null)
					throw ThrowingPolicy.Apply(new LocationNotFoundException(SPConstants.PLUGINID, location));

				// Trim trailing slash from URL
				siteUrl = siteUrl.TrimEnd('/');

				if (null == repositoryId)
				    {
				    repositoryId = this.CreateRepositoryIdentifier(session, siteUrl);
				    }

				// Get server version
				int serverVersion = 0;
				try
					{
					var url = new FrontPageRPC.FrontPageRPC();
					url.ConnectionGroup = connectionHash;
					url.Credentials = spCredentials.networkCredential;

					if(url.Credentials == null)
						{
						throw ThrowingPolicy.Apply(new InvalidConnectionInfoException(SPConstants.PLUGINID, LocalizedStrings.GetString("MissingConnectionInfo")));
						}
					serverVersion = url.ServerVersion(siteUrl);
					}
				catch (Exception ex)
					{
					Logger.Instance.error("Exception occurred while trying to retrieve the server version\n{0}", ex.ToString());
					}

				if (serverVersion == 2)
					{
					Logger.Instance.error(unchecked("This release no longer supports SharePoint 2003 or Windows SharePoint Services 2.0. Please connect to a different server."));
					throw ThrowingPolicy.Apply(new FailedToOpenException(repositoryId, LocalizedStrings.GetString(LSID_NO_SHAREPOINT_SERVER_SUPPORT, session.Culture), 0));
					}
				Dws dws = new Dws();

				dws.Url = siteUrl + "/_vti_bin/dws.asmx";
				WebRequestConfiguration.ApplySettings(dws, connectionHash, spCredentials.networkCredential);

				string dwsResults = dws.GetDwsData(null, null);

				// Needed for PW-SharePoint login when it returns with a 200 (successful) response
				// even though it failed validating the login.
				ConnectionInfo newConnectionInfo = new ConnectionInfo(2);
				string newLogin = null;
				if(null != connectionInfo)
				    {
				    newConnectionInfo.Fields[0] = new ConnectionFieldInfo(SPConstants.CREDENTIALFIELD_USERNAME, connectionInfo.GetFieldValue(SPConstants.CREDENTIALFIELD_USERNAME));
				    newConnectionInfo.Fields[1] = new ConnectionFieldInfo(SPConstants.CREDENTIALFIELD_DOMAIN, connectionInfo.GetFieldValue(SPConstants.CREDENTIALFIELD_DOMAIN));
				    newLogin = newConnectionInfo.Fields[1].Value + @"\" + newConnectionInfo.Fields[0].Value;
				    }

				if (dwsResults != null)
				    {
				    XmlDocument xmlDoc = new XmlDocument();
				    xmlDoc.LoadXml(dwsResults);
				    XmlElement rootElement = xmlDoc.DocumentElement;
				    if (rootElement != null)
				        {
				        // Check for errors
				        if (rootElement.Name == "Error")
				            {
				            int errorID = -1;
				            if (Int32.TryParse(rootElement.Attributes["ID"].Value, out errorID))
				                {
				                if (errorID == SPConstants.DWSERROR_NO_ACCESS)
				                    {
				                    throw ThrowingPolicy.Apply(new AccessDeniedException(repositoryId, LocalizedStrings.GetString(LSID_AUTHORIZATION_FAILED, session.Culture), 401));
				                    }
				                else
				                    throw ThrowingPolicy.Apply(new FailedToOpenException(repositoryId, rootElement.InnerText, errorID));
				                }

			                throw ThrowingPolicy.Apply(new FailedToOpenException(repositoryId, rootElement.InnerText, 0));
				            }

				        // Get the authenticated login
				        XmlNode userNode = rootElement.SelectSingleNode("User/LoginName");
				        if (null != userNode)
				            {
				            newLogin = userNode.InnerText;
				            string[] loginParts = userNode.InnerText.Split('\\');
				            if (loginParts.Length > 1)
				                {
				                newConnectionInfo.Fields[0] = new ConnectionFieldInfo(SPConstants.CREDENTIALFIELD_USERNAME, loginParts[1]);
				                newConnectionInfo.Fields[1] = new ConnectionFieldInfo(SPConstants.CREDENTIALFIELD_DOMAIN, loginParts[0]);
				                }
				            else
				                {
				                newConnectionInfo.Fields[0] = new ConnectionFieldInfo(SPConstants.CREDENTIALFIELD_USERNAME, loginParts[0]);
				                }

                            Logger.Instance.debug("Authenticated login name: {0}", userNode.InnerText);
                            }
				        }
				    }

				// Let's create the connection. We'll use it to do other operations (i.e. file transfer, network drive share, etc)
				newConnection = new RepositoryConnection(session, repositoryId, newConnectionInfo, newLogin);

				newConnection.ExtendedDataValueSetter[SPConstants.ECSESSION_CURRENTCREDENTIALS] = spCredentials;
				newConnection.ExtendedDataValueSetter[SPConstants.ECSESSION_CREDENTIALHASH] = connectionHash;
				if (repositoryId.ExtendedData.ContainsKey(SPConstants.ECSESSION_VALIDDIRECTORY) && (null != repositoryId.ExtendedData[SPConstants.ECSESSION_VALIDDIRECTORY]))
				    NamedValueAccessor<WorkingDirectoryNameOverrideAccessor, string>.SetIn(newConnection, repositoryId.ExtendedData[SPConstants.ECSESSION_VALIDDIRECTORY] as string);
				newConnection.ExtendedDataValueSetter["ServerVersion"] = serverVersion;

                // Check license
				string host = new Uri(siteUrl).Host;
				if (null == m_licenseUsageTable[host])
				    {
				    QueryPerfCounter licPerfCounter = null;
				    if (Logger.Instance.isSeverityEnabled(SEVERITY.PERFORMANCE))
				        {
				        licPerfCounter = new QueryPerfCounter();
				        licPerfCounter.Start();
				        }

				    try
				        {
				        Logger.Instance.trace("Attempting to start license for {0} {1} {2} {3}", SERVER_PRODUCT_CODE, GetProviderVersion(), LicenseClient.LICCLIENT_DURATION_Server, host);

				        IntPtr attribs = new IntPtr();
				        LicenseClient.InitClientAttributesStruct(ref attribs);
				        LicenseClient.SetLocale(attribs, LicenseClient.GetCurrentUIMessageLanguage());
				        LicenseClient.SetPlatformType(attribs, Bentley.SelectServer.Client.PlatformType.Server);
				        LicenseClient.SetPlatformVersion(attribs, GetProviderVersion());
				        LicenseClient.StartClientLicense(SERVER_PRODUCT_CODE, GetProviderVersion(), LicenseClient.LICCLIENT_DURATION_Server, host, null, null, null, null, null, attribs);
				        LicenseClient.FreeClientAttributesStruct(ref attribs);

				        m_licenseUsageTable[host] = "1";
				        }
				    finally
				        {
				        if (null != licPerfCounter)
				            {
				            licPerfCounter.Stop();
				            Logger.Instance.trace("PERF: Obtained server RTR license <" + host + ">. Execution Time = " + licPerfCounter.Duration());
				            }
				        }
				    }
				}
			catch (WebException webException)
				{
				HttpWebResponse httpWebResponse = webException.Response as HttpWebResponse;
				if (null != httpWebResponse)
				    {
				    if ((httpWebResponse.StatusCode == HttpStatusCode.Unauthorized) || (httpWebResponse.StatusCode == HttpStatusCode.Forbidden))
				        {
				        throw ThrowingPolicy.Apply(new AccessDeniedException(repositoryId, LocalizedStrings.GetString(LSID_AUTHORIZATION_FAILED, session.Culture), 401));
				        }

					throw ThrowingPolicy.Apply(new FailedToOpenException(repositoryId, webException.Message, (int)httpWebResponse.StatusCode));
				    }
				throw ThrowingPolicy.Apply(new FailedToOpenException(repositoryId, webException.Message, 0));
				}
			catch(AccessDeniedException)
			    {
				throw;
			    }
			catch (FailedToOpenException)
			    {
			    throw;
			    }
			catch (Exception ex)
				{
                throw ThrowingPolicy.Apply(new FailedToOpenException(repositoryId, ex.Message, 0));
				}
			finally
			    {
				if (null != lastWebResponse)
					{
					// Close response to close network socket
					lastWebResponse.Close();
					}
				if (null != perfcounter)
				    {
				    perfcounter.Stop();
				    Logger.Instance.trace("PERF: SharePointRepositoryProvider.Authenticate Execution Time = " + perfcounter.Duration());
			        }
			    Logger.Instance.trace("EXIT: SharePointRepositoryProvider.Authenticate");
				}
			if (null == repositoryContext)
			    NamedValueAccessor<SPRepositoryContext, SPRepositoryContext>.TryGetFrom(session, out repositoryContext);
			repositoryContext.ConnectionList.Add(newConnection);

			#endregion

			SetDocumentTemplates(newConnection);

			return newConnection;
			}

		public override void Close(RepositoryConnection connection, IExtendedParameters extendedParameters)
			{
			if (null == connection)
				throw ThrowingPolicy.Apply(new ArgumentNullException("connection"));

			SPRepositoryContext repositoryContext = null;
			NamedValueAccessor<SPRepositoryContext, SPRepositoryContext>.TryGetFrom(connection.Session, out repositoryContext);
			if (null != repositoryContext)
				repositoryContext.ConnectionList.Remove(connection);
			}

		/// <summary>
		/// Gets the identifier of this plugin, with its localized display name and image.
		/// </summary>
		/// <param name="session">The session of interest.</param>
		/// <returns>The identifier of the SharePoint plugin.</returns>
		public override ECPluginIdentifier GetECPluginIdentifier(ECSession session)
			{
			CultureInfo cultureInfo = (null == session) ? CultureInfo.CurrentCulture : session.Culture;
			ECPluginIdentifier eCPluginIdentifier = new ECPluginIdentifier(
				SPConstants.PLUGINID,
				LocalizedStrings.GetString("ProviderDisplayName", cultureInfo));

			eCPluginIdentifier.ImageMoniker = GetRepositoryImage();

			return eCPluginIdentifier;
			}
		public override ICollection<RepositoryIdentifier> GetKnownRepositories(ECSession session, IExtendedParameters extendedParameters)
			{
			if (null == session)
				{
				throw ThrowingPolicy.Apply(new ArgumentNullException("session"));
				}

			SPRepositoryContext repositoryContext = null;
			NamedValueAccessor<SPRepositoryContext, SPRepositoryContext>.TryGetFrom(session, out repositoryContext);
			return (null == repositoryContext) ? null : repositoryContext.RepositoryList;

			}

		public override ICollection<RepositoryConnection> GetOpenConnections(ECSession session, IExtendedParameters extendedParameters)
			{
			if (null == session)
				{
				throw ThrowingPolicy.Apply(new ArgumentNullException("session"));
				}

			SPRepositoryContext repositoryContext = null;
			NamedValueAccessor<SPRepositoryContext, SPRepositoryContext>.TryGetFrom(session, out repositoryContext);
			return (null == repositoryContext) ? null : repositoryContext.ConnectionList;
			}

		public override ICollection<RepositoryConnection> GetOpenConnections(ECSession session, RepositoryIdentifier repository, IExtendedParameters extendedParameters)
			{
			if (null == session)
				{
				throw ThrowingPolicy.Apply(new ArgumentNullException("session"));
				}

			SPRepositoryContext repositoryContext = null;
			NamedValueAccessor<SPRepositoryContext, SPRepositoryContext>.TryGetFrom(session, out repositoryContext);
			if (null == repositoryContext)
				return null;

			List<RepositoryConnection> connections = new List<RepositoryConnection>();
			foreach (RepositoryConnection connection in repositoryContext.ConnectionList)
				{
				// Note, this must be "Equals" and not "==" i.e.:
				// if (connection.RepositoryIdentifier == repository) <<<<--- This doesn't work!
				if (connection.RepositoryIdentifier.Equals(repository))
					connections.Add(connection);
				}
			if (0 == connections.Count)
				return null;
			return connections;
			}

		public override RepositoryIdentifier GetIdentifier(ECSession session, string location, IExtendedParameters extendedParameters)
			{
			// Store known repositories - prevents new lookups for known sites
			ICollection<RepositoryIdentifier> knownRepositories = GetKnownRepositories(session, extendedParameters);
			try
				{
				string newLocation = GetSiteUrl(location, null, null);
				if (newLocation == null)
				    return null;

				// Did we find a known repository?
				if (null != knownRepositories)
					{
					string lowerCaseNewLocation = newLocation.ToLower(CultureInfo.InvariantCulture);
					foreach (RepositoryIdentifier identifier in knownRepositories)
						{
						if (identifier.Location.ToLower(CultureInfo.InvariantCulture) == lowerCaseNewLocation)
							{
							// We've seen this identifier before, return a cached instance
							return identifier;
							}
						}
					}
				return CreateRepositoryIdentifier(session, newLocation);
				}
			catch
				{
				return null;
				}
			}

		public override ConnectionState GetState(RepositoryConnection connection, IExtendedParameters extendedParameters)
			{
			if (null == connection)
				{
				throw ThrowingPolicy.Apply(new ArgumentNullException("connection"));
				}

			// Let’s make sure the session still knows the connection exists
			ConnectionState sessionState = this.CheckSessionState(connection);
			if (ConnectionState.Available != sessionState)
				{
				return sessionState;
				}

			// check connection back to SharePoint to make sure it’s valid
			SPWeb web = new SPWeb();

			try
				{
				// we use get items because all we care about is if we can connect.
				web.GetItems(connection);
				return ConnectionState.Available;
				}
			catch (Exception)
				{
				return ConnectionState.Disconnected;
				}
			}

		#endregion

		/// <summary>
		/// Determine if a connection is still authenticated.
		/// </summary>
		/// <param name="connection">Connection to check.</param>
		/// <returns>TRUE if authenticated.</returns>
		public bool IsAuthenticated(RepositoryConnection connection)
			{
			return ConnectionState.Available == CheckSessionState(connection);
			}

		public static ICredentials GetNetworkCredentials(RepositoryConnection connection)
			{
			if (null == connection)
				throw new ArgumentNullException("connection");

			SharePointRepositoryProvider provider = new SharePointRepositoryProvider();
			if (ConnectionState.Available != provider.CheckSessionState(connection))
				{
				return null;
				}

			if (connection.ExtendedData.ContainsKey(SPConstants.ECSESSION_CURRENTCREDENTIALS))
				{
				SharePointCredentials spCredentials = connection.ExtendedData[SPConstants.ECSESSION_CURRENTCREDENTIALS] as SharePointCredentials;
				return spCredentials.networkCredential;
				}
			return null;
			}

		#region Private methods
		//---------------------------------------

		private static string GetProviderVersion()
			{
			if (null != m_version)
				return m_version;

			m_version = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion;
			m_version = m_version.Split(' ')[0];
			return m_version;
			}

        //---------------------

        #region IEventHookHandler Members

        /// <summary>
        /// Called when an event is triggered that the provider wishes to handle.
        /// </summary>
        /// <param name="hookCode">The code of the hook that is being handled</param>
        /// <param name="args">The arguments of the hook</param>
        /// <param name="returnCode"> A value indicating whether the handler, and subsequent handlers, should not be invoked.
        ///             hooksys.c (and related system notes) contain the definitions of this flag.
        ///             Refer to those for more information about the flag's true purpose. </param>
        /// <returns>
        /// Returns false iff subsequent hooks should not be invoked.
        /// </returns>
        /// <remarks>
        /// The hook continuation value is both a return value of this function and an output argument.
        /// </remarks>
        public bool EventCallback(string application, int hookCode, object args, ref int returnCode)
        {
            if (application == SessionEvent.APPLICATION)
            {
            switch (hookCode)
                {
                case 0:
                    {
                    SessionCreatedEvent e = args as SessionCreatedEvent;

                    ECSession sLSession = e.Session;

                    if (sLSession != null)
                        {
                        //Saves the version of the provider to the Session's Dictionary class for others plugins to use
                        sLSession[SPConstants.ECSESSION_PROVIDERVERSION] = GetProviderVersion();
                        }
                    return true;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Gets an array of application error versions supported by the extensibility point
        /// </summary>
        public string[] ApplicationTypes
        {
            get
            {
                return new string[1] { SessionEvent.APPLICATION };
            }
        }
        #endregion

        /// <summary>
        /// Provides information on policy is related to this <see cref="RepositoryConnectionProvider"/>.
        /// </summary>
        /// <param name="policy">Identifies information on policy is related to a
        ///             <see cref="RepositoryConnectionProvider"/>.</param>
        /// <param name="policyAssertions">A filter to tell the provider what information we are requesting.</param>
        /// <param name="extendedParameters">Extensible parameter collection.</param>
        public override void GetProviderPolicy(RepositoryConnectionServicePolicy policy, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            foreach (string policyAssertionName in policyAssertions)
                {
                if (policyAssertionName == RepositoryConnectionServicePolicy.PolicyAssertionNames.Openable)
                    {
                    policy.Openable = new PolicyAssertion(true);
                    }
                else if (policyAssertionName == RepositoryConnectionServicePolicy.PolicyAssertionNames.SupportsWindowsIntegratedAuthentication)
                    {
                    policy.SupportsWindowsIntegratedAuthentication = new PolicyAssertion(true);
                    }
                }
        }

        /// <summary>
        /// Provides information on policy is related to this <see cref="RepositoryConnectionProvider"/>.
        /// </summary>
        /// <param name="policy">Identifies information on policy is related to a
        ///             <see cref="RepositoryConnectionProvider"/>.</param>
        /// <param name="repositoryIdentifier">Indentifies a repository for which information is requested.</param>
        /// <param name="policyAssertions">A filter to tell the provider what information we are requesting.</param>
        /// <param name="extendedParameters">Extensible parameter collection.</param>
        public override void GetRepositoryPolicy(RepositoryConnectionServicePolicy policy, RepositoryIdentifier repositoryIdentifier, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
            {
            if (repositoryIdentifier.ECPluginID != SPConstants.PLUGINID)
                return; // this request doesn't apply to us.

            foreach (string policyAssertionName in policyAssertions)
                {
                if (policyAssertionName == RepositoryConnectionServicePolicy.PolicyAssertionNames.Openable)
                    {
                    policy.Openable = new PolicyAssertion(true);
                    }
                else if (policyAssertionName == RepositoryConnectionServicePolicy.PolicyAssertionNames.SupportsWindowsIntegratedAuthentication)
                    {
                    // Check site
                    global::Authentication spAuthentication = new global::Authentication(repositoryIdentifier.Location);
                    spAuthentication.Credentials = CredentialCache.DefaultCredentials;
                    try
                        {
                        global::AuthenticationMode mode = spAuthentication.Mode();
                        if (mode == global::AuthenticationMode.Windows)
                            {
                            policy.SupportsWindowsIntegratedAuthentication = new PolicyAssertion(true);
                            }
                        }
                    catch (Exception)
                        {
                        // Invalid URL
                        }
                    }
                }
            }

		/// <summary>
		/// Provides information on access policy of a specific <see cref="RepositoryConnection"/>.
		/// </summary>
		/// <param name="policy">Identifies the policy of the <see cref="RepositoryConnection"/>.</param>
		/// <param name="repositoryConnection">The repository connection in question.</param>
		/// <param name="policyAssertions">A filter to tell the provider what information we are requesting.</param>
		/// <param name="extendedParameters">Extensible parameter collection.</param>
		public override void GetRepositoryConnectionPolicy(RepositoryConnectionServicePolicy policy, RepositoryConnection repositoryConnection, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
			{
			GetRepositoryPolicy(policy, repositoryConnection.RepositoryIdentifier, policyAssertions, extendedParameters);
			}

		/// <summary>
		/// Provides information on access policy for a specific <see cref="ECClass"/>.
		/// </summary>
		/// <param name="policy">Identifies the policy for the specific <see cref="ECClass"/>.</param>
		/// <param name="repositoryConnection">The repository connection in question.</param>
		/// <param name="ecClass">The ECClass in question.</param>
		/// <param name="policyAssertions">A filter to tell the provider what information we are requesting.</param>
		/// <param name="extendedParameters">Extensible parameter collection.</param>
		public override void GetClassPolicy(RepositoryConnectionServicePolicy policy, RepositoryConnection repositoryConnection, IECClass ecClass, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
			{
			GetRepositoryPolicy(policy, repositoryConnection.RepositoryIdentifier, policyAssertions, extendedParameters);
			}

		/// <summary>
		/// Provides information on access policy for a specific <see cref="IECInstance"/>.
		/// </summary>
		/// <param name="policy">Identifies the policy for the specific <see cref="IECInstance"/>.</param>
		/// <param name="repositoryConnection">The repository connection in question.</param>
		/// <param name="instance">The instance in question.</param>
		/// <param name="policyAssertions">A filter to tell the provider what information we are requesting.</param>
		/// <param name="extendedParameters">Extensible parameter collection.</param>
		public override void GetInstancePolicy(RepositoryConnectionServicePolicy policy, RepositoryConnection repositoryConnection, IECInstance instance, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
			{
			GetRepositoryPolicy(policy, repositoryConnection.RepositoryIdentifier, policyAssertions, extendedParameters);
			}

		/// <summary>
		/// Provides information on access policy for a specific <see cref="IECInstance"/>.
		/// </summary>
		/// <param name="policy">Identifies the policy for the specific <see cref="IECInstance"/>.</param>
		/// <param name="repositoryConnection">The repository connection in question.</param>
		/// <param name="typedKey">ECTypedKey of instance in question.</param>
		/// <param name="policyAssertions">A filter to tell the provider what information we are requesting.</param>
		/// <param name="extendedParameters">Extensible parameter collection.</param>
		public override void GetInstancePolicy(RepositoryConnectionServicePolicy policy, RepositoryConnection repositoryConnection, ECSystem.ECTypedKey typedKey, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
			{
			GetRepositoryPolicy(policy, repositoryConnection.RepositoryIdentifier, policyAssertions, extendedParameters);
			}

		internal bool SupportsConnection(RepositoryConnection connection)
			{
			return (SPConstants.PLUGINID == connection.RepositoryIdentifier.ECPluginID);
			}

		private string GetRepositoryImage()
			{
			return SPConstants.IMAGE_TYPE + "://" + SPConstants.PLUGINID;
			}


		private string GetSiteUrl(string location, string connectionHash, ICredentials iCredentials)
			{
			Webs webs = new Webs();

			Uri uri = new Uri(location);
			string siteUrl = uri.Scheme + "://" + uri.Host;
			if (!uri.IsDefaultPort)
				siteUrl += ":" + uri.Port;

			webs.Url = siteUrl + "/_vti_bin/Webs.asmx";

			if ((null == connectionHash) || (null == iCredentials))
			    {
			    // Integrated with Identity
			    webs.Credentials = CredentialCache.DefaultCredentials;
			    }
			else
			    WebRequestConfiguration.ApplySettings(webs, connectionHash, iCredentials);

			string webUrl = null;

		    try
			    {
				webUrl = webs.WebUrlFromPageUrl(location);
			    }
		    catch (Exception ex)
			    {
				// Suppress exception - fallback to alternative method
				// 0x80004005 = Cannot get the subweb object
				Logger.Instance.trace("Caught exception in WebUrlFromPageUrl.\n{0}\n{1}", ex.GetType().ToString(), ex.Message);
			    }

			// No web URL - the site could be an inbound plugin
			if (null == webUrl)
				{
				// Get the sub web using a FrontPage RPC request.
				FrontPageRPC.FrontPageRPC frontPageRPC = new FrontPageRPC.FrontPageRPC();
				if (null != connectionHash)
					frontPageRPC.ConnectionGroup = connectionHash;

				if (null != iCredentials)
				    frontPageRPC.Credentials = iCredentials;
				else
				    frontPageRPC.Credentials = CredentialCache.DefaultCredentials;

				try
				    {
				    webUrl = frontPageRPC.UrlToWebUrl(location).SiteUrl;
				    }
				catch (System.Net.WebException)
				    {
				    throw;
				    }
                catch (Exception ex)
					{
					// Suppress exception - allow to continue
					// 0x80090322 = ViewStateDecode Method Called With Invalid State"
					Logger.Instance.trace("Caught exception in UrlToWebUrl.\n{0}\n{1}", ex.GetType().ToString(), ex.Message);
					}
				}
			return webUrl;
			}

		private RepositoryIdentifier CreateRepositoryIdentifier(ECSession session, string siteUrl)
			{
		    string	identifierLabel = "";
			string	validDirectory	= null;
		    string	webName			= siteUrl;
		    string	databaseName	= null;

		    int index = siteUrl.IndexOf("://");
		    if (index > -1)
				webName = webName.Substring(index + 3);

		    index = webName.LastIndexOf("/");
		    if ((index > -1) && (index < (webName.Length - 1)))
		        {
		        databaseName = webName.Substring(index + 1);
		        webName = webName.Substring(0, webName.IndexOf("/"));
		        }

		    if (null == databaseName)
		        {
		        identifierLabel = webName;
		        validDirectory = webName;
		        }
		    else
		        {
		        identifierLabel = String.Format(LocalizedStrings.GetString("SiteLabel", session.Culture), databaseName, webName);
		        validDirectory = databaseName;
		        }
			RepositoryIdentifier repositoryId = new RepositoryIdentifier(SPConstants.PLUGINID, siteUrl, identifierLabel, null, GetRepositoryImage());
			repositoryId.ExtendedDataValueSetter[SPConstants.ECSESSION_VALIDDIRECTORY] = validDirectory;

		    SPRepositoryContext repositoryContext = null;
		    NamedValueAccessor<SPRepositoryContext, SPRepositoryContext>.TryGetFrom(session, out repositoryContext);
		    if (null == repositoryContext)
		        {
		        repositoryContext = new SPRepositoryContext();
		        NamedValueAccessor<SPRepositoryContext, SPRepositoryContext>.SetIn(session, repositoryContext);
		        }

		    repositoryContext.RepositoryList.Add(repositoryId);
			return repositoryId;
			}

		//---------------------

		/// <summary>
		/// Check with the provider to determine if the connection is still authenticated.
		/// </summary>
		/// <param name="connection">Connection to check.</param>
		/// <returns>The state of the session.</returns>
		internal ConnectionState CheckSessionState(RepositoryConnection connection)
			{
			SPRepositoryContext repositoryContext = null;
			NamedValueAccessor<SPRepositoryContext, SPRepositoryContext>.TryGetFrom(connection.Session, out repositoryContext);

			// Does the app have any SharePoint Connections?
			if (null == repositoryContext)
				return ConnectionState.Disconnected;

			if (repositoryContext.ConnectionList.Contains(connection))
				return ConnectionState.Available;

			return ConnectionState.InvalidConnection;
			}

		//---------------------

		/// <summary>
		/// Gets the document templates of the SharePoint site and stores them in the connection's extended data
		/// </summary>
		private void SetDocumentTemplates(RepositoryConnection newConnection)
			{
			SPWeb web = new SPWeb();
			newConnection.ExtendedDataValueSetter.Add("ContentTypeTemplates", web.GetContentTypeTemplates(newConnection));
			}

		#endregion // Private methods

		private class SharePointCredentials
			{
			public ICredentials networkCredential;

			/// <summary>
			/// Reestablishes the credentials for the connection
			/// </summary>
			/// <returns>The hash of the SharePoint location, the credentails and session ID</returns>
			public string SetCredentials(string location, ConnectionInfo connectionInfo, string sessionID)
				{
				ConnectionFieldInfo usernameField = null;
				ConnectionFieldInfo passwordField = null;
				ConnectionFieldInfo domainField = null;

				// First parse through the connectionInfo to get the username, password, and domain.
				if ((null != connectionInfo) && (null != connectionInfo.Fields))
					{
					foreach (ConnectionFieldInfo field in connectionInfo.Fields)
						{
						if (field.ID == SPConstants.CREDENTIALFIELD_USERNAME)
							{
							usernameField = field;
							}
						else if (field.ID == SPConstants.CREDENTIALFIELD_PASSWORD)
							{
							passwordField = field;
							}
						else if (field.ID == SPConstants.CREDENTIALFIELD_DOMAIN)
							{
							domainField = field;
							}
						else
							{
							throw ThrowingPolicy.Apply(new InvalidConnectionInfoException(SPConstants.PLUGINID, String.Format("Invalid connection info field: {0}", field.ID)));
							}
						}
					}

				{
		        bool usernameBlank = false;
		        bool passwordBlank = false;
		        bool domainBlank = false;

		        if ( (null == usernameField) || String.IsNullOrEmpty(usernameField.Value))
		            usernameBlank = true;
		        if ( (null == passwordField) || String.IsNullOrEmpty(passwordField.Value))
		            passwordBlank = true;
		        if ( (null == domainField) || String.IsNullOrEmpty(domainField.Value))
		            domainBlank = true;

		        bool allFieldsBlankOrFilledIn = false;
		        if ( (usernameBlank && passwordBlank && domainBlank) || (!usernameBlank && !passwordBlank && !domainBlank))
		            allFieldsBlankOrFilledIn = true;

		        if (!allFieldsBlankOrFilledIn)
                    throw ThrowingPolicy.Apply(new InvalidConnectionInfoException(SPConstants.PLUGINID, LocalizedStrings.GetString("MissingConnectionInfo")));
		    	}

				// Get username
				string userName = null;
				if ((null != usernameField) && (null != usernameField.Value) && (usernameField.Value != ""))
					{
					usernameField.Value = usernameField.Value.Replace("/", "\\");
					userName = usernameField.Value;
					}

				// Create session and connection ID
				string connectionId;
				if (null == userName)
					{
					// The user has chosen to authenticate using Windows Integration so get the network credentials
					networkCredential = CredentialCache.DefaultCredentials;
					connectionId = SPConstants.PLUGINID + sessionID;
					}
				else
					{
					string password = connectionInfo.GetFieldValue(SPConstants.CREDENTIALFIELD_PASSWORD);
					string domain = connectionInfo.GetFieldValue(SPConstants.CREDENTIALFIELD_DOMAIN);

					// Create new CredentialCache and add supported authentication types
					CredentialCache credentialCache = new CredentialCache();
					NetworkCredential credential;
					if (null == domain)
						{
						credential = new NetworkCredential(userName, password);
						connectionId = userName + password + SPConstants.PLUGINID + sessionID;
						}
					else
						{
						credential = new NetworkCredential(userName, password, domain);
						connectionId = userName + password + domain + SPConstants.PLUGINID + sessionID;
						}
					try
						{
						Uri siteUri = new Uri(new Uri(location).GetLeftPart(UriPartial.Authority));
						credentialCache.Add(siteUri, "NTLM", credential);
						credentialCache.Add(siteUri, "Digest", credential);
						credentialCache.Add(siteUri, "Basic", credential);
						credentialCache.Add(siteUri, "Negotiate", credential);
						credentialCache.Add(siteUri, "Kerberos", credential);
						networkCredential = credentialCache;
						}
					catch (UriFormatException)
						{
						throw ThrowingPolicy.Apply(new LocationNotFoundException(SPConstants.PLUGINID, location));
						}
					catch
					    {
					    throw;
					    }
					}

				// Compute the connection Hash
				SHA1Managed sha1Hasher = new SHA1Managed();
				byte[] hashOut = sha1Hasher.ComputeHash(Encoding.UTF8.GetBytes(connectionId));
				return System.Text.Encoding.Default.GetString(hashOut);
				}
			}
		}
	}
