// Stand-in for the EC framework's system layer (Bentley.ECSystem): sessions and their created-event hook,
// repository identifiers and connections, connection information, extension discovery and event hooks.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using Bentley.Collections;
using Bentley.ECSystem.Repository;
using Bentley.ECSystem.Session;

namespace Bentley.ECSystem
{
    /// <summary>Identifies an instance by type system, schema, class and instance id.</summary>
    public class ECTypedKey
    {
        public ECTypedKey(string typeSystem, string schemaName, string className, string instanceId)
        {
            TypeSystem = typeSystem; SchemaName = schemaName; ClassName = className; InstanceId = instanceId;
        }
        public string TypeSystem { get; private set; }
        public string SchemaName { get; private set; }
        public string ClassName { get; private set; }
        public string InstanceId { get; private set; }
        public override bool Equals(object obj)
        {
            ECTypedKey k = obj as ECTypedKey;
            return k != null && k.TypeSystem == TypeSystem && k.SchemaName == SchemaName && k.ClassName == ClassName && k.InstanceId == InstanceId;
        }
        public override int GetHashCode() { return (TypeSystem + "|" + SchemaName + "|" + ClassName + "|" + InstanceId).GetHashCode(); }
        public override string ToString() { return SchemaName + ":" + ClassName + ":" + InstanceId; }
    }

    public class ECPluginIdentifier
    {
        public ECPluginIdentifier(string id, string displayName) { ID = id; DisplayName = displayName; }
        public string ID { get; private set; }
        public string DisplayName { get; private set; }
        public string ImageMoniker { get; set; }
    }
}

namespace Bentley.ECSystem.Session
{
    public class ECSession : IExtendedDataHolder
    {
        private readonly NamedValues m_data = new NamedValues();
        internal ECSession() { ID = Guid.NewGuid().ToString("N"); Culture = CultureInfo.CurrentCulture; }
        public string ID { get; private set; }
        public CultureInfo Culture { get; set; }
        public object this[string key] { get { return m_data[key]; } set { m_data[key] = value; } }
        public IReadAndRemoveNamedValues<object> ExtendedData { get { return m_data; } }
        public INamedValueSetter<object> ExtendedDataValueSetter { get { return m_data; } }
    }

    public static class SessionManager
    {
        /// <summary>Creates a session and triggers the session-created event on the loaded extensions.</summary>
        public static ECSession CreateSession()
        {
            ECSession session = new ECSession();
            int returnCode = 0;
            Bentley.ECSystem.Extensibility.EventHookManager.Trigger(SessionEvent.APPLICATION, 0, new SessionCreatedEvent(session), ref returnCode);
            return session;
        }
    }

    public static class SessionEvent { public const string APPLICATION = "ECSession"; }

    public class SessionCreatedEvent
    {
        public SessionCreatedEvent(ECSession session) { Session = session; }
        public ECSession Session { get; private set; }
    }
}

namespace Bentley.ECSystem.Repository
{
    public enum ConnectionState { Available, Disconnected, InvalidConnection }

    public class RepositoryIdentifier : IExtendedDataHolder
    {
        private readonly NamedValues m_data = new NamedValues();
        public RepositoryIdentifier(string ecPluginId, string location, string label, string description, string imageMoniker)
        {
            ECPluginID = ecPluginId; Location = location; Label = label; Description = description; ImageMoniker = imageMoniker;
        }
        public string ECPluginID { get; private set; }
        public string Location { get; private set; }
        public string Label { get; private set; }
        public string Description { get; private set; }
        public string ImageMoniker { get; private set; }
        public IReadAndRemoveNamedValues<object> ExtendedData { get { return m_data; } }
        public INamedValueSetter<object> ExtendedDataValueSetter { get { return m_data; } }
        public override bool Equals(object obj)
        {
            RepositoryIdentifier o = obj as RepositoryIdentifier;
            return o != null && o.ECPluginID == ECPluginID && string.Equals(o.Location, Location, StringComparison.OrdinalIgnoreCase);
        }
        public override int GetHashCode() { return (ECPluginID + Location.ToLowerInvariant()).GetHashCode(); }
    }

    public class ConnectionFieldInfo
    {
        public ConnectionFieldInfo(string id, string value) { ID = id; Value = value; }
        public string ID { get; set; }
        public string Value { get; set; }
    }

    public class ConnectionInfo
    {
        public ConnectionInfo(int fieldCount) { Fields = new ConnectionFieldInfo[fieldCount]; }
        public ConnectionInfo(params ConnectionFieldInfo[] fields) { Fields = fields; }
        public ConnectionFieldInfo[] Fields { get; set; }
        public string GetFieldValue(string id)
        {
            ConnectionFieldInfo f = Fields == null ? null : Fields.FirstOrDefault(x => x != null && x.ID == id);
            return f == null ? null : f.Value;
        }
    }

    public class ConnectionFormatFieldInfo
    {
        public string DisplayName { get; set; }
        public string ID { get; set; }
        public bool IsCredential { get; set; }
        public bool IsRequired { get; set; }
        public bool Masked { get; set; }
    }

    public class ConnectionFormatInfo { public ConnectionFormatFieldInfo[] Fields { get; set; } }

    public class RepositoryConnection : IExtendedDataHolder
    {
        private readonly NamedValues m_data = new NamedValues();
        public RepositoryConnection(ECSession session, RepositoryIdentifier repositoryIdentifier, ConnectionInfo connectionInfo, string login)
        {
            Session = session; RepositoryIdentifier = repositoryIdentifier; ConnectionInfo = connectionInfo; Login = login;
        }
        public ECSession Session { get; private set; }
        public RepositoryIdentifier RepositoryIdentifier { get; private set; }
        public ConnectionInfo ConnectionInfo { get; private set; }
        public string Login { get; private set; }
        public IReadAndRemoveNamedValues<object> ExtendedData { get { return m_data; } }
        public INamedValueSetter<object> ExtendedDataValueSetter { get { return m_data; } }
    }

    public class QueryPerfCounter
    {
        private readonly System.Diagnostics.Stopwatch m_watch = new System.Diagnostics.Stopwatch();
        public void Start() { m_watch.Start(); }
        public void Stop() { m_watch.Stop(); }
        public double Duration() { return m_watch.Elapsed.TotalSeconds; }
    }

    public class ECRepositoryException : Bentley.Exceptions.ECException
    {
        public ECRepositoryException(string message) : base(message) { }
        public ECRepositoryException(string message, Exception inner) : base(message, inner) { }
    }

    public class ClosedRepositoryException : ECRepositoryException
    {
        public ClosedRepositoryException(ECSession session, RepositoryIdentifier id) : base("The repository " + (id == null ? "" : id.Location) + " is not open") { }
    }

    public class LocationNotFoundException : ECRepositoryException
    {
        public LocationNotFoundException(string pluginId, string location) : base("Location not found: " + location) { Location = location; }
        public LocationNotFoundException(string pluginId, string location, string message) : base(message) { Location = location; }
        public string Location { get; private set; }
    }

    public class FailedToOpenException : ECRepositoryException
    {
        public FailedToOpenException(RepositoryIdentifier id, string message, int errorCode) : base(message) { RepositoryIdentifier = id; ErrorCode = errorCode; }
        public RepositoryIdentifier RepositoryIdentifier { get; private set; }
        public int ErrorCode { get; private set; }
    }

    public class AccessDeniedException : FailedToOpenException
    {
        public AccessDeniedException(RepositoryIdentifier id, string message, int errorCode) : base(id, message, errorCode) { }
    }

    public class InvalidConnectionInfoException : ECRepositoryException
    {
        public InvalidConnectionInfoException(string pluginId, string message) : base(message) { }
    }
}

namespace Bentley.ECSystem.Extensibility
{
    [AttributeUsage(AttributeTargets.Class)]
    public class ECExtensionAttribute : Attribute { }

    public interface IEventHookHandler
    {
        bool EventCallback(string application, int hookCode, object args, ref int returnCode);
        string[] ApplicationTypes { get; }
    }

    /// <summary>Finds the [ECExtension] classes of a plug-in assembly and keeps one instance of each.</summary>
    public static class ExtensionManager
    {
        private static readonly List<object> s_extensions = new List<object>();

        public static void LoadPlugin(Assembly assembly)
        {
            foreach (Type t in assembly.GetTypes().Where(t => t.IsClass && !t.IsAbstract && t.IsDefined(typeof(ECExtensionAttribute), false)))
                if (!s_extensions.Any(e => e.GetType() == t))
                    s_extensions.Add(Activator.CreateInstance(t));
        }

        public static IEnumerable<T> GetExtensions<T>() { return s_extensions.OfType<T>(); }
    }

    public static class EventHookManager
    {
        public enum TriggerEventFlags { Default, SynchronousEventsOnly }

        /// <summary>Calls each hook handler for the application until one returns false; returns false if one did.</summary>
        public static bool Trigger(string application, int hookCode, object args, ref int returnCode)
        {
            foreach (IEventHookHandler h in ExtensionManager.GetExtensions<IEventHookHandler>())
                if (h.ApplicationTypes.Contains(application) && !h.EventCallback(application, hookCode, args, ref returnCode))
                    return false;
            return true;
        }
    }
}
