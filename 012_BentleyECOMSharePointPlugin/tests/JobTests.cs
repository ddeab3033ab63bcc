/*
 * NUnit tests that drive the plugin end to end against the test site served by SiteServer, through
 * the extension manager and the persistence service. The helpers load the plugin, open a
 * connection behind the licence check, locate the schema, look up a document by file name and run
 * operations on an instance re-queried by id. The tests cover refused opens, querying, navigation,
 * views, content and icons, and a document's whole life: insert, check-out, update, check-in, file
 * retrieval and delete. Results are checked against the files and site.xml in the server's folder.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.FileSystemResource;
using Bentley.EC.Persistence.Operations;
using Bentley.EC.Persistence.Query;
using Bentley.EC.Plugin;
using Bentley.EC.Presentation.Content;
using Bentley.EC.Presentation.Image;
using Bentley.EC.Presentation.Navigation;
using Bentley.EC.Presentation.View;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECOM.SharePointPlugin;
using Bentley.ECSystem.Extensibility;
using Bentley.ECSystem.Repository;
using Bentley.ECSystem.Session;
using NUnit.Framework;

[TestFixture]
public class JobTests
{
    /// <summary>
    /// A plain Open must fail at the licence check before HostConnection.BehindLicenceCheck
    /// supplies the connection, so every test using this helper also checks that refusal.
    /// </summary>
    internal static RepositoryConnection Connect(string user, string password)
    {
        ExtensionManager.LoadPlugin(typeof(SPPersistence).Assembly);
        ECSession session = SessionManager.CreateSession();
        RepositoryConnectionProvider provider = ExtensionManager.GetExtensions<RepositoryConnectionProvider>().First();
        Assert.Throws<FailedToOpenException>(() => provider.Open(session, SiteServer.SiteUrl, HostConnection.Credentials(user, password, "DEMO"), null));
        return HostConnection.BehindLicenceCheck(session, SiteServer.SiteUrl, user, password, "DEMO");
    }

    internal static IECSchema Schema(RepositoryConnection c)
    {
        // Bentley_SP 1.0 is located with the latest-match rule in the schema context the
        // persistence service gives for this connection.
        return Bentley.ECObjects.ECObjects.LocateSchema("Bentley_SP", 1, 0, SchemaMatchType.Latest, null, PersistenceServiceFactory.GetService().GetSchemaContext(c));
    }

    /// <summary>
    /// Re-queries the instance by id with lock descriptors, then runs the operations on those
    /// results; failures are returned per instance in the controller's results rather than thrown.
    /// </summary>
    internal static List<ExecutionResult<IECInstance>> Run(RepositoryConnection c, IECInstance instance, params ECOperation[] operations)
    {
        BatchExecutionController<IECInstance> controller = new BatchExecutionController<IECInstance>();
        using (QueryResults r = PersistenceServiceFactory.GetService().ExecuteQuery(c, QueryHelper.CreateQueryForInstanceId(instance), -1, LoadModifiers.LoadLockDescriptors))
            PersistenceServiceFactory.GetService().ExecuteOperations(c, r, null, operations, LoadModifiers.None, WriteModifiers.None, controller, null);
        return controller.Results;
    }

    internal static IECInstance Document(RepositoryConnection c, string name)
    {
        ECQuery q = QueryHelper.CreateQuery(Schema(c), "Document");
        QueryHelper.WherePropertyExpressions(q, "FileLeafRef", RelationalOperator.EQ, name);
        q.SelectClause.SelectAllProperties = true;
        // Single() fails the test unless exactly one document has that file name.
        return PersistenceServiceFactory.GetService().ExecuteQuery(c, q, -1, LoadModifiers.LoadLockDescriptors).ElementsInAllPages.Single();
    }

    [Test]
    public void OpenDiscoversTheSiteLogsInAndIsRefusedAtTheLicenceCheck()
    {
        ExtensionManager.LoadPlugin(typeof(SPPersistence).Assembly);
        ECSession session = SessionManager.CreateSession();
        RepositoryConnectionProvider provider = ExtensionManager.GetExtensions<RepositoryConnectionProvider>().First();
        // Opening a library URL is refused at the licence check, yet the identifier names the site
        // URL, so the site was found from the longer URL; a wrong password is refused as access
        // denied instead.
        FailedToOpenException e = Assert.Throws<FailedToOpenException>(() => provider.Open(session, SiteServer.SiteUrl + "/Shared Documents", HostConnection.Credentials("alice", "secret", "DEMO"), null));
        StringAssert.Contains("licence", e.Message);
        Assert.AreEqual(SiteServer.SiteUrl, e.RepositoryIdentifier.Location);
        // The provider version is stored in the session even though opening failed.
        Assert.IsNotNull(session[SPConstants.ECSESSION_PROVIDERVERSION]);
        Assert.Throws<AccessDeniedException>(() => provider.Open(SessionManager.CreateSession(), SiteServer.SiteUrl, HostConnection.Credentials("alice", "wrong", "DEMO"), null));
    }

    [Test]
    public void BehindTheLicenceCheckLibrariesFoldersAndDocumentsAreQueriedNavigatedViewedAndShown()
    {
        RepositoryConnection c = Connect("alice", "secret");
        ECQuery libraries = QueryHelper.CreateQuery(Schema(c), "DocumentLibrary");
        libraries.SelectClause.SelectAllProperties = true;
        Assert.AreEqual("Shared Documents", PersistenceServiceFactory.GetService().ExecuteQuery(c, libraries).ElementsInAllPages.Single()["Title"].StringValue);

        // The single root node is the library; its children include a folder and a file, and
        // NonContainerNodesExclude removes the file.
        NavNode library = ExtensionManager.GetExtensions<NavigationProvider>().First().GetRootNodes(c, null).ElementsInAllPages.Single();
        CollectionAssert.IsSupersetOf(ExtensionManager.GetExtensions<NavigationProvider>().First().GetChildren(c, library, -1, null).ElementsInAllPages.Select(n => n.Label).ToList(),
            new[] { "Drawings", "plan.txt" });
        Bentley.Collections.ExtendedParameters foldersOnly = new Bentley.Collections.ExtendedParameters();
        foldersOnly["NonContainerNodesExclude"] = true;
        List<string> folders = ExtensionManager.GetExtensions<NavigationProvider>().First().GetChildren(c, library, -1, foldersOnly).ElementsInAllPages.Select(n => n.Label).ToList();
        CollectionAssert.Contains(folders, "Drawings");
        CollectionAssert.DoesNotContain(folders, "plan.txt");

        ECView view = new ECView();
        ExtensionManager.GetExtensions<ViewProvider>().First().GetView(c, view, library, null, null);
        List<ContentProviderPageableContainer> rows = new List<ContentProviderPageableContainer>();
        // The library's view has content groups, and its first group yields rows whose FileLeafRef
        // column includes the file.
        ExtensionManager.GetExtensions<ContentProvider>().First().GetContents(c, rows, view.ContentGroups[0], library, -1, null);
        DataSet data = new DataSet();
        rows.ForEach(r => r.ToDataSet(data));
        CollectionAssert.Contains(data.Tables[0].Rows.Cast<DataRow>().Select(r => r["FileLeafRef"]).ToList(), "plan.txt");

        // A document icon by extension and the folder class icon are 16 pixels wide, an unknown
        // icon suggests a generic file name, and with no connection no image is loaded; the final
        // query checks that the connection still works.
        ECImage icon = ExtensionManager.GetExtensions<ImageProvider>().First().GetImage(c, new ImageKey("docicon", "txt|1"), null);
        Assert.AreEqual(16, icon.Image.Width);
        Assert.AreEqual(16, ExtensionManager.GetExtensions<ImageProvider>().First().GetImage(c, new ImageKey(SPConstants.IMAGE_CLASS_TYPE, "Folder"), null).Image.Width);
        Assert.AreEqual("GenericDocument.gif", ExtensionManager.GetExtensions<ImageProvider>().First().GetImage(c, new ImageKey("spicon", "NoSuchIcon"), null).SuggestedFileName);
        Assert.IsNull(ExtensionManager.GetExtensions<ImageProvider>().First().GetImage(null, new ImageKey(SPConstants.IMAGE_CLASS_TYPE, "Folder"), null).Image);
        Assert.AreEqual(1, PersistenceServiceFactory.GetService().ExecuteQuery(c, libraries).Count, "the server still answers after the icons");
    }

    [Test]
    public void BehindTheLicenceCheckADocumentIsInsertedUpdatedCheckedOutAndInRetrievedAndDeleted()
    {
        RepositoryConnection c = Connect("alice", "secret");
        // A uniquely named local file beside the server folder is inserted into the first library
        // through DocumentParent, with resource management required so its content is uploaded.
        string local = Path.Combine(SiteServer.Folder, "..", Guid.NewGuid().ToString("N") + ".txt");
        File.WriteAllText(local, "first");
        IECSchema schema = Schema(c);
        ECQuery libraries = QueryHelper.CreateQuery(schema, "DocumentLibrary");
        libraries.SelectClause.SelectAllProperties = true;
        IECInstance document = schema.GetClass("Document").CreateInstance();
        FileBackedDescriptor.SetIn(document, new FileBackedDescriptor(Path.GetFullPath(local)));
        document.GetRelationshipInstances().Add((IECRelationshipClass)schema.GetClass("DocumentParent"), RelatedInstanceDirection.Backward,
            PersistenceServiceFactory.GetService().ExecuteQuery(c, libraries)[0], "p");
        ChangeSet insert = new ChangeSet();
        insert.Add(document);
        BatchExecutionController<IECInstance> controller = new BatchExecutionController<IECInstance>();
        PersistenceServiceFactory.GetService().CommitChangeSet(c, insert, null, WriteModifiers.RequireResourceManagement, null, null, controller, null);
        Assert.IsNull(controller.Results.Single().Error);
        string onServer = Path.Combine(SiteServer.Folder, "Shared Documents", Path.GetFileName(local));
        Assert.AreEqual("first", File.ReadAllText(onServer));

        Assert.IsNull(Run(c, document, new ObtainLockOperation()).Single().Error);
        // The lock shows up in the site's site.xml as a checkout by the test user.
        StringAssert.Contains("checkoutUser=\"DEMO\\alice\"", File.ReadAllText(Path.Combine(SiteServer.Folder, ".site", "site.xml")));
        IECInstance loaded = Document(c, Path.GetFileName(local));
        ChangeSet update = new ChangeSet();
        update.BeginEdit(loaded);
        loaded["Title"].StringValue = "Renamed";
        controller = new BatchExecutionController<IECInstance>();
        // The title change is committed along with a ManageLockOperation. Releasing with promotion
        // then checks the document in, after which the title is kept, the version reads 1.1 and
        // the user no longer holds the lock.
        PersistenceServiceFactory.GetService().CommitChangeSet(c, update, null, WriteModifiers.None, null, new ECOperation[] { new ManageLockOperation() }, controller, null);
        Assert.IsNull(controller.Results.Single().Error);
        Assert.IsNull(Run(c, document, new ManageLockOperation { ReleaseLock = true, PromotePrivateWorkingCopy = true }).Single().Error);
        loaded = Document(c, Path.GetFileName(local));
        Assert.AreEqual("Renamed", loaded["Title"].StringValue);
        Assert.AreEqual("1.1", loaded["_UIVersionString"].StringValue);
        Assert.IsFalse(LockDescriptor.GetFrom(loaded.ExtendedData).ActiveUserHoldsLock);

        // Retrieving the backing file gives back the uploaded content, and the delete removes the
        // file from the server folder.
        Assert.IsNull(Run(c, document, new RetrieveBackingFileOperation()).Single().Error);
        Assert.AreEqual("first", File.ReadAllText(new FileResourceManager(c).GetFileLocation(loaded)));
        Assert.IsNull(Run(c, document, new DeleteOperation()).Single().Error);
        Assert.IsFalse(File.Exists(onServer));
    }
}
