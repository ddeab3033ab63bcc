// Stand-in for the EC framework's general libraries (Bentley.Collections, Bentley.Exceptions, Bentley.Logging,
// Bentley.General): named-value containers, pageable result containers, the throwing policy, the framework's
// exceptions and a logger. Only what the document-library plug-in calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.Collections
{
    public interface IReadAndRemoveNamedValues<T> : IEnumerable<KeyValuePair<string, T>>
    {
        bool ContainsKey(string key);
        T this[string key] { get; }
        bool Remove(string key);
    }

    public interface INamedValueSetter<T>
    {
        T this[string key] { set; }
        void Add(string key, T value);
    }

    public interface IExtendedParameters : IReadAndRemoveNamedValues<object> { }

    /// <summary>Holder of named values: the extended data of instances, connections, sessions, nodes and parameters.</summary>
    public class NamedValues : IExtendedParameters, INamedValueSetter<object>
    {
        private readonly Dictionary<string, object> m_values = new Dictionary<string, object>();
        public bool ContainsKey(string key) { return m_values.ContainsKey(key); }
        public object this[string key]
        {
            get { object v; return m_values.TryGetValue(key, out v) ? v : null; }
            set { m_values[key] = value; }
        }
        public void Add(string key, object value) { m_values.Add(key, value); }
        public bool Remove(string key) { return m_values.Remove(key); }
        public IEnumerator<KeyValuePair<string, object>> GetEnumerator() { return m_values.ToList().GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>Extended parameters a caller passes to a provider.</summary>
    public class ExtendedParameters : NamedValues { }

    public interface IExtendedDataHolder
    {
        IReadAndRemoveNamedValues<object> ExtendedData { get; }
        INamedValueSetter<object> ExtendedDataValueSetter { get; }
    }

    /// <summary>Typed access to one value in extended data, keyed by the accessor type.</summary>
    public class NamedValueAccessor<TAccessor, TValue>
    {
        protected NamedValueAccessor() { }
        private static string Key { get { return typeof(TAccessor).FullName; } }

        public static bool IsContainedIn(IReadAndRemoveNamedValues<object> data) { return data != null && data.ContainsKey(Key) && data[Key] is TValue; }
        public static bool IsContainedIn(IExtendedDataHolder holder) { return holder != null && IsContainedIn(holder.ExtendedData); }
        public static TValue GetFrom(IReadAndRemoveNamedValues<object> data)
        {
            if (!IsContainedIn(data)) throw new KeyNotFoundException(Key);
            return (TValue)data[Key];
        }
        public static TValue GetFrom(IExtendedDataHolder holder) { return GetFrom(holder.ExtendedData); }
        public static bool TryGetFrom(IExtendedDataHolder holder, out TValue value)
        {
            value = default(TValue);
            if (!IsContainedIn(holder)) return false;
            value = GetFrom(holder);
            return true;
        }
        public static void SetIn(IExtendedDataHolder holder, TValue value) { holder.ExtendedDataValueSetter[Key] = value; }
        public static void RemoveFrom(IExtendedDataHolder holder) { holder.ExtendedData.Remove(Key); }
    }

    public static class NamedValueExtensions
    {
        public static bool IsContainedIn<TAccessor, TValue>(this IReadAndRemoveNamedValues<object> data) { return NamedValueAccessor<TAccessor, TValue>.IsContainedIn(data); }
        public static TValue GetFrom<TAccessor, TValue>(this IReadAndRemoveNamedValues<object> data) { return NamedValueAccessor<TAccessor, TValue>.GetFrom(data); }
    }

    public static class EnumerableAdapter
    {
        public static IEnumerable<TOut> Create<TOut, TIn>(IEnumerable<TIn> source) where TIn : TOut
        {
            foreach (TIn item in source) yield return item;
        }
    }
}

namespace Bentley.EC.Persistence
{
    using System.Collections.Generic;
    /// <summary>Supplies the elements of a pageable container in order.</summary>
    public class ForwardCursorDataSupplier<T>
    {
        private readonly List<T> m_items;
        private readonly IDisposable m_owner;
        public ForwardCursorDataSupplier(IEnumerable<T> items) : this(items, null) { }
        public ForwardCursorDataSupplier(IEnumerable<T> items, IDisposable owner) { m_items = new List<T>(items); m_owner = owner; }
        internal List<T> Items { get { return m_items; } }
        internal void Dispose() { if (m_owner != null) m_owner.Dispose(); }
    }

    public class PageableContainer<T> : IDisposable
    {
        private readonly ForwardCursorDataSupplier<T> m_supplier;
        private readonly int m_count;
        public PageableContainer(Bentley.ECSystem.Session.ECSession session, int count, int pageSize, ForwardCursorDataSupplier<T> supplier)
        {
            Session = session; m_count = count; PageSize = pageSize; m_supplier = supplier;
        }
        public Bentley.ECSystem.Session.ECSession Session { get; private set; }
        public int PageSize { get; private set; }
        public int Count { get { return m_count; } }
        public T this[int index] { get { return m_supplier.Items[index]; } }
        public IEnumerable<T> ElementsInAllPages { get { return m_supplier.Items; } }
        public void Dispose() { m_supplier.Dispose(); }
    }

}

namespace Bentley.Exceptions
{
    /// <summary>Where the framework would decorate or log an exception before it is thrown; hands it back unchanged.</summary>
    public static class ThrowingPolicy
    {
        public static T Apply<T>(T exception) where T : Exception { return exception; }
    }

    public class ECException : ApplicationException
    {
        public ECException() { }
        public ECException(string message) : base(message) { }
        public ECException(string message, Exception inner) : base(message, inner) { }
    }
}

namespace Bentley.Logging
{
    public enum SEVERITY { FATAL, ERROR, WARNING, INFO, DEBUG, TRACE, PERFORMANCE = TRACE, SEVERITY_TRACE = TRACE, LOG_TRACE = TRACE }

    public interface ILogger
    {
        bool isSeverityEnabled(SEVERITY severity);
        void trace(string format, params object[] args);
        void debug(string format, params object[] args);
        void info(string format, params object[] args);
        void error(string format, params object[] args);
    }

    /// <summary>Logs to standard error those messages at or above the level named by ECOM_LOG (ERROR unless set).</summary>
    public static class LoggerManager
    {
        private class Logger : ILogger
        {
            private readonly string m_name;
            public Logger(string name) { m_name = name; }
            public bool isSeverityEnabled(SEVERITY severity)
            {
                SEVERITY level;
                if (!Enum.TryParse(Environment.GetEnvironmentVariable("ECOM_LOG") ?? "ERROR", true, out level)) level = SEVERITY.ERROR;
                return severity <= level;
            }
            private void Write(SEVERITY s, string format, object[] args)
            {
                if (!isSeverityEnabled(s)) return;
                Console.Error.WriteLine("[{0}] {1}: {2}", s, m_name, args.Length == 0 ? format : string.Format(format, args));
            }
            public void trace(string format, params object[] args) { Write(SEVERITY.TRACE, format, args); }
            public void debug(string format, params object[] args) { Write(SEVERITY.DEBUG, format, args); }
            public void info(string format, params object[] args) { Write(SEVERITY.INFO, format, args); }
            public void error(string format, params object[] args) { Write(SEVERITY.ERROR, format, args); }
        }

        public static ILogger CreateLogger(string name) { return new Logger(name); }
        public static void LogErrorAndAssert(ILogger log, string message) { log.error(message); }
        public static void LogSessionMessage(ILogger log, Bentley.ECSystem.Session.ECSession session, SEVERITY severity, string message)
        {
            if (severity == SEVERITY.ERROR) log.error(message); else log.trace(message);
        }
    }
}

namespace Bentley.General
{
    public static class FileUtilities
    {
        public static string FilePathOfAssembly(System.Reflection.Assembly assembly) { return new Uri(assembly.CodeBase).LocalPath; }
    }
}
