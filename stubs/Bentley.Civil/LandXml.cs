// Replacement for the Bentley.Civil LandXML exporter: writes a terrain model as one LandXML 1.x TIN surface,
// with only the members DTMGenerator calls.
using System;
using System.Globalization;
using System.Xml;

namespace Bentley.Civil.LandXml
{
    public class LandXml
    {
        private static LandXml instance;

        private LandXml()
        {
        }

        public static LandXml GetInstance()
        {
            if (instance == null)
                instance = new LandXml();
            return instance;
        }

        /// <summary>Writes the model's points (northing easting elevation) and faces (1-based point ids) to fileName.</summary>
        public void ExportDTM(Bentley.Civil.DTM.DTM dtm, string fileName, string name, string description, string version, bool isMetric)
        {
            CultureInfo ic = CultureInfo.InvariantCulture;
            string ns = "http://www.landxml.org/schema/LandXML-" + version;
            XmlDocument doc = new XmlDocument();
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", null));
            XmlElement root = Add(doc, doc, ns, "LandXML", "version", version,
                "date", DateTime.Now.ToString("yyyy-MM-dd", ic), "time", DateTime.Now.ToString("HH:mm:ss", ic));
            XmlElement units = Add(doc, root, ns, "Units");
            if (isMetric)
                Add(doc, units, ns, "Metric", "areaUnit", "squareMeter", "linearUnit", "meter", "volumeUnit", "cubicMeter",
                    "temperatureUnit", "celsius", "pressureUnit", "milliBars");
            else
                Add(doc, units, ns, "Imperial", "areaUnit", "squareFoot", "linearUnit", "foot", "volumeUnit", "cubicYard",
                    "temperatureUnit", "fahrenheit", "pressureUnit", "inHG");
            Add(doc, root, ns, "Project", "name", name, "desc", description);
            Add(doc, root, ns, "Application", "name", "DTMGenerator");
            XmlElement surface = Add(doc, Add(doc, root, ns, "Surfaces"), ns, "Surface", "name", dtm.Name, "desc", description);
            XmlElement definition = Add(doc, surface, ns, "Definition", "surfType", "TIN");
            XmlElement pnts = Add(doc, definition, ns, "Pnts");
            for (int i = 0; i < dtm.Points.Count; i++)
                Add(doc, pnts, ns, "P", "id", (i + 1).ToString(ic)).InnerText = string.Format(ic, "{0} {1} {2}",
                    dtm.Points[i].Y, dtm.Points[i].X, dtm.Points[i].Z);
            XmlElement faces = Add(doc, definition, ns, "Faces");
            foreach (int[] f in dtm.Triangles)
                Add(doc, faces, ns, "F").InnerText = string.Format(ic, "{0} {1} {2}", f[0] + 1, f[1] + 1, f[2] + 1);
            doc.Save(fileName);
        }

        private static XmlElement Add(XmlDocument doc, XmlNode parent, string ns, string tag, params string[] attributes)
        {
            XmlElement e = doc.CreateElement(tag, ns);
            for (int i = 0; i < attributes.Length; i += 2)
                e.SetAttribute(attributes[i], attributes[i + 1]);
            parent.AppendChild(e);
            return e;
        }
    }
}
