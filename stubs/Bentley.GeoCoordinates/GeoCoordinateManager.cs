// Replacement for the Bentley.GeoCoordinates library: the catalogue of coordinate systems, read from the
// coordsys.dty.xml dictionary of a data folder and from user libraries of the same form.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Bentley.GeoCoordinates
{
    public static class GeoCoordinateManager
    {
        internal static readonly XNamespace Ns = "GeoCoordinateSystem.01.00";
        private const string DictionaryFile = "coordsys.dty.xml";

        private static bool initialized;
        // Systems in the order they were read, by key name; datums (OGC WKT) and units by name.
        internal static readonly List<XElement> Systems = new List<XElement>();
        private static readonly Dictionary<string, XElement> systemsByKey = new Dictionary<string, XElement>(StringComparer.OrdinalIgnoreCase);
        internal static readonly Dictionary<string, string> Datums = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        internal static readonly Dictionary<string, GeoUnit> Units = new Dictionary<string, GeoUnit>(StringComparer.OrdinalIgnoreCase);

        public static void Initialize(string dataFolder)
        {
            Systems.Clear();
            systemsByKey.Clear();
            Datums.Clear();
            Units.Clear();
            Load(Path.Combine(dataFolder, DictionaryFile));
            initialized = true;
        }

        // Adds the systems, datums and units of a user library; the second argument names no more than the caller's context.
        public static void AddUserLibrary(string libraryFile, object context)
        {
            if (!initialized)
                throw new InvalidOperationException("GeoCoordinateManager.Initialize has not been called.");
            Load(libraryFile);
        }

        private static void Load(string file)
        {
            XElement root = XDocument.Load(file).Root;
            if (root.Name.Namespace != Ns)
                throw new InvalidDataException(file + " is no coordinate system dictionary.");
            foreach (XElement unit in root.Elements(Ns + "Unit"))
                Units[(string)unit.Attribute("Name")] = new GeoUnit(unit);
            foreach (XElement datum in root.Elements(Ns + "Datum"))
                Datums[(string)datum.Attribute("Name")] = datum.Value.Trim();
            foreach (XElement system in root.Elements(Ns + "CoordinateSystem"))
            {
                string key = system.Element(Ns + "KeyName").Value.Trim();
                if (systemsByKey.TryGetValue(key, out XElement old))
                    Systems.Remove(old);
                systemsByKey[key] = system;
                Systems.Add(system);
            }
        }

        internal static XElement FindSystem(string keyName)
        {
            if (!initialized)
                throw new InvalidOperationException("GeoCoordinateManager.Initialize has not been called.");
            if (keyName == null || !systemsByKey.TryGetValue(keyName.Trim(), out XElement system))
                throw new ArgumentException("Unknown coordinate system key name: " + keyName);
            return system;
        }
    }
}
