using System.IO;
using System.Linq;
using System.Xml;
using Bentley.Interop.MicroStationDGN;
using Bentley.IModelToolkit.Api;
using Bentley.MicroStation.InteropServices;
using NUnit.Framework;

namespace gINTPlugin
{
    [TestFixture]
    public class ValidIModelPluginTest
    {
        private static readonly ApplicationClass app = new ApplicationClass();
        private string dir;

        [SetUp]
        public void SetUp()
        {
            Utilities.ComApp = app;
            dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(Path.Combine(dir, "schema"));
        }

        [TearDown]
        public void TearDown()
        {
            Directory.Delete(dir, true);
        }

        private static string Stratum(string graphic, double depth, double bottom, int color)
        {
            return string.Format("<Layer{0}><PropgINTLDepth>{1}</PropgINTLDepth><PropgINTLBottom>{2}</PropgINTLBottom>" +
                "<Elevation>0</Elevation><PropgINTLGraphic>{3}</PropgINTLGraphic><PropgINTLColor>{4}</PropgINTLColor>" +
                "<PointID>BH-1</PointID><Description displayName=\"Description\">soil</Description></Layer{0}>",
                ValidIModelPlugin_01.RemoveSpecialCharacters(graphic), depth, bottom, graphic, color);
        }

        // A borehole of three strata of two graphics; returns what Create returned.
        private bool Create(bool is3D, double size = 0.5)
        {
            File.WriteAllText(Path.Combine(dir, "bh.xml"), "<gINTElements xmlns=\"gINTElement.02.00\"><Borehole>" +
                "<Name>BH-1</Name><CoordX>10</CoordX><CoordY>20</CoordY><CoordZ>50</CoordZ><Size>" + size + "</Size>" +
                "<Project displayName=\"Project\">North</Project><Driller displayName=\"Driller\">Smith</Driller><StrataLayers>" +
                Stratum("CL", 0, 3, 3) + Stratum("SW/SM", 3, 7, 4) + Stratum("CL", 7, 10, 5) + "</StrataLayers></Borehole></gINTElements>");
            foreach (string name in new[] { "gINTElement.02.00", "EditorCustomAttributes.01.00" })
                File.WriteAllText(Path.Combine(dir, "schema", name + ".ecschema.xml"),
                    "<ECSchema schemaName=\"" + name.Split('.')[0] + "\" version=\"02.00\" xmlns=\"http://www.bentley.com/schemas/Bentley.ECObjects.2.0\" />");
            app.OpenDesignFile(Path.Combine(dir, "site.dgn"), is3D);
            ExtendedData data = new ExtendedData();
            data.Credentials["BOREHOLEINFORMATION"] = Path.Combine(dir, "bh.xml");
            return new ValidIModelPlugin_01().Create(Path.Combine(dir, "site.dgn"),
                Path.Combine(dir, "schema", "gINTElement.02.00.ecschema.xml"), 2, 0, "Back end", "1.0", data);
        }

        private string[] Select(string file, string xpath)
        {
            XmlDocument doc = new XmlDocument();
            doc.Load(Path.Combine(dir, file));
            return doc.SelectNodes(xpath).Cast<XmlNode>().Select(n => n.Value).ToArray();
        }

        [Test]
        public void CreateDrawsTheBoreholeAndExtendsTheSchema()
        {
            Assert.IsTrue(Create(true));

            Assert.IsTrue(File.Exists(Path.Combine(dir, "EditorCustomAttributes.01.00.ecschema.xml")));
            CollectionAssert.AreEqual(new[] { "Borehole", "LayerCL", "LayerSWSM" },
                Select("gINTElement.02.00.ecschema.xml", "/*/*[local-name()='ECClass']/@typeName"));
            // strata are drawn bottom first, each on the level of its graphic in its colour, with its record attached
            CollectionAssert.AreEqual(new[] { "CL", "5", "LayerCL", "SW SM", "4", "LayerSWSM", "CL", "3", "LayerCL" },
                Select("site.dgn.xml", "//Cone/@level | //Cone/@color | //Cone/Instance/@class"));
            CollectionAssert.AreEqual(new[] { "3", "BH-1", "Borehole" },
                Select("site.dgn.xml", "//Text/@text | //Text/@color | //Text/Instance/@class"));
        }

        [Test]
        public void CreateIn2DModelReturnsFalseAndWritesNothing()
        {
            Assert.IsFalse(Create(false));
            CollectionAssert.AreEquivalent(new[] { "bh.xml" }, Directory.GetFiles(dir).Select(Path.GetFileName));
        }

        [Test]
        public void SchemaPropertiesStartAtChild5OfBoreholeAndChild6OfStratum()
        {
            Create(true);
            CollectionAssert.AreEqual(new[] { "Project", "Driller" },
                Select("gINTElement.02.00.ecschema.xml", "//*[@typeName='Borehole']/*/@propertyName"));
            CollectionAssert.AreEqual(new[] { "Description" },
                Select("gINTElement.02.00.ecschema.xml", "//*[@typeName='LayerCL']/*/@propertyName"));
        }

        [TestCase(0.5, 1.0)]
        [TestCase(0.0, 10.0)]
        public void ConeIsTwiceTheSizeOr10WhenSizeIsNotPositiveAndTheLabelAQuarterOfIt(double size, double cone)
        {
            Create(true, size);
            CollectionAssert.AreEqual(new[] { cone, cone, cone },
                app.ActiveModelReference.Elements.OfType<ConeElement>().Select(c => c.Radius));
            Assert.AreEqual(cone / 4, app.ActiveModelReference.Elements.OfType<TextElement>().Single().TextStyle.Height);
        }

        [Test]
        public void RemoveSpecialCharactersKeepsLettersDigitsDotsAndUnderscores()
        {
            Assert.AreEqual("SWSM1.a_b", ValidIModelPlugin_01.RemoveSpecialCharacters("SW/SM-1.a_b! é"));
        }
    }
}
