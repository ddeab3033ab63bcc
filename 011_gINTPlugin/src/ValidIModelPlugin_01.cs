/*
 * Turns a gINT borehole XML instance file into 3D MicroStation geometry with iModel instance data
 * attached. Create first checks that the active model is 3D and reads the instance file path from
 * the extended-data credentials. It then calls EditSchemaFilePath to write an extended schema
 * beside that file, and passes the resulting path to ConstructBoreHole. ConstructBoreHole draws
 * one cone per strata layer plus a name label per borehole, and attaches XML fragments to them
 * through IModelDgnServices.CreateInstance. The static MicroStation reference is filled lazily by
 * the MicroStationApp property, so direct uses of m_microstation rely on that property having run
 * first.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using Bentley.Interop.MicroStationDGN;
using Bentley.IModelToolkit.Api;
using Bentley.IModelToolkit.DgnApi;
using Bentley.MicroStation.InteropServices;
using System.Collections.Generic;

namespace gINTPlugin
{
    /// <summary>
    /// Presents a wrapped node list back to front. Count passes through unchanged, while indexing
    /// and enumeration are reversed.
    /// </summary>
    public class RXMLNodeList : XmlNodeList
    {
        /// <summary>
        /// Only the reference is stored, so every read goes to the wrapped list at call time.
        /// </summary>
        private readonly XmlNodeList _source;

        public RXMLNodeList(XmlNodeList source)
        {
            _source = source;
        }

        public override int Count
        {
            get { return _source.Count; }
        }

        public override XmlNode Item(int index)
        {
            // Maps a reversed index onto the source index; with Count 4, index 0 reads source item
            // 3 and index 3 reads source item 0.
            return _source.Item(Count - (index + 1));
        }

        public override IEnumerator GetEnumerator()
        {
            // Yields source items from the last index down to index 0.
            for (int i = Count - 1; i >= 0; i--)
                yield return _source.Item(i);
        }
    }


    /// <summary>
    /// Plugin entry point that builds borehole geometry and instance data in the active design
    /// file, then fits views and saves.
    /// </summary>
    [IModelCreateExtensionAttribute] 
    public class ValidIModelPlugin_01 : IIModelCreate, IIModelEnginePlugin
    {
        //this is the unique string key which identifies this plugin.
        private const string PLUGIN_ID = "IModelPluginForGINT";

        //this is a reference to an instance of a MicroStation Application,
        //it will be used to interrogate the MicroStation Design File and create new
        //MicroStation elements, attributes and native iModel xaccessor messages.
        private static Application m_microstation ;
   
        #region IIModelEnginePlugin Members

        /// <summary>
        /// Get unique string identifier of plugin.
        /// </summary>
        /// <returns></returns>
        public string GetIdentifier()
        {
            // Returns the fixed key held in PLUGIN_ID.
            return PLUGIN_ID;
        }

        #endregion

        #region IIModelCreate Members

        /// <summary>
        /// Returns false at once for a 2D model; otherwise the result is ConstructBoreHole's
        /// success flag. View fitting and saving run whatever that flag is.
        /// </summary>
        public bool Create(string fileNamePath, string schemaFullPath, int schemaMajorVersion, int schemaMinorVersion,
                           string productName, string productVersion, IExtendedData extendedData)
        {
            bool bReturn = true;

            // This is the first access of MicroStationApp, which fills m_microstation; the later
            // direct uses of the field in Create and ConstructBoreHole depend on it.
            if (!MicroStationApp.ActiveModelReference.Is3D)
                return false;

            // The credential is read with "as", so a non-string value gives null here.
            string instanceFileName = extendedData.Credentials["BOREHOLEINFORMATION"] as string;

            // Becomes the schema written beside the instance file, or stays the original path if
            // building that schema fails.
            schemaFullPath = EditSchemaFilePath(instanceFileName, schemaFullPath);

            bReturn = ConstructBoreHole(instanceFileName, fileNamePath, schemaFullPath, schemaMajorVersion,
                                        schemaMinorVersion, productName, productVersion, extendedData);


            // The loop runs from 1 to Count inclusive, so the Views collection is treated as
            // one-based.
            for (int iLoop = 1; iLoop <= m_microstation.ActiveDesignFile.Views.Count; iLoop++)
            {
                // Errors from any single view are swallowed, so one failing view neither skips the
                // remaining views nor prevents the save.
                try
                {
                    if (m_microstation.ActiveDesignFile.Views[iLoop].IsOpen)
                    {
                        m_microstation.ActiveDesignFile.Views[iLoop].Fit(true);
                        m_microstation.ActiveDesignFile.Views[iLoop].Redraw();
                    }
                }
                catch (Exception)
                {
                }
            }
            // Saving, the display-set reset and the settings save run even when borehole
            // construction reported failure.
            m_microstation.ActiveDesignFile.Save();
            m_microstation.ResetDisplaySet(true);
            m_microstation.SaveSettings();

            return bReturn;
        }

        #endregion

        /// <summary>
        /// The convenience property used here attempts to surface the MicroStation COM server
        /// via marshalling, and otherwise creates a new instance of the MicroStation COM server.
        /// </summary>
        private static Application MicroStationApp
        {
            // On first use, reuses the COM application from Utilities.ComApp and only creates a
            // new ApplicationClass when that is null; the result is cached in the static field for
            // every instance.
            get
            {
                if (m_microstation == null)
                {
                    m_microstation = Utilities.ComApp;
                    if (m_microstation == null)
                        m_microstation = new ApplicationClass();
                }
                return m_microstation;
            }
        }

        /// <summary>
        /// Keeps only ASCII digits, letters, '.' and '_'; for example "Sand, silty (SM)" becomes
        /// "SandsiltySM" and empty input gives an empty string.
        /// </summary>
        public static string RemoveSpecialCharacters(string str)
        {
            StringBuilder sb = new StringBuilder();
            foreach (char c in str)
            {
                if ((c >= '0' && c <= '9') || (c >= 'A' && c <= 'Z') || (c >= 'a' && c <= 'z') || c == '.' || c == '_')
                {
                    sb.Append(c);
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Writes a copy of the schema into the instance file's directory under the schema's own
        /// file name, with a Borehole class and one class per distinct strata graphic added. For
        /// example, dir\bh.xml with schema gINT.ecschema.xml produces dir\gINT.ecschema.xml.
        /// Returns that new path, or the original path when an exception occurs.
        /// </summary>
        private string EditSchemaFilePath(string xmlFileName, string schemaFullPath)
        {
            XmlDocument xDoc = null;
            XmlDocument xSchemaDoc = null;
            string schemaPath = string.Empty;
            schemaPath = Path.Combine(Path.GetDirectoryName(xmlFileName), Path.GetFileName(schemaFullPath));
            string newSchemaFile = string.Empty;
            string sourceSchemaPath = string.Empty;

            try
            {
                // Copying the EditorCustomAttributes ec schema to the destination xml location as it is a reference schema for the customAttributes in the gINT schema xml
                sourceSchemaPath = Path.Combine(Path.GetDirectoryName(schemaFullPath), "EditorCustomAttributes.01.00.ecschema.xml");
                // The reference schema is copied with overwrite enabled, and the copy is skipped
                // without error when the source file does not exist.
                if (File.Exists(sourceSchemaPath))
                {
                    File.Copy(sourceSchemaPath, Path.Combine(Path.GetDirectoryName(xmlFileName), "EditorCustomAttributes.01.00.ecschema.xml"), true);
                }

                // Dynamically modifying the gINTSchema to add the Borehole ECClasses
                xDoc = new XmlDocument();
                // A null resolver stops the loader from fetching external resources while parsing.
                xDoc.XmlResolver = null;
                xSchemaDoc = new XmlDocument();
                xSchemaDoc.XmlResolver = null;

                // Load both the schema xml files
                xDoc.Load(xmlFileName);
                xSchemaDoc.Load(schemaFullPath);
                XmlNamespaceManager nsmgr = new XmlNamespaceManager(xDoc.NameTable);
                // The XPath expressions below match on name(), the node's qualified name text, so
                // these registered prefixes are not used by them.
                nsmgr.AddNamespace("ns1", "http://www.bentley.com/schemas/Bentley.ECObjects");
                nsmgr.AddNamespace("ns2", "gINTElement.02.00");
                // Only the first Borehole element serves as the template for properties. If none
                // exists, the null leads to an exception that is caught below, so the original
                // schema path is returned.
                XmlNode boreholeNode = xDoc.SelectNodes("//*[name()=\"Borehole\"]", nsmgr)[0];
                // The new class is created in the schema root's namespace so it joins the same
                // schema.
                XmlElement newboreholeNode = xSchemaDoc.CreateElement("ECClass", xSchemaDoc.DocumentElement.NamespaceURI);
                XmlAttribute typeNameAttr = xSchemaDoc.CreateAttribute("typeName");
                typeNameAttr.Value = "Borehole";
                XmlAttribute isDomainClass = xSchemaDoc.CreateAttribute("isDomainClass");
                isDomainClass.Value = "True";
                XmlAttribute displayLabel = xSchemaDoc.CreateAttribute("displayLabel");
                displayLabel.Value = "Borehole Element";
                newboreholeNode.Attributes.RemoveAll();
                newboreholeNode.Attributes.Append(typeNameAttr);
                newboreholeNode.Attributes.Append(isDomainClass);
                newboreholeNode.Attributes.Append(displayLabel);
                // Skips the first five children and the last child; with 12 children, indices 5 to
                // 10 become six String properties. A child without a displayName attribute throws,
                // which abandons the whole edit.
                for (int iLoop = 5; iLoop < boreholeNode.ChildNodes.Count - 1; iLoop++)
                {
                    XmlElement newBoreholeProperty = xSchemaDoc.CreateElement("ECProperty", xSchemaDoc.DocumentElement.NamespaceURI);
                    XmlAttribute propNameAttr = xSchemaDoc.CreateAttribute("propertyName");
                    propNameAttr.Value = boreholeNode.ChildNodes[iLoop].Name;
                    XmlAttribute typeNameAttr2 = xSchemaDoc.CreateAttribute("typeName");
                    typeNameAttr2.Value = "String";
                    XmlAttribute displayLabel1 = xSchemaDoc.CreateAttribute("displayLabel");
                    displayLabel1.Value = boreholeNode.ChildNodes[iLoop].Attributes["displayName"].Value;
                    newBoreholeProperty.Attributes.Append(propNameAttr);
                    newBoreholeProperty.Attributes.Append(typeNameAttr2);
                    newBoreholeProperty.Attributes.Append(displayLabel1);
                    newboreholeNode.AppendChild(newBoreholeProperty);
                }


                // Appending the Borehole Element ECClass to the schema 
                xSchemaDoc.DocumentElement.AppendChild(newboreholeNode);
                // The schema is saved here with only the Borehole class, then saved again after
                // the layer classes are added. If the layer step throws, this intermediate file
                // stays on disk but the original path is returned.
                xSchemaDoc.Save(schemaPath);
                newboreholeNode = null;
                typeNameAttr = null;
                isDomainClass = null;
                displayLabel = null;

                // Add StrataLayer as separate level
                // Getting the class name dynamically
                List<string> layerToBeAdded = new List<string>();
                // Searches from the document node, so strata layers of every borehole are
                // collected, not only those of the first.
                XmlNodeList strataNodeList = xDoc.SelectNodes(".//*[name()=\"StrataLayers\"]", nsmgr);
                foreach (XmlNode slNode in strataNodeList)
                {
                    foreach (XmlNode node in slNode.ChildNodes)
                    {
                        // The indexer returns the first child element with that name; a layer
                        // without one gives null and throws.
                        if (!layerToBeAdded.Contains(node["PropgINTLGraphic"].InnerText))
                        {
                            layerToBeAdded.Add(node["PropgINTLGraphic"].InnerText);
                            newboreholeNode = xSchemaDoc.CreateElement("ECClass", xSchemaDoc.DocumentElement.NamespaceURI);
                            typeNameAttr = xSchemaDoc.CreateAttribute("typeName");
                            // The class name is "Layer" plus the cleaned graphic text, while
                            // displayLabel keeps the raw text.
                            typeNameAttr.Value = "Layer" + RemoveSpecialCharacters(node["PropgINTLGraphic"].InnerText);
                            isDomainClass = xSchemaDoc.CreateAttribute("isDomainClass");
                            isDomainClass.Value = "True";
                            displayLabel = xSchemaDoc.CreateAttribute("displayLabel");
                            displayLabel.Value =node["PropgINTLGraphic"].InnerText;
                            newboreholeNode.Attributes.RemoveAll();
                            newboreholeNode.Attributes.Append(typeNameAttr);
                            newboreholeNode.Attributes.Append(isDomainClass);
                            newboreholeNode.Attributes.Append(displayLabel);

                            // Layer properties start at child index 6 and run to the last child
                            // inclusive, unlike the borehole loop above.
                            for (int iLoop = 6; iLoop < node.ChildNodes.Count; iLoop++)
                            {
                                XmlElement newBoreholeProperty = xSchemaDoc.CreateElement("ECProperty",
                                    xSchemaDoc.DocumentElement.NamespaceURI);
                                XmlAttribute propNameAttr = xSchemaDoc.CreateAttribute("propertyName");
                                propNameAttr.Value = node.ChildNodes[iLoop].Name;
                                XmlAttribute typeNameAttr2 = xSchemaDoc.CreateAttribute("typeName");
                                typeNameAttr2.Value = "String";
                                XmlAttribute displayLabel1 = xSchemaDoc.CreateAttribute("displayLabel");
                                displayLabel1.Value = node.ChildNodes[iLoop].Attributes["displayName"].Value;
                                newBoreholeProperty.Attributes.Append(propNameAttr);
                                newBoreholeProperty.Attributes.Append(typeNameAttr2);
                                newBoreholeProperty.Attributes.Append(displayLabel1);
                                newboreholeNode.AppendChild(newBoreholeProperty);
                            }

                            // Appending the Layer ECClass to the schema 
                            xSchemaDoc.DocumentElement.AppendChild(newboreholeNode);
                        }

                    }

                }
                xSchemaDoc.Save(schemaPath);
                newboreholeNode = null;
                typeNameAttr = null;
                isDomainClass = null;
                displayLabel = null;
                // The new path is returned only after both saves have completed.
                newSchemaFile = schemaPath;

            }
            catch (Exception e)
            {
                // On any failure the stack trace is printed and the original schema path is
                // returned, so Create continues with the unmodified schema.
                Console.WriteLine(e.StackTrace);
                newSchemaFile = schemaFullPath;
            }
            finally
            {
                // Only drops the local references.
                if (xDoc != null)
                {
                    xDoc = null;
                }
                if (xSchemaDoc != null)
                {
                    xSchemaDoc = null;
                }
            }

            return newSchemaFile;
        }

        /// <summary>
        /// For each Borehole element, reads its name, collar coordinates and Size. It then draws
        /// one cone per strata layer child, spanning from the layer's depth to its bottom below
        /// CoordZ. Each cone is put on a level named after the graphic, coloured, and given the
        /// layer's XML as instance data. When any layer child exists, a text label carrying the
        /// whole borehole XML is added. Returns false if any instance creation fails or any
        /// exception stops processing.
        /// </summary>
        private bool ConstructBoreHole(string fileName, string fileNamePath, string schemaFullPath, int schemaMajorVersion,
                         int schemaMinorVersion, string productName, string productVersion, IExtendedData extendedData)
        {
            bool bSuccess = true;
            XmlDocument xDoc = null;
            XmlDocument xSchemaDoc = null;
            try
            {
                // Schema is created successfully, Now update all the iModelElementHandles with Borehole and gINTLayer Element properties 
                xDoc = new XmlDocument();
                xDoc.XmlResolver = null;
                xDoc.Load(fileName);
                XmlNamespaceManager nsmgr1 = new XmlNamespaceManager(xDoc.NameTable);
                nsmgr1.AddNamespace("ns1", "http://www.bentley.com/schemas/Bentley.ECObjects");
                nsmgr1.AddNamespace("ns2", "gINTElement.02.00");
                XmlNodeList xNodeList = xDoc.SelectNodes("//*[name()=\"Borehole\"]", nsmgr1);
                foreach (XmlNode tnode in xNodeList)
                {
                    string boreholeName = tnode["Name"].InnerText;
                    double coordX = Convert.ToDouble(tnode["CoordX"].InnerText);
                    double coordY = Convert.ToDouble(tnode["CoordY"].InnerText);
                    double coordZ = Convert.ToDouble(tnode["CoordZ"].InnerText);
                    double diameter = Convert.ToDouble(tnode["Size"].InnerText);
                    bool SLPresent = false;
                    double diameter1;
                    // The width passed to the cone call is twice Size, replaced by 10 when that is
                    // zero or negative; Size 3 gives 6 and Size 0 gives 10.
                    diameter1 = diameter * 2;
                    if (diameter1 <= 0)
                        diameter1 = 10;
                    Point3d topCenter, botCenter;
                    topCenter = new Point3d();
                    topCenter.X = coordX;
                    topCenter.Y = coordY;
                    // Both centres share the collar X and Y; only their Z values are set per
                    // layer.
                    botCenter = topCenter;
                    int colorNo = 0;
                    // Get the strataLayers
                    XmlNode strataLayerNode = tnode.SelectSingleNode(".//*[name()=\"StrataLayers\"]", nsmgr1);
                    if (strataLayerNode != null)
                    {
                        XmlNodeList strataNodeList = strataLayerNode.ChildNodes;
                        // Layers are processed from the last child to the first, so after the loop
                        // topCenter.Z and colorNo hold the first child's values.
                        for (int iLoop = strataNodeList.Count - 1; iLoop >= 0; iLoop--)
                        {
                            SLPresent = true;
                            double depth = Convert.ToDouble(strataNodeList[iLoop]["PropgINTLDepth"].InnerText);
                            double bottom = Convert.ToDouble(strataNodeList[iLoop]["PropgINTLBottom"].InnerText);
                            // Elevation is parsed too, so it must be present and numeric or the
                            // exception ends processing of all boreholes.
                            double elevation = Convert.ToDouble(strataNodeList[iLoop]["Elevation"].InnerText);
                            int color = Convert.ToInt32(strataNodeList[iLoop]["PropgINTLColor"].InnerText);
                            // Depths are measured down from CoordZ; with CoordZ 100, depth 2 and
                            // bottom 5, the cone runs from Z 98 down to Z 95.
                            topCenter.Z = coordZ - depth;
                            colorNo = color;
                            botCenter.Z = coordZ - bottom;
                            ConeElement coneElement = MicroStationApp.CreateConeElement2(null, diameter1, ref botCenter, ref topCenter);
                           

                            if (coneElement != null)
                            {
                                // Add Level to the Borehole element
                                string layerName = strataNodeList[iLoop]["PropgINTLGraphic"].InnerText;
                                // Characters invalid in file names or paths are replaced by
                                // spaces, so "Clay/Silt" becomes "Clay Silt". An empty graphic
                                // text leaves the cone's level unchanged.
                                string invalid = new string(Path.GetInvalidFileNameChars()) + new string(Path.GetInvalidPathChars());
                                Regex r = new Regex(String.Format("[{0}]", Regex.Escape(invalid)));
                                layerName = r.Replace(layerName, " ");
                                if (!string.IsNullOrEmpty(layerName))
                                {
                                    try
                                    {
                                        // Adding the level is tried first; if that throws, the
                                        // existing level with the same name is looked up and used
                                        // instead.
                                        Level addedLevel = m_microstation.ActiveDesignFile.AddNewLevel(layerName);
                                        m_microstation.ActiveDesignFile.Levels.Rewrite();
                                        coneElement.let_Level(addedLevel);
                                        coneElement.Level = addedLevel;
                                    }
                                    catch (Exception)
                                    {
                                        coneElement.let_Level(m_microstation.ActiveDesignFile.Levels[layerName]);
                                        coneElement.Level = m_microstation.ActiveDesignFile.Levels[layerName];
                                    }
                                }
                                coneElement.Color = color;

                                //Handle for the Strata layer element
                                IntPtr vcInstance = (IntPtr)coneElement.MdlElementDescrP(true);
                                bool createNewInstanceResult = IModelDgnServices.CreateInstance(fileName,
                                                                                                    schemaFullPath,
                                                                                                    schemaMajorVersion,
                                                                                                    schemaMinorVersion,
                                                                                                    strataNodeList[iLoop].
                                                                                                        OuterXml,
                                                                                                    vcInstance,
                                                                                                    extendedData);
                                // A failed instance only clears the success flag; the remaining
                                // layers and boreholes are still processed.
                                if (createNewInstanceResult == false)
                                    bSuccess = false;
                            }
                        }
                    }
                    // SLPresent is set inside the layer loop, so a StrataLayers element with no
                    // children also gets no label.
                    if (SLPresent) // We don't need Borehole head if there are no strata layers
                    {
                        // The label sits Size/4 left of the collar and 8 above the first layer's
                        // top. With Size 4, CoordZ 100 and first-layer depth 0, it is placed at X
                        // minus 1 and Z 108.
                        topCenter.X = coordX - (diameter / 4);
                        topCenter.Y = coordY;
                        topCenter.Z = topCenter.Z + 8;
                        // A rotation angle of zero gives unrotated text.
                        Matrix3d rMatrix = MicroStationApp.Matrix3dFromAxisAndRotationAngle(1, 0.0);
                        TextElement textElem = MicroStationApp.CreateTextElement1(null, boreholeName.Trim(), ref topCenter,
                                                                                  ref rMatrix);
                        textElem.IsViewIndependent = true;
                        textElem.TextStyle = MicroStationApp.ActiveSettings.TextStyle;
                        // The label takes the colour of the first strata layer, because that layer
                        // was processed last.
                        textElem.TextStyle.Color = colorNo;
                        textElem.TextStyle.NodeJustification = MsdTextJustification.msdTextJustificationCenterCenter;
                        textElem.TextStyle.Justification = MsdTextJustification.msdTextJustificationCenterCenter;
                        textElem.TextStyle.Direction = MsdTextDirection.msdTextDirectionHorizontal;
                        // Text height and width are a quarter of the cone width; a width of 6
                        // gives 1.5.
                        textElem.TextStyle.Height = diameter1 / 4;
                        textElem.TextStyle.Width = diameter1 / 4;
                        textElem.Redraw(MsdDrawingMode.msdDrawingModeNormal);
                        // The label carries the borehole's full OuterXml, including its
                        // StrataLayers children.
                        IntPtr vcInstance = (IntPtr)textElem.MdlElementDescrP(true);
                        bool createNewInstanceResult = IModelDgnServices.CreateInstance(fileName, schemaFullPath,
                                                                                        schemaMajorVersion,
                                                                                        schemaMinorVersion,
                                                                                        tnode.OuterXml, vcInstance,
                                                                                        extendedData);
                        if (createNewInstanceResult == false)
                            bSuccess = false;
                    }
                }
            }
            catch (Exception e)
            {
                // Any exception stops the remaining boreholes and returns false; elements already
                // created stay in the design file.
                bSuccess = false;
                Console.WriteLine(e.StackTrace);
            }
            finally
            {
                if (xDoc != null)
                {
                    xDoc = null;
                }
                if (xSchemaDoc != null)
                {
                    xSchemaDoc = null;
                }
            }
            return bSuccess;
        }

        private LineElement CreatePointElement(XmlNode xmlNode)
        {
            LineElement curLineElement;
            // Uses only the first child of Coordinates, read from its X, Y and Z attributes.
            XmlNode coordinates = xmlNode["Coordinates"].FirstChild;
            Point3d point;
            point = new Point3d();
            point.X = Convert.ToDouble(coordinates.Attributes["X"].Value);
            point.Y = Convert.ToDouble(coordinates.Attributes["Y"].Value);
            point.Z = Convert.ToDouble(coordinates.Attributes["Z"].Value);
            // The same point is passed as both ends, giving a zero-length line that stands for a
            // point.
            curLineElement = MicroStationApp.CreateLineElement2(null, ref point, ref point);
            return curLineElement;
        }

        private ShapeElement CreateShapeElement(XmlNode xmlNode)
        {
            ShapeElement shapeElement;
            // Every Coordinates child becomes a vertex, in document order.
            XmlNodeList coordinates = xmlNode["Coordinates"].ChildNodes;
            Point3d[] points = new Point3d[xmlNode["Coordinates"].ChildNodes.Count];
            int i = 0;
            foreach (XmlNode coordinate in coordinates)
            {
                Point3d point = new Point3d();
                point.X = Convert.ToDouble(coordinate.Attributes["X"].Value);
                point.Y = Convert.ToDouble(coordinate.Attributes["Y"].Value);
                point.Z = Convert.ToDouble(coordinate.Attributes["Z"].Value);
                points[i++] = point;
            }
            // The shape is created with filled fill mode from the collected vertices.
            shapeElement = MicroStationApp.CreateShapeElement1(null, ref points, MsdFillMode.msdFillModeFilled);
            return shapeElement;
        }

        private PointStringElement CreatePolyLine(XmlNode xmlNode)
        {
            PointStringElement pointStringElement;
            // Every Coordinates child becomes a point, in document order.
            XmlNodeList coordinates = xmlNode["Coordinates"].ChildNodes;
            Point3d[] points = new Point3d[xmlNode["Coordinates"].ChildNodes.Count];
            int i = 0;
            foreach (XmlNode coordinate in coordinates)
            {
                Point3d point = new Point3d();
                point.X = Convert.ToDouble(coordinate.Attributes["X"].Value);
                point.Y = Convert.ToDouble(coordinate.Attributes["Y"].Value);
                point.Z = Convert.ToDouble(coordinate.Attributes["Z"].Value);
                points[i++] = point;
            }
            pointStringElement = MicroStationApp.CreatePointStringElement1(null, ref points, false);
            return pointStringElement;
        }

        /// <summary>
        /// Throws FileNotFoundException before loading when the path does not exist. Otherwise it
        /// returns the root element's children from a freshly loaded document.
        /// </summary>
        private XmlNodeList GetXmlFragments(string instanceFileName)
        {
            // Check file exists - could have an missing instance file exception
            if (!File.Exists(instanceFileName))
            {
                throw new FileNotFoundException(instanceFileName + " file not found. Check credentials");
            }

            var xmlDoc = new XmlDocument();
            xmlDoc.XmlResolver = null;
            xmlDoc.Load(instanceFileName);
            return xmlDoc.DocumentElement.ChildNodes;
        }


    }
}
