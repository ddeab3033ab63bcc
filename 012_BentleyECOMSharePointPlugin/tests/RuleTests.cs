/*
 * Checks how the plugin turns where-criteria into CAML, how it trims and splits site URLs into
 * monikers, how it derives document version numbers, and how check-out error codes become
 * exceptions. The first three tests need only the schema file read by LocalSchema and the
 * connection built by Offline. The check-out test runs against the site server that SiteServer
 * starts before any test, through the JobTests helpers. Each call to LocalSchema reads the schema
 * file again, so no test shares a schema object with another.
 */
using System.IO;
using System.Linq;
using System.Xml;
using Bentley.Collections;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.FileSystemResource;
using Bentley.EC.Persistence.Operations;
using Bentley.EC.Persistence.Query;
using Bentley.EC.Presentation.Navigation;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;
using Bentley.ECOM.SharePointPlugin;
using Bentley.ECSystem.Repository;
using Bentley.ECSystem.Session;
using NUnit.Framework;

[TestFixture]
public class RuleTests
{
    private static IECSchema LocalSchema()
    {
        // The schema file is looked up next to the test assembly; both using blocks close the
        // reader and the stream once Deserialize has returned the schema.
        using (FileStream s = File.OpenRead(Path.Combine(TestContext.CurrentContext.TestDirectory, "Bentley_SP.01.00.ecschema.xml")))
        using (ECSchemaXmlStreamReader reader = new ECSchemaXmlStreamReader(s))
            return reader.Deserialize();
    }

    private static RepositoryConnection Offline()
    {
        // The site URL ends in "/sites/demo", and the moniker test relies on that prefix: a
        // RelativeUrl is whatever follows it, for example "Shared Documents/Drawings".
        return new RepositoryConnection(SessionManager.CreateSession(), new RepositoryIdentifier(SPConstants.PLUGINID, "http://127.0.0.1:1/sites/demo", "demo", null, null), null, null);
    }

    private static string Caml(SPBaseClass item, WhereCriteria where)
    {
        XmlDocument doc = new XmlDocument();
        // The condition is built under a fresh Query element, but the node that comes back is the
        // condition itself, so the expected strings begin with the outer operator and not with
        // Query.
        return item.ParseWhereClauseToCAML(where, doc.AppendChild(doc.CreateElement("Query"))).OuterXml;
    }

    [Test]
    public void WhereCriteriaBecomeCamlJoinedLeftToRight()
    {
        IECClass document = LocalSchema().GetClass("Document");
        // Query must be set as well as ForClass, because the instance-id case writes the list part
        // of the id into Query.ExtendedData.
        SPDocument item = new SPDocument { ForClass = document, Query = new ECQuery(document) };
        WhereCriteria where = new WhereCriteria();
        where.Add(new PropertyExpression(RelationalOperator.EQ, document["FileDirRef"], "sites/demo/Shared Documents"));
        where.Add(new PropertyExpression(RelationalOperator.GreaterThan, document["ID"], 2));
        where.SetLogicalOperatorBefore(1, LogicalOperator.Or);
        where.Add(new PropertyExpression(RelationalOperator.Contains, document["Title"], "plan"));
        // Every value is written with Type Text, the number 2 included.
        Assert.AreEqual("<And><Or><Eq><FieldRef Name=\"FileDirRef\" /><Value Type=\"Text\">sites/demo/Shared Documents</Value></Eq>" +
            "<Gt><FieldRef Name=\"ID\" /><Value Type=\"Text\">2</Value></Gt></Or><Contains><FieldRef Name=\"Title\" /><Value Type=\"Text\">plan</Value></Contains></And>", Caml(item, where));

        WhereCriteria byValues = new WhereCriteria();
        // An expression with no operator and an array of values turns into an Or of one Eq per
        // value, here ID 1 or ID 2.
        byValues.Add(new Expression(RelationalOperator.None, "ID", new[] { "1", "2" }));
        Assert.AreEqual("<Or><Eq><FieldRef Name=\"ID\" /><Value Type=\"Text\">1</Value></Eq><Eq><FieldRef Name=\"ID\" /><Value Type=\"Text\">2</Value></Eq></Or>", Caml(item, byValues));

        WhereCriteria byId = new WhereCriteria();
        // The instance id "{L}:7" is split at the colon; the part after it becomes an Eq on ID
        // with value 7.
        byId.Add(new ECInstanceIdExpression("{L}:7"));
        Assert.AreEqual("<Eq><FieldRef Name=\"ID\" /><Value Type=\"Text\">7</Value></Eq>", Caml(item, byId));
        // The part before the colon is kept, as a one-element collection, under the
        // document-library list key of the query's extended data.
        CollectionAssert.AreEqual(new[] { "{L}" }, (System.Collections.IEnumerable)item.Query.ExtendedData[SPConstants.EXT_DATA_DOCLIB_LIST]);
    }

    [Test]
    public void MonikersNeverEndInASlash()
    {
        RepositoryConnection c = Offline();
        // A folder URL ending in a slash gives a moniker whose text drops that slash.
        Moniker folder = new Moniker("http://127.0.0.1:1/sites/demo/Shared Documents/Drawings/", c);
        Assert.AreEqual("http://127.0.0.1:1/sites/demo/Shared Documents/Drawings", folder.ToString());
        Assert.AreEqual("Shared Documents/Drawings", folder.RelativeUrl);
        // A library URL with a trailing slash is still recognised as a document library.
        Assert.IsTrue(new Moniker("http://127.0.0.1:1/sites/demo/Shared Documents/", c).IsDocumentLibrary());
        IECClass document = LocalSchema().GetClass("Document");
        // The file URL ends in a slash on purpose; the right side of the resulting expression is
        // the path relative to the server, with no leading or trailing slash.
        WhereCriteria fileRef = new SPDocument { ForClass = document }.GetPropertyExpressionFromMoniker(null, new MonikerExpression("http://127.0.0.1:1/sites/demo/Shared Documents/plan.txt/"));
        Assert.AreEqual("sites/demo/Shared Documents/plan.txt", ((Expression)fileRef[0]).RightSideString);
        // Two monikers give two criteria, and the assertion below shows they are joined by Or
        // rather than by And.
        WhereCriteria lists = new SPList { ForClass = LocalSchema().GetClass("List") }.GetPropertyExpressionFromMoniker(null,
            new MonikerExpression("http://127.0.0.1:1/sites/demo/A/Forms/AllItems.aspx", "http://127.0.0.1:1/sites/demo/B/Forms/AllItems.aspx"));
        Assert.AreEqual(LogicalOperator.Or, lists.GetLogicalOperatorBefore(1));
    }

    [Test]
    public void DocumentVersionGivesTheNextMajorAndMinorVersions()
    {
        IECInstance document = LocalSchema().GetClass("Document").CreateInstance();
        document.InstanceId = "{L}:3";
        document["FileLeafRef"].StringValue = "plan.txt";
        document["_UIVersionString"].StringValue = "2.34";
        // Only the instance id, the file name and the UI version string are filled in, which is
        // enough to build the node.
        NavNode node = new SharePointNavigationProvider().CreateDocumentNodeFromInstance(document, Offline());
        // With "2.34" the major version is increased to 3 and the minor part reset, giving "3.0";
        // the minor version keeps 2 and increases 34 to 35, giving "2.35".
        Assert.AreEqual("3.0", node.ExtendedData["MajorDocumentVersion"]);
        Assert.AreEqual("2.35", node.ExtendedData["MinorDocumentVersion"]);
    }

    [Test]
    public void CheckOutErrorCodesBecomeTheirExceptions()
    {
        RepositoryConnection alice = JobTests.Connect("alice", "secret");
        // Another user with write rights checks out plan.txt first, so the next attempt by the
        // first user meets an existing lock.
        Assert.IsNull(JobTests.Run(JobTests.Connect("bob", "pw"), JobTests.Document(alice, "plan.txt"), new ObtainLockOperation()).Single().Error);
        ExecutionError taken = JobTests.Run(alice, JobTests.Document(alice, "plan.txt"), new ObtainLockOperation()).Single().Error;
        Assert.IsInstanceOf<InstanceAlreadyLockedException>(taken.Exception);
        // The exception message names the login of the user who holds the lock.
        StringAssert.Contains("DEMO\\bob", taken.Exception.Message);

        IECInstance section = JobTests.Document(alice, "section.txt");
        Assert.IsNull(JobTests.Run(alice, section, new ObtainLockOperation()).Single().Error);
        Assert.IsNull(JobTests.Run(alice, section, new ObtainLockOperation()).Single().Error, "checking out again what one holds is no error");
        // The document is loaded again so that its lock descriptor reflects the state stored after
        // the two check-outs.
        Assert.IsTrue(LockDescriptor.GetFrom(JobTests.Document(alice, "section.txt").ExtendedData).ActiveUserHoldsLock);

        // This login has canWrite false in the site file that SiteServer writes, so the server
        // refuses the check-out as a privilege error.
        Assert.IsInstanceOf<InsufficientPrivilegesException>(JobTests.Run(JobTests.Connect("carol", "pw"), JobTests.Document(alice, "plan.txt"), new ObtainLockOperation()).Single().Error.Exception);

        IECInstance missing = section.ClassDefinition.CreateInstance();
        // The id keeps the part before the colon from section.txt and changes only the item
        // number, so the request goes to the same list for an item that does not exist.
        missing.InstanceId = section.InstanceId.Split(':')[0] + ":999";
        // The file-backed descriptor points at a path that the site folder does not contain.
        FileBackedDescriptor.SetIn(missing, new FileBackedDescriptor("Shared Documents\\missing.txt"));
        BatchExecutionController<IECInstance> controller = new BatchExecutionController<IECInstance>();
        // The operation is run through the persistence service with a container holding this
        // single instance, and the outcome is collected in the controller's Results.
        PersistenceServiceFactory.GetService().ExecuteOperations(alice, new PageableContainer<IECInstance>(alice.Session, 1, -1, new ForwardCursorDataSupplier<IECInstance>(new[] { missing })),
            null, new ECOperation[] { new ObtainLockOperation() }, LoadModifiers.None, WriteModifiers.None, controller, null);
        Assert.IsInstanceOf<LocationNotFoundException>(controller.Results.Single().Error.Exception);
    }
}
