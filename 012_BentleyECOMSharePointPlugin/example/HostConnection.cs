using System;
using System.Linq;
using System.Net;
using System.Reflection;
using Bentley.Collections;
using Bentley.ECOM.SharePointPlugin;
using Bentley.ECSystem.Repository;
using Bentley.ECSystem.Session;
using Bentley.EC.Persistence.FileSystemResource.WorkingDirectoryManager;

/// <summary>
/// The host's side of a connection. Open refuses at its licence check; what lies behind that check is tried on the
/// connection Open builds before it, rebuilt here with Open's own steps: the repository identifier Open registered,
/// the plug-in's credentials object and hash, the server version, and the connection registered with the session.
/// </summary>
public static class HostConnection
{
    public static ConnectionInfo Credentials(string user, string password, string domain)
    {
        return new ConnectionInfo(new ConnectionFieldInfo(SPConstants.CREDENTIALFIELD_USERNAME, user),
            new ConnectionFieldInfo(SPConstants.CREDENTIALFIELD_PASSWORD, password), new ConnectionFieldInfo(SPConstants.CREDENTIALFIELD_DOMAIN, domain));
    }

    public static RepositoryConnection BehindLicenceCheck(ECSession session, string location, string user, string password, string domain)
    {
        SPRepositoryContext context;
        if (!NamedValueAccessor<SPRepositoryContext, SPRepositoryContext>.TryGetFrom(session, out context) || context.RepositoryList.Count == 0)
            throw new InvalidOperationException("Open has not reached the licence check: no repository identifier was made");
        RepositoryIdentifier repositoryId = context.RepositoryList.Last();

        Type credentialsType = typeof(SharePointRepositoryProvider).GetNestedType("SharePointCredentials", BindingFlags.NonPublic);
        object credentials = Activator.CreateInstance(credentialsType, true);
        string hash = (string)credentialsType.GetMethod("SetCredentials").Invoke(credentials, new object[] { location, Credentials(user, password, domain), session.ID });
        ICredentials network = (ICredentials)credentialsType.GetField("networkCredential").GetValue(credentials);

        Bentley.FrontPageRPC.FrontPageRPC rpc = new Bentley.FrontPageRPC.FrontPageRPC();
        rpc.ConnectionGroup = hash;
        rpc.Credentials = network;
        int serverVersion = rpc.ServerVersion(repositoryId.Location);

        ConnectionInfo info = new ConnectionInfo(new ConnectionFieldInfo(SPConstants.CREDENTIALFIELD_USERNAME, user), new ConnectionFieldInfo(SPConstants.CREDENTIALFIELD_DOMAIN, domain));
        RepositoryConnection connection = new RepositoryConnection(session, repositoryId, info, domain + "\\" + user);
        connection.ExtendedDataValueSetter[SPConstants.PROVIDER_NAMESPACE + ".Credentials"] = credentials;
        connection.ExtendedDataValueSetter[SPConstants.PROVIDER_NAMESPACE + ".CredentialHash"] = hash;
        if (repositoryId.ExtendedData[SPConstants.ECSESSION_VALIDDIRECTORY] != null)
            WorkingDirectoryNameOverrideAccessor.SetIn(connection, repositoryId.ExtendedData[SPConstants.ECSESSION_VALIDDIRECTORY] as string);
        connection.ExtendedDataValueSetter["ServerVersion"] = serverVersion;
        context.ConnectionList.Add(connection);
        return connection;
    }
}
