Option Strict On

Imports System.Runtime.InteropServices
Imports dalnoNex.Utilities.MCP
Imports dalnoNex.Library.CAx0

Namespace Bentley.ProjectWise.Integration
''' <summary>
''' Exposed to COM with an AutoDual class interface, so COM clients see the public members in
''' declaration order. Adding, removing or reordering public members changes that interface, and the
''' Guid must stay fixed for clients registered against it.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual), Guid("23F6A433-1FD7-45a0-B62D-11259710C10C")> Public Class PwIntegration

    Private _mcp As CProcess
    Private _parent As String
    Private _SaveAsDialog As frmPwSaveAs
    Private _CheckInDialog As frmPwCheckIn
    Private _CreateDialog As frmPwCreate

    Private _DataSource As String
    Private _Documents As PwDocuments
    Private _IntegrationEnabled As Boolean
    Private _IsProjectWiseInstalled As Boolean
    Private _LastErrorID As Integer
    Private _LastMessage As String
    Private _LoggedIn As Boolean
    Private _ProjectID As Integer
    Private _WorkingDirectory As String

    Public Sub New()
        Try
            _LoggedIn = False
            _LastErrorID = 0
            _DataSource = ""
            _LastMessage = ""
            _WorkingDirectory = ""
            _Documents = New PwDocuments()
            _ProjectID = -1

            _mcp = New CProcess()
            _parent = _mcp.ParentProcessName
            ' IsInstalledLike64 is consulted only when IsInstalledLike finds nothing.
            _IsProjectWiseInstalled = _mcp.IsInstalledLike("ProjectWise Explorer")
            If _IsProjectWiseInstalled = False Then
                _IsProjectWiseInstalled = _mcp.IsInstalledLike64("ProjectWise Explorer")
            End If
            If IsProjectWiseInstalled Then
                _IntegrationEnabled = True
                ' This runs before PwInitialize below, the first call into the client, so the
                ' client's bin folder is already on PATH when that call is made.
                Dim PwDllPath As String = PwInstallPath
                If PwDllPath <> "" Then
                    Me.SetProcessPath(PwDllPath)
                End If
            Else
                _IntegrationEnabled = False
            End If
            ' _parent and the install flag are captured before _mcp is released here.
            ' StartedFromProjectWise reads only _parent afterwards.
            _mcp = Nothing

            If IsProjectWiseInstalled Then

                ' The PwInitialize result goes into LastErrorID and its message into LastMessage.
                ' The dialogs are built once here and reused by every dialog method, so settings
                ' such as a title persist between calls.
                Try
                    'Initialize
                    _LastErrorID = PwInitialize(_LastMessage)

                    'Initialize dialogs
                    _SaveAsDialog = New frmPwSaveAs
                    _CheckInDialog = New frmPwCheckIn
                    _CreateDialog = New frmPwCreate

                    Call PwSetIntegratedAppClassName("belleLia")

                Catch ex As Exception
                    ' A failure in PwInitialize or in creating any dialog clears only
                    ' _IsProjectWiseInstalled; _IntegrationEnabled keeps the True set above.
                    ' LoginDialog tests both flags, so LoggedIn stays False. The LoggedIn-guarded
                    ' methods then never reach the dialog fields, which may still be Nothing.
                    _IsProjectWiseInstalled = False
                    _LastMessage = "ProjectWise is not installed."
                End Try

            Else
                _LastMessage = "ProjectWise is not installed."
            End If

        Catch ex As Exception

            ' Only the message of the caught exception is carried into the new one, prefixed with
            ' the type and method name; the original is not attached as InnerException. Every
            ' method below wraps the same way, prefixed with the method name only.
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub

    Public ReadOnly Property DataSource() As String
        Get
            Return (_DataSource)
        End Get
    End Property

    Public ReadOnly Property Documents() As PwDocuments
        Get
            Return (_Documents)
        End Get
    End Property

    Public Property IntegrationEnabled() As Boolean
        Get
            Return (_IntegrationEnabled)
        End Get
        Set(ByVal Value As Boolean)
            _IntegrationEnabled = Value
        End Set
    End Property

    Public ReadOnly Property IsCaptiveApp() As Boolean
        Get
            If IntegrationEnabled Then
                ' Any non-zero value of this user setting counts as True. When integration is off,
                ' the property is False without calling the client.
                Dim viSet As Integer = PwGetUserNumericSetting(139)
                If viSet = 0 Then
                    Return (False)
                Else
                    Return (True)
                End If
            Else
                Return (False)
            End If
        End Get
    End Property

    Public ReadOnly Property IsProjectWiseInstalled() As Boolean
        Get
            Return (_IsProjectWiseInstalled)
        End Get
    End Property

    Public ReadOnly Property LastErrorID() As Integer
        Get
            Return (_LastErrorID)
        End Get
    End Property

    Public ReadOnly Property LastMessage() As String
        Get
            Return (_LastMessage)
        End Get
    End Property

    Public ReadOnly Property LoggedIn() As Boolean
        Get
            Return (_LoggedIn)
        End Get
    End Property

    ''' <summary>
    ''' -1 until set. SaveDocumentAsDialog overwrites it with the project chosen in the dialog, and
    ''' the Save As and Select dialogs start from it.
    ''' </summary>
    Public Property ProjectID() As Integer
        Get
            Return (_ProjectID)
        End Get
        Set(ByVal Value As Integer)
            _ProjectID = Value
        End Set
    End Property

    Public ReadOnly Property PwInstallPath() As String
        Get
            Try

                Dim oBentleyKey As Microsoft.Win32.RegistryKey
                ' If this key is absent, OpenSubKey returns Nothing and there is no path to give.
                oBentleyKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Bentley\Projectwise Explorer", False)
                If oBentleyKey Is Nothing Then Return (String.Empty)
                Dim sVersions() As String = oBentleyKey.GetSubKeyNames
                Dim VersionKey As Microsoft.Win32.RegistryKey
                If sVersions.Length > 0 Then
                    ' Only the first subkey name is used; when several are present, the choice
                    ' follows the order GetSubKeyNames returns.
                    VersionKey = oBentleyKey.OpenSubKey(sVersions(0))

                    Dim strValue As String = VersionKey.GetValue("PathName", "").ToString
                    If strValue <> "" Then
                        ' PathName must end with a separator, since "bin\" is appended directly:
                        ' "C:\Client\" gives "C:\Client\bin\".
                        Return (strValue & "bin\")

                    End If

                End If


                Return (String.Empty)

            Catch ex As Exception

                Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
            End Try
        End Get
    End Property

    Public ReadOnly Property StartedFromProjectWise() As Boolean
        Get
            ' Exact, case-sensitive comparison with the parent process name captured at
            ' construction.
            If _parent = "pwc" Then
                Return (True)
            Else
                Return (False)
            End If
        End Get
    End Property

    Public ReadOnly Property UserID() As Integer
        Get
            If IntegrationEnabled Then
                ' Read from the client on every access; 0 when integration is off.
                Return (PwCurrentUserID)
            Else
                Return (0)
            End If
        End Get
    End Property

    Public Property WorkingDirectory() As String
        Get
            Return (_WorkingDirectory)
        End Get
        Set(ByVal Value As String)
            _WorkingDirectory = Value
        End Set
    End Property

    '<summary>
    'Abort any local action such as create or checkout.
    '<list>
    '   <item>Throws an exception if action cannot be completed.</item>
    '</list>
    '</summary>
    Friend Function AbortFile(ByVal pvsFilename As String, ByRef prsMessage As String) As Integer

        Try

            ' 1 is returned unchanged when integration is off, the user is logged out or the file
            ' is unregistered, so a 1 does not show that anything was aborted. prsMessage is never
            ' written.
            _LastErrorID = 1
            If IntegrationEnabled Then
                If LoggedIn Then
                    Dim viIndex As Integer
                    viIndex = Documents.IndexByFilename(pvsFilename)
                    If viIndex >= 0 Then
                        Select Case Documents(viIndex).DocumentAction
                            Case PwDocument.PwDocumentActionEnum.CHECK_OUT
                                ' Only an aborted checkout calls the server, through Free with the
                                ' current user's ID, and its result is returned.
                                _LastErrorID = Documents(viIndex).Free(UserID)
                            ' Copy-out and create aborts only change the registered action.
                            ' Nothing is sent to the server, and the result stays 1.
                            Case PwDocument.PwDocumentActionEnum.COPY_OUT
                                Documents(viIndex).DocumentAction = PwDocument.PwDocumentActionEnum.ABORT_COPY_OUT
                            Case PwDocument.PwDocumentActionEnum.CREATE
                                Documents(viIndex).DocumentAction = PwDocument.PwDocumentActionEnum.ABORT_CREATE
                            Case Else
                                _LastErrorID = 1
                        End Select
                    Else
                        Return (1)
                    End If
                End If
            End If

            Return (LastErrorID)
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'Moves a local file to its ProjectWise location.
    '<list>
    '   <item>Throws an exception if action cannot be completed.</item>
    '</list>
    '</summary>
    Friend Function CheckInFile(ByVal pvsFilename As String, ByRef prsMessage As String) As Integer
        Dim viProjectID As Integer
        Dim viDocumentID As Integer
        Dim viIndex As Integer

        Try
            _LastErrorID = 1
            If IntegrationEnabled Then
                If LoggedIn Then
                    'Check document registry
                    viIndex = Documents.IndexByFilename(pvsFilename)
                    ' For an unregistered file there are two paths. If it maps to a document
                    ' checked out to this user, it is registered as CHECK_OUT and checked in. If
                    ' it does not map but GetProjectIdFromFilename gives a project ID, it is
                    ' registered as CREATE and saved as new. A mapped document not checked out to
                    ' this user is left alone, and 1 is returned.
                    If viIndex < 0 Then
                        'document is not in the registry.
                        'If it's a ProjectWise document and the user checked it out
                        'using the File Open dialog, then the document will not exist
                        'but will be checked out.

                        'Check whether the file is in ProjectWise
                        If IsProjectWiseFile(pvsFilename) Then
                            'convert the file to a URL and get the moniker
                            If FileToProjectAndDocument(pvsFilename, viProjectID, viDocumentID) Then
                                'check to see if the logged in user has this document checked out
                                If PwIsDocumentCheckedOutToMe(viProjectID, viDocumentID) Then
                                    Dim roDocument As PwDocument
                                    roDocument = New PwDocument(PwDocument.PwDocumentActionEnum.CHECK_OUT, viProjectID, viDocumentID, pvsFilename)
                                    ' Appended before CheckIn, so the entry stays registered even
                                    ' if CheckIn fails or throws.
                                    Documents.Append(roDocument)
                                    _LastErrorID = roDocument.CheckIn()
                                End If
                            Else

                                ' This branch accepts project ID 0, while FileToProjectAndDocument
                                ' requires a value above 0.
                                viProjectID = GetProjectIdFromFilename(pvsFilename)
                                'this is used to sppecify the project id to save the document to. 
                                If viProjectID > -1 Then
                                    Dim roDocument As PwDocument
                                    roDocument = New PwDocument(PwDocument.PwDocumentActionEnum.CREATE, viProjectID, -1, pvsFilename)
                                    Documents.Append(roDocument)
                                    _LastErrorID = roDocument.SaveAs()
                                End If
                            End If
                        End If
                    Else
                        ' Registered entries are checked in or saved as new according to their
                        ' action. Any other action returns 1 without a server call.
                        Select Case Documents(viIndex).DocumentAction
                            Case PwDocument.PwDocumentActionEnum.CHECK_OUT
                                _LastErrorID = Documents(viIndex).CheckIn()
                            Case PwDocument.PwDocumentActionEnum.CREATE
                                _LastErrorID = Documents(viIndex).SaveAs()
                            Case Else

                        End Select
                    End If

                End If
            End If

            Return (LastErrorID)
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'Do a ProjectWise review of a file.  This will check the file out.
    '<list>
    '   <item>Throws an exception if action cannot be completed.</item>
    '</list>
    '</summary>
    Friend Function CheckOutFile(ByVal pvsFilename As String, ByRef prsMessage As String) As Integer
        Dim viProjectID As Integer
        Dim viDocumentID As Integer
        Dim viIndex As Integer

        Try
            _LastErrorID = 1
            If IntegrationEnabled Then
                If LoggedIn Then
                    'Check document registry
                    viIndex = Documents.IndexByFilename(pvsFilename)
                    If viIndex < 0 Then
                        'Document is not in the registry.  Try to check it out.
                        If IsProjectWiseFile(pvsFilename) Then
                            'convert the file to a URL and get the moniker
                            If FileToProjectAndDocument(pvsFilename, viProjectID, viDocumentID) Then
                                Dim roDocument As PwDocument
                                roDocument = New PwDocument(PwDocument.PwDocumentActionEnum.CHECK_OUT, viProjectID, viDocumentID)
                                ' CheckOut runs before Filename is set and before the entry is
                                ' appended. The entry is appended whatever CheckOut returns.
                                _LastErrorID = roDocument.CheckOut()
                                roDocument.Filename = pvsFilename
                                Documents.Append(roDocument)
                            Else
                                viProjectID = GetProjectIdFromFilename(pvsFilename)
                                'this is used to sppecify the project id to save the document to. 
                                If viProjectID > -1 Then
                                    Dim roDocument As PwDocument
                                    ' Only registers the file for creation; nothing is sent to the
                                    ' server until CheckInFile runs SaveAs for it.
                                    roDocument = New PwDocument(PwDocument.PwDocumentActionEnum.CREATE, viProjectID, -1, pvsFilename)
                                    Documents.Append(roDocument)
                                End If

                            End If

                        End If
                    Else
                        ' A file already checked out is not checked out twice. CHECKED_IN and
                        ' CREATED entries are checked out again.
                        Select Case Documents(viIndex).DocumentAction
                            Case PwDocument.PwDocumentActionEnum.CHECK_OUT
                                'Do nothing
                            Case PwDocument.PwDocumentActionEnum.CHECKED_IN
                                _LastErrorID = Documents(viIndex).CheckOut()
                            Case PwDocument.PwDocumentActionEnum.CREATE
                                'Deny check out of files created during this session
                                _LastErrorID = 1
                            Case PwDocument.PwDocumentActionEnum.CREATED
                                _LastErrorID = Documents(viIndex).CheckOut()
                            ' Restoring CREATE lets a later CheckInFile save the file as new.
                            Case PwDocument.PwDocumentActionEnum.ABORT_CREATE
                                'In case the user uses abort and then reopens the file
                                Documents(viIndex).DocumentAction = PwDocument.PwDocumentActionEnum.CREATE
                        End Select
                    End If

                End If
            End If

            Return (LastErrorID)
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'Copies a local file from ProjectWise.
    '<list>
    '   <item>Throws an exception if action cannot be completed.</item>
    '</list>
    '</summary>
    Friend Function CopyOutFile(ByVal pvsFilename As String) As Integer
        Dim viProjectID As Integer
        Dim viDocumentID As Integer
        Dim viIndex As Integer

        Try
            _LastErrorID = 1
            If IntegrationEnabled Then
                If LoggedIn Then
                    'Check the document registry
                    viIndex = Documents.IndexByFilename(pvsFilename)
                    If viIndex < 0 Then
                        'document is not in the registry.  Try to copy it out.
                        If FileToProjectAndDocument(pvsFilename, viProjectID, viDocumentID) Then
                            Dim roDocument As PwDocument
                            roDocument = New PwDocument(PwDocument.PwDocumentActionEnum.COPY_OUT, viProjectID, viDocumentID)
                            _LastErrorID = roDocument.CopyOut()
                            Documents.Append(roDocument)
                        End If
                    Else
                        ' Only CHECKED_IN and CREATED entries are refreshed from the server.
                        ' CHECK_OUT, CREATE and COPY_OUT entries keep their local file as it is.
                        Select Case Documents(viIndex).DocumentAction
                            Case PwDocument.PwDocumentActionEnum.CHECK_OUT
                                'do nothing
                            Case PwDocument.PwDocumentActionEnum.CHECKED_IN
                                Documents(viIndex).RefreshLocalCopy()
                            Case PwDocument.PwDocumentActionEnum.CREATE
                                'Do Nothing
                            Case PwDocument.PwDocumentActionEnum.CREATED
                                Documents(viIndex).RefreshLocalCopy()
                        End Select
                    End If
                End If
            End If

            Return (LastErrorID)
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try

    End Function

    '<summary>
    'Gets the active project ID and document ID from the moniker associated with
    'the specified file name.
    '<list>
    '   <item>Returns True if successful.</item>
    '   <item>Returns False if not successful.</item>
    '   <item>Throws an exception if error occurs.</item>
    '</list>
    '</summary>
    Private Function FileToProjectAndDocument(ByVal pvsFilename As String, ByRef prlProjectID As Integer, ByRef prlDocumentID As Integer) As Boolean
        Dim viProjectID As Integer
        Dim viDocumentID As Integer
        Dim voGuid As _GUID
        Dim vsUrl As String
        Dim viResult As Integer
        Dim voMoniker As IntPtr

        ' The steps run in order: known file, project ID above 0, URL built and found on the
        ' server, moniker, GUID, then IDs. The first failing step returns False. The out
        ' parameters are written only on success, so on False they keep the caller's values.
        Try
            _LastErrorID = 1
            If IntegrationEnabled Then
                'Check whether the file is in ProjectWise
                If IsProjectWiseFile(pvsFilename) Then
                    'Get the project ID
                    viProjectID = GetProjectIdFromFilename(pvsFilename)
                    If viProjectID > 0 Then
                        'convert the file to a URL and get the moniker
                        vsUrl = UrlFromProjectAndFilename(viProjectID, pvsFilename)
                        If UrlExists(vsUrl) Then
                            voMoniker = UrlToMoniker(vsUrl)
                            ' Returning here keeps a zero moniker from reaching PwMonikerToGUID.
                            If voMoniker = IntPtr.Zero Then
                                Return (False)
                            End If
                            voGuid = PwMonikerToGUID(voMoniker)
                            viResult = PwGuidToId(voGuid, viProjectID, viDocumentID)
                            ' PwGuidToId must return 1 for the mapping to count here.
                            If viResult = 1 Then
                                prlProjectID = viProjectID
                                prlDocumentID = viDocumentID
                                Return (True)
                            Else
                                Return (False)
                            End If
                        Else
                            Return (False)
                        End If
                    Else
                        Return (False)
                    End If
                Else
                    Return (False)
                End If
            Else
                Return (False)
            End If
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'Copy the file represented by the URL to the local drive.
    '<list>
    '   <item>The return code is the same as the LastErrorID property.</item>
    '   <item>Throws an exception if an error occurs.</item>
    '</list>
    '</summary>
    Friend Function CopyOutUrl(ByVal pvsProjectWiseUrl As String, ByRef prsFilename As String) As Integer
        Dim viResult As Integer
        Dim viProjectID As Integer
        Dim viDocumentID As Integer
        Dim voDocument As PwDocument

        Try
            _LastErrorID = 1
            ' Until replaced below, the caller gets its own URL back, including on every failure
            ' path.
            prsFilename = pvsProjectWiseUrl
            If IntegrationEnabled Then
                ' A URL already in the registry is answered from the registry, without the server
                ' and without requiring a login.
                If IsInProjectWiseDocCollectionURL(pvsProjectWiseUrl) Then
                    _LastErrorID = 1
                    voDocument = Documents.DocumentByUrl(pvsProjectWiseUrl)
                    If voDocument IsNot Nothing Then
                        prsFilename = voDocument.Filename
                        Select Case voDocument.DocumentAction
                            Case PwDocument.PwDocumentActionEnum.COPY_OUT
                            Case PwDocument.PwDocumentActionEnum.CHECK_OUT
                            Case PwDocument.PwDocumentActionEnum.CREATE
                            Case PwDocument.PwDocumentActionEnum.CHECKED_IN
                            Case PwDocument.PwDocumentActionEnum.CREATED
                            Case PwDocument.PwDocumentActionEnum.NONE
                            Case PwDocument.PwDocumentActionEnum.PW_ERROR
                        End Select
                    End If
                Else
                    If LoggedIn Then
                        If UrlExists(pvsProjectWiseUrl) Then
                            viResult = PwUrlToDocumentID(pvsProjectWiseUrl, viProjectID, viDocumentID)
                            If viResult = 1 Then
                                voDocument = New PwDocument(PwDocument.PwDocumentActionEnum.COPY_OUT, viProjectID, viDocumentID)
                                _LastErrorID = voDocument.CopyOut()
                                If LastErrorID = 1 Then
                                    Documents.Append(voDocument)
                                    prsFilename = voDocument.Filename
                                End If
                            Else
                                _LastErrorID = viResult
                            End If
                        End If
                    End If
                End If
            End If

            Return (LastErrorID)
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'Display Create dialog.
    '<list>
    '   <item>Throws an exception if action cannot be completed.</item>
    '   <item>prsApplications is the array of applications that will be used to built it
    '         file associations screen.</item>
    '   <item>prsApplicationExtensions is the array of extensions associate with an application.
    '         These are used to build the file associations screen and to validate that a new document
    '         name is valid.</item>
    '   <item>pvbNewDocumentCreated is set to True if a new document was created.</item>
    '</list>
    '</summary>
    Friend Function CreateDocumentDialog(ByRef proDocument As PwDocument, ByVal pvsComment As String, ByRef prsApplications() As String, ByRef prsApplicationExtensions() As String, Optional ByVal pvsDialogTitle As String = "") As Integer
        Dim viApplicationID As Integer
        Dim viDocumentID As Integer
        Dim viResult As Integer
        Dim viSelectedProjectID As Integer = 0

        Try
            ' _LastErrorID is not reset first, so when integration is off or the user is logged
            ' out this returns whatever the previous call left.
            viDocumentID = 0

            If IntegrationEnabled Then
                If LoggedIn Then
                    _CreateDialog.Applications = prsApplications
                    _CreateDialog.ApplicationExtensions = prsApplicationExtensions
                    _CreateDialog.ProjectID = proDocument.ProjectID
                    _CreateDialog.SourceFilename = proDocument.Filename

                    Select Case _CreateDialog.ShowDialog
                        Case Windows.Forms.DialogResult.OK
                            proDocument.DeleteLocalCopy()
                            _LastErrorID = 1

                        Case Windows.Forms.DialogResult.Cancel
                            _LastErrorID = 2
                        Case Else
                            ' The client's last error is read before PwRemoveLastError clears it.
                            ' The other dialog methods keep the same read-then-clear order.
                            _LastErrorID = PwLastErrorID()
                            _LastMessage = PwLastErrorMessage()
                            PwRemoveLastError()
                    End Select
                End If
            End If

            Return (LastErrorID)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function


    '<summary>
    'Create a file in ProjectWise.
    '<list>
    '   <item>Throws an exception if action cannot be completed.</item>
    '</list>
    '</summary>
    Friend Function CreateFile(ByVal pvlProjectID As Integer, ByVal pvsFilename As String, ByRef prsMessage As String) As Integer
        Dim viDocumentID As Integer
        Dim vsDescription As String
        Dim vsExtensionOnly As String
        Dim viApplicationID As Integer
        Dim viResult As Integer
        Dim voDocument As PwDocument
        Dim voException As Exception


        Try
            vsExtensionOnly = ""
            _LastErrorID = 1
            If IntegrationEnabled Then
                If LoggedIn Then
                    Dim new_file = FileNameExtractFnS(pvsFilename, "")
                    vsDescription = FileNameOnlyFnS(new_file, vsExtensionOnly)
                    viApplicationID = PwApplicationFromExtension(vsExtensionOnly)
                    _LastErrorID = PwCreateDocument(pvlProjectID, viDocumentID, viApplicationID, new_file, vsDescription, new_file, pvsFilename)
                    ' Only a result of 1 registers the file, as CREATED with viDocumentID as left
                    ' after the call. On any other result, the client's message goes to
                    ' prsMessage. Unlike the dialog methods, the client's error is not cleared
                    ' here.
                    Select Case LastErrorID
                        Case 1
                            'Add file to registry
                            voDocument = New PwDocument(PwDocument.PwDocumentActionEnum.CREATED, pvlProjectID, viDocumentID, pvsFilename)
                            Documents.Append(voDocument)
                        Case Else
                            prsMessage = PwLastErrorMessage()
                    End Select
                End If
            End If

            Return (LastErrorID)
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'get a document from a URL.
    '<list>
    '   <item>Throws an exception if action cannot be completed.</item>
    '</list>
    '</summary>
    Friend Function GetDocumentFromUrl(ByVal pvsMonikerUrl As String, ByVal pvsWorkingDirectory As String, ByRef prsFilename As String, ByRef proDocument As PwDocument) As Integer
        Dim voMoniker As IntPtr
        Dim voGuid As _GUID
        Dim viProjectID As Integer
        Dim viDocumentID As Integer

        Try
            _LastErrorID = 1

            If IntegrationEnabled AndAlso LoggedIn Then
                Dim viResult As Integer = -1
                voMoniker = UrlToMoniker(pvsMonikerUrl)
                If voMoniker <> IntPtr.Zero Then
                    voGuid = PwMonikerToGUID(voMoniker)
                    viResult = PwGuidToId(voGuid, viProjectID, viDocumentID)
                    If viResult = 1 Then
                        prsFilename = PwDocumentFilename(viProjectID, viDocumentID)
                        Dim voDocument As PwDocument
                        voDocument = New PwDocument(PwDocument.PwDocumentActionEnum.COPY_OUT, viProjectID, viDocumentID, prsFilename)
                        ' Appended and handed out before RefreshLocalCopy, so the registry keeps
                        ' the entry even if the refresh throws.
                        Documents.Append(voDocument)
                        proDocument = voDocument
                        voDocument.RefreshLocalCopy()
                    End If
                End If

                ' Returns the raw result here, not LastErrorID: -1 when no moniker was obtained,
                ' otherwise the value from PwGuidToId. Only 1 fills prsFilename and registers a
                ' copy-out entry.
                Return (viResult)
            Else
                ' The out parameters are cleared only on this path. When integration is on and the
                ' user is logged in, a failed lookup leaves prsFilename and proDocument as the
                ' caller passed them.
                prsFilename = ""
                proDocument = Nothing

            End If
            Return (LastErrorID)
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'Is the specified file checked out to the current user.
    '<list>
    '   <item>Returns True if file checked out to the current user.</item>
    '   <item>Returns True if file checked out to another user.</item>
    '   <item>Returns False if file is not checked out.</item>
    '   <item>Throws an exception if an error occurs.</item>
    '</list>
    '</summary>
    Friend Function IsFileCheckedOut(ByVal pvsFilename As String) As Boolean
        Try
            ' Answers from the local registry only; the server is not asked.
            If Documents IsNot Nothing Then
                Return (Documents.IsFileCheckedOut(pvsFilename))
            Else
                Return (False)
            End If

        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'Is the file name the specified file name created or checked out by the integration.
    '<list>
    '   <item>Returns True file is in the integration collection.</item>
    '   <item>Returns False file is not in the integration collection.</item>
    '   <item>Throws an exception if an error occurs.</item>
    '</list>
    '</summary>
    Friend Function IsFileInProjectWiseDocCollection(ByVal pvsFilename As String) As Boolean

        Try
            If pvsFilename Is Nothing Then Return False
            If Documents Is Nothing Then Return False

            ' Registry lookup by filename only; the server is not asked.
            If Documents.Exists(pvsFilename) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try

    End Function

    '<summary>
    'Is the URL in the in the current ProjectWise document collection.
    '<list>
    '   <item>Returns True if the URL is in the current collection.</item>
    '   <item>Returns False if the URL is not in the current collection.</item>
    '   <item>Throws an exception if an error occurs.</item>
    '</list>
    '</summary>
    Private Function IsInProjectWiseDocCollectionURL(ByVal pvsProjectWiseUrl As String) As Boolean

        Try
            If pvsProjectWiseUrl Is Nothing Then Return False
            If Documents Is Nothing Then Return False

            If Documents.UrlExists(pvsProjectWiseUrl) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'Log into ProjectWise.  This will display the Windows login dialog.
    '<list>
    '   <item>An exception is thrown if a belleLia error occurs</item>
    '</list>
    '</summary>
    Friend Sub LoginDialog()

        Try
            ' Needs both flags, so a failed initialisation in the constructor keeps the user
            ' logged out. Once True, _LoggedIn is never set back to False in this class, and a
            ' repeat call does not show the dialog.
            If _IntegrationEnabled And _IsProjectWiseInstalled Then
                If Not _LoggedIn Then
                    _LoggedIn = PwLogonDialog(_DataSource, "", "", "", _LastMessage, "")
                End If
            End If

        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub

    '<summary>
    'Open a document using the ProjectWise Open dialog.  Opens the document for read-write access.
    '<list>
    '   <item>The return code is the same as the LastErrorID property.</item>
    '   <item>Throws an exception if an error occurs.</item>
    '</list>
    '</summary>
    <CLSCompliant(False)> Friend Function OpenDocumentDialog(ByRef proDocument As PwDocument, ByVal pvbDialogReadOnly As Boolean, ByRef prbDocumentReadOnly As Boolean, Optional ByVal pvsDialogTitle As String = "") As Integer
        Dim viResult As Integer
        Dim viCheckoutFlags As Integer
        Dim vlProjectID As Integer
        Dim vlDocumentID As Integer
        Dim vlTreeNodeID As Integer
        Dim vsFilePath As String
        Dim voDocument As PwDocument
        Dim voAction As PwDocument.PwDocumentActionEnum

        Try
            viCheckoutFlags = 0
            vlProjectID = 0
            vlDocumentID = 0
            vlTreeNodeID = 0
            vsFilePath = ""
            ' 2 is returned unchanged when integration is off or the user is logged out.
            _LastErrorID = 2
            If IntegrationEnabled Then
                If LoggedIn Then
                    _LastErrorID = PwOpenDocumentDialog(viCheckoutFlags, vlProjectID, vlDocumentID, vlTreeNodeID, vsFilePath, pvbDialogReadOnly, prbDocumentReadOnly, WorkingDirectory, pvsDialogTitle)
                    Select Case LastErrorID
                        Case 1, 58016, 58017
                            'Reset the error condition for these cases.
                            If LastErrorID = 58016 Or LastErrorID = 58017 Then
                                _LastErrorID = 1
                            End If

                            ' The read-only flag comes back from the dialog call and decides
                            ' whether the entry is registered as a copy-out or a check-out.
                            If prbDocumentReadOnly Then
                                voAction = PwDocument.PwDocumentActionEnum.COPY_OUT
                            Else
                                voAction = PwDocument.PwDocumentActionEnum.CHECK_OUT
                            End If
                            proDocument = New PwDocument(voAction, vlProjectID, vlDocumentID, vsFilePath)
                            Documents.Append(proDocument)

                        ' 2 and 3 are returned as they are, without reading or clearing the
                        ' client's last error.
                        Case 3, 2

                        Case Else
                            _LastMessage = PwLastErrorMessage()
                            PwRemoveLastError()
                    End Select
                End If
            End If

            Return (LastErrorID)
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Open multiple documents using the ProjectWise Open dialog. This allows the Project to be set by the user before loading the documents.
    ''' The ProjectID is set to the Last project ID.
    ''' </summary>
    ''' <param name="proDocuments"></param>
    ''' <param name="prlProjectID"></param>
    ''' <param name="pvbDialogReadOnly"></param>
    ''' <param name="prbDocumentReadOnly">This always returns true</param>
    ''' <param name="pvsDialogTitle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function OpenDocumentsDialog(ByRef proDocuments() As PwDocument, ByRef prlProjectID As Integer, ByVal pvbDialogReadOnly As Boolean, ByRef prbDocumentReadOnly As Boolean, Optional ByVal pvsDialogTitle As String = "") As Integer
        Dim viResult As Integer
        Dim vaDocuments() As _OPENMULTIDOC = Nothing
        Dim iCount As Integer
        Dim oItem As _OPENMULTIDOC
        Dim oDoc As PwDocument
        Dim oDocNew As PwDocument

        Try

            _LastErrorID = 1
            If IntegrationEnabled Then
                If LoggedIn Then
                    _LastErrorID = PwOpenDocumentsDialog(vaDocuments, prlProjectID, pvbDialogReadOnly, prbDocumentReadOnly, pvsDialogTitle)
                    Select Case LastErrorID
                        Case 1
                            ' Relies on the call filling vaDocuments whenever it returns 1, since
                            ' vaDocuments starts as Nothing and Length on Nothing raises. With an
                            ' empty list, proDocuments is left as passed.
                            If vaDocuments.Length > 0 Then
                                ReDim proDocuments(0 To vaDocuments.Length - 1)
                                For iCount = 0 To vaDocuments.Length - 1
                                    If vaDocuments(iCount).ReadOnly Then
                                        ' FilePath is trimmed before registering, so the registry
                                        ' holds the trimmed path.
                                        oDoc = New PwDocument(PwDocument.PwDocumentActionEnum.COPY_OUT, vaDocuments(iCount).ProjectId, vaDocuments(iCount).DocumentId, vaDocuments(iCount).FilePath.Trim)
                                        Documents.Append(oDoc)
                                        proDocuments(iCount) = oDoc
                                    Else
                                        oDocNew = New PwDocument(PwDocument.PwDocumentActionEnum.CHECK_OUT, vaDocuments(iCount).ProjectId, vaDocuments(iCount).DocumentId, vaDocuments(iCount).FilePath.Trim)
                                        Documents.Append(oDocNew)
                                        proDocuments(iCount) = oDocNew
                                    End If

                                    ' Overwritten on each pass, so prlProjectID ends as the
                                    ' project of the last selected document.
                                    prlProjectID = vaDocuments(iCount).ProjectId
                                Next
                            End If

                        Case Else
                            _LastMessage = PwLastErrorMessage()
                            PwRemoveLastError()
                    End Select
                End If
            End If

            Return (LastErrorID)
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'Display the check dialog for the specified document.  The document is in the Documents collection.
    '<list>
    '   <item>pvsComment - The default comment to show in the comment field.</item>
    '   <item>pvsDialogTitle - The title in the window bar.</item>
    '   <item>The return code is the same as the LastError property.</item>
    '   <item>Throws an exception if an error occurs.</item>
    '</list>
    '</summary>
    <CLSCompliant(False)> Public Function CheckInDocumentDialog(ByRef proDocument As PwDocument, ByVal pvsComment As String, Optional ByVal pvsDialogTitle As String = "") As Integer
        Try
            _LastErrorID = 1
            If IntegrationEnabled Then
                If LoggedIn Then
                    ' The dialog is reused, so a title set by an earlier call stays when
                    ' pvsDialogTitle is empty.
                    If pvsDialogTitle <> "" Then
                        _CheckInDialog.Title = pvsDialogTitle
                    End If

                    _CheckInDialog.UserID = UserID
                    _CheckInDialog.Documents = New PwDocuments()
                    _CheckInDialog.DocumentAdd(proDocument)
                    _CheckInDialog.ShowDialog()

                    'need to handle following codes
                    'PW_SUCCESS         1050        CheckMultiDlg was successful
                    'PW_CANCEL          1051        User cancelled in CheckMultiDlg
                    'PW_PROJECT_FAILURE 1052        User can not see project.
                    '                   1053        Document is read only
                    Select Case _CheckInDialog.Result
                        ' Read-only and cancelled documents drop to NONE, so CheckInAllDocuments,
                        ' which gathers only CHECK_OUT entries, does not offer them again.
                        Case 1053
                            'Document is read-only
                            proDocument.DocumentAction = PwDocument.PwDocumentActionEnum.NONE
                        Case 1051
                            ' Cancelled from the dialog
                            proDocument.DocumentAction = PwDocument.PwDocumentActionEnum.NONE
                        ' 1050 and 2 leave LastErrorID at 1 and do not read the client's error.
                        Case 1050, 2
                        Case Else
                            _LastErrorID = _CheckInDialog.Result
                            _LastMessage = PwLastErrorMessage()
                            PwRemoveLastError()
                    End Select
                End If
            End If

            ' Returns the dialog's Result, not LastErrorID. When integration is off or the user is
            ' logged out, that is whatever the reused dialog holds from before.
            Return _CheckInDialog.Result

        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'Display the Save As dialog.
    '<list>
    '   <item>pviFlags determines the behavior of the dialog.</item>
    '   <list Type="bullet">
    '       <item>CN_NONE: Display the dialog normally.</item>
    '       <item>CN_NEW_COPY: Only add new files.</item>
    '       <item>CN_NEW_ITEM_ONLY: Only allow the file to be saved as a new item in ProjectWise.</item>
    '       <item>CN_NEW_VERSION_ONLY: Only allow the file to be saved as a new version of an existing
    '             file in ProjectWise.</item>
    '       <item>CN_NO_CREATE: Hide the Create New Item button on the toolbar.</item>
    '   </list>
    '   <item>The return code is the same as the LastError property.</item>
    '   <item>Throws an exception if action cannot be completed.</item>
    '</list>
    '</summary>
    Friend Function SaveDocumentAsDialog(ByRef proDocument As PwDocument, ByVal pviFlags As Integer, ByVal pvsFilename As String, ByRef prsApplications() As String, ByRef prsApplicationExtensions()() As String, ByVal pvsDefaultExtension As String, Optional ByVal pvsDialogTitle As String = "") As Integer
        Dim vo_document As PwDocument
        Dim vs_DialogText As String = ""

        Try
            _LastErrorID = 2
            If IntegrationEnabled Then
                If LoggedIn Then
                    If pvsDialogTitle <> "" Then
                        _SaveAsDialog.DialogTitle = pvsDialogTitle
                    End If

                    _SaveAsDialog.Applications = prsApplications
                    _SaveAsDialog.ApplicationExtensions = prsApplicationExtensions
                    _SaveAsDialog.FileName = pvsFilename
                    _SaveAsDialog.DefaultExt = pvsDefaultExtension
                    _SaveAsDialog.ProjectID = ProjectID
                    _SaveAsDialog.Flags = pviFlags

                    Select Case _SaveAsDialog.ShowDialog()
                        Case Windows.Forms.DialogResult.OK
                            ' The action, project, document ID and filename all come from the
                            ' dialog. _ProjectID is updated so the next Save As or Select dialog
                            ' starts from the chosen project.
                            vo_document = New PwDocument(_SaveAsDialog.DocumentAction, _SaveAsDialog.ProjectID, _SaveAsDialog.DocumentID, _SaveAsDialog.FileName)
                            _ProjectID = _SaveAsDialog.ProjectID
                            Documents.Append(vo_document)
                            proDocument = vo_document
                            _LastErrorID = 1
                        ' Any result other than OK, including Cancel, returns 2 and registers
                        ' nothing.
                        Case Else
                            _LastErrorID = 2
                    End Select
                End If
            End If

            Return (LastErrorID)
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'Select a document in ProjectWise.
    '<list>
    '   <item>The return code is the same as the LastErrorID property.</item>
    '   <item>Throws an exception if an error occurs.</item>
    '</list>
    '</summary>
    <CLSCompliant(False)> Friend Function SelectDocumentDialog(ByRef proDocument As PwDocument, Optional ByVal pvsDialogTitle As String = "") As Integer
        Dim viDocumentID As Integer

        Try
            viDocumentID = 0
            _LastErrorID = 2
            If IntegrationEnabled Then
                If LoggedIn Then
                    _LastErrorID = PwSelectDocumentDialog(ProjectID, viDocumentID, pvsDialogTitle)
                    Select Case LastErrorID
                        Case 1
                            proDocument = New PwDocument(PwDocument.PwDocumentActionEnum.COPY_OUT, ProjectID, viDocumentID, PwDocumentFilename(ProjectID, viDocumentID))
                            ' The local copy is fetched before the entry is appended, so if
                            ' GetLocalCopy throws, the registry does not hold the document.
                            proDocument.GetLocalCopy()
                            Documents.Append(proDocument)
                        Case Else
                            _LastMessage = PwLastErrorMessage()
                            PwRemoveLastError()
                    End Select
                End If
            End If

            Return (LastErrorID)
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'Select Documents in ProjectWise.
    'SITAC 1041 - updated to support multi select
    '<list>
    '   <item>The return code is the same as the LastErrorID property.</item>
    '   <item>Throws an exception if an error occurs.</item>
    '</list>
    '</summary>
    Public Function SelectDocumentsDialog(ByRef proDocuments() As PwDocument, Optional ByVal pvsDialogTitle As String = "") As Integer
        Dim vaDocList() As _AADOC_ITEM = Nothing
        Dim viCount As Integer
        Dim voDoc As PwDocument

        Try
            _LastErrorID = 2
            If IntegrationEnabled Then
                If LoggedIn Then
                    _LastErrorID = PwSelectDocumentsDialog(vaDocList, pvsDialogTitle)
                    Select Case LastErrorID
                        Case 1
                            ' Relies on the call filling vaDocList whenever it returns 1, since it
                            ' starts as Nothing. With an empty list, proDocuments is left as
                            ' passed.
                            If vaDocList.Length > 0 Then
                                ReDim proDocuments(0 To vaDocList.Length - 1)
                                For viCount = 0 To vaDocList.Length - 1
                                    voDoc = New PwDocument(PwDocument.PwDocumentActionEnum.COPY_OUT, vaDocList(viCount).lProjectID, vaDocList(viCount).lDocumentID, PwDocumentFilename(vaDocList(viCount).lProjectID, vaDocList(viCount).lDocumentID))
                                    ' Stored in proDocuments before GetLocalCopy and Append. If a
                                    ' copy throws, the array already holds that document while the
                                    ' registry lacks it.
                                    proDocuments(viCount) = voDoc
                                    voDoc.GetLocalCopy()
                                    Documents.Append(voDoc)
                                Next

                            End If
                        Case Else
                            _LastMessage = PwLastErrorMessage()
                            PwRemoveLastError()
                    End Select
                End If
            End If

            Return (LastErrorID)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'Select a project in ProjectWise.
    '<list>
    '   <item>The project ID is returned when the procedure is successful.  -1 is returned if the procedure is not successful.</item>
    '   <item>An exception is thrown if an error occurs.</item>
    '</list>
    '</summary>
    Friend Function SelectProjectDialog() As Integer
        Dim viResult As Integer


        Try
            viResult = -1
            If IntegrationEnabled Then
                If LoggedIn Then
                    ' The dialog's result is returned as it is; outside this branch the result is
                    ' -1.
                    viResult = PwSelectProjectDialog2(ProjectID, "")
                End If
            End If

            Return (viResult)
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    '<summary>
    'Uninitializes the integration.
    '<list>
    '   <item>Throws an runtime exception if something goes wrong.</item>
    '</list>
    '</summary>
    Friend Sub UnInitialize()
        Dim vo_document As PwDocument
        Dim voException As Exception

        Try
            ' LoggedIn is not checked here. CheckInDocumentDialog checks it itself and does
            ' nothing while the user is logged out.
            If IntegrationEnabled Then
                'check in all documents here
                For Each vo_document In Documents
                    If vo_document.IsCheckedOutToMe Then
                        Call CheckInDocumentDialog(vo_document, "", "")
                    Else
                        'delete file
                        Try
                            ' Every other entry has its local file deleted. A missing file does
                            ' not raise, and any other failure, such as a locked file or an empty
                            ' filename, is ignored so the remaining entries are still processed.
                            System.IO.File.Delete(vo_document.Filename)
                        Catch voException
                            'ignore errors
                        End Try
                    End If
                Next vo_document
                'Uninitialize dialogs
                If _SaveAsDialog IsNot Nothing Then
                    ' Dialogs are closed only after the loop, because the loop uses the check-in
                    ' dialog. IntegrationEnabled stays True while these fields become Nothing, so
                    ' no dialog method may be called after UnInitialize.
                    _SaveAsDialog.Close()
                    _SaveAsDialog = Nothing
                End If
                If _CheckInDialog IsNot Nothing Then
                    _CheckInDialog.Close()
                    _CheckInDialog = Nothing
                End If
                If _CreateDialog IsNot Nothing Then
                    _CreateDialog.Close()
                    _CreateDialog = Nothing
                End If

                ' PwUninitialize comes last, after every other call into the client above.
                PwUninitialize()
            End If
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub

    '<summary>
    'Check in all documents.
    '<list>
    '   <item>Throws an runtime exception if something goes wrong.</item>
    '</list>
    '</summary>
    Friend Sub CheckInAllDocuments()
        Dim document_ok As Boolean = False
        Dim toCheckIn As PwDocuments
        Dim vo_document As PwDocument

        Try
            document_ok = False
            toCheckIn = New PwDocuments()
            If IntegrationEnabled Then
                If LoggedIn Then

                    ' Only CHECK_OUT entries are gathered. The dialog is shown once for all of
                    ' them, and not at all when there are none.
                    For Each vo_document In Documents
                        Select Case vo_document.DocumentAction()
                            Case PwDocument.PwDocumentActionEnum.CHECK_OUT
                                document_ok = True
                                toCheckIn.Append(vo_document)

                        End Select
                    Next vo_document
                    If document_ok Then
                        _CheckInDialog.UserID = UserID
                        _CheckInDialog.Documents = toCheckIn
                        _CheckInDialog.ShowDialog()
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub

    Private Sub SetDllPath(ByVal pvsDllPath As String)
        Try
            If Not PwIntegration.SetDllDirectory(pvsDllPath) Then
            End If
        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub

    Friend Declare Function SetDllDirectory Lib "kernel32.dll" (ByRef lpPathName As String) As Boolean


    ''' <summary>
    ''' Appends the folder to PATH for this process only; the machine and user settings are
    ''' untouched. A Nothing PATH concatenates as empty, giving ";" followed by the folder. Example:
    ''' "C:\A" and "C:\Client\bin\" give "C:\A;C:\Client\bin\". Every new instance appends the
    ''' folder again.
    ''' </summary>
    Private Sub SetProcessPath(ByVal pvsDllPath As String)
        Dim vsCurrentPath As String

        Try
            vsCurrentPath = System.Environment.GetEnvironmentVariable("PATH")
            System.Environment.SetEnvironmentVariable("PATH", vsCurrentPath & ";" & pvsDllPath, EnvironmentVariableTarget.Process)


        Catch ex As Exception

            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub

End Class
End Namespace
