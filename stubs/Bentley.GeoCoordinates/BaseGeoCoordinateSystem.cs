// Replacement for the Bentley.GeoCoordinates library: a coordinate system of the dictionary by its key name.
// The maths is ProjNET's: the system is built as OGC WKT from its datum, projection and units, and ProjNET
// projects, unprojects and shifts between datums (by their TOWGS84 parameters).
using System;
using System.Globalization;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using Bentley.Geometry;
using ProjNet.CoordinateSystems;
using ProjNet.CoordinateSystems.Transformations;

namespace Bentley.GeoCoordinates
{
    public struct GeoPoint
    {
        public double latitude;
        public double longitude;
        public double elevation;
    }

    public class BaseGeoCoordinateSystem
    {
        public enum ProjectionCodeValue { LatLong, TransverseMercator, LambertConformalConic2SP }

        private readonly CoordinateSystem system;
        private readonly GeographicCoordinateSystem geographic;
        // Metres in one unit of the Cartesian coordinates, elevation included (ProjNET takes and gives z in metres).
        private readonly double metersPerUnit = 1;

        public BaseGeoCoordinateSystem(string keyName)
        {
            XElement definition = GeoCoordinateManager.FindSystem(keyName);
            XNamespace ns = GeoCoordinateManager.Ns;
            Name = definition.Element(ns + "KeyName").Value.Trim();
            Description = definition.Element(ns + "Description").Value.Trim();
            Units = definition.Element(ns + "Units").Value.Trim();
            XElement range = definition.Element(ns + "UsefulRange");
            MinimumUsefulLongitude = (double)range.Attribute("MinLongitude");
            MaximumUsefulLongitude = (double)range.Attribute("MaxLongitude");
            MinimumUsefulLatitude = (double)range.Attribute("MinLatitude");
            MaximumUsefulLatitude = (double)range.Attribute("MaxLatitude");

            string datum = GeoCoordinateManager.Datums[definition.Element(ns + "Datum").Value.Trim()];
            string geographicWkt = "GEOGCS[\"" + Name + "\"," + datum + ",PRIMEM[\"Greenwich\",0],UNIT[\"degree\",0.0174532925199433]]";
            XElement projection = definition.Element(ns + "Projection");
            var factory = new CoordinateSystemFactory();
            if (projection == null)
            {
                ProjectionCode = ProjectionCodeValue.LatLong;
                system = factory.CreateFromWkt(geographicWkt);
                geographic = (GeographicCoordinateSystem)system;
                return;
            }
            string projectionName = (string)projection.Attribute("Name");
            ProjectionCode = (ProjectionCodeValue)Enum.Parse(typeof(ProjectionCodeValue), projectionName.Replace("_", ""), true);
            GeoUnit unit = GeoUnit.FindUnit(Units);
            string parameters = string.Concat(projection.Attributes().Where(a => a.Name != "Name")
                .Select(a => ",PARAMETER[\"" + a.Name.LocalName + "\"," + a.Value + "]"));
            system = factory.CreateFromWkt("PROJCS[\"" + Name + "\"," + geographicWkt + ",PROJECTION[\"" + projectionName + "\"]" + parameters
                + ",UNIT[\"" + unit.Name + "\"," + unit.ConversionFactor.ToString("R", CultureInfo.InvariantCulture) + "]]");
            geographic = ((ProjectedCoordinateSystem)system).GeographicCoordinateSystem;
            metersPerUnit = unit.ConversionFactor;
        }

        public string Name { get; }
        public string Description { get; }
        // Name of the unit of the system's coordinates, for GeoUnit.FindUnit.
        public string Units { get; }
        public ProjectionCodeValue ProjectionCode { get; }
        public double MinimumUsefulLongitude { get; }
        public double MaximumUsefulLongitude { get; }
        public double MinimumUsefulLatitude { get; }
        public double MaximumUsefulLatitude { get; }

        // Cartesian coordinates of this system (in its units) to latitude and longitude on its datum.
        public void LatLongFromCartesian(out GeoPoint outLatLong, DPoint3d inCartesian)
        {
            double[] p = Transform(system, geographic, inCartesian.x, inCartesian.y, inCartesian.z * metersPerUnit);
            outLatLong = new GeoPoint { longitude = p[0], latitude = p[1], elevation = p[2] };
        }

        // Latitude and longitude on this system's datum to Cartesian coordinates of this system.
        public void CartesianFromLatLong(out DPoint3d outCartesian, GeoPoint inLatLong)
        {
            double[] p = Transform(geographic, system, inLatLong.longitude, inLatLong.latitude, inLatLong.elevation);
            outCartesian = new DPoint3d { x = p[0], y = p[1], z = p[2] / metersPerUnit };
        }

        // Latitude and longitude on this system's datum to latitude and longitude on the destination's datum.
        public void LatLongFromLatLong(out GeoPoint outLatLong, GeoPoint inLatLong, BaseGeoCoordinateSystem destination)
        {
            double[] p = Transform(geographic, destination.geographic, inLatLong.longitude, inLatLong.latitude, inLatLong.elevation);
            outLatLong = new GeoPoint { longitude = p[0], latitude = p[1], elevation = p[2] };
        }

        private static double[] Transform(CoordinateSystem source, CoordinateSystem target, double x, double y, double z)
        {
            ICoordinateTransformation transformation = new CoordinateTransformationFactory().CreateFromCoordinateSystems(source, target);
            transformation.MathTransform.Transform(ref x, ref y, ref z);
            return new[] { x, y, z };
        }
    }
}
