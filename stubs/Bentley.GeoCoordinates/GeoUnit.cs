// Replacement for the Bentley.GeoCoordinates library: the units of length and angle the dictionary names.
using System.Collections.Generic;
using System.Xml;
using System.Xml.Linq;

namespace Bentley.GeoCoordinates
{
    public enum GeoUnitBase { None = 0, Meter = 1, Degree = 2 }

    public enum GeoUnitSystem { None = 0, English = 1, Metric = 2 }

    public class GeoUnit
    {
        internal GeoUnit(XElement unit)
        {
            Name = (string)unit.Attribute("Name");
            PluralName = (string)unit.Attribute("PluralName");
            Abbreviation = (string)unit.Attribute("Abbreviation");
            EPSGCode = (int)unit.Attribute("EPSGCode");
            Base = (GeoUnitBase)global::System.Enum.Parse(typeof(GeoUnitBase), (string)unit.Attribute("Base"));
            ConversionFactor = XmlConvert.ToDouble((string)unit.Attribute("ConversionFactor"));
            System = (GeoUnitSystem)global::System.Enum.Parse(typeof(GeoUnitSystem), (string)unit.Attribute("System"));
        }

        public string Name { get; }
        public string PluralName { get; }
        public string Abbreviation { get; }
        public int EPSGCode { get; }
        public GeoUnitBase Base { get; }
        // Base units (metres or degrees) in one of this unit.
        public double ConversionFactor { get; }
        public GeoUnitSystem System { get; }

        // The unit of that name, or null where the dictionary holds none.
        public static GeoUnit FindUnit(string name)
        {
            return name != null && GeoCoordinateManager.Units.TryGetValue(name, out GeoUnit unit) ? unit : null;
        }
    }
}
