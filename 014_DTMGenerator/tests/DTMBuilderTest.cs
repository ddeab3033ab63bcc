/*
 * Tests that PublishDTM turns an XYZ file of points into a LandXML surface, and that it returns
 * false without writing any output when the input is missing or malformed. SetUp gives each test
 * its own random temporary folder, and TearDown deletes it recursively. The first test checks the
 * units, the project name, the axis order of a point, the number of faces and that every point is
 * used by some face.
 */
using System.IO;
using System.Linq;
using System.Xml;
using NUnit.Framework;

namespace DTMGenerator
{
    [TestFixture]
    public class DTMBuilderTest
    {
        private string dir;

        [SetUp]
        public void SetUp()
        {
            dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
        }

        [TearDown]
        public void TearDown()
        {
            Directory.Delete(dir, true);
        }

        [TestCase(true, "Metric")]
        [TestCase(false, "Imperial")]
        public void PublishDTMWritesEveryPointAndATriangulation(bool isMetric, string units)
        {
            // a 3 x 3 grid with three points inside: 12 points, 8 of them on the hull, so 2*12-2-8 = 14 triangles
            string xyz = Path.Combine(dir, "bh.xyz"), landXml = Path.Combine(dir, "bh.xml");
            // Spaces, commas and tabs are mixed as separators to show that each is accepted.
            File.WriteAllText(xyz, "0 0 1\n50,0,2\n100\t0\t3\n0 50 4\n50 50 5\n100 50 6\n0 100 7\n50 100 8\n100 100 9\n" +
                                   "25 25 10\n75 75 11\n20 90 12\n");

            Assert.IsTrue(new DTMBuilder().PublishDTM(xyz, landXml, "Site", isMetric));

            XmlDocument doc = new XmlDocument();
            doc.Load(landXml);
            XmlNamespaceManager ns = new XmlNamespaceManager(doc.NameTable);
            ns.AddNamespace("l", doc.DocumentElement.NamespaceURI);
            Assert.IsNotNull(doc.SelectSingleNode("/l:LandXML/l:Units/l:" + units, ns));
            Assert.AreEqual("Site", doc.SelectSingleNode("/l:LandXML/l:Project/@name", ns).Value);
            // The input line "20 90 12" is written as "90 20 12", with the second coordinate first
            // and the elevation last.
            Assert.AreEqual("90 20 12", doc.SelectSingleNode("//l:Pnts/l:P[@id='12']", ns).InnerText);
            var faces = doc.SelectNodes("//l:Faces/l:F", ns).Cast<XmlNode>().Select(f => f.InnerText.Split(' ')).ToList();
            Assert.AreEqual(14, faces.Count);
            // Each point id from 1 to 12 must appear in at least one face.
            CollectionAssert.AreEquivalent(Enumerable.Range(1, 12).Select(i => i.ToString()),
                                           faces.SelectMany(f => f).Distinct());
        }

        [TestCase(null)]
        [TestCase("1 2 3\n4 five 6\n")]
        public void PublishDTMOnMissingOrMalformedFileReturnsFalse(string content)
        {
            string xyz = Path.Combine(dir, "bh.xyz"), landXml = Path.Combine(dir, "bh.xml");
            // A null case writes no file, so the input path does not exist.
            if (content != null)
                File.WriteAllText(xyz, content);

            // Neither the missing file nor the line with "five" produces an output file, not even
            // a partial one.
            Assert.IsFalse(new DTMBuilder().PublishDTM(xyz, landXml, "Site", true));
            Assert.IsFalse(File.Exists(landXml));
        }
    }
}
