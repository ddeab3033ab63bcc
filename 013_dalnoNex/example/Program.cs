// The caller's part: runs SQL through the DAL on the ODBC connection string given on the command line,
// exports a filled DataSet as XML and its schema and reads them back, builds SQL Server and OLE DB
// connection strings and quotes names and values, then opens the RAL on a SQL Server connection string.
using System;
using System.Collections;
using System.Data;
using System.IO;
using dalnoNex.DAL;
using dalnoNex.IDAL;
using dalnoNex.RAL;

class Program
{
    /// <summary>
    /// Returns 2 when no connection string is given and 0 otherwise; a failure in the final RAL
    /// step is caught and printed, so it still returns 0.
    /// </summary>
    static int Main(string[] args)
    {
        if (args.Length < 1)
        {
            Console.WriteLine("usage: dalnoNexDALExample.exe \"<ODBC connection string>\" [SQL Server host]");
            return 2;
        }

        // 1. SQL through the DAL on ODBC: each call opens its own connection.
        CDALConnection cn = new CDALConnection(Constants.ProviderTypes.ODBC, args[0]);
        IDALProvider db = cn.Provider;
        // The table is dropped first, so each run starts from an empty table and the inserts below
        // do not collide on the primary key.
        db.Execute("DROP TABLE IF EXISTS borehole");
        db.Execute("CREATE TABLE borehole (id integer unsigned PRIMARY KEY, name varchar(40), depth float, drilled date)");
        string[] names = { "id", "name", "depth", "drilled" };
        // The third name uses typographic apostrophes rather than the ASCII one, and it passes
        // through the parameterised insert unchanged.
        object[][] rows = {
            new object[] { 1, "BH-1", 12.5, new DateTime(2024, 3, 1) },
            new object[] { 2, "BH-2", 7.25, new DateTime(2024, 3, 4) },
            new object[] { 3, "O’Neil’s pit", 3.0, new DateTime(2024, 3, 9) } };
        foreach (object[] row in rows)
        {
            // ExecuteWP takes the value array by ref, and a foreach iteration variable cannot be
            // passed by ref, so each row is copied into a local first.
            object[] values = row;
            // The four ? placeholders are filled by position from values, in the order given by
            // names.
            db.ExecuteWP("INSERT INTO borehole (id, name, depth, drilled) VALUES (?, ?, ?, ?)", ref names, ref values);
        }
        DataTable table = db.DataTableFill("SELECT id, name, depth FROM borehole ORDER BY id");
        // When the fill supplies no primary key, "-" is printed in place of a key column name.
        Console.WriteLine("DataTable: {0} rows, key {1}", table.Rows.Count, table.PrimaryKey.Length > 0 ? table.PrimaryKey[0].ColumnName : "-");
        foreach (DataRow r in table.Rows)
            Console.WriteLine("  {0} {1} {2}", r[0], r[1], r[2]);
        DataSet set = db.DataSetFill("SELECT id, name, depth FROM borehole ORDER BY id");
        Console.WriteLine("DataSet: {0} table(s), {1} rows", set.Tables.Count, set.Tables[0].Rows.Count);
        Console.WriteLine("SqlCmdI id of BH-2: {0}", db.SqlCmdI("SELECT id FROM borehole WHERE name = 'BH-2'"));
        Console.WriteLine("SqlCmdS name of 2: {0}", db.SqlCmdS("SELECT name FROM borehole WHERE id = 2"));
        Console.WriteLine("SqlCmdDT last drilled: {0:yyyy-MM-dd}", db.SqlCmdDT("SELECT MAX(drilled) FROM borehole"));
        // SqlCmdA returns a list whose ToArray(typeof(string)) yields a string array, which
        // string.Join needs.
        Console.WriteLine("SqlCmdA names: {0}", string.Join(", ", (string[])db.SqlCmdA("SELECT name FROM borehole ORDER BY id").ToArray(typeof(string))));
        // SqlCmdLE takes the first column as an entry's Name and the second as its ID.
        foreach (CListEntry le in db.SqlCmdLE("SELECT name, id FROM borehole ORDER BY id"))
            Console.WriteLine("SqlCmdLE: {0} = {1}", le.Name, le.ID);
        // SqlCmdSI maps the first column to the second, here each name to its depth cast to an
        // integer.
        foreach (DictionaryEntry e in db.SqlCmdSI("SELECT name, CAST(depth AS integer) FROM borehole"))
            Console.WriteLine("SqlCmdSI: {0} = {1}", e.Key, e.Value);
        // Selecting the name twice gives a dictionary that maps each name to itself.
        foreach (DictionaryEntry e in db.SqlCmdSS("SELECT name, name FROM borehole"))
            Console.WriteLine("SqlCmdSS: {0} = {1}", e.Key, e.Value);

        // The table holds the single row with id 2, and dr is that row; the real table name is set
        // before UpdateRow, as the tests also do.
        CDALDataTable dt = new CDALDataTable(cn, "SELECT id, name, depth FROM borehole WHERE id = 2");
        dt.dt.TableName = "borehole";
        dt.dr["depth"] = 9.75;
        dt.UpdateRow(dt.dr);
        // The new depth is read back through a separate call to show that UpdateRow wrote it to
        // the database.
        Console.WriteLine("UpdateRow: depth of 2 now {0}", db.SqlCmdS("SELECT depth FROM borehole WHERE id = 2"));

        // 2. The filled DataSet as XML and its schema, and read back.
        CDALDataSet ds = new CDALDataSet(cn, "SELECT id, name, depth FROM borehole ORDER BY id");
        // Both files go into the temporary directory and are overwritten on each run.
        string xmlFile = Path.Combine(Path.GetTempPath(), "borehole.xml");
        string xsdFile = Path.Combine(Path.GetTempPath(), "borehole.xsd");
        ds.ToXml().Save(xmlFile);
        ds.SchemaToXml().Save(xsdFile);
        CRALDataSet rds = new CRALDataSet();
        // The schema and the data are read back through separate calls, and the printed row and
        // column counts confirm the round trip.
        DataSet schema = rds.ReadSchemaFromXML(xsdFile);
        DataSet back = rds.ReadFromXML(xmlFile);
        Console.WriteLine("XML: {0} ({1} rows read back), schema: {2} ({3} columns)", xmlFile, back.Tables[0].Rows.Count, xsdFile, schema.Tables[0].Columns.Count);

        // 3. Connection strings and quoting.
        CRALConnection sql = new CRALConnection();
        sql.ProviderType = Constants.ProviderTypes.SqlServer;
        sql.ServerName = "127.0.0.1"; sql.DatabaseName = "gint";
        // With only the server and database set, the SQL Server form uses integrated security.
        Console.WriteLine("SQL Server: {0}", sql.ConnectStringNet());
        Console.WriteLine("SQL Server, master: {0}", sql.ConnectStringNet1("127.0.0.1"));
        // This form puts the user id and password in place of integrated security.
        Console.WriteLine("SQL Server, user: {0}", sql.ConnectStringNetUP("127.0.0.1", "gint", "reader", "secret"));
        CRALConnection ole = new CRALConnection();
        ole.ProviderType = Constants.ProviderTypes.OleDb;
        Console.WriteLine("OLE DB: {0}", ole.ConnectStringNet2("127.0.0.1", "gint"));
        // A plain name such as "Point ID" is put in brackets; a name that is already delimited,
        // such as "[dbo].[POINT]", is left as it is.
        Console.WriteLine("ToSqlName: {0} {1}", sql.Provider.ToSqlName("Point ID"), sql.Provider.ToSqlName("[dbo].[POINT]"));
        // Only the ASCII apostrophe is doubled, so "O’Neil's" becomes "'O’Neil''s'".
        Console.WriteLine("ToSqlParam: {0} {1} {2}", sql.Provider.ToSqlParam("O’Neil's"), sql.Provider.ToSqlParam(true), sql.Provider.ToSqlParam(12.5));

        // 4. The RAL on a SQL Server connection string.
        string host = args.Length > 1 ? args[1] : "127.0.0.1";
        // The short connect timeout makes an unreachable host fail within a few seconds instead of
        // waiting for the default timeout.
        string connect = sql.ConnectStringNetUP(host, "gint", "reader", "secret") + ";Connect Timeout=3";
        try
        {
            // The constructor opens the connection, so an unreachable host throws here and is
            // caught below.
            CRALConnection ral = new CRALConnection(Constants.ProviderTypes.SqlServer, connect);
            Console.WriteLine("RAL: {0}, {1}", ral.State, string.Join(", ", ral.Provider.Tables()));
        }
        catch (Exception ex)
        {
            Console.WriteLine("RAL on {0}: {1}", connect, ex.Message);
        }
        return 0;
    }
}
