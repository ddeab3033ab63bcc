Imports VBA 'Added to access Collection
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Bentley.ProjectWise.Integration
''' <summary>
''' COM clients bind to this class through its AutoDual interface and fixed GUID, so reordering or
''' removing public members changes what those clients see.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
<Guid("B40B7199-8AA2-493a-9839-C4DAFE836E9D")> _
Public Class PwDocument

#Region "Public Com Classes, Interfaces and Events"

    ''' <summary>
    ''' The possible actions that can be taken on a document
    ''' </summary>
    ''' <remarks></remarks>
    <Guid("182D6F3C-D541-4e35-8261-FC508664D1F2")> _
    Public Enum PwDocumentActionEnum
        ''' <summary>
        ''' These numbers are what COM callers read and store, so changing any of them changes its
        ''' meaning for existing callers.
        ''' </summary>
        NONE = 0
        COPY_OUT = 1
        CHECK_OUT = 2
        CREATE = 3
        ABORT_CREATE = 4
        ABORT_COPY_OUT = 5
        CHECKED_IN = 6
        CREATED = 7
        PW_ERROR = 8
    End Enum


#End Region

#Region "Instancing"

    ''' <summary>
    ''' Both IDs start at -1 for a document that is not yet registered. IsCheckedOut,
    ''' IsCheckedOutToMe, IsExported and Moniker all test for values above zero, so a new object
    ''' never reaches the server.
    ''' </summary>
    Public Sub New()
        'Constructor for new project
        MyBase.New()
        _DocumentAction = PwDocumentActionEnum.NONE
        _DocumentID = -1
        _ProjectID = -1
        _LastErrorID = 0
    End Sub

    ''' <summary>
    ''' Me.New() runs first and sets LastErrorID to 0. This constructor then overrides the action
    ''' and both IDs, and clears ApplicationID and Filename.
    ''' </summary>
    Public Sub New(ByVal pveDocumentAction As PwDocumentActionEnum, _
            ByVal pvlProjectID As Integer, _
            ByVal pvlDocumentID As Integer)
        'Constructor for existing document
        Me.New()
        Try
            _ApplicationID = 0
            _Filename = ""
            _DocumentAction = pveDocumentAction
            _ProjectID = pvlProjectID
            _DocumentID = pvlDocumentID
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Public Sub New(ByVal pveDocumentAction As PwDocumentActionEnum, _
            ByVal pvlProjectID As Integer, _
            ByVal pvlDocumentID As Integer, _
            ByVal pvsFilename As String)
        ' Chaining sets the action and IDs first. The filename and the ApplicationID derived from
        ' it are filled in afterwards.
        Me.New(pveDocumentAction, pvlProjectID, pvlDocumentID)

        Try
            _Filename = pvsFilename

            ' This goes through the property setter, so any later logic added to the setter also
            ' runs at construction.
            ApplicationID = PwShared.ApplicationIdFromFilename(pvsFilename)

        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

#End Region

#Region "Members"

    Private _ApplicationID As Integer 'Handle to the correct ProjectWise_WE.VB .dll which allows for these
    ' specific documents to be opened. Allow application specific manipulation
    ' of the file and register the correct version in ProjectWise.
    ' See ProjectWise Explorer SDK

    Private _DocumentAction As PwDocumentActionEnum
    Private _DocumentID As Integer
    Private _Filename As String 'Local client copy of the document or eventual storage locationg when document is created.

    Private _LastErrorID As Integer 'Contains the last status returns from a function
    Private _ProjectID As Integer

#End Region

#Region "Properties"


    ' -------------------------------------------------------------------------------------
    '   Contains application specific default settings
    '   Allow application specific manipulation
    '   of the file and register the correct version in ProjectWise.
    ' See ProjectWise Explorer SDK
    ' -------------------------------------------------------------------------------------
    Public Property ApplicationID() As Integer
        Get
            Return _ApplicationID
        End Get
        Set(ByVal value As Integer)
            _ApplicationID = value
        End Set
    End Property

    Public ReadOnly Property Description() As String
        Get
            Dim lpszDirectory As String = ""
            Return dalnoNex.Library.CAx0.FileNameOnlyFnS(Name, lpszDirectory)
        End Get
    End Property

    ''' <summary>
    ''' <para>An enum to store what action will be done to this document.</para> 
    ''' </summary>
    Public Property DocumentAction() As PwDocumentActionEnum
        Get
            Return _DocumentAction
        End Get
        Set(ByVal value As PwDocumentActionEnum)
            _DocumentAction = value
        End Set
    End Property


    ''' <summary>
    ''' A number assigned <see cref="PwDocument">PwDocument</see> by the
    ''' ProjectWise datasourece when the document is registered in the libraby.
    ''' Before the Registration the ID = -1
    ''' </summary>
    ''' <value></value>
    ''' <returns>An integer</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DocumentID() As Integer
        Get
            Return _DocumentID
        End Get
    End Property


    ''' <summary>
    ''' ' Initially contains the original file path dropped by IPWE or an existing 
    ''' but updated file either dropped by IPWE or checked out by IPWE
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Filename() As String
        Get
            Return _Filename
        End Get
        Set(ByVal value As String)
            _Filename = value
        End Set
    End Property

    Public ReadOnly Property IsCheckedOut() As Boolean
        Get
            ' And and AndAlso share one precedence and group left to right, so the server is asked
            ' only when both IDs are positive. An unregistered document returns False locally.
            Return Me.ProjectID > 0 And Me.DocumentID > 0 _
            AndAlso PwShared.PwIsDocumentCheckedOut(Me.ProjectID, Me.DocumentID)
        End Get
    End Property

    Public ReadOnly Property IsCheckedOutToMe() As Boolean
        Get
            Return Me.ProjectID > 0 And Me.DocumentID > 0 _
            AndAlso PwShared.PwIsDocumentCheckedOutToMe(Me.ProjectID, Me.DocumentID)
        End Get
    End Property

    Public ReadOnly Property IsExported() As Boolean
        Get
            Return Me.ProjectID > 0 And Me.DocumentID > 0 _
            AndAlso PwShared.PwIsDocumentExported(Me.ProjectID, Me.DocumentID)
        End Get
    End Property

    ' -------------------------------------------------------------------------------------
    '   Returns the error ID of the last DocumentAction
    ' -------------------------------------------------------------------------------------
    Public ReadOnly Property LastErrorID() As Integer
        Get
            Return _LastErrorID
        End Get
    End Property

    ' -------------------------------------------------------------------------------------
    '   Returns the url moniker for the PwDocument
    ' -------------------------------------------------------------------------------------
    Public ReadOnly Property Moniker() As IntPtr
        Get
            ' Zero is the "no moniker" value. URL and URN test for it and return an empty string
            ' instead of converting.
            If Me.ProjectID > 0 And Me.DocumentID > 0 Then
                Return PwShared.PwDocumentMoniker(Me.ProjectID, Me.DocumentID)
            Else
                Return IntPtr.Zero
            End If
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Dim lpszDirectory As String = ""
            Return dalnoNex.Library.CAx0.FileNameExtractFnS(Filename, lpszDirectory)
        End Get
    End Property

    ''' <summary>
    ''' A number assigned by the
    ''' ProjectWise datasourece when it is registered in the library.
    ''' </summary>
    ''' <remarks>
    ''' <para>Before the registration, ProjectID = -1</para>
    ''' </remarks>
    Public ReadOnly Property ProjectID() As Integer 'The ID of the parent project.
        Get
            Return _ProjectID
        End Get
    End Property

    ''' <summary>
    ''' Only COPY_OUT counts as read-only. DeleteLocalCopy relies on this to decide whether to clear
    ''' the read-only attribute first.
    ''' </summary>
    Public ReadOnly Property [ReadOnly]() As Boolean
        Get
            Select Case Me.DocumentAction
                Case PwDocumentActionEnum.COPY_OUT : Return True
                Case Else : Return False
            End Select
        End Get
    End Property

    ' -------------------------------------------------------------------------------------
    '   Returns the url string for the PwDocument
    ' -------------------------------------------------------------------------------------
    Public ReadOnly Property URL() As String
        Get
            ' Moniker is read twice here, so PwDocumentMoniker is called once for the test and
            ' again for the conversion.
            If Me.Moniker <> IntPtr.Zero Then
                Return PwShared.MonikerToUrl(Me.Moniker)
            Else
                Return ""
            End If
        End Get
    End Property

    ' -------------------------------------------------------------------------------------
    '   Returns the URN string for the PwDocument - without version number
    ' -------------------------------------------------------------------------------------
    Public ReadOnly Property URN() As String
        Get
            ' An unregistered document yields an empty string, so two unregistered documents have
            ' equal URNs.
            If Me.Moniker <> IntPtr.Zero Then
                Return PwShared.MonikerToUrn(Me.Moniker)
            Else
                Return ""
            End If
        End Get
    End Property
#End Region

#Region "Methods"


    ''' <summary>
    '''  ' Function to begin the process of checking in the file in _FileName 
    '''  under control of the ProjectwiseExplorerInterface
    ''' This file is actually saved in the designated fileCache location
    ''' for the current workspace.
    '''  For existing documents this is the same as CheckedOutDocument while
    '''  for new documents this is a new name for the document in the
    '''  FileCache and ProjectWise data source.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckIn() As Integer
        Try
            ' A return of 1 is taken as success. Every other value, including 0, marks the
            ' document PW_ERROR, and the raw code is kept in LastErrorID for the caller.
            _LastErrorID = PwShared.PwCheckInDocument(Me.ProjectID, Me.DocumentID)

            Select Case Me.LastErrorID
                Case 1
                    _DocumentAction = PwDocumentActionEnum.CHECKED_IN
                Case Else
                    _DocumentAction = PwDocumentActionEnum.PW_ERROR
            End Select
            Return Me.LastErrorID
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Function to begin the process of checking out the file in _FileName 
    ''' from the projectwise data source or cache file
    ''' </summary>
    ''' <value></value>
    ''' <returns>Int</returns>
    ''' <remarks></remarks>
    Public Function CheckOut() As Integer

        Try

            ' This starts empty. Filename is replaced with whatever it holds after the call, and
            ' only when the call returns 1.
            Dim lpszFilename As String = ""
            _LastErrorID = PwShared.PwCheckOutDocument(Me.ProjectID, Me.DocumentID, lpszFilename, "")

            Select Case Me.LastErrorID
                Case 1
                    _Filename = lpszFilename
                    _DocumentAction = PwDocumentActionEnum.CHECK_OUT
                Case Else
                    ' On failure Filename keeps its previous value, so the local path is not
                    ' cleared.
                    _DocumentAction = PwDocumentActionEnum.PW_ERROR
            End Select
            Return Me.LastErrorID
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try

    End Function
    ' -------------------------------------------------------------------------------------
    ' * Function to begin the process of copying the file in _FileName 
    ' from the projectwise data source or cache file
    ' -------------------------------------------------------------------------------------
    Public Function CopyOut() As Integer
        Try

            Dim lpszFilename As String = ""
            ' This is the same result handling as CheckOut, but success records COPY_OUT, which
            ' makes the document ReadOnly.
            _LastErrorID = PwShared.PwCopyOutDocument(Me.ProjectID, Me.DocumentID, lpszFilename, "")

            Select Case Me.LastErrorID
                Case 1
                    _Filename = lpszFilename
                    _DocumentAction = PwDocumentActionEnum.COPY_OUT
                Case Else
                    _DocumentAction = PwDocumentActionEnum.PW_ERROR
            End Select
            Return Me.LastErrorID
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function


    'TR#180951 new function to FREE_DOCUMENT with UserID (AccessFree)
    ''' <summary>
    ''' Set this function to unlock, and grant access to the rest of the team.
    ''' </summary>
    ''' <param name="pvlUserID"></param>
    ''' <returns>int</returns>
    ''' <remarks></remarks>
    Public Function Free(ByVal pvlUserID As Integer) As Integer
        Try
            ' The user ID is passed through to the server call, so freeing can target a lock held
            ' by that user.
            _LastErrorID = PwShared.PwFreeDocument(Me.ProjectID, Me.DocumentID, pvlUserID)   'TR#232744 pass pvlUserID to unlock document

            Select Case Me.LastErrorID
                Case 1
                    ' Success records CHECKED_IN, the same state CheckIn sets, so DocumentAction
                    ' alone cannot tell a freed document from a checked-in one.
                    _DocumentAction = PwDocumentActionEnum.CHECKED_IN   'TR#259320
                Case Else
                    _DocumentAction = PwDocumentActionEnum.PW_ERROR
            End Select
            Return Me.LastErrorID
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

    ' -------------------------------------------------------------------------------------
    ' create and check-in a BPI created document
    ' -------------------------------------------------------------------------------------
    Public Function SaveAs() As Integer
        Try
            ' -------------------------------------------------------------------------------------
            '   Check whether the Filename exists, atcreation vlProjectWise does not check!!
            ' -------------------------------------------------------------------------------------
            If File.Exists(Me.Filename) Then
                ' The field is passed rather than the ReadOnly DocumentID property. A read-only
                ' property given to a ByRef parameter would not receive any value written back.
                _LastErrorID = PwShared.PwCreateDocument(Me.ProjectID, _DocumentID, Me.ApplicationID, Me.Name, Me.Description, Me.Name, Me.Filename)
                Select Case LastErrorID
                    Case 1
                        _DocumentAction = PwDocumentActionEnum.CREATED
                    Case Else
                        _DocumentAction = PwDocumentActionEnum.PW_ERROR
                End Select
            Else
                ' LastErrorID is reset to 0 on this path, so no earlier success is returned.
                _LastErrorID = 0
                _DocumentAction = PwDocumentActionEnum.NONE
            End If

            Return Me.LastErrorID
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Deletes the file of the PwDocument entity.  May throw an error if the file
    ''' is readonly or the file is otherwise locked.  This error is eaten without being
    ''' reported.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteLocalCopy()
        Try
            ' This method never throws. A missing file is skipped, and any failure below is
            ' swallowed by the outer Catch.
            If File.Exists(Me.Filename) Then
                'If the file is ReadOnly set the attributes to normal to enable removal
                ' Only read only files can be deleted from the cache which are owned by BentleyProjectInterface
                If Me.ReadOnly Then
                    Try
                        dalnoNex.Library.File.MFile.SetFileAttributes(Me.Filename, FileAttributes.Normal)
                    Catch ex As Exception
                        'A read only file may be read only for a reason so Fail without issue
                    End Try
                End If
                ' This runs even when clearing the attribute failed. Any resulting exception goes
                ' to the outer Catch and is ignored.
                File.Delete(Me.Filename)
            End If
        Catch ex As Exception
            ' Do Nothing - It is not a failure if we cannot
            'This fails if two files have the same name in different folders in
            'the datasource.  The actual filename saved under the cache will be
            'longer.
            'TR#332931 Issue when trying to check in a file with the same name but in different folder. And have deleted it from inside PW
        End Try
    End Sub

    ' -------------------------------------------------------------------------------------
    ' Copy Out the file without opening the application
    ' -------------------------------------------------------------------------------------
    Public Sub GetLocalCopy()
        Try
            ' The field itself is passed so the call can write the local path straight into
            ' Filename. Unlike CopyOut, LastErrorID is not checked. DocumentAction becomes
            ' COPY_OUT once the copy is marked read-only.
            _LastErrorID = PwShared.PwCopyOutDocument(Me.ProjectID, Me.DocumentID, Me._Filename, "")
            Try
                ' The copy is marked read-only regardless of the copy-out result. A failure to set
                ' the attribute is ignored.
                dalnoNex.Library.File.MFile.SetFileAttributes(Me.Filename, FileAttributes.ReadOnly)
                _DocumentAction = PwDocumentActionEnum.COPY_OUT
            Catch ex As Exception
            End Try
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
    ' -------------------------------------------------------------------------------------
    '   Refresh the local copy of the file
    ' -------------------------------------------------------------------------------------
    Public Sub RefreshLocalCopy()
        Try

            ' A copy checked out to the current user is never refreshed here.
            If Not Me.IsCheckedOutToMe Then
                ' On False, LastErrorID is set to 0 to record a failure.
                If PwShared.PwRefreshDocumentCopy(Me.ProjectID, Me.DocumentID) = True Then
                    _LastErrorID = 1
                Else
                    _LastErrorID = 0
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
    ' -------------------------------------------------------------------------------------
    '   Refresh the server copy of the file - check whether there is no CMU anyway
    ' -------------------------------------------------------------------------------------
    Public Function RefreshServerCopy() As Integer
        Try
            ' Only LastErrorID changes here. DocumentAction is left untouched whatever the result.
            _LastErrorID = PwShared.PwRefreshDocumentServerCopy(Me.ProjectID, Me.DocumentID)

            Return Me.LastErrorID
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

#End Region

End Class
End Namespace
