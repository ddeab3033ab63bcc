// Stand-in for the iModel toolkit of the MicroStation CAD program (Bentley.IModelToolkit.Api / .DgnApi) and for
// Bentley.MicroStation.InteropServices.Utilities: the plug-in contracts the iModel engine loads, the data it hands
// over, and CreateInstance, which attaches an EC instance of a class of the given schema to an element and writes
// the element to its model.
using System;
using System.Collections;
using System.Linq;
using System.Xml;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.IModelToolkit.Api
{
    /// <summary>Marks a class the iModel engine creates to make an iModel.</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class IModelCreateExtensionAttribute : Attribute
    {
    }

    public interface IIModelEnginePlugin
    {
        string GetIdentifier();
    }

    public interface IIModelCreate
    {
        bool Create(string fileNamePath, string schemaFullPath, int schemaMajorVersion, int schemaMinorVersion,
                    string productName, string productVersion, IExtendedData extendedData);
    }

    public interface IExtendedData
    {
        IDictionary Credentials { get; }
    }

    public class ExtendedData : IExtendedData
    {
        private readonly Hashtable credentials = new Hashtable();

        public IDictionary Credentials
        {
            get { return credentials; }
        }
    }
}

namespace Bentley.IModelToolkit.DgnApi
{
    using Bentley.IModelToolkit.Api;

    public static class IModelDgnServices
    {
        /// <summary>
        /// Attaches instanceXml (an EC instance, its root element named after its class) to the element behind
        /// elementDescriptor and writes the element to its model. False when the element is unknown, the XML does
        /// not parse, or the schema file holds no ECClass of that name.
        /// </summary>
        public static bool CreateInstance(string instanceFileName, string schemaFullPath, int schemaMajorVersion,
                                          int schemaMinorVersion, string instanceXml, IntPtr elementDescriptor,
                                          IExtendedData extendedData)
        {
            Element element = Element.FromDescriptor(elementDescriptor);
            if (element == null)
                return false;
            try
            {
                XmlDocument instance = new XmlDocument();
                instance.LoadXml(instanceXml);
                XmlDocument schema = new XmlDocument();
                schema.XmlResolver = null;
                schema.Load(schemaFullPath);
                string className = instance.DocumentElement.LocalName;
                if (!schema.DocumentElement.ChildNodes.OfType<XmlElement>()
                        .Any(c => c.LocalName == "ECClass" && c.GetAttribute("typeName") == className))
                    return false;
                element.Instances.Add(new ECInstance
                {
                    SchemaName = string.Format("{0}.{1:00}.{2:00}", schema.DocumentElement.GetAttribute("schemaName"),
                                               schemaMajorVersion, schemaMinorVersion),
                    ClassName = className,
                    Source = instanceFileName,
                    Xml = instanceXml
                });
            }
            catch (Exception)
            {
                return false;
            }
            if (!element.Model.Elements.Contains(element))
                element.Model.Elements.Add(element);
            return true;
        }
    }
}

namespace Bentley.MicroStation.InteropServices
{
    public static class Utilities
    {
        /// <summary>The running MicroStation application, set by the host that loads the plug-in.</summary>
        public static Application ComApp { get; set; }
    }
}
