// Runs the DAL's ODBC path against SQLite (Debian's libsqliteodbc, driver "SQLite3") in a temporary file.
using System;
using System.Data;
using System.Globalization;
using System.IO;
using System.Threading;
using dalnoNex.DAL;
using dalnoNex.IDAL;
using dalnoNex.RAL;
using NUnit.Framework;

[TestFixture]
public class DALTests
{
    /// <summary>
    /// Each test gets its own database file and connection, both set up fresh in CreateTable.
    /// </summary>
    private string _file;
    private CDALConnection _cn;

    [SetUp]
    public void CreateTable()
    {
        // GetTempFileName creates an empty file, and SQLite treats a zero-length file as a new,
        // empty database.
        _file = Path.GetTempFileName();
        _cn = new CDALConnection(Constants.ProviderTypes.ODBC, "Driver=SQLite3;Database=" + _file);
        _cn.Provider.Execute("CREATE TABLE sample (id integer unsigned PRIMARY KEY, name varchar(20), depth float)");
        string[] names = { "id", "name", "depth" };
        // The depths 1.5 and 4.0 are the values that the sum and cast checks below rely on.
        object[] first = { 1, "S-1", 1.5 }, second = { 2, "S-2", 4.0 };
        _cn.Provider.ExecuteWP("INSERT INTO sample (id, name, depth) VALUES (?, ?, ?)", ref names, ref first);
        _cn.Provider.ExecuteWP("INSERT INTO sample (id, name, depth) VALUES (?, ?, ?)", ref names, ref second);
    }

    [TearDown]
    public void DropFile()
    {
        // Only the database file is removed here; the XML test deletes its own files.
        File.Delete(_file);
    }

    [Test]
    public void OdbcRowsInsertedWithParametersAreReadUpdatedAndDeleted()
    {
        CDALDataTable dt = new CDALDataTable(_cn, "SELECT id, name, depth FROM sample WHERE id = 2");
        dt.dt.TableName = "sample";
        dt.dr["name"] = "S-2b";
        // The renamed row is written back, while row 1 must stay unchanged, as the checks below
        // show.
        dt.UpdateRow(dt.dr);

        Assert.AreEqual(2, _cn.Provider.DataTableFill("SELECT * FROM sample").Rows.Count);
        Assert.AreEqual("S-2b", _cn.Provider.SqlCmdS("SELECT name FROM sample WHERE id = 2"));
        Assert.AreEqual("S-1", _cn.Provider.SqlCmdS("SELECT name FROM sample WHERE id = 1"));

        // DeleteRow removes the row from the loaded table, leaving a record count of 0, and from
        // the database, leaving one of the two rows.
        dt.DeleteRow(dt.dr);
        Assert.AreEqual(0, dt.RecordCount);
        // SqlCmdS returns the count as text, so it is compared with "1".
        Assert.AreEqual("1", _cn.Provider.SqlCmdS("SELECT COUNT(*) FROM sample"));
    }

    [Test]
    public void OdbcListsAndScalars()
    {
        var entries = _cn.Provider.SqlCmdLE("SELECT name, id FROM sample ORDER BY id");
        Assert.AreEqual("S-1", ((CListEntry)entries[0]).Name);
        Assert.AreEqual("S-2", ((CListEntry)entries[1]).Name);
        Assert.AreEqual(2, _cn.Provider.SqlCmdI("SELECT id FROM sample WHERE name = 'S-2'"));
        // A NULL scalar comes back as 0 from SqlCmdI.
        Assert.AreEqual(0, _cn.Provider.SqlCmdI("SELECT NULL"));
        Assert.AreEqual(2, _cn.Provider.SqlCmdI("SELECT COUNT(*) FROM sample"));
        // The dictionary value is text: depth 4.0 cast to an integer gives "4".
        Assert.AreEqual("4", _cn.Provider.SqlCmdSI("SELECT name, CAST(depth AS integer) FROM sample")["S-2"]);
        // SqlCmdN returns a decimal: 1.5 + 4.0 gives 5.5m.
        Assert.AreEqual(5.5m, _cn.Provider.SqlCmdN("SELECT SUM(depth) FROM sample"));
        Assert.AreEqual(2, ((CListEntry)_cn.Provider.SqlCmdLE("SELECT name, CAST(id AS integer) FROM sample ORDER BY id")[1]).ID);
        // A query with no row gives null from SqlCmdS, not an empty string.
        Assert.IsNull(_cn.Provider.SqlCmdS("SELECT name FROM sample WHERE id = 9"));
    }

    [Test]
    public void OdbcErrorsNameTheFailingCall()
    {
        var ex = Assert.Throws<Exception>(() => _cn.Provider.Execute("INSERT INTO missing VALUES (1)"));
        // The "Error in Execute" prefix appears twice because the error is wrapped twice, and the
        // driver's text that names the missing table is kept.
        StringAssert.StartsWith("Error in Execute : Error in Execute", ex.Message);
        StringAssert.Contains("missing", ex.Message);
    }

    [Test]
    public void DataSetXmlAndSchemaAreReadBack()
    {
        CDALDataSet ds = new CDALDataSet(_cn, "SELECT id, name FROM sample ORDER BY id");
        string xml = _file + ".xml", xsd = _file + ".xsd";
        ds.ToXml().Save(xml);
        ds.SchemaToXml().Save(xsd);

        // Data and schema are read back through separate instances, so neither read depends on the
        // other.
        DataSet back = new CRALDataSet().ReadFromXML(xml);
        DataSet schema = new CRALDataSet().ReadSchemaFromXML(xsd);
        File.Delete(xml); File.Delete(xsd);
        Assert.AreEqual("S-2", back.Tables[0].Rows[1]["name"]);
        Assert.AreEqual(new[] { "id", "name" }, new[] { schema.Tables[0].Columns[0].ColumnName, schema.Tables[0].Columns[1].ColumnName });
    }

    [Test]
    public void ConnectionStringsForSqlServerAndOleDb()
    {
        CRALConnection sql = new CRALConnection();
        sql.ProviderType = Constants.ProviderTypes.SqlServer;
        sql.ServerName = "srv";
        sql.DatabaseName = "db";
        CRALConnection ole = new CRALConnection();
        ole.ProviderType = Constants.ProviderTypes.OleDb;

        Assert.AreEqual("data source=srv;initial catalog=db;integrated security=SSPI;", sql.ConnectStringNet());
        Assert.AreEqual("data source=srv;initial catalog=db;User Id=u;Password=p", sql.ConnectStringNetUP("srv", "db", "u", "p"));
        // For OLE DB, the single-server form uses integrated security, sets persist security info
        // to False and chooses the master catalog.
        Assert.AreEqual("integrated security=SSPI;persist security info=False;data source=srv;initial catalog=master;", ole.ConnectStringNet1("srv"));
    }

    [Test]
    public void RalOnSqlServerReachesSqlClient()
    {
        // Port 1 on loopback with a 2 second timeout makes the connection fail quickly; the
        // message must come from the client and not from an unsupported-provider error.
        var ex = Assert.Throws<Exception>(() => new CRALConnection(Constants.ProviderTypes.SqlServer, "data source=127.0.0.1,1;initial catalog=db;User Id=u;Password=p;Connect Timeout=2"));
        StringAssert.DoesNotContain("not supported", ex.Message);
    }

    [Test]
    public void NamesAreBracketedUnlessAlreadyDelimited()
    {
        IRALProvider p = new CRALSqlServer();
        Assert.AreEqual("[Point ID]", p.ToSqlName("Point ID"));
        // A closing bracket inside the name is doubled before the name is bracketed.
        Assert.AreEqual("[a]]b]", p.ToSqlName("a]b"));
        // A name made of bracketed parts joined by dots counts as already delimited and is left
        // unchanged.
        Assert.AreEqual("[a].[b]", p.ToSqlName("[a].[b]"));
        // A lone opening bracket does not count as a delimiter, so the name is bracketed and the
        // inner bracket is kept.
        Assert.AreEqual("[[a]", p.ToSqlName("[a"));
    }

    [Test]
    public void StringValuesDoubleApostrophesOnly()
    {
        IRALProvider p = new CRALSqlServer();
        // The typographic apostrophe stays as it is; only the ASCII one is doubled.
        Assert.AreEqual("'O’Neil''s'", p.ToSqlParam("O’Neil's"));
        Assert.AreEqual("'it''s'", p.ToSqlParam("it's", Constants.DataTypeEnum.dbText));
        Assert.AreEqual("'it''s'", DALLib.ToSqlParam("it's"));
    }

    [Test]
    public void DatesAndNulls()
    {
        // The culture is saved here and restored in finally, so a failed assertion cannot leave a
        // changed culture behind for other tests.
        CultureInfo culture = Thread.CurrentThread.CurrentCulture;
        Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
        try
        {
            IRALProvider p = new CRALSqlServer();
            DateTime day = new DateTime(2024, 3, 1, 14, 30, 0);
            Assert.AreEqual("'3/1/2024 2:30:00 PM'", p.ToSqlParam(day));
            // DateTime.MinValue, an empty string given as a date, and a null given as a number all
            // become NULL, while a null with no type becomes an empty string literal.
            Assert.AreEqual("NULL", p.ToSqlParam(DateTime.MinValue));
            Assert.AreEqual("NULL", p.ToSqlParam("", Constants.DataTypeEnum.dbDate));
            Assert.AreEqual("NULL", p.ToSqlParam(null, Constants.DataTypeEnum.dbLong));
            Assert.AreEqual("''", p.ToSqlParam(null));
            // DALLib wraps dates in # rather than in apostrophes.
            Assert.AreEqual("#3/1/2024 2:30:00 PM#", DALLib.ToSqlParam(day));
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            // Under de-DE both forms give the same month/day text as under en-US, so neither
            // follows the current culture.
            Assert.AreEqual("#3/1/2024 2:30:00 PM#", DALLib.ToSqlParam(day));
            Assert.AreEqual("'3/1/2024 2:30:00 PM'", p.ToSqlParam(day));
            Assert.AreEqual("NULL", p.ToSqlParam(DateTime.MinValue));
        }
        finally
        {
            Thread.CurrentThread.CurrentCulture = culture;
        }
    }
}
