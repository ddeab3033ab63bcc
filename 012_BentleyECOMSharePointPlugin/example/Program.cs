using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.FileSystemResource;
using Bentley.EC.Persistence.Operations;
using Bentley.EC.Persistence.Query;
using Bentley.EC.Plugin;
using Bentley.EC.Presentation;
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

/// <summary>
/// The EC framework's part for the document-library plug-in:
///   connect  URL USER PASSWORD DOMAIN        Open a connection (the licence check refuses it)
///   browse   URL USER PASSWORD DOMAIN        query, navigate, views, content rows and icons behind the licence check
///   document URL USER PASSWORD DOMAIN FILE   insert FILE, check it out, update its title, check it in, retrieve it
///   delete   URL USER PASSWORD DOMAIN NAME   delete the documents named NAME
///   docicons URL USER PASSWORD DOMAIN        the server's document-icon map (018)
/// </summary>
public static class Program
{
    public static int Main(string[] args)
    {
        if (args.Length < 5)
        {
            Console.Error.WriteLine("usage: SharePointPluginExample.exe connect|browse|document|delete|docicons URL USER PASSWORD DOMAIN [FILE]");
            return 2;
        }
        string url = args[1], user = args[2], password = args[3], domain = args[4];
        if (args[0] == "docicons")
        {
            Bentley.WSSRPC.WSSRPC rpc = new Bentley.WSSRPC.WSSRPC { Credentials = new NetworkCredential(user, password, domain) };
            Console.WriteLine(rpc.GetDocIconFile(url).DocumentElement.OuterXml);
            return 0;
        }

        ExtensionManager.LoadPlugin(typeof(SPPersistence).Assembly);
        ECSession session = SessionManager.CreateSession();
        RepositoryConnectionProvider provider = ExtensionManager.GetExtensions<RepositoryConnectionProvider>().First();
        try
        {
            provider.Open(session, url, HostConnection.Credentials(user, password, domain), null);
            Console.WriteLine("Open: connected");
        }
        catch (FailedToOpenException e)
        {
            Console.WriteLine("Open refused: " + e.Message);
        }
        if (args[0] == "connect")
            return 0;

        RepositoryConnection connection = HostConnection.BehindLicenceCheck(session, url, user, password, domain);
        if (args[0] == "browse")
            Browse(connection);
        else if (args[0] == "document")
            Document(connection, args[5]);
        else if (args[0] == "delete")
            Delete(connection, args[5]);
        return 0;
    }

    private static IECSchema Schema(RepositoryConnection connection)
    {
        return Bentley.ECObjects.ECObjects.LocateSchema("Bentley_SP", 1, 0, SchemaMatchType.Latest, null, PersistenceServiceFactory.GetService().GetSchemaContext(connection));
    }

    private static void Browse(RepositoryConnection connection)
    {
        PersistenceService service = PersistenceServiceFactory.GetService();
        ECQuery libraries = QueryHelper.CreateQuery(Schema(connection), "DocumentLibrary");
        libraries.SelectClause.SelectAllProperties = true;
        foreach (IECInstance library in service.ExecuteQuery(connection, libraries).ElementsInAllPages)
            Console.WriteLine("Library {0} ({1} items)", library["Title"].StringValue, library["ItemCount"].IntValue);

        NavigationProvider navigation = ExtensionManager.GetExtensions<NavigationProvider>().First();
        ViewProvider views = ExtensionManager.GetExtensions<ViewProvider>().First();
        ContentProvider content = ExtensionManager.GetExtensions<ContentProvider>().First();
        ImageProvider images = ExtensionManager.GetExtensions<ImageProvider>().First();
        foreach (NavNode library in navigation.GetRootNodes(connection, null).ElementsInAllPages)
        {
            Console.WriteLine("Node {0}", library.Label);
            foreach (NavNode child in navigation.GetChildren(connection, library, -1, null).ElementsInAllPages)
                Console.WriteLine("  {0} {1}  {2}", child.Key.ClassName, child.Label, child.ExtendedData[SPConstants.MONIKER]);

            ECView view = new ECView();
            views.GetView(connection, view, library, null, null);
            Console.WriteLine("View {0}: {1}", view.Label, string.Join(", ", view.ContentGroups[0].FieldDisplayInfos.Where(f => f.Visible).Select(f => f.Label)));
            List<ContentProviderPageableContainer> rows = new List<ContentProviderPageableContainer>();
            content.GetContents(connection, rows, view.ContentGroups[0], library, -1, null);
            DataSet data = new DataSet();
            foreach (ContentProviderPageableContainer container in rows)
                container.ToDataSet(data);
            foreach (DataTable table in data.Tables)
                foreach (DataRow row in table.Rows)
                    Console.WriteLine("  Row {0} | {1} | {2}", row["FileLeafRef"], row["Modified"], row["DocIcon"]);
        }

        foreach (ImageKey key in new[] { new ImageKey("docicon", "txt|0"), new ImageKey("spicon", "FolderClosed"), new ImageKey(SPConstants.IMAGE_CLASS_TYPE, "Folder") })
        {
            ECImage image = images.GetImage(connection, key, null);
            Console.WriteLine("Icon {0}: {1} {2}x{3}", key, image.SuggestedFileName, image.Image.Width, image.Image.Height);
        }
    }

    private static QueryResults Load(RepositoryConnection connection, IECInstance instance)
    {
        ECQuery query = QueryHelper.CreateQueryForInstanceId(instance);
        query.SelectClause.SelectAllProperties = true;
        return PersistenceServiceFactory.GetService().ExecuteQuery(connection, query, -1, LoadModifiers.LoadLockDescriptors);
    }

    private static void Run(RepositoryConnection connection, IECInstance instance, string what, params ECOperation[] operations)
    {
        BatchExecutionController<IECInstance> controller = new BatchExecutionController<IECInstance>();
        using (QueryResults results = Load(connection, instance))
            PersistenceServiceFactory.GetService().ExecuteOperations(connection, results, what, operations, LoadModifiers.None, WriteModifiers.None, controller, null);
        Report(what, controller);
    }

    private static void Report(string what, BatchExecutionController<IECInstance> controller)
    {
        foreach (ExecutionResult<IECInstance> result in controller.Results)
        {
            Console.WriteLine("{0}: {1}", what, result.Error == null ? "done, " + result.Element.InstanceId : "failed, " + result.Error.Exception.Message);
            if (result.Error != null)
                throw new OperationCanceledException(what + " failed");
        }
    }

    private static void Document(RepositoryConnection connection, string file)
    {
        PersistenceService service = PersistenceServiceFactory.GetService();
        IECSchema schema = Schema(connection);
        ECQuery libraries = QueryHelper.CreateQuery(schema, "DocumentLibrary");
        libraries.SelectClause.SelectAllProperties = true;
        IECInstance library = service.ExecuteQuery(connection, libraries)[0];

        IECInstance document = schema.GetClass("Document").CreateInstance();
        document["Title"].StringValue = Path.GetFileNameWithoutExtension(file);
        FileBackedDescriptor.SetIn(document, new FileBackedDescriptor(Path.GetFullPath(file)));
        document.GetRelationshipInstances().Add((IECRelationshipClass)schema.GetClass("DocumentParent"), RelatedInstanceDirection.Backward, library, "parent");
        ChangeSet insert = new ChangeSet();
        insert.Add(document);
        BatchExecutionController<IECInstance> controller = new BatchExecutionController<IECInstance>();
        service.CommitChangeSet(connection, insert, "inserted", WriteModifiers.RequireResourceManagement, null, null, controller, null);
        Report("Insert into " + library["Title"].StringValue, controller);

        Run(connection, document, "Check out", new ObtainLockOperation());

        IECInstance loaded = Load(connection, document)[0];
        ChangeSet update = new ChangeSet();
        update.BeginEdit(loaded);
        loaded["Title"].StringValue = "Updated " + loaded["Title"].StringValue;
        controller = new BatchExecutionController<IECInstance>();
        service.CommitChangeSet(connection, update, "title", WriteModifiers.None, null, new ECOperation[] { new ManageLockOperation() }, controller, null);
        Report("Update title", controller);

        Run(connection, document, "Check in", new ManageLockOperation { ReleaseLock = true, PromotePrivateWorkingCopy = true });
        Run(connection, document, "Retrieve", new RetrieveBackingFileOperation());
        IECInstance retrieved = Load(connection, document)[0];
        Console.WriteLine("Working copy: {0}; version {1}, title \"{2}\"", new FileResourceManager(connection).GetFileLocation(retrieved),
            retrieved["_UIVersionString"].StringValue, retrieved["Title"].StringValue);
    }

    private static void Delete(RepositoryConnection connection, string name)
    {
        ECQuery query = QueryHelper.CreateQuery(Schema(connection), "Document");
        QueryHelper.WherePropertyExpressions(query, "FileLeafRef", RelationalOperator.EQ, name);
        query.SelectClause.SelectAllProperties = true;
        foreach (IECInstance document in PersistenceServiceFactory.GetService().ExecuteQuery(connection, query).ElementsInAllPages)
            Run(connection, document, "Delete " + document["FileRef"].StringValue, new DeleteOperation());
    }
}
