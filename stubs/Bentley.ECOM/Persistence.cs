// Stand-in for the EC framework's persistence layer (Bentley.EC.Persistence and its Operations and
// FileSystemResource parts): the persistence service that hands queries, change sets and operations to the
// loaded persistence providers, query results, change sets, lock/file/folder/moniker descriptors, policies,
// the operations, batch execution, transfer events and the working directory.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Bentley.Collections;
using Bentley.EC.Persistence.FileSystemResource;
using Bentley.EC.Persistence.Operations;
using Bentley.EC.Persistence.Query;
using Bentley.EC.Plugin;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem;
using Bentley.ECSystem.Extensibility;
using Bentley.ECSystem.Repository;
using Bentley.ECSystem.Session;

namespace Bentley.EC.Persistence
{
    /// <summary>
    /// Imitates the EC persistence layer with in-memory and local-disk behaviour.
    /// PersistenceService walks the persistence providers found by ExtensionManager and returns the
    /// first non-null schema or query result, or an empty QueryResults when no provider gives a
    /// query result. It passes change sets and operation lists to every provider in turn. ChangeSet
    /// keeps instances in the order they were first added, with their added, deleted or replaced
    /// state, and snapshots primitive values at BeginEdit so that changed properties can be listed
    /// later. FileResourceManager and FolderResourceManager resolve descriptor paths under the
    /// directory from WorkingDirectoryManager, which builds it from ECOM_WORKDIR or the temp folder
    /// and creates it on each call.
    /// </summary>
    public class FileBackedDescriptor : NamedValueAccessor<FileBackedDescriptor, FileBackedDescriptor>
    {
        public FileBackedDescriptor(string relativePath) : this(null, relativePath, DateTime.MinValue) { }
        public FileBackedDescriptor(string pluginId, string relativePath, DateTime lastUpdateTime)
        {
            PluginID = pluginId; RelativePath = relativePath; LastUpdateTime = lastUpdateTime;
            IsStoredByReference = relativePath != null && relativePath.IndexOf('\\') >= 0;
        }
        public string PluginID { get; private set; }
        public string RelativePath { get; private set; }
        public DateTime LastUpdateTime { get; set; }
        public bool IsStoredByReference { get; private set; }
    }

    public class FolderBackedDescriptor : NamedValueAccessor<FolderBackedDescriptor, FolderBackedDescriptor>
    {
        public FolderBackedDescriptor(string relativePath) { RelativePath = relativePath; }
        public string RelativePath { get; private set; }
    }

    [Flags]
    public enum LoadModifiers
    {
        None = 0, MinimalLoad = 0x1, AssumeInstanceOnly = 0x2, GetRelatedInstance = 0x4, LoadLockDescriptors = 0x8, GetLockProperties = 0x10,
        GenerateFileDescriptor = 0x20, GetResourceProperties = 0x40, LoadWithDescription = 0x80, NoDescriptors = 0x100, OmitFileInfo = 0x200,
        SecondaryDataFlag = 0x400, ExportBackingFiles = 0x800, ExportFolderResources = 0x1000, LoadFileAndFolderResourceAccessKeys = 0x2000, NoEvents = 0x4000
    }

    [Flags]
    public enum WriteModifiers
    {
        None = 0, RequireResourceManagement = 0x1, OperateOnResourceDeprecated = 0x2, DoNotCheckinUpdatedBackingFile = 0x4, DoNotCheckinUpdatedFolderResource = 0x8
    }

    public static class LoadModifiersUtility { public const LoadModifiers LoadModifiers_NoEvents = LoadModifiers.NoEvents; }

    public static class Utility { public const string TYPESYSTEM_ECOBJECTS = "ECObjects"; }

    public class QueryResults : PageableContainer<IECInstance>
    {
        public QueryResults(RepositoryConnection connection, int count, int pageSize, ForwardCursorDataSupplier<IECInstance> supplier, ECQuery query)
            : base(connection.Session, count, pageSize, supplier) { Query = query; }
        public ECQuery Query { get; private set; }
    }

    public enum ChangeSetElementState { unchanged, added, deleted, replaced }

    /// <summary>Instances to be written: added, deleted, or replaced with the properties changed since BeginEdit.</summary>
    public class ChangeSet : IEnumerable
    {
        private readonly List<IECInstance> m_instances = new List<IECInstance>();
        private readonly Dictionary<IECInstance, ChangeSetElementState> m_states = new Dictionary<IECInstance, ChangeSetElementState>();
        private readonly Dictionary<IECInstance, Dictionary<string, object>> m_originals = new Dictionary<IECInstance, Dictionary<string, object>>();

        private void Put(IECInstance instance, ChangeSetElementState state)
        {
            if (!m_states.ContainsKey(instance)) m_instances.Add(instance);
            m_states[instance] = state;
        }
        public void Add(IECInstance instance) { Put(instance, ChangeSetElementState.added); }
        public void MarkDeleted(IECInstance instance) { Put(instance, ChangeSetElementState.deleted); }

        /// <summary>Records the instance's present values; what differs from them later counts as changed.</summary>
        public void BeginEdit(IECInstance instance)
        {
            m_originals[instance] = instance.Where(v => v.IsPrimitive).ToDictionary(v => v.AccessString, v => v.NativeValue);
            Put(instance, ChangeSetElementState.replaced);
        }

        public ChangeSetElementState GetState(IECInstance instance)
        {
            ChangeSetElementState s;
            return m_states.TryGetValue(instance, out s) ? s : ChangeSetElementState.unchanged;
        }

        public IEnumerator GetChangedPropertiesEnumerator(IECInstance instance)
        {
            Dictionary<string, object> original;
            if (!m_originals.TryGetValue(instance, out original)) return null;
            return instance.Where(v => v.IsPrimitive && (!original.ContainsKey(v.AccessString) || !Equals(original[v.AccessString], v.NativeValue))).ToList().GetEnumerator();
        }

        public IEnumerator GetEnumerator() { return m_instances.GetEnumerator(); }
    }

    public enum LockState { None, NotLocked = None, Persistent, Permanent = Persistent, Checkedout = Persistent, LockedByOtherUser }

    public class LockDescriptor : NamedValueAccessor<LockDescriptor, LockDescriptor>
    {
        public LockDescriptor(LockState state, bool isShared, bool activeUserHoldsLock, IEnumerable<string> owners)
        {
            CurrentState = state; IsShared = isShared; ActiveUserHoldsLock = activeUserHoldsLock;
            LockOwners = owners == null ? new List<string>() : owners.ToList();
        }
        public LockState CurrentState { get; private set; }
        public bool IsShared { get; private set; }
        public bool ActiveUserHoldsLock { get; private set; }
        public List<string> LockOwners { get; private set; }
    }

    public class MonikerDescriptor
    {
        public MonikerDescriptor(string moniker) { Moniker = moniker; }
        public string Moniker { get; private set; }
    }

    public class LocationMonikerDescriptorAccessor : NamedValueAccessor<LocationMonikerDescriptorAccessor, MonikerDescriptor> { }
    public class OriginalInstanceIdAccessor : NamedValueAccessor<OriginalInstanceIdAccessor, string> { }

    /// <summary>Answers whether an instance is locked by loading its lock descriptor through the persistence service.</summary>
    public static class FileOperationHelper
    {
        public static bool IsLocked(RepositoryConnection connection, IECInstance instance, out LockDescriptor descriptor)
        {
            descriptor = new LockDescriptor(LockState.NotLocked, false, false, null);
            using (QueryResults results = PersistenceServiceFactory.GetService().ExecuteQuery(connection, QueryHelper.CreateQueryForInstanceId(instance), -1, LoadModifiers.LoadLockDescriptors))
            {
                if (results != null && results.Count > 0 && LockDescriptor.IsContainedIn(results[0].ExtendedData))
                    descriptor = LockDescriptor.GetFrom(results[0].ExtendedData);
            }
            return descriptor.CurrentState != LockState.NotLocked;
        }
    }

    public class PersistenceServicePolicy
    {
        public static class PolicyAssertionNames
        {
            public const string Deleteable = "Deleteable", FileBackable = "FileBackable", FolderBackable = "FolderBackable", Insertable = "Insertable",
                Lockable = "Lockable", Selectable = "Selectable", Updateable = "Updateable", SupportsMonikers = "SupportsMonikers",
                SupportsWorkingDirectory = "SupportsWorkingDirectory", AssignsIDsOnInsert = "AssignsIDsOnInsert";
        }
        public PolicyAssertion Deleteable, Insertable, Selectable, Updateable, SupportsWorkingDirectory, AssignsIDsOnInsert;
        public FileBackedPolicyAssertion FileBackable;
        public FolderBackedPolicyAssertion FolderBackable;
        public LockablePolicyAssertion Lockable;
        public MonikerPolicyAssertion SupportsMonikers;
    }

    public static class PersistenceServiceFactory
    {
        private static readonly PersistenceService s_service = new PersistenceService();
        public static PersistenceService GetService() { return s_service; }
    }

    /// <summary>The persistence service: hands each call to the loaded persistence providers in turn; the first that
    /// serves the connection answers.</summary>
    public class PersistenceService
    {
        private class SchemaContext : ISchemaLocater
        {
            private readonly PersistenceService m_service;
            private readonly RepositoryConnection m_connection;
            public SchemaContext(PersistenceService service, RepositoryConnection connection) { m_service = service; m_connection = connection; }
            public IECSchema LocateSchema(string fullName)
            {
                foreach (PersistenceProvider p in Providers)
                {
                    IECSchema s = p.GetSchema(m_connection, fullName);
                    if (s != null) return s;
                }
                return null;
            }
        }

        private static IEnumerable<PersistenceProvider> Providers { get { return ExtensionManager.GetExtensions<PersistenceProvider>(); } }

        public object GetSchemaContext(RepositoryConnection connection) { return new SchemaContext(this, connection); }

        public QueryResults ExecuteQuery(RepositoryConnection connection, ECQuery query) { return ExecuteQuery(connection, query, -1, LoadModifiers.None, null); }
        public QueryResults ExecuteQuery(RepositoryConnection connection, ECQuery query, int pageSize, LoadModifiers loadModifiers) { return ExecuteQuery(connection, query, pageSize, loadModifiers, null); }
        public QueryResults ExecuteQuery(RepositoryConnection connection, ECQuery query, int pageSize, LoadModifiers loadModifiers, IExtendedParameters extendedParameters)
        {
            foreach (PersistenceProvider p in Providers)
            {
                QueryResults r = p.ExecuteQuery(connection, query, pageSize, loadModifiers, extendedParameters);
                if (r != null) return r;
            }
            return new QueryResults(connection, 0, pageSize, new ForwardCursorDataSupplier<IECInstance>(new IECInstance[0]), query);
        }

        public void CommitChangeSet(RepositoryConnection connection, ChangeSet changeSet, string comments, WriteModifiers writeModifiers,
            IList<ECOperation> preCommitSequence, IList<ECOperation> postCommitSequence, BatchExecutionController<IECInstance> controller, IExtendedParameters extendedParameters)
        {
            foreach (PersistenceProvider p in Providers)
                p.CommitChangeSet(connection, changeSet, comments, writeModifiers, preCommitSequence, postCommitSequence, controller, extendedParameters);
        }

        public void ExecuteOperations(RepositoryConnection connection, PageableContainer<IECInstance> container, string comments, IList<ECOperation> operations,
            LoadModifiers loadModifiers, WriteModifiers writeModifiers, BatchExecutionController<IECInstance> controller, IExtendedParameters extendedParameters)
        {
            foreach (PersistenceProvider p in Providers)
                p.ExecuteOperations(connection, container, comments, operations, loadModifiers, writeModifiers, controller, extendedParameters);
        }

        public void ExecuteOperations(RepositoryConnection connection, ECQuery query, string comments, IList<ECOperation> operations,
            LoadModifiers loadModifiers, WriteModifiers writeModifiers, BatchExecutionController<IECInstance> controller, IExtendedParameters extendedParameters)
        {
            foreach (PersistenceProvider p in Providers)
                p.ExecuteOperations(connection, query, comments, operations, loadModifiers, writeModifiers, controller, extendedParameters);
        }
    }

    public class ECPersistenceException : Bentley.Exceptions.ECException
    {
        public ECPersistenceException() { }
        public ECPersistenceException(string message) : base(message) { }
        public ECPersistenceException(string message, Exception inner) : base(message, inner) { }
    }
    public class ResourceRequiredException : ECPersistenceException { public ResourceRequiredException() { } public ResourceRequiredException(string m) : base(m) { } }
    public class ResourceNotExistException : ECPersistenceException { public ResourceNotExistException() { } public ResourceNotExistException(string m) : base(m) { } }
    public class ResourceNotSupportedException : ECPersistenceException { }
    public class FileBackedDescriptorMissingException : ECPersistenceException { }
    public class FolderBackedDescriptorMissingException : ECPersistenceException { }
    public class InsufficientPrivilegesException : ECPersistenceException { public InsufficientPrivilegesException(string m) : base(m) { } }
    public class InstanceAlreadyLockedException : ECPersistenceException { public InstanceAlreadyLockedException(string m) : base(m) { } }
    public class LockRequiredException : ECPersistenceException { public LockRequiredException() { } public LockRequiredException(string m) : base(m) { } }
    public class OperationFailedException : ECPersistenceException { public OperationFailedException(string m) : base(m) { } public OperationFailedException(string m, Exception e) : base(m, e) { } }
    public class DuplicateInstanceException : ECPersistenceException { public DuplicateInstanceException(string m) : base(m) { } }
    public class FileTransferCancelException : ECPersistenceException { public FileTransferCancelException() { } public FileTransferCancelException(string m) : base(m) { } }
    public class InstanceDoesNotExistException : ECPersistenceException { }
    public class SchemaNotSupportedException : ECPersistenceException { public SchemaNotSupportedException(string m) : base(m) { } }
    public class InvalidOperationSequenceException : ECPersistenceException
    {
        public InvalidOperationSequenceException(string m, IList<ECOperation> operations) : base(m) { }
    }
    public class OperationNotSupportedException : ECPersistenceException
    {
        public OperationNotSupportedException(string m, IList<ECOperation> operations, int index) : base(m) { }
    }
    public class BatchExecutionTerminatedException : ECPersistenceException
    {
        public BatchExecutionTerminatedException(string m, Exception inner) : base(m ?? (inner == null ? null : inner.Message), inner) { }
    }
}

namespace Bentley.EC.Persistence.Operations
{
    public abstract class ECOperation { public bool IgnoreIfNotSupported { get; set; } }
    public class InsertOperation : ECOperation { public bool InsertOrUpdateRelatedInstances { get; set; } }
    public class UpdateOperation : ECOperation { public bool InsertOrUpdateRelatedInstances { get; set; } }
    public class InsertOrUpdateOperation : ECOperation { public bool InsertOrUpdateRelatedInstances { get; set; } }
    public class DeleteOperation : ECOperation { }
    public class ObtainLockOperation : ECOperation { }
    public class ManageLockOperation : ECOperation
    {
        private readonly NamedValues m_data = new NamedValues();
        public bool OnlyExecuteIfLockHeld { get; set; }
        public bool ReleaseLock { get; set; }
        public bool PromotePrivateWorkingCopy { get; set; }
        public IReadAndRemoveNamedValues<object> ExtendedData { get { return m_data; } }
        public INamedValueSetter<object> ExtendedDataValueSetter { get { return m_data; } }
    }
    public class ExportBackingFileOperation : ECOperation
    {
        public ExportBackingFileOperation(string exportPath) { ExportPath = exportPath; }
        public string ExportPath { get; private set; }
    }
    public class RetrieveBackingFileOperation : ECOperation { }
    public class RemoveBackingFileOperation : ECOperation { }
    public class PurgeLocalBackingFileOperation : ECOperation { public bool PurgeBackups { get; set; } public bool BackupLocalChanges { get; set; } }
    public class RefreshInstanceOperation : ECOperation { }

    public static class PersistenceOperation
    {
        public static readonly InsertOperation Insert = new InsertOperation();
        public static readonly UpdateOperation Update = new UpdateOperation();
        public static readonly DeleteOperation Delete = new DeleteOperation();
    }

    public class ExecutionError
    {
        public ExecutionError(int operationIndex, Exception exception) { OperationIndex = operationIndex; Exception = exception; }
        public int OperationIndex { get; private set; }
        public Exception Exception { get; private set; }
    }

    public class ExecutionResult<T> : IExtendedDataHolder
    {
        private readonly NamedValues m_data = new NamedValues();
        public ExecutionResult(IList<ECOperation> operations, T element, string pluginId) : this(operations, element, null, pluginId) { }
        public ExecutionResult(IList<ECOperation> operations, T element, ExecutionError error, string pluginId)
        {
            Operations = operations; Element = element; Error = error; PluginId = pluginId;
        }
        public IList<ECOperation> Operations { get; private set; }
        public T Element { get; private set; }
        public ExecutionError Error { get; private set; }
        public string PluginId { get; private set; }
        public IReadAndRemoveNamedValues<object> ExtendedData { get { return m_data; } }
        public INamedValueSetter<object> ExtendedDataValueSetter { get { return m_data; } }
    }

    /// <summary>Collects the results of a batch and lets the caller cancel it.</summary>
    public class BatchExecutionController<T>
    {
        private readonly List<ExecutionResult<T>> m_results = new List<ExecutionResult<T>>();
        public bool Canceled { get; set; }
        public List<ExecutionResult<T>> Results { get { return m_results; } }
        public void ThrowIfCanceled() { if (Canceled) throw new BatchExecutionTerminatedException("The batch was canceled", null); }
        public void RaiseExecutionResultAvailable(ExecutionResult<T> result) { m_results.Add(result); }
    }
}

namespace Bentley.EC.Persistence.FileSystemResource
{
    public class SourceRepositoryConnectionAccessor : NamedValueAccessor<SourceRepositoryConnectionAccessor, RepositoryConnection> { }

    /// <summary>Places an instance's backing file in the connection's working directory and records its state there.</summary>
    public class FileResourceManager
    {
        private readonly RepositoryConnection m_connection;
        public FileResourceManager(RepositoryConnection connection) { m_connection = connection; }
        public RepositoryConnection Connection { get { return m_connection; } }
        public string WorkingDirectory { get { return Bentley.EC.Persistence.WorkingDirectoryManager.Get(m_connection); } }

        internal static string LocalPath(string relativePath) { return relativePath.Replace('\\', Path.DirectorySeparatorChar).Replace('/', Path.DirectorySeparatorChar); }

        public string GetFileLocation(IECInstance instance)
        {
            if (!FileBackedDescriptor.IsContainedIn(instance.ExtendedData)) throw new FileBackedDescriptorMissingException();
            string relative = LocalPath(FileBackedDescriptor.GetFrom(instance.ExtendedData).RelativePath);
            return Path.IsPathRooted(relative) ? relative : Path.Combine(WorkingDirectory, relative);
        }

        private string StateFile(string relativePath) { return Path.Combine(WorkingDirectory, ".sync", LocalPath(relativePath) + ".state"); }

        /// <summary>Records which plug-in the local copy came from and the repository time it matches.</summary>
        public void SetAsSynchronizedWithRepository(IECInstance instance, string pluginId, string relativePath, DateTime lastUpdateTime)
        {
            string state = StateFile(relativePath);
            Directory.CreateDirectory(Path.GetDirectoryName(state));
            File.WriteAllText(state, pluginId + "\n" + lastUpdateTime.ToString("o"));
        }

        public void BackupLocalChanges(IECInstance instance)
        {
            string file = GetFileLocation(instance);
            if (File.Exists(file)) File.Copy(file, file + ".bak", true);
        }

        public void PurgeBackups(IECInstance instance)
        {
            string file = GetFileLocation(instance) + ".bak";
            if (File.Exists(file)) File.Delete(file);
        }

        public void Purge(IECInstance instance)
        {
            string file = GetFileLocation(instance);
            if (File.Exists(file)) { File.SetAttributes(file, FileAttributes.Normal); File.Delete(file); }
            string state = StateFile(FileBackedDescriptor.GetFrom(instance.ExtendedData).RelativePath);
            if (File.Exists(state)) File.Delete(state);
        }
    }

    public class FolderResourceManager
    {
        private readonly RepositoryConnection m_connection;
        public FolderResourceManager(RepositoryConnection connection) { m_connection = connection; }
        public string GetFolderLocation(IECInstance instance)
        {
            if (!FolderBackedDescriptor.IsContainedIn(instance.ExtendedData)) throw new FolderBackedDescriptorMissingException();
            return Path.Combine(Bentley.EC.Persistence.WorkingDirectoryManager.Get(m_connection), FileResourceManager.LocalPath(FolderBackedDescriptor.GetFrom(instance.ExtendedData).RelativePath));
        }
    }

    public class TransferEvent
    {
        protected TransferEvent(ECSession session, int threadId) { Session = session; ThreadId = threadId; }
        public ECSession Session { get; private set; }
        public int ThreadId { get; private set; }
        public const string APPLICATION = "FileTransfer";

        /// <summary>Hands the event to the loaded hook handlers; returns 0 when one cancels it, else 1.</summary>
        public int Trigger(bool asynchronous, EventHookManager.TriggerEventFlags flags)
        {
            int returnCode = 1;
            EventHookManager.Trigger(APPLICATION, HookCode, this, ref returnCode);
            return returnCode;
        }
        protected virtual int HookCode { get { return 0; } }
    }

    public class TransferStartedEvent : TransferEvent
    {
        public TransferStartedEvent(ECSession session, string pluginId, string fileName, long fileSize, int threadId, int fileCount)
            : base(session, threadId) { PluginId = pluginId; FileName = fileName; FileSize = fileSize; FileCount = fileCount; }
        public string PluginId { get; private set; }
        public string FileName { get; private set; }
        public long FileSize { get; private set; }
        public int FileCount { get; private set; }
        protected override int HookCode { get { return 1; } }
    }

    public class TransferInProgressUpdateEvent : TransferEvent
    {
        public TransferInProgressUpdateEvent(ECSession session, long fileSize, long bytesTransfered, int threadId, string fileName)
            : base(session, threadId) { FileSize = fileSize; BytesTransfered = bytesTransfered; FileName = fileName; }
        public long FileSize { get; set; }
        public long BytesTransfered { get; set; }
        public string FileName { get; private set; }
        protected override int HookCode { get { return 2; } }
    }

    public class TransferEndedEvent : TransferEvent
    {
        public TransferEndedEvent(ECSession session, int threadId, int status, Exception error) : base(session, threadId) { Status = status; Error = error; }
        public int Status { get; private set; }
        public Exception Error { get; private set; }
        protected override int HookCode { get { return 3; } }
    }
}

namespace Bentley.EC.Persistence.FileSystemResource.WorkingDirectoryManager
{
    public class WorkingDirectoryNameOverrideAccessor : NamedValueAccessor<WorkingDirectoryNameOverrideAccessor, string> { }
}

namespace Bentley.EC.Persistence
{
    /// <summary>The working directory of a connection: ECOM_WORKDIR (else the temp folder)/&lt;name override or repository label&gt;.</summary>
    public static class WorkingDirectoryManager
    {
        public static string Get(RepositoryConnection connection)
        {
            string root = Environment.GetEnvironmentVariable("ECOM_WORKDIR");
            if (string.IsNullOrEmpty(root)) root = Path.Combine(Path.GetTempPath(), "ecom-workdir");
            string name;
            if (!Bentley.EC.Persistence.FileSystemResource.WorkingDirectoryManager.WorkingDirectoryNameOverrideAccessor.TryGetFrom(connection, out name) || string.IsNullOrEmpty(name))
                name = connection.RepositoryIdentifier.Label;
            foreach (char c in Path.GetInvalidFileNameChars()) name = name.Replace(c, '_');
            string dir = Path.Combine(root, name);
            Directory.CreateDirectory(dir);
            return dir;
        }
    }
}

namespace Bentley.EC.Plugin
{
    public class PolicyAssertion
    {
        public PolicyAssertion(bool value) { Value = value; }
        public bool Value { get; private set; }
    }
    public class FileBackedPolicyAssertion : PolicyAssertion { public FileBackedPolicyAssertion(bool v) : base(v) { } public bool Required { get; set; } }
    public class FolderBackedPolicyAssertion : PolicyAssertion { public FolderBackedPolicyAssertion(bool v) : base(v) { } public bool Required { get; set; } }
    public class LockablePolicyAssertion : PolicyAssertion
    {
        public LockablePolicyAssertion(bool v) : base(v) { }
        public bool SupportsPrivateRepositoryWorkingCopy { get; set; }
        public bool RequiresLockBeforeUpdate { get; set; }
    }
    public class MonikerPolicyAssertion : PolicyAssertion
    {
        public MonikerPolicyAssertion(bool persistent, bool location) : base(location) { SupportsPersistentMonikers = persistent; SupportsLocationMonikers = location; }
        public bool SupportsPersistentMonikers { get; private set; }
        public bool SupportsLocationMonikers { get; private set; }
    }

}
