/*
 * Maps a document in a SharePoint document library onto an EC instance and carries out its
 * repository operations: existence checks, inserting and updating the file, and checking it out,
 * in or back. Uploads go through the FrontPage RPC handler inside transfer start, progress and end
 * events. Newly inserted documents are reloaded from the server by moniker, while updates can also
 * send changed metadata and then check the file in or out. The state these methods share sits in
 * the instance's extended data: a FileBackedDescriptor that ties the item to a working-directory
 * path and modification time, and a LockDescriptor that records who holds the check-out. Most
 * operations need the FileBackedDescriptor first, so they build or refresh it through
 * SetFileDescriptor before they compute paths or upload.
 */
using System;
using System.Net;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Operations;
using Bentley.EC.Persistence.Query;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem.Extensibility;
using Bentley.ECSystem.Repository;
using System.IO;
using Bentley.FrontPageRPC;
using Bentley.EC.Persistence.FileSystemResource;
using System.Web.Services.Protocols;
using System.Threading;
using Bentley.Collections;
using Bentley.Exceptions;
using System.Globalization;

namespace Bentley.ECOM.SharePointPlugin
    {
    using FrontPageRPC = Bentley.FrontPageRPC.FrontPageRPC;
    /// <summary>
    /// A list item of document object type whose work is done against the Instance it wraps and
    /// that instance's extended data.
    /// </summary>
    internal class SPDocument : SPListItem
        {
        /// <summary>
        /// Sets eight required property names on the item; Modified, FileRef and ServerUrl among
        /// them are the same values SetFileDescriptor reads from the instance to build a descriptor
        /// without a server query.
        /// </summary>
        internal SPDocument() : base (FSObjectType.DOCUMENT)
            {
            string[] requiredProperties = new String[8];
            requiredProperties[0]  = "FileRef";
            requiredProperties[1]  = "FileDirRef";
            requiredProperties[2]  = "ID";
            requiredProperties[3]  = "ServerUrl";
            requiredProperties[4]  = "Modified";
            requiredProperties[5]  = SPConstants.PROP_CHECK_OUT_USER_ID;
            requiredProperties[6]  = SPConstants.PROP_AUTHOR;
            requiredProperties[7]  = SPConstants.PROP_EDITOR;

            this.RequiredProperties = requiredProperties;
            }
        
        /// <summary>
        /// Returns false when no file descriptor can be built or the server has no etag for the
        /// file; otherwise it rewrites the InstanceId from the etag and returns true.
        /// </summary>
        internal override bool Exists (RepositoryConnection connection)
            {
            // Any exception while building the descriptor, such as InstanceDoesNotExistException
            // when the server query finds nothing, is caught and reported as a missing document
            // instead of being passed on.
            if (! FileBackedDescriptor.IsContainedIn (Instance.ExtendedData))
                {
                try
                    {
                    SetFileDescriptor (connection, true);
                    }
                catch
                    {
                    return false;
                    }
                }
            
            string filename;
            // Only the returned parent path is used here; the file name comes from the
            // descriptor's relative path instead of the out value.
            string parentDocPath = this.GetDestinationPath (connection, SPConstants.REL_CLASS_DOCUMENT_PARENT, out filename);
            string docLibFilename = Path.GetFileName(FileBackedDescriptor.GetFrom (Instance.ExtendedData).RelativePath);
            
            // A document needs to have an ID to exist
            FrontPageRPC frontPageRPCHandler = GetFrontPageRPCHandler (connection);

            // The URL asked for is the parent folder joined with "/" and the bare file name,
            // relative to the repository location.
            Dictionary<string, DocumentProperty> docMetaInfo = frontPageRPCHandler.GetDocumentMetaInfo (connection.RepositoryIdentifier.Location, parentDocPath + "/" + docLibFilename);
            if (! docMetaInfo.ContainsKey ("vti_etag"))
                return false;
            
            string vtiIdValue = docMetaInfo["vti_etag"].PropertyValue as string;
            
            // Commas in the etag become colons, so an etag such as "A,7" gives the id "A:7", which
            // is the list-and-ID form that later Split(':') calls take apart.
            Instance.InstanceId = vtiIdValue.Replace (',', ':');
                
            return true;
            }

        /// <summary>
        /// Uploads a new local file into the parent folder, then reloads the item from the server
        /// so the instance gets the server's id, descriptor and property values.
        /// </summary>
        internal override void Insert (RepositoryConnection connection, WriteModifiers writeModifiers, string comments, InsertOperation insertOperation)
            {
            // Inserting needs resource management because the content comes from a local file;
            // without that flag the call fails before any work is done.
            if ((writeModifiers & WriteModifiers.RequireResourceManagement) != WriteModifiers.RequireResourceManagement)
                 throw ThrowingPolicy.Apply (new ResourceRequiredException ());

            // The timer exists only when trace logging is on, which is why the finally block
            // checks it for null before stopping it.
            QueryPerfCounter counter = null;
            if (Logger.Instance.isSeverityEnabled(Bentley.Logging.SEVERITY.TRACE))
                {
                Logger.Instance.trace("ENTER: SPDocument.Insert");
                counter = new QueryPerfCounter();
                counter.Start();
                }

            try
                {
                string localFilePath = null;
                FileBackedDescriptor fileBackedDescriptor = null;
                // A descriptor is required here, unlike Exists and Delete, which build one on
                // demand.
                if (!FileBackedDescriptor.IsContainedIn (Instance.ExtendedData))
                    {
                    throw ThrowingPolicy.Apply (new FileBackedDescriptorMissingException());
                    }

                fileBackedDescriptor = FileBackedDescriptor.GetFrom (Instance.ExtendedData);
                localFilePath = fileBackedDescriptor.RelativePath;

                // When a source connection is attached, the file is looked up through a resource
                // manager on this connection instead of the descriptor's raw relative path.
                if (SourceRepositoryConnectionAccessor.IsContainedIn (Instance.ExtendedData))
                    {
                    FileResourceManager  manager = new FileResourceManager(connection);
                    localFilePath = manager.GetFileLocation(Instance);
                    }

                if (! File.Exists (localFilePath))
                    {    
                    throw ThrowingPolicy.Apply (new FileNotFoundException (Resources.LocalizedStrings.GetString ("LocalFileNotFound", connection.Session.Culture), localFilePath));
                    }
                
                string relativeDocPath;
                // A null folder means the parent relationship gave no destination, and the item
                // cannot be placed.
                string destinationFolder = this.GetDestinationPath(connection, SPConstants.REL_CLASS_DOCUMENT_PARENT, out relativeDocPath);
                if (destinationFolder == null)
                    {
                    throw ThrowingPolicy.Apply (new ResourceNotExistException (Resources.LocalizedStrings.GetString ("DestinationPathNotFound", connection.Session.Culture)));
                    }
                
                // The server file name is always the local file name, so a folder "Docs/Specs" and
                // a local "C:\wd\a.dgn" upload to "Docs/Specs/a.dgn"; the option only creates, and
                // nothing stays checked out.
                UploadDocument (connection, destinationFolder + "/" + Path.GetFileName(localFilePath), localFilePath, FrontPageRPC.PutDocumentOptions.PutDocumentJustCreating, comments, false, null);
                
                // The same destination URL must be passed here because UpdateInstance finds the
                // new item by a moniker built from it.
                this.UpdateInstance (connection, destinationFolder + "/" + Path.GetFileName(localFilePath), localFilePath);
                }
            finally
                {
                if(counter != null)
                    {
                    counter.Stop();
                    Logger.Instance.trace("PERF: Insert() execution time = " + counter.Duration());
                    }
                // The exit trace runs on both success and failure because it sits in the finally
                // block.
                Logger.Instance.trace("EXIT: SPDocument.Insert");
                }
            }
        
        /// <summary>
        /// Builds the descriptor from the server before deletion when it is missing; if the item is
        /// gone, SetFileDescriptor throws and the base delete never runs.
        /// </summary>
        internal override void Delete (RepositoryConnection connection, bool ignoreIfNotSupported)
            {
            if (!FileBackedDescriptor.IsContainedIn (Instance.ExtendedData))
                {
                SetFileDescriptor(connection, true);
                }
            
            base.Delete (connection, ignoreIfNotSupported);
            }

        /// <summary>
        /// Checks the document out for the current user and records the outcome in a
        /// LockDescriptor; each known FrontPage RPC error code turns into its own repository
        /// exception.
        /// </summary>
        internal override void ObtainLock (RepositoryConnection connection, bool ignoreIfNotSupported)
            {
            string documentUrl = GetDocumentUrl (connection);

            FrontPageRPC fprpc = GetFrontPageRPCHandler (connection);

            try
                {
                fprpc.CheckOutDocument (connection.RepositoryIdentifier.Location, documentUrl);
                LockDescriptor.SetIn (Instance, Utility.CreateLockDescriptor (true, true, Utility.GetCurrentUser(connection)));
                }
            catch (FrontPageRPCException e)
                {
                // reassert marks the one failure that counts as success, a check-out refused
                // because the current user already holds it.
                bool reassert = false;
                string lockOwner = null;

                //When we checkout a document to the current user it will fail. This means that the lock was not updated.
                if (e.ErrorCode == SPConstants.FPRPC_ERR_ALREADY_CHECKED_OUT)
                    {
                    string checkedOutTo = Utility.GetCurrentUser(connection);
                    // The owner is the text after "by " with its last character removed, so a
                    // message ending "checked out by user1." yields "user1".
                    int lockOwnerStart = e.Message.IndexOf(" by ");

                    // Finding the Lock Owner from the error message.
                    if(lockOwnerStart == -1) //Lock Owner not found
                        {
                        lockOwner = Resources.LocalizedStrings.GetString("AnotherUser");
                        }
                    else
                        {
                        lockOwner = e.Message.Substring(e.Message.IndexOf("by ") + 3);
                        // Remove '.' at the end of lockOwner string.
                        lockOwner = lockOwner.Remove (lockOwner.Length - 1, 1);
                        }
                    // Checking if we already hold the lock or somebody else
                    if (e.Message.ToLowerInvariant().Contains (checkedOutTo.ToLowerInvariant()))
                        {
                        reassert = true;
                        Logger.Instance.debug ("File " + e.Url + " already checked out to current user.");
                        }

                    // Updating the extended data with callers Lock Descriptor
                    LockDescriptor.SetIn (Instance, Utility.CreateLockDescriptor(true, true, Utility.GetCurrentUser(connection)));
                    }
                else if (e.ErrorCode == SPConstants.FPRPC_ERR_ACCESS_DENIED)
                    {
                    // The lock descriptor is cleared to unlocked before the privileges exception
                    // is raised, so callers see no lock state.
                    LockDescriptor.SetIn (Instance, Utility.CreateLockDescriptor(false, false, null));
                    Logger.Instance.debug("Checkout failed because " + e.Url + " is denied by user's permission level");
                    throw ThrowingPolicy.Apply (new InsufficientPrivilegesException(Resources.LocalizedStrings.GetString("CheckOutFailed") + string.Format(Resources.LocalizedStrings.GetString("InsufficientAccess"), e.Url)));
                    }
                else if (e.ErrorCode == SPConstants.FPRPC_ERR_INVALID_URL)
                    {
                    // Invalid URLs leave the method here, so they never reach the already-locked
                    // handling below.
                    throw ThrowingPolicy.Apply (new Bentley.ECSystem.Repository.LocationNotFoundException (SPConstants.PLUGINID, e.Url, e.Message)); 
                    // Remember: to see the description message in the ECOperationFailed catches, the exception 
                    // has to "derive" from Bentley.ECSystem.Repository.ECRepositoryException.
                    }

                // Trying to Checkout a document checked out to someone else will fail. Update the lock descriptor and throw exception.
                if (!reassert)
                    {
                    // Error codes not matched above also reach this block, with lockOwner still
                    // null.
                    Logger.Instance.debug("Checkout failed because " + e.Url + " already checked out by " + lockOwner);
                    
                    // Records the document as locked but not by the active user, naming the owner
                    // parsed from the message.
                    LockDescriptor.SetIn (Instance, Utility.CreateLockDescriptor (true, false, lockOwner));
                    throw ThrowingPolicy.Apply (new InstanceAlreadyLockedException(Resources.LocalizedStrings.GetString("CheckOutFailed") + string.Format(Resources.LocalizedStrings.GetString("AlreadyCheckedOutError"), e.Url, lockOwner)));
                    }
                }
            }

        /// <summary>
        /// Sends the file plus changed metadata when resource management is requested and a
        /// descriptor exists; otherwise only the changed properties are written through
        /// UpdateProperties.
        /// </summary>
        internal override void Update (RepositoryConnection connection, ChangeSet changeSet, WriteModifiers writeModifiers, 
                                       string comments, UpdateOperation updateOperation, ManageLockOperation manageLock,
                                       Bentley.Collections.IExtendedParameters extendedParameters)
            {
            QueryPerfCounter counter = null;
            Logger.Instance.trace("ENTER: Document.Update");
            if(Logger.Instance.isSeverityEnabled(Bentley.Logging.SEVERITY.TRACE))
                {
                counter = new QueryPerfCounter();
                counter.Start();
                }

            try
                {
                if ((writeModifiers & WriteModifiers.RequireResourceManagement) == WriteModifiers.RequireResourceManagement && FileBackedDescriptor.IsContainedIn (Instance.ExtendedData))
                    {
                    string documentUrl = this.GetDocumentUrl(connection);

                    Dictionary<string, DocumentProperty> properties = new Dictionary<string, DocumentProperty> ();
                    if (changeSet != null)
                        {
                        // Changed values of the document instance go in first, then those of
                        // related list-item instances, into one dictionary.
                        AddChangedProperties (properties, changeSet, this.Instance);
                        // The part of the InstanceId before the first colon names the list whose
                        // dynamic item class is looked up.
                        IECClass classDefinition = Utility.GetDynamicListItemClass (connection, Instance.InstanceId.Split (':') [0]);
                        IECRelationshipClass xpoRelationship = Instance.ClassDefinition.Schema.GetClass(SPConstants.REL_CLASS_XPO_LIST_ITEM) as IECRelationshipClass;
                        if (classDefinition != null)
                            {
                            // Only forward relationships of the XPO list-item class to instances
                            // of that dynamic class are visited; a property name already present
                            // is overwritten by the later value.
                            foreach (IECInstance relInstance in Instance.GetRelationshipInstances().GetRelatedInstances (xpoRelationship, RelatedInstanceDirection.Forward, classDefinition))
                                {
                                this.AddChangedProperties (properties, changeSet, relInstance);
                                }
                            }
                        }
                    // With a null changeSet the dictionary stays empty, so the file is uploaded
                    // with no metadata changes.
                    this.UpdateFileInRepository (connection, comments, properties, manageLock, extendedParameters);
                    }
                else
                    {
                    this.UpdateProperties(connection, changeSet);
                    }
                }
            catch (System.Exception)
                {
                throw;
                }
            finally
                {
                if(counter != null)
                    {
                    counter.Stop();
                    Logger.Instance.trace("PERF: Update() execution time = " + counter.Duration());
                    }
                Logger.Instance.trace("EXIT: Document.Update");
                }
            }

        /// <summary>
        /// Checks a held document in and either keeps, releases or undoes the check-out, depending
        /// on the operation's flags.
        /// </summary>
        internal override void ManageLock (RepositoryConnection connection, ManageLockOperation manageLockOperation, string comments)
            {
            if (manageLockOperation.OnlyExecuteIfLockHeld)
                {
                // A missing descriptor is fetched from the server first, because the held-lock
                // test needs one.
                if (! LockDescriptor.IsContainedIn (Instance.ExtendedData))
                    GetLockDescriptor(connection, Instance);
                LockDescriptor lockDescriptor = LockDescriptor.GetFrom (Instance.ExtendedData);

                // When the caller asked to act only on a held lock and the user does not hold it,
                // the call returns silently with no error.
                if (! lockDescriptor.ActiveUserHoldsLock)
                    return;
                }

            if (! manageLockOperation.ReleaseLock)
                {
                // Without ReleaseLock the document is checked in to publish the version and then
                // checked out again, so the user keeps the lock.
                this.CheckInDocument (connection, this.GetFrontPageRPCHandler(connection), comments, this.GetDocumentUrl (connection), manageLockOperation.ExtendedData);
                this.ObtainLock(connection, true);
                }
            else
                {
                if (manageLockOperation.PromotePrivateWorkingCopy)
                    {
                    this.CheckInDocument (connection, this.GetFrontPageRPCHandler(connection), comments, this.GetDocumentUrl (connection), manageLockOperation.ExtendedData);
                    }
                else
                    {
                    // Releasing without promotion undoes the check-out through Free instead of
                    // checking the document in.
                    this.Free (connection, this.GetFrontPageRPCHandler (connection), this.GetDocumentUrl (connection));
                    }

                // Description: Update the LockDescriptor after Free Instance. This is needed if ManageLock operation
                // is chained with anyother operation like Update and IUM writes back the Instance in Finally block.
                GetLockDescriptor (connection, Instance);
                }
            }

        /// <summary>
        /// Undoes the current user's check-out; it needs a URL and a lock held by the active user,
        /// and wraps RPC failures as OperationFailedException.
        /// </summary>
        private void Free (RepositoryConnection connection, FrontPageRPC frontPageRPC, string documentUrl)
            {
            if (documentUrl == null)
                {
                throw ThrowingPolicy.Apply (new ResourceNotExistException());
                }

            LockDescriptor lockDescriptor;

            // A descriptor already in the extended data is used without asking the server; only
            // when it is absent is the lock state queried and stored.
            if (LockDescriptor.IsContainedIn (Instance.ExtendedData))
                lockDescriptor = LockDescriptor.GetFrom (Instance.ExtendedData);
            else
                lockDescriptor = this.GetLockDescriptor(connection, Instance);

            if (! lockDescriptor.ActiveUserHoldsLock)
                {
                // can't free if we don't own the lock ...
                throw ThrowingPolicy.Apply (new LockRequiredException());
                }

            try
                {
                frontPageRPC.UnCheckOutDocument (connection.RepositoryIdentifier.Location, documentUrl);
                }
            catch (FrontPageRPCException e)
                {
                throw ThrowingPolicy.Apply (new OperationFailedException (e.Message));
                }
            }

        /// <summary>
        /// Checks the document in after confirming the active user holds the lock, choosing between
        /// the Lists web service and the FrontPage RPC handler.
        /// </summary>
        private void CheckInDocument(RepositoryConnection connection, FrontPageRPC fprpc, string comments, string documentUrl, Bentley.Collections.IReadAndRemoveNamedValues<object> contextData)
            {
            if (documentUrl == null)
                {
                throw ThrowingPolicy.Apply (new ResourceNotExistException());
                }

            LockDescriptor lockDescriptor;

            if (LockDescriptor.IsContainedIn (Instance.ExtendedData))
                lockDescriptor = LockDescriptor.GetFrom (Instance.ExtendedData);
            else
                lockDescriptor = GetLockDescriptor(connection, Instance);

            if (! lockDescriptor.ActiveUserHoldsLock)
                {
                // Owners are joined with a trailing separator, so owners "u1" and "u2" show as
                // "u1, u2, " in the message.
                if (lockDescriptor.CurrentState == LockState.LockedByOtherUser)
                    {
                    StringBuilder lockOwner = new StringBuilder();
                    foreach (string s in lockDescriptor.LockOwners)
                        {
                        lockOwner.Append (s);
                        lockOwner.Append (", ");
                        }
                    throw ThrowingPolicy.Apply (new InstanceAlreadyLockedException (string.Format (Resources.LocalizedStrings.GetString ("AlreadyCheckedOutError"), documentUrl, lockOwner.ToString ())));
                    }

                // Any other state without the user's lock, such as not locked at all, raises
                // LockRequiredException.
                throw ThrowingPolicy.Apply (new LockRequiredException());
                }

            // -1 means no ServerVersion was recorded on the connection; a stored value that is not
            // numeric makes Int32.Parse throw.
            int serverVersion = -1;
            if(connection.ExtendedData.ContainsKey("ServerVersion"))
                {
                serverVersion = Int32.Parse(connection.ExtendedData["ServerVersion"].ToString());
                }

            string checkInType = null;
            // Any failure while reading the context, including a null contextData, leaves
            // checkInType null and so selects the RPC check-in.
            try
                {
                if (contextData.ContainsKey ("CheckInType"))
                    {
                    checkInType = contextData ["CheckInType"].ToString ();
                    }
                }
            catch (System.Exception)
                { 
                }
            
            // Do the actual sharepoint checkin
            try
                {
                // ServerVersion "3" with a CheckInType uses the web service, which accepts the
                // type; ServerVersion "2", or no type, uses the RPC call, which takes only
                // comments.
                if (checkInType != null && serverVersion == 3)    // Check in with CheckInType
                    {
                    // Create a service instance of the document and use it to check in.
                    this.CheckInDocument (connection, documentUrl, comments, checkInType);
                    }
                else    // Use already created fprpc.
                    {
                    fprpc.CheckInDocument (connection.RepositoryIdentifier.Location, documentUrl, comments);
                    }
                }
            catch (FrontPageRPCException e)
                {
                throw ThrowingPolicy.Apply (new OperationFailedException (e.Message));
                }
            }

        /// <summary>
        /// Checks the file in through the Lists web service using its full URL, the repository
        /// location joined with "/" and the document URL, and the given check-in type.
        /// </summary>
        private void CheckInDocument (RepositoryConnection connection, string documentUrl, string comments, string checkInType)
            {
            Lists spListService = SPList.CreateService (connection);
            try
                {
                bool bSuccessfulCheckin = spListService.CheckInFile(connection.RepositoryIdentifier.Location + "/" + documentUrl, comments, checkInType);

                // The service reports failure by returning false rather than throwing, so the
                // result is turned into an OperationFailedException.
                if (!bSuccessfulCheckin)
                    {
                    throw ThrowingPolicy.Apply (new OperationFailedException (string.Format (Resources.LocalizedStrings.GetString ("CheckinFailed"), connection.RepositoryIdentifier.Location + "/" + documentUrl)));
                    }
                }
            catch (WebException we)
                {
                // Timeouts get a separate message that includes the web error text; other web
                // failures share the general check-in failure message.
                if(we.Status == WebExceptionStatus.Timeout)
                    {
                    throw ThrowingPolicy.Apply (new OperationFailedException (string.Format (Resources.LocalizedStrings.GetString ("CheckinFailedSessionTimeout"), connection.RepositoryIdentifier.Location + "/" + documentUrl, we.Message), we));
                    }
                throw ThrowingPolicy.Apply (new OperationFailedException (string.Format (Resources.LocalizedStrings.GetString ("CheckinFailed"), connection.RepositoryIdentifier.Location + "/" + documentUrl), we));
                }
            catch (Exception e)
                {
                throw ThrowingPolicy.Apply (new OperationFailedException (string.Format (Resources.LocalizedStrings.GetString ("CheckinFailed"), connection.RepositoryIdentifier.Location + "/" + documentUrl), e));
                }
            }

        /// <summary>
        /// Uploads the edited file over the server copy with metadata, refreshes the descriptor,
        /// mirrors the file into this connection's working directory when needed, applies the lock
        /// operation and marks the copy synchronized.
        /// </summary>
        private void UpdateFileInRepository(RepositoryConnection connection, string comments, Dictionary<string, DocumentProperty> properties, ManageLockOperation manageLock, Bentley.Collections.IExtendedParameters extendedParameters)
            {
            FrontPageRPC fprpc = GetFrontPageRPCHandler(connection);
            FileResourceManager resManager = new FileResourceManager(connection);
            FileBackedDescriptor fileBackedDescriptor = FileBackedDescriptor.GetFrom (Instance.ExtendedData);
            string wdFilePath = fileBackedDescriptor.RelativePath;
            bool WorkingDirectoryFile = false;

            // A relative path with a source connection is resolved in the source's working
            // directory; the file then lies outside this connection's folder and is copied in
            // below.
            if (!Path.IsPathRooted(fileBackedDescriptor.RelativePath) && SourceRepositoryConnectionAccessor.IsContainedIn (extendedParameters))
                {
                RepositoryConnection sourceConnection = SourceRepositoryConnectionAccessor.GetFrom (extendedParameters);
                FileResourceManager sourceResManager = new FileResourceManager(sourceConnection);
                wdFilePath = sourceResManager.GetFileLocation(Instance);
                WorkingDirectoryFile = true;
                }
            else if (!Path.IsPathRooted(wdFilePath))
                {
                // A relative path without a source connection is resolved through this
                // connection's resource manager, so the file is already in place and no copy is
                // made.
                wdFilePath = resManager.GetFileLocation(Instance);
                }
            else
                {
                // A rooted path is used as it is and also counts as outside the working directory,
                // so it is copied in below.
                WorkingDirectoryFile = true;
                }
            
            if (!File.Exists(wdFilePath))
                {
                throw ThrowingPolicy.Apply (new System.IO.FileNotFoundException (Resources.LocalizedStrings.GetString ("WorkingDirectoryFileNotFound") + wdFilePath));
                }
            
            // The document URL serves both as the upload target and as the relative path of the
            // local copy.
            string fileRef = GetDocumentUrl (connection);
            
            bool keepCheckedOut = false;
            // Overwrite replaces the server file; keepCheckedOut is false, and any lock handling
            // is left to the manageLock steps below.
            UploadDocument (connection, fileRef, wdFilePath, FrontPageRPC.PutDocumentOptions.Overwrite, comments, keepCheckedOut, properties);
            
            // The descriptor is refreshed from the server because the upload changed the
            // document's Modified time.
            this.SetFileDescriptor (connection, true);

            FileBackedDescriptor newFileBackedDescriptor = FileBackedDescriptor.GetFrom (Instance.ExtendedData);
            // The working-directory copy mirrors the server URL, so a working directory "C:\wd"
            // and URL "Docs/a.dgn" give "C:\wd\Docs/a.dgn".
            string localFilePath = Path.Combine(WorkingDirectoryManager.Get(connection), fileRef);
            if (WorkingDirectoryFile)
                {
                string localFileDir = Path.GetDirectoryName (localFilePath);
                if (! Directory.Exists (localFileDir))
                    Directory.CreateDirectory (localFileDir);
                // Copying with overwrite set keeps the working-directory copy identical to what
                // was just uploaded.
                File.Copy (wdFilePath, localFilePath, true);
                }

            if (manageLock.ReleaseLock)
                {
                this.CheckInDocument (connection, fprpc, comments, fileRef, manageLock.ExtendedData);

                // After a release the local copy is made read-only, which marks it as no longer
                // checked out for editing.
                File.SetAttributes (localFilePath, FileAttributes.ReadOnly);
                }
            else if (manageLock.PromotePrivateWorkingCopy)
                {
                this.CheckInDocument (connection, fprpc, comments, fileRef, manageLock.ExtendedData);
                // Promotion without release checks in and then checks out again, so the new
                // version is published and the lock kept.
                this.ObtainLock (connection, true);
                }

            // A second refresh is needed because a check-in can change the server's Modified time
            // again.
            this.SetFileDescriptor (connection, true);

            newFileBackedDescriptor = FileBackedDescriptor.GetFrom (Instance.ExtendedData);

            // Recording the server's relative path and last update time lets the resource manager
            // treat the local copy as matching this version.
            resManager.SetAsSynchronizedWithRepository (Instance, connection.RepositoryIdentifier.ECPluginID, 
                newFileBackedDescriptor.RelativePath, newFileBackedDescriptor.LastUpdateTime);
            }

        /// <summary>
        /// Streams a local file to the given server URL through the FrontPage RPC handler, maps its
        /// error codes to repository exceptions, and always raises a transfer-ended event.
        /// </summary>
        private void UploadDocument(RepositoryConnection connection, string destinationPath, string filePath, FrontPageRPC.PutDocumentOptions putOptions, string comments, bool bKeepCheckedOut, Dictionary<string, DocumentProperty> properties)
            {
            FrontPageRPC fprpc = GetFrontPageRPCHandler(connection);
            
            try
                {
                // The thread's hash code ties the started, progress and ended events of this
                // transfer together.
                TransferStartedEvent startedEvent = new TransferStartedEvent(connection.Session, SPConstants.PLUGINID, Path.GetFileName(filePath), 0, Thread.CurrentThread.GetHashCode(), 1);
                startedEvent.Trigger(false, Bentley.ECSystem.Extensibility.EventHookManager.TriggerEventFlags.Default);

                // The progress event is handed to PutDocument as callback data; TransferCallback
                // fills in its size and byte counts.
                TransferInProgressUpdateEvent progressUpdateEvent = new TransferInProgressUpdateEvent (connection.Session, 0, 0, Thread.CurrentThread.GetHashCode(), null);

                // Force sharing: Enables another user to be able to read the file concurrently while we are uploading to the repository
                using (FileStream stream = new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    {
                    try
                        {
                        // we need to lock the file as the document is being read (Unix locks need a writable handle: none there)
                        if (Environment.OSVersion.Platform != PlatformID.Unix) stream.Lock(0, stream.Length);

                        fprpc.PutDocument (connection.RepositoryIdentifier.Location, destinationPath, stream, putOptions, comments, bKeepCheckedOut, properties, new TransferDelegate (this.TransferCallback), progressUpdateEvent);
                        }
                    catch (FrontPageRPCException e)
                        {
                        if (e.ErrorCode == SPConstants.FPRPC_ERR_ACCESS_DENIED)
                            {
                            // Access denied is always reported with the "insert" operation text,
                            // even when an existing file is overwritten.
                            throw ThrowingPolicy.Apply (new InsufficientPrivilegesException (string.Format (Resources.LocalizedStrings.GetString ("InsufficientPrivilegesError"), Resources.LocalizedStrings.GetString ("insert"))));
                            }
                        else if (e.ErrorCode == SPConstants.FPRPC_ERR_ALREADY_EXISTS)
                            {
                            throw ThrowingPolicy.Apply (new DuplicateInstanceException (e.Message));
                            }
                        else if (e.ErrorCode == SPConstants.FPRPC_ERR_BAD_ARGUMENT)
                            {
                            throw ThrowingPolicy.Apply (new ArgumentException(e.Message));
                            }
                        else if (e.ErrorCode == WebExceptionStatus.RequestCanceled.ToString())
                            {
                            throw ThrowingPolicy.Apply (new FileTransferCancelException (e.Message));
                            }
                        else
                            {
                            throw ThrowingPolicy.Apply (new OperationFailedException(e.Message));
                            }
                        }
                    finally
                        {
                        // The unlock covers the same range as the lock and runs even when the
                        // upload failed.
                        if (Environment.OSVersion.Platform != PlatformID.Unix) stream.Unlock(0, stream.Length);
                        }
                    }
                }
            finally
                {
                // Being in the outer finally, the ended event also fires when opening or locking
                // the file failed.
                TransferEndedEvent endedEvent = new TransferEndedEvent(connection.Session, Thread.CurrentThread.GetHashCode(), 0, null);
                endedEvent.Trigger(false, Bentley.ECSystem.Extensibility.EventHookManager.TriggerEventFlags.Default);
                }

            }

        /// <summary>
        /// Puts a FileBackedDescriptor on the instance, loading it from the server when asked to or
        /// when local data is not enough, and otherwise building it from the instance's own
        /// properties.
        /// </summary>
        internal override void SetFileDescriptor (RepositoryConnection connection, bool refresh)
            {
            // The server is asked on refresh, a null Modified, or when FileRef and ServerUrl are
            // both null; the else branch therefore always has Modified and at least one path
            // property.
            if (refresh || this.Instance[SPConstants.PROP_MODIFIED].IsNull || (this.Instance[SPConstants.PROP_FILE_REF].IsNull && this.Instance[SPConstants.PROP_SERVER_URL].IsNull))
                {
                ECQuery loadQuery = QueryHelper.CreateQuery (this.Instance.ClassDefinition.Schema, this.Instance.ClassDefinition.Name);

                // Create an SPDocument and use it to load the object from SharePoint
                // Retrieve the Modified and FileRef properties
                SPDocument spDoc = new SPDocument ();
                spDoc.ForClass = this.Instance.ClassDefinition;
                // The InstanceId holds the list and item ID joined by a colon, so "A:42" queries
                // list "A" for ID "42".
                string[] instanceIdFull = this.Instance.InstanceId.Split (':');
                QueryHelper.WherePropertyExpressions (loadQuery, SPConstants.PROP_ID, RelationalOperator.Equals, instanceIdFull [1]);
                QueryHelper.SelectProperties (loadQuery, SPConstants.PROP_MODIFIED, SPConstants.PROP_FILE_REF);
                spDoc.Query = loadQuery;
                // A minimal load of just Modified and FileRef is enough, since only the descriptor
                // and Modified are taken from the result.
                List<IECInstance> spListItem = spDoc.GetItems (instanceIdFull [0], FSObjectType.DOCUMENT, connection, loadQuery.WhereClause, LoadModifiers.MinimalLoad);

                if (spListItem == null || spListItem.Count == 0)
                    {
                    throw ThrowingPolicy.Apply (new InstanceDoesNotExistException());
                    }

                // Retrieve the FileBackedDescriptor and set it on the instance
                if (!FileBackedDescriptor.IsContainedIn (spListItem [0].ExtendedData))
                    {
                    throw ThrowingPolicy.Apply (new ResourceNotExistException());
                    }    

                // The first result is taken, and its descriptor is copied onto this instance.
                FileBackedDescriptor.SetIn (this.Instance, FileBackedDescriptor.GetFrom (spListItem [0].ExtendedData));
                // Replace with new attribute in Modified property (if present)
                IECPropertyValue modifiedValue = this.Instance[SPConstants.PROP_MODIFIED];
                this.Instance.RemoveValue (modifiedValue);
                this.Instance[SPConstants.PROP_MODIFIED].NativeValue = spListItem [0][SPConstants.PROP_MODIFIED].NativeValue;
                }
            else
                {
                // The PluginID and the RepositoryLocation in the FileBackedDescriptor needs to be prefixed to the FileSystemPath in the instance
                string filePath = "";
                
                // FileRef is preferred; ServerUrl is used only without it, with leading slashes
                // trimmed so "/sites/a/Docs/x.dgn" becomes "sites/a/Docs/x.dgn".
                if (this.Instance[SPConstants.PROP_FILE_REF].IsNull)
                    {
                    filePath = this.Instance[SPConstants.PROP_SERVER_URL].StringValue.TrimStart ('/');
                    }
                else
                    {
                    filePath = this.Instance[SPConstants.PROP_FILE_REF].StringValue;
                    }
                // After the library-relative path is computed, slashes become backslashes, so
                // "Docs/x.dgn" becomes "Docs\x.dgn".
                filePath = Utility.GetPathInDocLib (connection.RepositoryIdentifier.Location, filePath).Replace ('/', '\\');
                
                // Description: FileBackedDescriptor constructor will set the IsStoredByReference to false if it doesn't found '\' in relativePath.
                // Changing the separator to '\' to make it valid.
                FileBackedDescriptor fileBackedDescriptor = new FileBackedDescriptor (filePath);
                // The cast is safe in this branch because Modified was checked to be non-null
                // above.
                fileBackedDescriptor.LastUpdateTime = (DateTime) this.Instance[SPConstants.PROP_MODIFIED].NativeValue;
                FileBackedDescriptor.SetIn (this.Instance, fileBackedDescriptor);
                }
            }

        /// <summary>
        /// Turns each changed property of one instance into a read-write DocumentProperty keyed by
        /// property name, adding nothing when the change set has no changes for it.
        /// </summary>
        private void AddChangedProperties (Dictionary <string, DocumentProperty> docProperties, ChangeSet changeSet, IECInstance instance)
            {
            IEnumerator changedPropEnum = changeSet.GetChangedPropertiesEnumerator (instance);
            if (changedPropEnum == null)
                return;
            while (changedPropEnum.MoveNext ())
                {
                IECPropertyValue currentProp = changedPropEnum.Current as IECPropertyValue;
                DocumentProperty currentDocProp = new DocumentProperty(currentProp.Property.Name, currentProp.NativeValue);
                currentDocProp.PropertyAccess = DocumentProperty.PropertyAccessLevel.ReadWrite;
                // A property named "title" in any letter case is sent under the server's vti_title
                // name and key; any other property keeps its own name.
                switch (currentProp.Property.Name.ToLower ())
                    {
                    case "title":
                        currentDocProp.PropertyName = "vti_title";
                        docProperties ["vti_title"] = currentDocProp;
                        break;

                    default:
                        // The indexer overwrites rather than adds, so a repeated name keeps the
                        // last value.
                        docProperties [currentProp.Property.Name] = currentDocProp;
                        break;
                    }
                }
            }

        
        /// <summary>
        /// Reloads a just-uploaded document by moniker, adopts its id and descriptor, places the
        /// file in the working directory, marks it synchronized and writes the remaining editable
        /// properties back to the server.
        /// </summary>
        private void UpdateInstance (RepositoryConnection connection, string fileRef, string localFilePath)
            {
            FileResourceManager resManager = new FileResourceManager (connection);
            IECSchema ecSchema = this.Instance.ClassDefinition.Schema;
            ECQuery loadQuery = QueryHelper.CreateQuery (ecSchema, this.Instance.ClassDefinition.Name);
            loadQuery.WhereClause.Add (new MonikerExpression (connection.RepositoryIdentifier.Location + "/" + fileRef));

            SPDocument spDoc = new SPDocument();
            spDoc.ForClass = this.Instance.ClassDefinition;
            spDoc.Query = loadQuery;
            List<IECInstance> spDocInstances = spDoc.GetItems(connection, loadQuery.WhereClause, LoadModifiers.GenerateFileDescriptor);
            // Anything other than exactly one match, zero or several, is treated as a missing
            // instance.
            if (spDocInstances.Count != 1)
                {    
                throw ThrowingPolicy.Apply (new InstanceDoesNotExistException());
                }
            
            // Adopting the server's id matters because the list lookup below and later operations
            // split this id.
            this.Instance.InstanceId = spDocInstances[0].InstanceId;

            FileBackedDescriptor fileBackedDescriptor = FileBackedDescriptor.GetFrom (spDocInstances[0].ExtendedData);
            FileBackedDescriptor.SetIn (this.Instance, fileBackedDescriptor);
            string wdFilePath = Path.Combine(resManager.WorkingDirectory, fileBackedDescriptor.RelativePath);
            if (! Directory.Exists (Path.GetDirectoryName (wdFilePath)))
                Directory.CreateDirectory (Path.GetDirectoryName (wdFilePath));

            // Paths are compared case-insensitively after full resolution, so "C:\WD\Docs\a.dgn"
            // and "c:\wd\docs\a.dgn" count as the same file and no copy onto itself is made.
            if (string.Compare (Path.GetFullPath (localFilePath), Path.GetFullPath (wdFilePath), true, CultureInfo.InvariantCulture) != 0)
                {
                if (File.Exists (wdFilePath))
                    File.SetAttributes (wdFilePath, FileAttributes.Normal);
                File.Copy (localFilePath, wdFilePath, true);
                }
            
            resManager.SetAsSynchronizedWithRepository(spDocInstances[0], SPConstants.PLUGINID, fileBackedDescriptor.RelativePath, fileBackedDescriptor.LastUpdateTime);

            List<IECPropertyValue> updateProperties = new List<IECPropertyValue> ();
            foreach (IECPropertyValue propertyValue in this.Instance)
                {
                // Read-only and null values are skipped, so only properties the server can take
                // and that carry a value are sent.
                if (!propertyValue.IsReadOnly && !propertyValue.IsNull)    
                    updateProperties.Add (propertyValue);
                }
            
            // The list name now comes from the server-assigned id adopted above.
            IECClass classDefinition = Utility.GetDynamicListItemClass (connection, this.Instance.InstanceId.Split (':') [0]);
            IECRelationshipClass xpoRelationship = this.Instance.ClassDefinition.Schema.GetClass(SPConstants.REL_CLASS_XPO_LIST_ITEM) as IECRelationshipClass;
            if (classDefinition != null)
                {
                foreach (IECInstance relInstance in this.Instance.GetRelationshipInstances().GetRelatedInstances (xpoRelationship, RelatedInstanceDirection.Forward, classDefinition))
                    {
                    foreach (IECPropertyValue propertyValue in relInstance)
                        {
                        if (!propertyValue.IsReadOnly && !propertyValue.IsNull)    
                            updateProperties.Add (propertyValue);
                        }
                    }
                }
            
            // UpdateProperties is called only when at least one value was collected.
            if (updateProperties.Count > 0)
                this.UpdateProperties(connection, updateProperties.GetEnumerator ());
            }


        /// <summary>
        /// Progress callback for PutDocument: it copies the sizes into the progress event, raises
        /// it, and throws FileTransferCancelException when a handler returns 0.
        /// </summary>
        private bool TransferCallback (Int32 fileSize, Int32 bytesReceived, object data)
            {
            TransferInProgressUpdateEvent progressUpdateEvent = data as TransferInProgressUpdateEvent;
            // Starting at 1 means that without a progress event the transfer is never cancelled.
            int cancelOperation = 1;
            if (progressUpdateEvent != null)
                {
                progressUpdateEvent.FileSize = fileSize;
                progressUpdateEvent.BytesTransfered = bytesReceived;
                cancelOperation = progressUpdateEvent.Trigger(false, EventHookManager.TriggerEventFlags.Default);
                }

            if (cancelOperation == 0)
                throw new FileTransferCancelException ();

            return true;
            }

        /// <summary>
        /// Asks the server for the current lock state, stores the resulting descriptor in the
        /// instance's extended data, and returns it; Free, CheckInDocument and ManageLock use it
        /// when no descriptor is cached.
        /// </summary>
        private LockDescriptor GetLockDescriptor (RepositoryConnection connection, IECInstance instance)
            {
            LockDescriptor lockDescriptor;
            FileOperationHelper.IsLocked (connection, instance, out lockDescriptor);
            LockDescriptor.SetIn (instance, lockDescriptor);

            return lockDescriptor;
            }
        }
    }
