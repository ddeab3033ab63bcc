/*
 * Connects ArcMap to gINT project data. It builds or rebuilds an XY event layer over the gINT_GIS
 * table, from either an Access file or an enterprise SQL Server database, forces a shared gINT
 * renderer onto that layer, and answers project and borehole queries against it. Nearly every
 * query method finds the layer through GetGINTGeoFeatureLayer, which picks the first map layer
 * whose name starts with "gINT", so the names AddXYEventLayer assigns are what tie the pieces
 * together. The selection lives in the static SelectedFeatures table, keyed by ObjectID, and
 * CurrentBoreholeOID falls back to it, so the project and borehole getters all resolve through
 * that OID. The list builders return flat strings joined with "\0", "," and "|" separators.
 */
using System.Collections;
using System.Windows.Forms;

using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.DataSourcesOleDB;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Controls;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.LocationUI;
using System.Data.OleDb;
using System.Data.SqlClient;
using System;

namespace gINTArcGISToolbar
{
    /// <summary>
    /// All members are static, so the selection table, the renderer and the drawing flag are shared
    /// state seen by every caller.
    /// </summary>
    class ArcGISUtilities
    {
        /// <summary>
        /// Holds the current selection as boxed int ObjectID keys mapped to IFeature values; the
        /// query methods cast each key to int and the zoom code reads X and Y from each value, so
        /// entries of any other type would throw.
        /// </summary>
        public static Hashtable SelectedFeatures = new Hashtable();
        public static IFeatureLayer BaselineLayer = null;
        /// <summary>
        /// The single gINTRenderer instance, created on first use by
        /// EnsureProperRendererOnGINTLayer and assigned to the gINT layer each time that method
        /// runs.
        /// </summary>
        public static IFeatureRenderer Renderer = null;
        /// <summary>
        /// True only while EnsureProperRendererOnGINTLayer assigns the renderer and draws; its
        /// finally block resets the flag to false even when drawing fails.
        /// </summary>
        public static bool RendererDraw = false;
        /// <summary>
        /// Name-prefix test used to locate the gINT layer: "gINT GIS Data" from Access and the
        /// "gINT:" and "gINT;" enterprise names all pass, as would any other layer whose name
        /// begins with gINT.
        /// </summary>
        public static bool IsGintLayerFnB(ILayer layer)
        {
            return (layer.Name.StartsWith("gINT"));
        }

        /// <summary>
        /// Enterprise layers carry their connection in the name: ':'-separated for integrated
        /// login, and ';'-separated with user and encrypted password. The prefix alone therefore
        /// tells the two enterprise forms apart from the Access layer; a null layer throws on Name.
        /// </summary>
        public static bool IsGintEnterpriseLayerFnB(ILayer layer)
        {
            return (layer.Name.StartsWith("gINT:") || layer.Name.StartsWith("gINT;"));
        }

        /// <summary>
        /// Any failure counts as not enterprise: with no gINT layer the lookup returns null and
        /// reading Name throws, and a first gINT layer that is not an IGeoFeatureLayer throws on
        /// the cast; both land in the catch.
        /// </summary>
        public static bool IsGintEnterpriseDatabase()
        {
            try
            {
                // Only the first gINT layer in map order is tested, so a second gINT layer of a
                // different kind does not change the answer.
                return IsGintEnterpriseLayerFnB(GetGINTGeoFeatureLayer());
            }
            catch (System.Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Rebuilds an existing gINT layer and returns true, or returns false when the map has no
        /// gINT layer. An enterprise layer that already has an OID field is left untouched but
        /// still yields true.
        /// </summary>
        public static bool RefreshGintGeoFeatureLayer()
        {
            IGeoFeatureLayer gintLayer;
            // Same first-match lookup as the query methods, so the layer refreshed here is the one
            // they will read.
            gintLayer = GetGINTGeoFeatureLayer();
            if (gintLayer != null)
            {
                // There is an existing gINT Layer

                if (!IsGintEnterpriseLayerFnB(gintLayer))
                {
                    // Not an Enterprise database, treat as standard path for now
                    gINT.MxDocument.FocusMap.DeleteLayer(gintLayer);
                    // Access-based layers are not repaired but rebuilt from scratch: the projects
                    // are exported again and a fresh layer is added, with the renderer applied
                    // inside ImportProjects.
                    ImportProjects();
                    return true;
                }
                else if (((IXYEventSource)gintLayer.FeatureClass).EventTable.HasOID == false)
                {
                    // Our existing layer is wrong, lacks an OID field; recreate and re-add it.
                    gINT.MxDocument.FocusMap.DeleteLayer(gintLayer);
                    // The old layer's name is passed as the database string, so AddXYEventLayer
                    // parses server, database and credentials back out of it; gintLayer still
                    // references the removed layer, so its Name is readable after DeleteLayer.
                    AddXYEventLayer(gINT.ActiveView, gINT.MxDocument.FocusMap, gintLayer.Name);
                    EnsureProperRendererOnGINTLayer(gINT.ActiveView, gINT.MxDocument.FocusMap);
                }
                // True means a gINT layer existed, whether or not it was rebuilt, and whether or
                // not the rebuild succeeded, because AddXYEventLayer reports its failures in a
                // message box instead of returning them.
                return true;
            }
            return false;
        }

        // gINT exports the projects of gINT.GPJList to its geodatabase; the gINT layer is added over it, with the gINT renderer.
        public static void ImportProjects()
        {
            // The returned path is stored on gINT, and GPJList is passed by ref so the call can
            // change it. With an empty path no layer is added, and the renderer step that follows
            // then finds no gINT layer and its catch absorbs the error.
            gINT.GeoDatabasePath = gINT.Instance().IntegrateProjectsGeoDataFnS(
                ref gINT.GPJList, gINT.CoordTable, gINT.EastField, gINT.NorthField);
            if (gINT.GeoDatabasePath != "")
            {
                AddXYEventLayer(gINT.ActiveView, gINT.MxDocument.FocusMap, gINT.GeoDatabasePath);
            }
            EnsureProperRendererOnGINTLayer(gINT.ActiveView, gINT.MxDocument.FocusMap);
        }

        /// <summary>
        /// Builds the gINT XY event layer and adds it to FocusMap, with GeoDatabase choosing the
        /// source. "gINT:server:db" means integrated login,
        /// "gINT;server;db;user;encrypted-password" means SQL login, an empty string prompts for a
        /// new enterprise database, and anything else is taken as an Access file path. Failures
        /// after the prompts are shown in a message box rather than thrown, and cancelling a prompt
        /// returns without any message.
        /// </summary>
        public static void AddXYEventLayer(IActiveView ActiveView,
                IMap FocusMap, string GeoDatabase)
        {
            String sGeoPath = "";

            // These are used for enterprise connections
            String entAuthenticationType = "";
            String layerAuthType = "";
            String providerType = "";
            String entServer = "";
            // Starts as the raw argument so the error message in the catch names the Access file
            // when no enterprise details replace it.
            String entDatabase = GeoDatabase;
            String entUserName = "";
            String entPassword = "";
            String entConnStr = "";
            bool isEnterpriseConn = false;

            OLEDBWorkspaceFactory wsFact = null;

            try
            {
                if (GeoDatabase.StartsWith("gINT:") || GeoDatabase.StartsWith("gINT;"))
                {
                    // This is an enterprise database, parse out the connection
                    if (gINT.isEnterpriseDatabase)
                    {
                        // Default to values we were previously using if there
                        // is additional information requested.
                        entServer = gINT.sEntServer;
                        entDatabase = gINT.sEntDatabase;
                        entAuthenticationType = gINT.sEntAuthenticationType;
                        entUserName = gINT.sEntUserName;
                        entPassword = gINT.sEntPassword;
                        providerType = gINT.sEntProviderType;
                        entConnStr = gINT.sEntConnStr;
                        // Cached version of our ADO connection string
                        // we use this from the ADO layer - gINTExplorer
                        sGeoPath = gINT.sOLEDBConnStr;
                        // The cached OLE DB string is kept only if the check below finds the
                        // layer's auth type, server and database equal to the cached ones;
                        // otherwise it is rebuilt after the prompt.
                        isEnterpriseConn = gINT.isEnterpriseDatabase;
                    }

                    // Split layout: [0] is "gINT", [1] the server and [2] the database, and the
                    // ';' form adds [3] the user name and [4] the encrypted password, which is
                    // decrypted before any use.
                    String[] connectParts = null;
                    if (GeoDatabase.StartsWith("gINT:"))
                    {
                        // Layer auth type "2" pairs with the integrated-security connection string
                        // built below, and "1" with the user-and-password form.
                        layerAuthType = "2";
                        connectParts = GeoDatabase.Split(":".ToCharArray());
                    }
                    else if (GeoDatabase.StartsWith("gINT;"))
                    {
                        layerAuthType = "1";
                        connectParts = GeoDatabase.Split(";".ToCharArray());
                        entUserName = connectParts[3];
                        entPassword = gINT.DecryptString(connectParts[4]);
                    }

                    // When no enterprise connection was cached, the cached auth type is empty, so
                    // this condition is true and the user is always prompted. Example: a cached
                    // "2"/srvA/dbX against a layer named gINT:srvA:dbY differs in the database, so
                    // the prompt opens with srvA and dbY filled in.
                    if (entAuthenticationType.CompareTo(layerAuthType) != 0
                        || entServer.CompareTo(connectParts[1]) != 0 ||
                        entDatabase.CompareTo(connectParts[2]) != 0)
                    {
                        // Connection information is objectionably different on the cached connection
                        entServer = connectParts[1];
                        entDatabase = connectParts[2];
                        isEnterpriseConn = true;

                        // The user can edit every value, and a false return cancels the import
                        // with no layer added. Unlike the empty-path branch below, the values
                        // entered here are not written back to the gINT fields.
                        if (!gINT.Instance().PromptUserForEnterpriseDBFnB(
                            ref entServer, ref entDatabase, ref entAuthenticationType,
                            ref entUserName, ref entPassword, ref providerType, ref entConnStr))
                            return;

                        // Auth type "2" gets an SSPI connection string with no credentials; any
                        // other value embeds the user name and password in the string.
                        if(entAuthenticationType == "2")
                        {
                            sGeoPath = ("Provider=SQLOLEDB.1;Integrated Security=SSPI;Persist Security Info=False;"
                            + "Initial Catalog=" + entDatabase + ";Data Source=" + entServer);
                        }
                        else
                        {
                            sGeoPath = "Provider=SQLOLEDB.1;Password=" + entPassword +
                                ";Persist Security Info=True;User ID=" + entUserName + ";Initial Catalog=" + entDatabase +
                                ";Data Source=" + entServer;
                        }
                    }
                }
                else if (GeoDatabase == "")
                {
                    // No geographic coordinate databsae path, prompt the user to create one
                    isEnterpriseConn = true;
                    // No path at all means there is no existing source, so the user is asked for
                    // an enterprise database starting from blank fields.
                    if (!gINT.Instance().PromptUserForEnterpriseDBFnB(
                        ref entServer, ref entDatabase, ref entAuthenticationType,
                        ref entUserName, ref entPassword, ref providerType, ref entConnStr))
                        return;

                    if (entAuthenticationType == "2")
                    {
                        sGeoPath = ("Provider=SQLOLEDB.1;Integrated Security=SSPI;Persist Security Info=False;"
                        + "Initial Catalog=" + entDatabase + ";Data Source=" + entServer);
                    }
                    else
                    {
                        sGeoPath = "Provider=SQLOLEDB.1;Password=" + entPassword +
                            ";Persist Security Info=True;User ID=" + entUserName + ";Initial Catalog=" + entDatabase +
                                ";Data Source=" + entServer;
                    }

                    // Caching the new connection lets a later call with this layer's name skip the
                    // prompt when its auth type, server and database match.
                    gINT.isEnterpriseDatabase = true;
                    gINT.sEntServer = entServer;
                    gINT.sEntDatabase = entDatabase;
                    gINT.sEntAuthenticationType = entAuthenticationType;
                    gINT.sEntUserName = entUserName;
                    gINT.sEntPassword = entPassword;
                    gINT.sEntProviderType = providerType;
                    gINT.sEntConnStr = entConnStr;
                    gINT.sOLEDBConnStr = sGeoPath;
                }
                else
                {
                    // Access case: the file is opened through the Jet OLE DB provider, and
                    // isEnterpriseConn stays false, so the row read below also goes through OLE DB
                    // with this same string.
                    sGeoPath = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" +
                        GeoDatabase + ";Persist Security Info=False";
                }

                // The connection string built above is handed to the ArcGIS OLE DB workspace
                // factory, which exposes gINT_GIS as a table the XY event source can read.
                wsFact = new OLEDBWorkspaceFactoryClass();
                IPropertySet propertySet = new PropertySetClass();
                propertySet.SetProperty("CONNECTSTRING", sGeoPath);

                IFeatureWorkspace ws =
                    (IFeatureWorkspace)wsFact.Open(propertySet, 0);
                ITable table;
                // gINT_GIS must hold numeric X and Y columns; they become the point coordinates of
                // the event layer, and the view name in the error message below refers to this
                // object.
                table = ws.OpenTable("gINT_GIS");
                if (table == null)
                {
                    System.Windows.Forms.MessageBox.Show("The table was not found");
                    return;
                }
                ///////////////////////////////////////////////////////////////
                //add geographic dataset
                IDataset sGeoDataset = table as IDataset;
                IName sGeoDatasetName = sGeoDataset.FullName;

                // Only X and Y are mapped and ZFieldName is empty, so the resulting points are
                // two-dimensional.
                IXYEvent2FieldsProperties pXYEvent2FieldsProperties =
                    new XYEvent2FieldsPropertiesClass();
                pXYEvent2FieldsProperties.XFieldName = "X";
                pXYEvent2FieldsProperties.YFieldName = "Y";
                pXYEvent2FieldsProperties.ZFieldName = "";

                IXYEventSourceName pXYEventSourceName =
                    new XYEventSourceNameClass();
                pXYEventSourceName.EventProperties = pXYEvent2FieldsProperties;

                // A separate ADO.NET read of the table decides the spatial reference; it does not
                // go through the ArcGIS workspace opened above.
                String gintSql = "SELECT * FROM gINT_GIS";
                System.Data.Common.DbConnection pConnection;
                // Access sources use an OleDbConnection with the same string as the workspace.
                // Enterprise sources use an OdbcConnection with entConnStr, which comes from the
                // gINT cache or the prompt rather than from sGeoPath.
                if (!isEnterpriseConn)
                {
                    // Standard Access
                    pConnection = new System.Data.OleDb.OleDbConnection();
                }
                else
                {
                    // Enterprise Connection
                    pConnection = new System.Data.Odbc.OdbcConnection();
                }

                System.Data.Common.DbCommand cmd = null;
                if (!isEnterpriseConn)
                {
                    // Standard Access
                    cmd = (new System.Data.OleDb.OleDbCommand(gintSql,
                        (System.Data.OleDb.OleDbConnection)pConnection));
                    pConnection.ConnectionString = sGeoPath;
                    pConnection.Open();
                }
                else
                {
                    // Enterprise Connection
                    cmd = (new System.Data.Odbc.OdbcCommand(gintSql,
                        (System.Data.Odbc.OdbcConnection)pConnection));
                    // Enterprise Connection
                    pConnection.ConnectionString = entConnStr;
                    // The ODBC string must reach the same database as the OLE DB string, or the
                    // coordinate type is read from a different table than the one the layer shows.
                    pConnection.Open();
                }
                cmd.CommandType = System.Data.CommandType.Text;
                // Only the first row is read; its gINTCoordSystemType value decides the spatial
                // reference for every point in the layer.
                System.Data.Common.DbDataReader rdr = cmd.ExecuteReader();
                String spatialRefCode = "";
                // The default of 1 is kept when the table is empty, the column is absent, or its
                // value cannot be read as an int; in each case no spatial reference is set.
                int coordSys = 1;
                if (rdr.Read())
                {
                    try
                    {
                        int ord = 0;
                        // Linear search by exact, case-sensitive column name; if nothing matches,
                        // ord ends equal to FieldCount and no value is read.
                        for (ord = 0; ord < rdr.FieldCount; ord++)
                        {
                            if(rdr.GetName(ord) == "gINTCoordSystemType")
                                break;
                        }
                        if (ord < rdr.FieldCount)
                        {
                            coordSys = rdr.GetInt32(ord);
                        }
                    }
                    catch (System.Exception)
                    {
                        // We just need to know if its standard or conversion, default to standard
                        // this is how it always worked ...
                        coordSys = 1;
                    }
                    // Type 0 is the only value acted on: it sets LL84, which the block below turns
                    // into a WGS 1984 geographic coordinate system.
                    if (coordSys == 0)
                    {
                        // This is conversion coordinates, ...
                        spatialRefCode = "LL84";
                    }
                }
                rdr.Close();
                pConnection.Close();

                if (spatialRefCode != "")
                {
                    ISpatialReferenceFactory SRFactory = null;
                    SRFactory = new SpatialReferenceEnvironmentClass() as ISpatialReferenceFactory;

                    IGeographicCoordinateSystem pGeoCoordSys;
                    if (spatialRefCode == "LL84")
                    {
                        pGeoCoordSys = SRFactory.CreateGeographicCoordinateSystem((int)esriSRGeoCSType.esriSRGeoCS_WGS1984);
                    }
                    else
                    {
                        pGeoCoordSys = SRFactory.CreateGeographicCoordinateSystem((int)esriSRGeoCSType.esriSRGeoCS_WGS1984);
                    }

                    // Set on the name object that is opened into the event source below, so it
                    // applies to the layer's feature class.
                    pXYEventSourceName.SpatialReference = pGeoCoordSys;
                }
                

                // Point the event source at the gINT_GIS table
                pXYEventSourceName.EventTableName = sGeoDatasetName;

                IName pName = (IName)pXYEventSourceName;
                // Opening the name creates the event source, which also implements IFeatureClass
                // and is used directly as the layer's feature class.
                IXYEventSource pXYEventSource = (IXYEventSource)pName.Open();

                IFeatureLayer pFeatureLayer = new FeatureLayerClass();
                pFeatureLayer.FeatureClass = (IFeatureClass)pXYEventSource;

                //Update the properties of feature layer.
                if (GeoDatabase == "" || isEnterpriseConn)
                {
                    if (entAuthenticationType == "2")
                    {
                        pFeatureLayer.Name = "gINT:" + entServer + ":" + entDatabase;
                    }
                    else
                    {
                        // Example: server srvA, database dbX and user u1 give gINT;srvA;dbX;u1;
                        // followed by the encrypted password, which matches the split indices read
                        // at the top of this method.
                        pFeatureLayer.Name = "gINT;" + entServer + ";" + entDatabase + ";" +
                            entUserName + ";" + gINT.EncryptString(entPassword);
                    }
                }
                else
                {
                    pFeatureLayer.Name = "gINT GIS Data";
                }
                // Selectable lets ArcMap tools pick these points; the gINT selection itself is
                // tracked separately in SelectedFeatures.
                pFeatureLayer.Selectable = true;
                // This is where we add our XYDataSourcePageExtensionClass
                ILayerExtensions ileL = (ILayerExtensions)pFeatureLayer;

                ileL.AddExtension(new XYDataSourcePageExtensionClass());

                //Update the feature layer to include some annotation.
                IGeoFeatureLayer geoFeatureLayer = (IGeoFeatureLayer)pFeatureLayer;
                geoFeatureLayer.DisplayAnnotation = true;

                IElementCollection eleArray;
                IElementCollection placeArray;
                IAnnotateLayerProperties annoLayerProps;
                // Index 0 is the layer's first annotation class, and the cast below requires it to
                // be a label engine class.
                geoFeatureLayer.AnnotationProperties.QueryItem(0,
                    out annoLayerProps, out placeArray, out eleArray);

                ILabelEngineLayerProperties textLayerProps = (ILabelEngineLayerProperties)
                        annoLayerProps;

                ITextSymbol textSymb = textLayerProps.Symbol;
                IRgbColor blueColor = new RgbColorClass();
                blueColor.Red = 0;
                blueColor.Green = 169;
                blueColor.Blue = 230;
                textSymb.Size = 14;
                textSymb.Color = blueColor;
                annoLayerProps.DisplayAnnotation = true;
                // Labels are switched on both for the layer and for this class, and they apply to
                // all features, not only selected ones.
                annoLayerProps.LabelWhichFeatures = esriLabelWhichFeatures.esriAllFeatures;

                // The layer is added only after every property is set, so a failure anywhere above
                // leaves the map without a new gINT layer.
                FocusMap.AddLayer(pFeatureLayer);
            }
            catch (System.Exception pException)
            {
                // entDatabase holds the file path for Access sources or the database name for
                // enterprise ones, and the exception text is appended after it.
                System.Windows.Forms.MessageBox.Show("The " + entDatabase + " database is either missing the gINT GIS view, " +
                    "\nor the gINT GIS view is corrupted.\n\nPlease select another database or attempt to  " +
                        "\ncorrect the view.\n\n"
                        + pException.Message + "\n\n",
                    "Unable to import GIS data", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
        /// <summary>
        /// Forces the shared gINT renderer onto the gINT layer and redraws it. If the layer has a
        /// different renderer, that one is stored in gINTRenderer.cachedRenderer before being
        /// replaced; on first use the cache points at the new gINT renderer itself. Every
        /// exception, including the null reference when there is no gINT layer, is caught and
        /// dropped, so callers get no sign that nothing was applied.
        /// </summary>
        public static void EnsureProperRendererOnGINTLayer(IActiveView ActiveView,
                IMap FocusMap)
        {
            try
            {
                // Created once and reused on every later call, so the same renderer object serves
                // every redraw.
                if (Renderer == null)
                {
                    Renderer = new gINTRenderer();
                    gINTRenderer.cachedRenderer = Renderer;
                }
                IGeoFeatureLayer gintLayer = null;
                gintLayer = GetGINTGeoFeatureLayer();
                if (gintLayer.Renderer != null)
                {
                    // Example: if another renderer was assigned to the layer, Equals returns false
                    // and that renderer is cached; when the layer already holds the gINT renderer
                    // and the cache is set, the cache is left as it is.
                    if (gINTRenderer.cachedRenderer == null ||
                        !gintLayer.Renderer.Equals(Renderer))
                    {
                        gINTRenderer.cachedRenderer = gintLayer.Renderer;
                    }
                }

                // This flag is needed because we will get the renderer changing method called
                // by ESRI which otherwise will cause the layer to be cleared of its renderer.
                // It should be noted that when the renderer changes, this flag is cleared and
                // this method is called with a new renderer
                RendererDraw = true;
                gintLayer.Renderer = ArcGISUtilities.Renderer;

                try
                {
                    // Drawing the geography phase straight to the screen display and then
                    // refreshing shows the new renderer at once; draw errors are ignored, and the
                    // finally clears RendererDraw either way.
                    gintLayer.Draw(ESRI.ArcGIS.esriSystem.esriDrawPhase.esriDPGeography,
                            ActiveView.ScreenDisplay, null);
                    ActiveView.Refresh();
                }
                catch (System.Exception) { }
                finally
                {
                    RendererDraw = false;
                }
            }
            catch (System.Exception) { }
        }
        public static void SetupRendererCallback(IGeoFeatureLayer geoFeatureLayer)
        {
        }
        public static void ClearRendererCallback(IGeoFeatureLayer geoFeatureLayer)
        {
        }

        /// <summary>
        /// Returns the first layer in map order whose name starts with "gINT", or null when there
        /// is none. Only layers returned by get_Layer are checked, and the cast throws if the first
        /// match is not a geo feature layer.
        /// </summary>
        public static IGeoFeatureLayer GetGINTGeoFeatureLayer()
        {
            // Get a reference to the ArcMap focus map and determine if one of its layers is a gINT GIS layer
            IMap FocusMap = gINT.MxDocument.FocusMap;

            if (FocusMap.LayerCount >= 1)
            {
                for (int i = 0; i < FocusMap.LayerCount; i++)
                {
                    if (IsGintLayerFnB(FocusMap.get_Layer(i)))
                    {
                        // Found the gINT Geographic Data
                        return (IGeoFeatureLayer)FocusMap.get_Layer(i);
                    }
                }
            }

            // Null is the no-layer signal; most callers dereference the result at once, so they
            // throw on it unless they catch.
            return null;
        }

        /// <summary>
        /// Resolves the borehole the tools act on, in priority order: the selection tool's closest
        /// borehole, then the first key of SelectedFeatures, then the first point feature of the
        /// gINT layer. -1 means none could be found. Hashtable order is not defined, so with
        /// several selected features the one returned is whichever the enumerator yields first.
        /// </summary>
        public static int CurrentBoreholeOID()
        {
            // -1 stands for no closest borehole; any other value is returned unchanged, without
            // checking it against the layer.
            int bhOID = gINTSelectionTool.ClosestBorehole;
            if (bhOID == -1)
            {
                // First check for any selected item
                // if that is not found default to zero index of table
                if (SelectedFeatures.Count > 0)
                {
                    // we only have to get the first one since its empty if nothing is found
                    IDictionaryEnumerator enumerator = SelectedFeatures.GetEnumerator();
                    enumerator.Reset();
                    enumerator.MoveNext();
                    // MoveNext is not checked because Count > 0 guarantees at least one entry.
                    return (int)enumerator.Key;
                }

                // We didn't find any selected features, how about zero index?
                // Default to the first feature in the layer if
                // we dont find a selected item
                IGeoFeatureLayer gfl = GetGINTGeoFeatureLayer();
                IFeatureClass fc = gfl.FeatureClass;
                // ObjectID >= 0 matches every row, so the search yields features in the cursor's
                // own order and only the first one is taken.
                String where = "ObjectID >= 0 ";
                try
                {
                    // Construct a feature cursor to iterate over
                    IQueryFilter qf = new QueryFilterClass();
                    qf.WhereClause = where;
                    IFeatureCursor fcs = fc.Search(qf, false);
                    IFeature feature = fcs.NextFeature();
                    int objIDPos = 0;
                    if (feature != null)
                        objIDPos = feature.Fields.FindField("ObjectID");
                    // Only the first feature is examined; if it is not a point, the method falls
                    // through to -1 even when later features are points.
                    if (feature != null && feature.Shape.GeometryType == esriGeometryType.esriGeometryPoint)
                    {
                        IFeature fr = (IFeature)feature;
                        return ((int)fr.get_Value(objIDPos));
                    }
                }
                catch (System.Exception) { }

                return -1;
            }
            return (bhOID);
        }

        /// <summary>
        /// Returns the gINTProjectId of the current borehole. It returns 0 when there is no current
        /// borehole, when the feature is missing or not a point, or when the read fails, which is
        /// also shown in a message box. CurrentBoreholeOID runs again to build the where clause, so
        /// without a closest borehole or a selection both calls may search the layer.
        /// </summary>
        public static int GetEnterpriseProjectId()
        {
            if (CurrentBoreholeOID() == -1)
                return 0;

            // We may not have a selected borehole, or one that
            // is in the current project
            IGeoFeatureLayer gfl = GetGINTGeoFeatureLayer();
            IFeatureClass fc = gfl.FeatureClass;
            // Example: a current OID of 42 gives the clause ObjectID = 42, which matches at most
            // that one row.
            String where = "ObjectID = " + CurrentBoreholeOID();
            try
            {
                // Construct a feature cursor to iterate over
                IQueryFilter qf = new QueryFilterClass();
                qf.WhereClause = where;
                IFeatureCursor fcs = fc.Search(qf, false);
                IFeature feature = fcs.NextFeature();
                int projId = 0;
                if (feature != null)
                    projId = feature.Fields.FindField("gINTProjectId");
                if (feature != null && feature.Shape.GeometryType == esriGeometryType.esriGeometryPoint)
                {
                    IFeature fr = (IFeature)feature;
                    // The value is cast straight to int, so a non-integer gINTProjectId value
                    // throws and is reported by the catch below.
                    return ((int)fr.get_Value(projId));
                }
            }
            catch (System.Exception excep)
            {
                System.Windows.Forms.MessageBox.Show("GetEnterpriseProjectId - " + excep.Message);
            }

            return (0);
        }

        /// <summary>
        /// Returns the gINTUniqueID text of the current borehole, which ZoomCurrentProject and
        /// SelectCurrentProject use as the project key; an empty string means no borehole or a
        /// failed read.
        /// </summary>
        public static String GetCurrentProjectName()
        {
            if (CurrentBoreholeOID() == -1)
                return "";

            // We may not have a selected borehole, or one that
            // is in the current project
            IGeoFeatureLayer gfl = GetGINTGeoFeatureLayer();
            IFeatureClass fc = gfl.FeatureClass;
            String where = "ObjectID = " + CurrentBoreholeOID();
            try
            {
                // Construct a feature cursor to iterate over
                IQueryFilter qf = new QueryFilterClass();
                qf.WhereClause = where;
                IFeatureCursor fcs = fc.Search(qf, false);
                IFeature feature = fcs.NextFeature();
                int prjNamePos = 0;
                if (feature != null)
                    prjNamePos = feature.Fields.FindField("gINTUniqueID");
                if (feature != null && feature.Shape.GeometryType == esriGeometryType.esriGeometryPoint)
                {
                    IFeature fr = (IFeature)feature;
                    // ObjAsString lets the column be text or numeric; a numeric value comes back
                    // as its digits.
                    return(ObjAsString(fr.get_Value(prjNamePos)));
                }
            }
            catch (System.Exception excep)
            {
                System.Windows.Forms.MessageBox.Show("GetCurrentProjectName - " + excep.Message);
            }

            return ("");
        }

        /// <summary>
        /// Returns the current borehole's PointId as text, or an empty string when there is no
        /// current borehole, the feature is not a point, or the read fails.
        /// </summary>
        public static String GetCurrentBorehole()
        {
            if (CurrentBoreholeOID() == -1)
                return "";

            IGeoFeatureLayer gfl = GetGINTGeoFeatureLayer();
            IFeatureClass fc = gfl.FeatureClass;
            // Same single-row lookup by ObjectID as GetEnterpriseProjectId, so it is just as
            // dependent on a gINT layer being present.
            String where = "ObjectID = " + CurrentBoreholeOID();
            try
            {
                // Construct a feature cursor to iterate over
                IQueryFilter qf = new QueryFilterClass();
                qf.WhereClause = where;
                IFeatureCursor fcs = fc.Search(qf, false);
                IFeature feature = fcs.NextFeature();
                int boreholeIdPos = 0;
                if (feature != null)
                    boreholeIdPos = feature.Fields.FindField("PointId");
                if (feature != null && feature.Shape.GeometryType == esriGeometryType.esriGeometryPoint)
                {
                    IFeature fr = (IFeature)feature;
                    // This could be a string or number
                    return(ObjAsString(fr.get_Value(boreholeIdPos)));
                }
            }
            catch (System.Exception excep)
            {
                System.Windows.Forms.MessageBox.Show("GetCurrentBorehole - " + excep.Message);
            }
            return ("");
        }

        // This will give us our boreholes from the
        // currently selected project(s) in the enterprise
        // database
        public static String GetSelectedBoreholesList()
        {
            // Builds one entry per selected point feature, joined with "\0". With a geodatabase
            // path, each entry is the full GPJList line that ends in the feature's gINTUniqueID,
            // then "|" and the PointID; without one, it is gINTUniqueID|PointID.
            String feedPath = "";
            IGeoFeatureLayer gfl = GetGINTGeoFeatureLayer();
            IFeatureClass fc = gfl.FeatureClass;
            String where = "";
            // Example: selected keys 3 and 8 give (ObjectID = 3) OR (ObjectID = 8); with nothing
            // selected the where clause stays empty.
            System.Collections.IDictionaryEnumerator selEnum = SelectedFeatures.GetEnumerator();
            IQueryFilter qf = new QueryFilterClass();
            {
                String containsWhere = "";
                selEnum.Reset();

                while (selEnum.MoveNext())
                {
                    int oId = ((int)selEnum.Key);
                    if (containsWhere != "")
                        containsWhere += " OR ";
                    containsWhere += "(ObjectID = " + oId.ToString() + ")";
                }
                where = containsWhere;
            }
            qf.WhereClause = where;
            try
            {
                // Construct a feature cursor to iterate over
                IFeatureCursor fcs = fc.Search(qf, false);
                IFeature feature = fcs.NextFeature();
                int uniqueIdPos = 0;
                int pointIdPos = 0;
                int projIdPos = 0;
                if (feature != null)
                {
                    uniqueIdPos = feature.Fields.FindField("gINTUniqueID");
                    pointIdPos = feature.Fields.FindField("PointID");
                    projIdPos = feature.Fields.FindField("gINTProjectId");
                }
                while (feature != null)
                {
                    if (feature.Shape.GeometryType == esriGeometryType.esriGeometryPoint)
                    {
                        IFeature fr = (IFeature)feature;
                        if (gINT.GeoDatabasePath != "")
                        {
                            // Match the project Id to our GPJList where the project filename
                            // is the second entry
                            String[] gpjNames = gINT.GPJList.Split(new String[] { "\r\n" }, StringSplitOptions.None);
                            // These direct string casts require both columns to hold text in this
                            // branch, unlike the ObjAsString conversions in the other branch.
                            String bhID = (string)fr.get_Value(pointIdPos);
                            String gpjShortName = (string)fr.get_Value(uniqueIdPos);
                            // Find the project associated with it in the GPJ list
                            for (int gi = 0; gi < gpjNames.Length; gi++)
                            {
                                if (gpjNames[gi].EndsWith(gpjShortName))
                                {
                                    // Found it, does not need a path
                                    if (feedPath.Length > 0)
                                        feedPath += "\0";
                                    // The separator goes only between entries, so the result has
                                    // no trailing "\0"; for example, two matches give
                                    // "x\site.gpj|B1" + "\0" + "x\site.gpj|B2".
                                    feedPath += (gpjNames[gi] + "|" + bhID);
                                    break;
                                }
                            }
                        }
                        else
                        {
                            String bhID = ObjAsString(fr.get_Value(pointIdPos));
                            String prjId = ObjAsString(fr.get_Value(projIdPos));
                            String gpjShortName = ObjAsString(fr.get_Value(uniqueIdPos));
                            if (feedPath.Length > 0)
                                feedPath += "\0";
                            // prjId is read but not placed in the entry; only the short name and
                            // the borehole id appear.
                            feedPath += (gpjShortName + "|" + bhID);
                        }
                    }
                    feature = fcs.NextFeature();
                }
            }
            catch (System.Exception excep)
            {
                System.Windows.Forms.MessageBox.Show("GetSelectedBoreholes - " + excep.Message);
            }
            // An empty string means nothing was selected, nothing matched, or the search failed
            // after its message box.
            return (feedPath);
        }

        /// <summary>
        /// Converts a field value to text: strings pass through and anything else uses ToString, so
        /// DBNull becomes an empty string and a number becomes its digits. A null reference throws
        /// on GetType.
        /// </summary>
        private static String ObjAsString(Object obj)
        {
            if (obj.GetType() == System.Type.GetType("System.String"))
            {
                return ((String)obj);
            }
            else
            {
                return (obj.ToString());
            }
        }
        // This will give us the list of selected projects from the Enterprise database
        // which include the internal ObjectId and the short project name from gINTUniqueID
        public static String GetSelectedProjectList()
        {
            // the string entries will be in the following format
            String feedPath = "";
            // "prjID", "ProjectName" , "prjID" , "ProjectName" etc
            // This is to match the specifics of the Explorer Quick Connect
            if (IsGintEnterpriseDatabase())
            {
                // Enterprise case: entries come one per selected point feature, so two selected
                // boreholes with the same project each add an entry.
                IGeoFeatureLayer gfl = GetGINTGeoFeatureLayer();
                IFeatureClass fc = gfl.FeatureClass;
                IQueryFilter qf = new QueryFilterClass();
                String where = "";
                System.Collections.IDictionaryEnumerator selEnum = SelectedFeatures.GetEnumerator();
                {
                    // Since we may have multi-selected boreholes, we want to be sure we
                    // dont duplicate our fetch of projects
                    String containsWhere = "";
                    selEnum.Reset();

                    while (selEnum.MoveNext())
                    {
                        int oId = ((int)selEnum.Key);
                        if (containsWhere != "")
                            containsWhere += " OR ";
                        containsWhere += "(ObjectID = " + oId.ToString() + ")";
                    }
                    where = containsWhere;
                }

                qf.WhereClause = where;
                try
                {
                    // Construct a feature cursor to iterate over
                    IFeatureCursor fcs = fc.Search(qf, false);
                    IFeature feature = fcs.NextFeature();
                    int projNamePos = 0;
                    int projIdPos = 0;
                    if (feature != null)
                    {
                        projNamePos = feature.Fields.FindField("gINTUniqueID");
                        projIdPos = feature.Fields.FindField("gINTProjectId");
                    }
                    while (feature != null)
                    {
                        if (feature.Shape.GeometryType == esriGeometryType.esriGeometryPoint)
                        {
                            IFeature fr = (IFeature)feature;
                            // With a geodatabase path the entry is the project name followed by
                            // "\0"; otherwise it is the name, "\0" and the project id. Example
                            // without a path: "P1" + "\0" + "5" + "," + "P2" + "\0" + "6".
                            if (gINT.GeoDatabasePath != "")
                            {
                                String gpjShortName = ObjAsString(fr.get_Value(projNamePos));
                                if (feedPath != "")
                                    feedPath += ",";
                                feedPath = feedPath + gpjShortName + "\0";
                            }
                            else
                            {
                                String prjId = ObjAsString(fr.get_Value(projIdPos));
                                String gpjShortName = ObjAsString(fr.get_Value(projNamePos));
                                if (feedPath != "")
                                    feedPath += ",";
                                feedPath = feedPath + gpjShortName + "\0" + prjId;
                            }
                        }
                        feature = fcs.NextFeature();
                    }
            }
                catch (System.Exception excep)
                {
                    System.Windows.Forms.MessageBox.Show("GetSelectedProjectList - " + excep.Message);
                }
            }
            else
            {
                // Not enterprise
                feedPath = gINT.GPJList.Replace("\r\n", "\0,") + "\0";
            }
            // In the non-enterprise case the result is GPJList with each line break turned into
            // "\0," plus a final "\0"; for example "a.gpj\r\nb.gpj" becomes "a.gpj\0,b.gpj\0".
            return (feedPath);
        }

        // This will give us the list of all the projects in the 
        // Enterprise database
        public static String GetAllProjectList()
        {
            // the string entries will be in the following format
            String feedPath = "";
            // "prjID", "ProjectName" , "prjID" , "ProjectName" etc
            // This is to match the specifics of the Explorer Quick Connect
            if (IsGintEnterpriseDatabase())
            {
                // To streamline this we will use a Hashtable keyed
                // on unique projId to gpjName.
                Hashtable projIds = new Hashtable();
                IGeoFeatureLayer gfl = GetGINTGeoFeatureLayer();
                IFeatureClass fc = gfl.FeatureClass;
        
                String where = "" + "ObjectID >= 0";
                try
                {
                    // We will continue to query against a mutating where clause
                    // until we have collected all our project information
                    // since a select could return back more than one record
                    // for the same querying attributes
                    bool isDone = false;
                    // Collects distinct projects by querying again and again. Each pass takes the
                    // first point feature under the current clause, records its project and
                    // appends AND gINTProjectId != that id; the loop ends when a pass finds no
                    // point feature. Example: with projects 7 and 9, the clauses run are ObjectID
                    // >= 0, then ... != 7, then ... != 9, and the last returns nothing.
                    while (!isDone)
                    {
                        // Construct a feature cursor to iterate over
                        IQueryFilter qf = new QueryFilterClass();
                        qf.WhereClause = where;
                        IFeatureCursor fcs = fc.Search(qf, false);
                        IFeature feature = fcs.NextFeature();
                        int projNamePos = 0;
                        int projIdPos = 0;
                        if (feature != null)
                        {
                            projNamePos = feature.Fields.FindField("gINTUniqueID");
                            projIdPos = feature.Fields.FindField("gINTProjectId");
                        }
                        while (feature != null)
                        {
                            if (feature.Shape.GeometryType == esriGeometryType.esriGeometryPoint)
                            {
                                IFeature fr = (IFeature)feature;
                                    // prjId goes into the SQL text unquoted, so the clause only
                                    // works while gINTProjectId values are numeric.
                                    String prjId = ObjAsString(fr.get_Value(projIdPos));
                                    String gpjShortName = ObjAsString(fr.get_Value(projNamePos));
                                    // Mutate our query to find more project id's
                                    // where the project is not one we have already identified
                                    where = where + " AND gINTProjectId != " +
                                        prjId;
                                    // Add would throw on a repeated key, but the growing where
                                    // clause already excludes every id recorded so far.
                                    projIds.Add(prjId, gpjShortName);
                                // Dump out of this query as we have to reform the where
                                // clause and see if we actually found new things
                                break;
                            }
                            feature = fcs.NextFeature();
                        }
                        // If our feature was null, then we didnt find any new items
                        // and can exit the loop
                        if (feature == null)
                        {
                            isDone = true;
                        }
                    }
                }
                catch (System.Exception excep)
                {
                    System.Windows.Forms.MessageBox.Show("GetAllProjectList - " + excep.Message);
                }

                // our structure is a hash of projId to file name
                // we need to build out feedpath to be the file name, schema info afterwards
                // <fileName name 1>,<schema info 1 aka numeric prjId - or blank for non-enterprise>,
                // <file name 2>,<schema info 2>,<file name 3>,<schema info 3>
                System.Collections.IDictionaryEnumerator projIdEnum = projIds.GetEnumerator();
                projIdEnum.Reset();
                while (projIdEnum.MoveNext())
                {
                    if (feedPath != "")
                        feedPath += ",";
                    // Hashtable enumeration order is not defined, so projects come out in no fixed
                    // order; each entry is the name, "\0" and the id, and entries are joined with
                    // commas.
                    feedPath += ((string)projIdEnum.Value + "\0" + (string)projIdEnum.Key);
                }
            }
            else
            {
                // Not enterprise
                feedPath = gINT.GPJList.Replace("\r\n", "\0,") + "\0";
            }
            return (feedPath);
        }

        // For now this will be grabbing just the full list of enterprise
        // boreholes, one day it may pass in the project constraints
        // to give a subset of boreholes
        public static String GetAllBoreholesList()
        {
            try
            {
                String feedPath = "";
                if (IsGintEnterpriseDatabase())
                {
                    // The cursor is opened once and each outer pass resumes it: it takes the next
                    // point feature, appends an entry and breaks. Together the loops walk every
                    // point feature once and stop when the cursor is used up.
                    bool isDone = false;
                    IGeoFeatureLayer gfl = GetGINTGeoFeatureLayer();
                    IFeatureClass fc = gfl.FeatureClass;
                    String where = "" + "ObjectID >= 0";
                    int objIdPos = 0, boreholeIdPos = 0, projIdPos = 0;
                    IQueryFilter qf;
                    IFeatureCursor fcs;
                    IFeature feature;
                    // Query Once
                    qf = new QueryFilterClass();
                    qf.WhereClause = where;
                    fcs = fc.Search(qf, false);
                    while (!isDone)
                    {
                        // Construct a feature cursor to iterate over
                        feature = fcs.NextFeature();
                        if (feature != null)
                        {
                            objIdPos = feature.Fields.FindField("ObjectID");
                            // boreholeIdPos actually reads gINTUniqueID and projIdPos reads
                            // PointID, so each entry is gINTUniqueID|PointID; the positions are
                            // looked up again on every pass.
                            boreholeIdPos = feature.Fields.FindField("gINTUniqueID");
                            projIdPos = feature.Fields.FindField("PointID");
                        }
                        while (feature != null)
                        {
                            if (feature.Shape.GeometryType == esriGeometryType.esriGeometryPoint)
                            {
                                IFeature fr = (IFeature)feature;
                                // We dont need the objectId because we are only moving to
                                // unique boreholes (which may be in multiple projects)
                                String objId = ObjAsString(fr.get_Value(objIdPos));
                                String boreholeId = ObjAsString(fr.get_Value(boreholeIdPos));
                                String wellId = ObjAsString(fr.get_Value(projIdPos));
                                if (feedPath.Length > 0)
                                    feedPath += "\0";
                                // Entries are joined with "\0" and nothing is de-duplicated, so a
                                // borehole stored in several projects appears once per row.
                                feedPath += (boreholeId + "|" + wellId);
                                break;
                            }
                            feature = fcs.NextFeature();
                        }
                        // If our feature was null, then we didnt find any new items
                        // and can exit the loop
                        if (feature == null)
                        {
                            isDone = true;
                        }
                    }
                }
                else
                {
                    // Non-Enterprise doesnt support fine-grained selection
                    // Return each file as a top-level borehole
                    String[] gpjNames = gINT.GPJList.Split(new String[] { "\r\n" }, StringSplitOptions.None);

                    for (int gi = 0; gi < gpjNames.Length; gi++)
                    {
                        // Each GPJList line becomes the line, then "|" and "\0", so unlike the
                        // enterprise branch every entry ends with the separator. Example:
                        // "a.gpj\r\nb.gpj" gives "a.gpj|\0b.gpj|\0".
                        feedPath = feedPath + gpjNames[gi] + "|" + "\0";
                    }
                }
                return (feedPath);
            }
            catch (System.Exception excep)
            {
                System.Windows.Forms.MessageBox.Show("GetAllBoreholesList - " + excep.Message);
            }
            // Reached only after an exception has been shown; an empty list is then
            // indistinguishable from having no projects.
            return ("");
        }

        /// <summary>
        /// Zooms to all point features that share the current borehole's gINTUniqueID. The
        /// selection table is cleared here even when there is no current project, and it is not
        /// refilled.
        /// </summary>
        public static void ZoomCurrentProject()
        {
            int xPos = -1;
            int yPos = -1;
            double xMin = 0, yMin = 0, xMax = 0, yMax = 0;

            // Read before the Clear below, because the current borehole can come from the
            // selection that is about to be cleared.
            String prjName = GetCurrentProjectName();
            SelectedFeatures.Clear();

            // No selected features
            if (prjName == "")
                return;
            IGeoFeatureLayer gfl = GetGINTGeoFeatureLayer();
            IFeatureClass fc = gfl.FeatureClass;
            // Single quotes in the name are doubled so it stays a valid SQL string literal; for
            // example, it's becomes it''s.
            String where = "gINTUniqueID = '" + prjName.Replace("'", "''") + "'";
            try
            {
                // Construct a feature cursor to iterate over
                IQueryFilter qf = new QueryFilterClass();
                qf.WhereClause = where;
                IFeatureCursor fcs = fc.Search(qf, false);
                IFeature feature = fcs.NextFeature();
                int objIdPos = 0;
                if (feature != null)
                {
                    objIdPos = feature.Fields.FindField("ObjectID");
                }
                while (feature != null)
                {
                    if (feature.Shape.GeometryType == esriGeometryType.esriGeometryPoint)
                    {
                        IFeature fr = (IFeature)feature;
                        // Establish our current selection bouncing box
                        if (xPos == -1)
                        {
                            // Get the x,y index
                            xPos = feature.Fields.FindField("X");
                            yPos = feature.Fields.FindField("Y");
                            // The unboxing casts require X and Y to be stored as doubles; any
                            // other numeric type throws and is reported by the catch.
                            double xv = (double)(((IFeature)feature).get_Value(xPos));
                            double yv = (double)(((IFeature)feature).get_Value(yPos));
                            xMin = xv;
                            yMin = yv;
                            xMax = xv;
                            yMax = yv;
                        }
                        else
                        {
                            double xv = (double)(((IFeature)feature).get_Value(xPos));
                            double yv = (double)(((IFeature)feature).get_Value(yPos));
                            if (xv < xMin)
                                xMin = xv;
                            if (yv < yMin)
                                yMin = yv;
                            if (xv > xMax)
                                xMax = xv;
                            if (yv > yMax)
                                yMax = yv;
                        }
                    }
                    feature = fcs.NextFeature();
                }
            }
            catch (System.Exception excep)
            {
                System.Windows.Forms.MessageBox.Show("ZoomCurrentProject - " + excep.Message);
            }
            // Zoom in on our the bounding box of our current
            // boreholes with a five borehole spacing on either side
            // Get screen to coordinate metric
            double pixels =
                    gINT.ActiveView.ScreenDisplay.DisplayTransformation.DeviceFrame.right -
                    gINT.ActiveView.ScreenDisplay.DisplayTransformation.DeviceFrame.left;
            double range = gINT.ActiveView.ScreenDisplay.DisplayTransformation.VisibleBounds.Width;
            // Map units per screen pixel: the visible map width divided by the device frame width.
            // Example: 2000 map units across 1000 pixels gives 2, so the box grows by 10 map units
            // on each side, which is five pixels.
            double metricScreen = range / pixels;

            ESRI.ArcGIS.Geometry.IEnvelope envelope = new ESRI.ArcGIS.Geometry.EnvelopeClass();
            envelope.XMin = xMin - (metricScreen * 5);
            envelope.YMin = yMin - (metricScreen * 5);
            envelope.XMax = xMax + (metricScreen * 5);
            envelope.YMax = yMax + (metricScreen * 5);
            // Setting Extent replaces the current view; ArcMap may widen it to fit the window's
            // aspect ratio before the refresh draws it.
            gINT.ActiveView.Extent = envelope;
            gINT.ActiveView.Refresh();
        }

        /// <summary>
        /// Replaces the selection with every point feature that shares the current borehole's
        /// gINTUniqueID, keyed by ObjectID. It then reapplies the renderer and refreshes so the map
        /// shows the new table. The project name is read before Clear, so the current borehole may
        /// still come from the old selection.
        /// </summary>
        public static void SelectCurrentProject()
        {
            String prjName = GetCurrentProjectName();
            SelectedFeatures.Clear();

            // No selected features
            if (prjName == "")
                return;
            IGeoFeatureLayer gfl = GetGINTGeoFeatureLayer();
            IFeatureClass fc = gfl.FeatureClass;
            String where = "gINTUniqueID = '" + prjName.Replace("'", "''") + "'";
            try
            {
                // Construct a feature cursor to iterate over
                IQueryFilter qf = new QueryFilterClass();
                qf.WhereClause = where;
                IFeatureCursor fcs = fc.Search(qf, false);
                IFeature feature = fcs.NextFeature();
                int objIdPos = 0;
                if (feature != null)
                {
                    objIdPos = feature.Fields.FindField("ObjectID");
                }
                while (feature != null)
                {
                    if (feature.Shape.GeometryType == esriGeometryType.esriGeometryPoint)
                    {
                        IFeature fr = (IFeature)feature;
                        // Get the objectID
                        int oid = ((int)((IFeature)feature).get_Value(objIdPos));
                        // ObjectIDs are unique within one query, so Add never meets a duplicate
                        // key; the cast to int requires an integer ObjectID value.
                        SelectedFeatures.Add(oid, (IFeature)fr);
                    }
                    feature = fcs.NextFeature();
                }
            }
            catch (System.Exception excep)
            {
                System.Windows.Forms.MessageBox.Show("SelectCurrentProject - " + excep.Message);
            }
            // Runs even when the search failed, so the map is redrawn with whatever part of the
            // selection was filled before the error.
            EnsureProperRendererOnGINTLayer(gINT.ActiveView, gINT.MxDocument.FocusMap);
            gINT.ActiveView.Refresh();

        }

        /// <summary>
        /// Empties the shared selection and redraws through the gINT renderer so the cleared state
        /// shows on the map.
        /// </summary>
        public static void ClearSelection()
        {
            SelectedFeatures.Clear();
            EnsureProperRendererOnGINTLayer(gINT.ActiveView, gINT.MxDocument.FocusMap);
            gINT.ActiveView.Refresh();
        }


        /// <summary>
        /// Zooms to the bounding box of the X and Y values of the features stored in
        /// SelectedFeatures, padded five screen pixels on each side. Column positions come from the
        /// first non-null feature, and with an empty selection the box is 0,0,0,0 around the
        /// origin.
        /// </summary>
        public static void ZoomSelection()
        {
            IDictionaryEnumerator enumerator = SelectedFeatures.GetEnumerator();
            int xPos = -1;
            int yPos = -1;
            double xMin = 0, yMin = 0, xMax = 0, yMax = 0;
            enumerator.Reset();
            while (enumerator.MoveNext())
            {
                // Values are the IFeature objects stored when the selection was made, so
                // coordinates come from those objects rather than from a fresh query.
                IFeature feature = (IFeature)(enumerator.Value);
                if (feature != null)
                {
                    // Zero will be top-level borehole
                    if (xPos == -1)
                    {
                        // Get the x,y index
                        xPos = feature.Fields.FindField("X");
                        yPos = feature.Fields.FindField("Y");
                        double xv = (double)(((IFeature)feature).get_Value(xPos));
                        double yv = (double)(((IFeature)feature).get_Value(yPos));
                        xMin = xv;
                        yMin = yv;
                        xMax = xv;
                        yMax = yv;
                    }
                    else
                    {
                        double xv = (double)(((IFeature)feature).get_Value(xPos));
                        double yv = (double)(((IFeature)feature).get_Value(yPos));
                        if (xv < xMin)
                            xMin = xv;
                        if (yv < yMin)
                            yMin = yv;
                        if (xv > xMax)
                            xMax = xv;
                        if (yv > yMax)
                            yMax = yv;
                    }
                }
            }
            // Zoom in on our the bounding box of our current
            // boreholes with a five borehole spacing on either side
            // Get screen to coordinate metric
            double pixels =
                    gINT.ActiveView.ScreenDisplay.DisplayTransformation.DeviceFrame.right -
                    gINT.ActiveView.ScreenDisplay.DisplayTransformation.DeviceFrame.left;
            double range = gINT.ActiveView.ScreenDisplay.DisplayTransformation.VisibleBounds.Width;
            // Same five-pixel padding as ZoomCurrentProject: visible map width divided by device
            // pixel width, times five.
            double metricScreen = range / pixels;

            ESRI.ArcGIS.Geometry.IEnvelope envelope = new ESRI.ArcGIS.Geometry.EnvelopeClass();
            envelope.XMin = xMin - (metricScreen * 5);
            envelope.YMin = yMin - (metricScreen * 5);
            envelope.XMax = xMax + (metricScreen * 5);
            envelope.YMax = yMax + (metricScreen * 5);
            gINT.ActiveView.Extent = envelope;
            gINT.ActiveView.Refresh();
        }
    }
}
