Imports Bentley.ProjectWise.Integration

Imports dalnoNex.Library

Imports System.IO
Imports System.Windows.Forms

Namespace Bentley.ProjectWise.Integration
''' <summary> Class that allows the use of common open, save and select dialog functions used by Bentley applications with ProjectWise.</summary>
''' <remarks>If ProjectWise is not installed then standard windows dialogs will be displayed.</remarks>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), System.Runtime.InteropServices.Guid("70AE491F-3414-4bfb-9992-63F0C86767CD")>
Public Class PwCommonDialog

    ''' <summary>
    ''' Nothing after UnInitialize. Most members check this directly or through IntegrationEnabled,
    ''' but ShowSave and ShowSelect do not.
    ''' </summary>
    Dim _pwi As PwIntegration

    ''' <summary> Constructor</summary>
    Public Sub New()
        Try
            _pwi = New PwIntegration
        Catch ex As Exception
            ' Construction fails if PwIntegration cannot be created. The rethrown exception keeps
            ' only the method name and message, not the original exception as InnerException.
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Sub

#Region "  Public Properties"

    ''' <summary>Not used. Type of error used in the common dialog.</summary>
    Private _CancelError As Boolean = False
    Public Property CancelError() As Boolean
        Get
            Return _CancelError
        End Get
        Set(ByVal value As Boolean)
            _CancelError = value
        End Set
    End Property

    ''' <summary>Not used. The default extension used in the common dialog.</summary>
    Private _DefaultExt As String = ""
    Public Property DefaultExt() As String
        Get
            Return _DefaultExt
        End Get
        Set(ByVal value As String)
            _DefaultExt = value
        End Set
    End Property

    ''' <summary>Force open or save as read only. Display the read only choice on open or save dialog.</summary>
    Private _DialogReadOnly As Boolean = False
    Public Property DialogReadOnly() As Boolean
        Get
            Return _DialogReadOnly
        End Get
        Set(ByVal value As Boolean)
            _DialogReadOnly = value
        End Set
    End Property

    ''' <summary>Title used in the common dialog.</summary>
    Private _DialogTitle As String = ""
    Public Property DialogTitle() As String
        Get
            Return _DialogTitle
        End Get
        Set(ByVal value As String)
            _DialogTitle = value
        End Set
    End Property

    ''' <summary>Last file name used in this class.</summary>
    Private _FileName As String = ""
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property

    ''' <summary>Filter used in the common dialog.</summary>
    Private _Filter As String = ""
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property

    ''' <summary>Index in the file of the last filter used by the dialog.</summary>
    Private _FilterIndex As Integer = 1
    Public Property FilterIndex() As Integer
        Get
            Return _FilterIndex
        End Get
        Set(ByVal value As Integer)
            _FilterIndex = value
        End Set
    End Property

    ''' <summary>Flags for open dialog. FlOpenAllowMultiselect = 512. Only used with ShowOpen().</summary>
    Private _Flags As Integer = 0
    Public Property Flags() As Integer
        Get
            Return _Flags
        End Get
        Set(ByVal value As Integer)
            _Flags = value
        End Set
    End Property

    ''' <summary>The default folder to open in the common dialogs.</summary>
    Private _InitDir As String = ""
    Public Property InitDir() As String
        Get
            Return _InitDir
        End Get
        Set(ByVal value As String)
            _InitDir = value
        End Set
    End Property

    ''' <summary>Whether or not this class uses ProjectWise integration to the common dialogs.</summary>
    Public Property IntegrationEnabled() As Boolean
        Get
            ' The getter never creates _pwi. After UnInitialize this reads False until the setter
            ' is given True.
            If _pwi Is Nothing Then Return False
            Return _pwi.IntegrationEnabled
        End Get
        Set(ByVal value As Boolean)
            ' Setting True recreates _pwi after UnInitialize. Setting False with no _pwi does
            ' nothing.
            If _pwi Is Nothing And value = True Then
                _pwi = New PwIntegration
            End If
            If Not _pwi Is Nothing Then
                _pwi.IntegrationEnabled = value
            End If
        End Set
    End Property

    ''' <summary>Whether or not the last call to ProjectWise returned an error. This is a query into the ProjectWise engine and will clear the last error.</summary>
    ''' <remarks>The ProjectWise engine will retain the last error. This method will fetch the last error and clear it.</remarks>
    Public ReadOnly Property LastErrorMessage() As String
        Get
            If Me.IntegrationEnabled Then
                ' Each check-out and copy method reads this right after a failed call. That read
                ' clears the engine's error, so a later read returns nothing for that failure.
                Return (PwShared.PwLastErrorMessage)
            Else
                Return ("")
            End If
        End Get
    End Property

    ''' <summary>Whether or not ProjectWise is installed on this computer. If it is not then CommonDialogEx will use VS file dialog classes.</summary>
    Public ReadOnly Property IsProjectWiseInstalled() As Boolean
        Get
            If _pwi Is Nothing Then Return (False)
            Return _pwi.IsProjectWiseInstalled
        End Get
    End Property

    ''' <summary>Whether or not ProjectWise is logged in.</summary>
    ''' <remarks>The LoginDialog() method can show a login dialog box</remarks>
    Public ReadOnly Property LoggedIn() As Boolean
        Get
            If _pwi Is Nothing Then Return False
            Return _pwi.LoggedIn
        End Get
    End Property

    ''' <summary>Last project ID set by SetDocumentLocation3D function or set by ShowSelect() </summary>
    Private _ProjectID As Integer = 0
    Public Property ProjectID() As Integer
        Get
            Return _ProjectID
        End Get
        Set(ByVal value As Integer)
            _ProjectID = value
        End Set
    End Property

    ''' <summary>ProjectWise URL paths selected of the last ShowSelectMany().</summary>
    Private _ProjectWisePaths As String() = Nothing
    Public ReadOnly Property ProjectWisePaths() As String()
        Get
            Return (_ProjectWisePaths)
        End Get
    End Property


    ''' <summary>Last result from a call into the ProjectWise engine</summary>
    Private _Result As Integer = 0
    Public ReadOnly Property Result() As Integer
        Get
            Return _Result
        End Get
    End Property

    ''' <summary>When used with the PwCopyOutFiles(), PwDdeUtils, return the ProjectWise source path if one exists, otherwise the original path passed in.</summary>
    Private _ReturnPwPath As Boolean = False
    Public Property ReturnPwPath() As Boolean
        Get
            Return _ReturnPwPath
        End Get
        Set(ByVal value As Boolean)
            _ReturnPwPath = value
        End Set
    End Property

    ''' <summary>When used sign in without prompting in the ProjectWise engine.</summary>
    Private _UseSingleSignOn As Boolean = False
    Public Property UseSingleSignOn() As Boolean
        Get
            Return _UseSingleSignOn
        End Get
        Set(ByVal value As Boolean)
            _UseSingleSignOn = value
            If value = True Then
                Dim b As Boolean = Me.IntegrationEnabled
            End If
        End Set
    End Property


#End Region

#Region "  Public Non PwShared Methods"

    ''' <summary> Abort a file in the ProjectWise Document Utility doc collection.</summary>
    ''' <param name="pvsFilename">File name of the document concerned.</param>
    ''' <param name="prsMessage">Message not currently used.</param>
    ''' <returns>Integer value that represents success of method. 1 = success, 58002 = Error</returns>
    Public Function AbortFile(ByVal pvsFilename As String, ByRef prsMessage As String) As Integer

        Try
            ' Result starts at 1, so a call skipped because integration is off reports success.
            Me._Result = 1
            ' Files outside the doc collection are not sent to the engine, and the call reports
            ' success.
            If (Me.IntegrationEnabled = True) AndAlso (Me.IsFileInProjectWiseDocCollection(pvsFilename) = True) Then
                Me._Result = Me._pwi.AbortFile(pvsFilename, prsMessage)
                Select Case Me.Result
                    Case 1
                        prsMessage = ""
                    Case Else
                        prsMessage = Me.LastErrorMessage
                End Select
            End If
            AbortFile = Me.Result

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Function

    ''' <summary> ' Check in the file if currently checked out.</summary>
    ''' <param name="pvsFilename">File name of the document concerned.</param>
    ''' <param name="prsMessage">Message not currently used.</param>
    ''' <remarks>In the case of urls urls are not currently handled</remarks>
    Public Function CreateOrCheckInFile(ByVal pvsFilename As String, ByRef prsMessage As String) As Integer

        Try
            Me._Result = 1
            If (Me.IntegrationEnabled = True) AndAlso (Me.IsProjectWiseFile(pvsFilename) = True) Then
                ' Files already in the doc collection are checked in. Any other ProjectWise file
                ' is checked out instead.
                If Me._pwi.IsFileInProjectWiseDocCollection(pvsFilename) Then
                    Me._pwi.CheckInFile(pvsFilename, prsMessage)
                Else
                    Me._pwi.CheckOutFile(pvsFilename, prsMessage)
                End If
            End If
            CreateOrCheckInFile = Me.Result

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Function

    ''' <summary> Check out the file if not checked out. If file not in ProjectWise doc collection then add and check out file. </summary>
    ''' <param name="pvsFilename">File name of the document concerned.</param>
    ''' <param name="prsMessage">Error message passed back during processing.</param>
    ''' <returns>Integer value that represents success of method. 1 = success, 58002 = Error</returns>
    Public Function CheckOutFile(ByVal pvsFilename As String, ByRef prsMessage As String) As Integer
        Try
            Me._Result = 1
            ' A file already checked out is skipped. The call then returns 1 and leaves prsMessage
            ' as passed.
            If (Me.IntegrationEnabled = True) AndAlso (Me.IsFileCheckedOutInDocCollection(pvsFilename) = False) Then
                Me._Result = Me._pwi.CheckOutFile(pvsFilename, prsMessage)
                Select Case Me.Result
                    Case 1
                        prsMessage = ""
                    ' 58016 and 58017 get fixed texts. Every other failure takes the engine's last
                    ' error, which clears that error.
                    Case 58016
                        prsMessage = "Document is already checked out by another user."
                    Case 58017
                        prsMessage = "Document is already checked out on another machine."
                    Case Else
                        prsMessage = Me.LastErrorMessage
                End Select
            End If
            CheckOutFile = Me.Result

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Function

    ''' <summary> Check out the file if not checked out. If file not in ProjectWise doc collection then add and check out file. </summary>
    ''' <param name="pvsFilename">File name of the document concerned.</param>
    ''' <param name="prsMessage">Error message passed back during processing.</param>
    ''' <returns>Integer value that represents success of method. 1 = success, 58002 = Error</returns>
    Public Function CreateOrCheckOutFile(ByVal pvsFilename As String, ByRef prsMessage As String) As Integer
        Try
            Me._Result = 1
            ' Same flow as CheckOutFile. A file already checked out is left alone and reported as
            ' success.
            If (Me.IntegrationEnabled = True) AndAlso (Me.IsFileCheckedOutInDocCollection(pvsFilename) = False) Then
                Me._Result = Me._pwi.CheckOutFile(pvsFilename, prsMessage)
                Select Case Me.Result
                    Case 1
                        prsMessage = ""
                    Case 58016
                        prsMessage = "Document is already checked out by another user."
                    Case 58017
                        prsMessage = "Document is already checked out on another machine."
                    Case Else
                        prsMessage = Me.LastErrorMessage
                End Select
            End If
            CreateOrCheckOutFile = Me.Result

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Function

    ''' <summary> Copy the file out of ProjectWise into the ProjectWise working directory. If project ID is not provided then object's ProjectID property will be used.</summary>
    ''' <param name="pvsFilename">File name of the document concerned.</param>
    ''' <param name="prsMessage">Error message passed back during processing.</param>
    ''' <returns>Integer value that represents success of method. 1 = success, 58002 = Error</returns>
    ''' <remarks>In some cases the file may already exist in the working directory that is also a ProjectWise document. If the document is NOT checked out in ProjectWise assume that the version in the working directory is the desired version, If the ProjectWise document is checked out then compare file dates to determine which version is later.</remarks>
    Public Function CopyOutFile(ByVal pvsFilename As String, ByRef prsMessage As String) As Integer

        Try
            Dim strTemp As String = ""
            Me._Result = 1
            ' The checks use AndAlso, so the engine is not called for non-ProjectWise names.
            ' prsMessage is left as passed when the copy succeeds.
            If (Me.IsProjectWiseFile(pvsFilename) = True) AndAlso (Me.IntegrationEnabled = True) Then
                Me._Result = Me._pwi.CopyOutFile(pvsFilename)
                Select Case Me.Result
                    Case 1
                    Case Else
                        prsMessage = Me.LastErrorMessage
                End Select
            End If
            CopyOutFile = Me.Result

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Function

    ''' <summary> Copy the file out of ProjectWise into the ProjectWise working directory. If project ID is not provided then object's ProjectID property will be used.</summary>
    ''' <param name="prsProjectWiseUrl">ProjectWise URL of the document concerned.</param>
    ''' <returns>Integer value that represents success of method. 1 = success, 58002 = Error</returns>
    Public Function CopyOutUrl(ByRef prsProjectWiseUrl As String, ByRef prsMessage As String) As Integer

        Try
            Dim strTemp As String = ""
            Me._Result = 1
            If (Me.IsProjectWiseUrl(prsProjectWiseUrl) = True) AndAlso (Me.IntegrationEnabled = True) Then
                ' On success the ByRef argument is replaced with the value the engine returned. On
                ' failure it keeps the URL and prsMessage receives the engine error.
                Me._Result = Me._pwi.CopyOutUrl(prsProjectWiseUrl, strTemp)
                If Me.Result = 1 Then
                    prsProjectWiseUrl = strTemp
                Else
                    prsMessage = Me.LastErrorMessage
                End If
            End If
            CopyOutUrl = Me.Result

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Function

    ''' <summary> Is the file name provided a ProjectWise file currently checked out.</summary>
    ''' <param name="pvsFilename">File name of the document concerned.</param>
    ''' <returns>True if ProjectWise integration is not enabled, the file name is not a ProjectWise, ProjectWise is not logged in, or the file name passed is currently checked out by the logged in user. False if all other cases.</returns>
    Public Function IsFileCheckedOutInDocCollection(ByVal pvsFilename As String) As Boolean
        Try
            If Me.IntegrationEnabled = True Then
                Return (Me._pwi.IsFileCheckedOut(pvsFilename))
            Else
                Return (False)
            End If

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Function

    ''' <summary> Is the file name provided a ProjectWise file.</summary>
    ''' <param name="pvsFilename">File name of the document concerned.</param>
    ''' <returns>True if the file name provided is a ProjectWise file, false if it is not. Does not check if ProjectWise is logged in.</returns>
    ''' <remarks>The file may or may not be in the ProjectWise working directory.</remarks>
    Public Function IsProjectWiseFile(ByVal pvsFilename As String) As Boolean
        Try
            ' AndAlso keeps PwShared from being queried when integration is off.
            Return (Me.IntegrationEnabled = True) AndAlso (PwShared.IsProjectWiseFile(pvsFilename))
        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Function

    ''' <summary> Is the file name provided a ProjectWise file currently in the ProjectWise Document Utility doc collection.</summary>
    ''' <param name="pvsFilename">File name of the document concerned.</param>
    ''' <returns>True if ProjectWise integration is enabled, file name is a ProjectWise file, and the file is in the ProjectWise Document Utility doc collection, false if all other cases.</returns>
    Public Function IsFileInProjectWiseDocCollection(ByVal pvsFilename As String) As Boolean
        Try
            If Me.IntegrationEnabled = True Then
                Return (Me._pwi.IsFileInProjectWiseDocCollection(pvsFilename))
            Else
                Return (False)
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Function

    ''' <summary> Test to see if the file name passed at pvsFilename is a ProjectWise URL.</summary>
    ''' <param name="pvsFilename">Filename or ProjectWise URL for the file.</param>
    ''' <returns>True if it is a ProjectWise URL, false if it is not.</returns>
    ''' <remarks>This includes files in the ProjectWise working directory.</remarks>
    Public Function IsProjectWiseUrl(ByVal pvsFilename As String) As Boolean
        Try
            If pvsFilename Is Nothing Then Return False
            ' The length check guards Substring(0, 5). It trims only for the length test, so a
            ' name with leading spaces fails the prefix match.
            If pvsFilename.Trim.Length < 5 Then Return False
            ' ToLower makes the prefix case-insensitive, so "PW:\\ds\doc.dgn" and
            ' "pw:\\ds\doc.dgn" both match.
            If pvsFilename.Substring(0, 5).ToLower = "pw:\\" Then
                Return (True)
            Else
                Return (False)
            End If

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Function

    ''' <summary> Show a dialog box to force login into ProjectWise</summary>
    Public Sub ShowLogin()
        Try
            If Not _pwi Is Nothing Then
                _pwi.LoginDialog()
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Sub

    ''' <summary>Show a ProjectWise Open dialog box. Sets the Result property. If dialog box is not cancelled FileName, ProjectWisePaths and Result are set. If dialog box cancelled Result is set to 2.</summary>
    ''' <remarks>The DialogReadOnly and DialogTitle settings are used by this method. Flags are also used, but only if ProjectWise integration is enabled.</remarks>
    Public Sub ShowOpen()
        Try
            Dim lbDialogCancelledByUser As Boolean = False
            Dim lsFileName As String = ""
            Dim lsFileNames As String = ""
            Dim lpwiDoc As PwDocument = Nothing
            Dim lpwiDocs As PwDocument() = Nothing

            If Me.IntegrationEnabled And Me.LoggedIn Then
                ' Bit 512 of Flags selects the multi-select dialog. All other bits are ignored by
                ' ShowOpen.
                If (Me.Flags And 512) <> 0 Then
                    ' Only the multi-select dialog receives ProjectID. The single-document branch
                    ' does not pass it.
                    Me._Result = Me._pwi.OpenDocumentsDialog(lpwiDocs, Me.ProjectID, Me.DialogReadOnly, lbDialogCancelledByUser, Me.DialogTitle)
                    Select Case Me.Result
                        Case 1 'continue
                            Dim lbIsFirstName As Boolean = True
                            Dim lsFileDirectory As String = ""
                            ' When the dialog returns no documents, Result stays 1 while FileName
                            ' and ProjectWisePaths keep their values from the previous call.
                            If lpwiDocs.Length > 0 Then
                                ReDim Me._ProjectWisePaths(0 To lpwiDocs.Length - 1)
                                Dim i As Integer = 0
                                For Each _pwDoc As PwDocument In lpwiDocs
                                    If lbIsFirstName Then
                                        lsFileName = dalnoNex.Library.CAx0.FileNameExtractFnS(_pwDoc.Filename, lsFileDirectory)
                                        Me._FileName = lsFileName
                                        Me.SetFilterIndexFromFilename()
                                        ' The packed list is the directory followed by each file
                                        ' name, joined with null characters. Only the first
                                        ' document adds its directory, so all names are read as
                                        ' sitting in that one directory. For two documents this
                                        ' gives "C:\work" & Chr(0) & "a.dgn" & Chr(0) & "b.dgn".
                                        lsFileNames = lsFileDirectory + Chr(0) + lsFileName
                                        lbIsFirstName = False
                                    Else
                                        lsFileNames = lsFileNames + Chr(0) + dalnoNex.Library.CAx0.FileNameExtractFnS(_pwDoc.Filename, "")
                                    End If
                                    ' ProjectWisePaths runs parallel to the names in the packed
                                    ' list, so URL i belongs to the i-th file name.
                                    Me._ProjectWisePaths(i) = _pwDoc.URL
                                    i = i + 1
                                Next
                                ' After a multi-select open, FileName is the null-separated list,
                                ' not one path. Callers must split on Chr(0) and join each name to
                                ' the first entry.
                                Me._FileName = lsFileNames
                            End If
                        Case 2 'cancelled, do nothing
                        Case Else 'unknown
                            ' Any result other than 1 or 2 is folded into 2, so callers of
                            ' ShowOpen only ever see success or cancel.
                            Me._Result = 2
                    End Select
                Else
                    Me._Result = Me._pwi.OpenDocumentDialog(lpwiDoc, Me.DialogReadOnly, lbDialogCancelledByUser, Me.DialogTitle)
                    Select Case Me.Result
                        Case 1 'continue
                            ' A single open stores the document's Filename as one value, not a
                            ' packed list.
                            Me._FileName = lpwiDoc.Filename
                            Me.SetFilterIndexFromFilename()
                            ReDim Me._ProjectWisePaths(0 To 0)
                            Me._ProjectWisePaths(0) = lpwiDoc.URL
                        Case 2 'cancelled, do nothing
                        Case Else 'unknown
                            ' Unknown results are reported as a cancel, the same as in the
                            ' multi-select branch.
                            Me._Result = 2
                    End Select
                End If
            Else
                ' Without integration or a login, no dialog is shown and the call reports a
                ' cancel.
                Me._Result = 2
            End If

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Sub

    ''' <summary> Set the document geographic location</summary>
    ''' <param name="pvsDocumentFilename">Filename of a ProjectWise document.</param>
    ''' <param name="pvsSpatialReferenceSystemName">Name of the ProjectWise SRS to use.</param>
    ''' <param name="pvdNorth">Northing position of the document in map units.</param>
    ''' <param name="pvdEast">Easting position of the document in map units.</param>
    ''' <param name="pvdElevation">Elevation of the document in map units.</param>
    ''' <returns>Boolean value of True if the set of the document coordinates is successful.</returns>
    Public Function SetDocumentLocation3D(ByVal pvsDocumentFilename As String, ByVal pvsSpatialReferenceSystemName As String, ByVal pvdNorth As Double, ByVal pvdEast As Double, ByVal pvdElevation As Double) As Boolean
        Try
            Dim lbReturnValue As Boolean = False
            Dim lWKBPoint3D As IntPtr
            Dim lSRSId As PwShared._GUID
            Dim lFileId As PwShared._GUID
            If Me.IntegrationEnabled Then
                ' Each step gates the next: file GUID, then SRS, then point. Any failure returns
                ' False with no reason of its own.
                If PwShared.FileToGUID(pvsDocumentFilename, lFileId) Then
                    If PwShared.PwFindSRS(pvsSpatialReferenceSystemName, lSRSId) Then
                        If PwShared.PwPoint3dToWKB(pvdNorth, pvdEast, pvdElevation, lWKBPoint3D) Then
                            lbReturnValue = PwShared.PwSetDocumentLocation(lFileId, lSRSId, lWKBPoint3D)
                            ' The WKB buffer is freed only on the branch where PwPoint3dToWKB
                            ' succeeded. It is freed after PwSetDocumentLocation, whatever that
                            ' call returns.
                            PwShared.PwFree(lWKBPoint3D)
                        End If
                    End If
                End If
            End If
            Return (lbReturnValue)
        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Function

    ''' <summary>Set the FilterIndex property based on the extension of the file passed.</summary>
    ''' <remarks>Extensions are based on the Filter property.</remarks>
    Private Sub SetFilterIndexFromFilename()
        Dim li As Integer
        Dim strArrExts As String()()
        Dim strFileExt As String
        Dim strExtensions As String()
        Dim lsExtension As String
        Try
            li = 0
            strFileExt = dalnoNex.Library.CAx0.ExtractExtension(Me.FileName)
            strArrExts = Me.FilterToApplicationExtensions
            For Each strExtensions In strArrExts
                For Each lsExtension In If(strExtensions, New String() {})
                    ' A "*" entry matches any extension. A group containing it therefore wins over
                    ' any later group with an exact match. With the filter above, "x.dwg" gives 1
                    ' and "x.txt" gives 2.
                    If lsExtension = "*" Then
                        ' FilterIndex is 1-based, so group 0 in the filter becomes index 1.
                        Me.FilterIndex = li + 1
                        Exit Sub
                    End If
                    ' Extensions from the filter carry no dot. A match needs ExtractExtension to
                    ' return the same dot-less form.
                    If strFileExt = lsExtension Then
                        Me.FilterIndex = li + 1
                        Exit Sub
                    End If
                Next
                li = li + 1
            Next
            ' 0 is not a valid 1-based filter index. It marks that no filter group matched the
            ' file's extension.
            Me.FilterIndex = 0 'default to an erroneous case
        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Sub

    ''' <summary>Show a ProjectWise Save As dialog box. Sets the Result property. If dialog box is not cancelled FileName, ProjectID and Result are set. If dialog box cancelled Result is set to 2.</summary>
    ''' <remarks>The FileName, DefaultExt, DialogTitle, Filter and FilterIndex settings are used by this method. Flags are also used, but only if ProjectWise integration is enabled.</remarks>
    Public Sub ShowSave()
        Dim lpwiDoc As PwDocument = Nothing
        Try
            ' ShowSave has no IntegrationEnabled check, so _pwi must exist. After UnInitialize
            ' this line raises and the exception is wrapped.
            Me._pwi.ProjectID = Me.ProjectID 'Set in case save as is to project other than project currently logged into.
            Me._Result = Me._pwi.SaveDocumentAsDialog(lpwiDoc, Me.Flags, Me.FileName, Me.FilterToApplications, Me.FilterToApplicationExtensions, Me.DefaultExt, Me.DialogTitle)
            Select Case Me.Result
                Case 1 'continue
                    Me._FileName = lpwiDoc.Filename
                    ' ProjectID is read back from the integration object after the dialog, so it
                    ' reflects the project the save went to.
                    Me._ProjectID = Me._pwi.ProjectID
                    SetFilterIndexFromFilename()
                Case 2 'cancelled, do nothing
                Case Else 'unknown
                    ' Unknown results are reported as a cancel, leaving FileName and ProjectID
                    ' unchanged.
                    Me._Result = 2
            End Select

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Sub

    ''' <summary>Show a ProjectWise Select dialog box. Sets the Result property. If dialog box is not cancelled FileName, ProjectWisePaths, ProjectID and Result are set. If dialog box cancelled Result is set to 2.</summary>
    ''' <remarks>The DialogTitle setting is also used by this method.</remarks>
    Public Sub ShowSelect()
        Try
            Dim lpwiDoc As PwDocument = Nothing
            ' Like ShowSave, this calls _pwi directly, so ShowSelect must not run after
            ' UnInitialize.
            Me._Result = Me._pwi.SelectDocumentDialog(lpwiDoc, Me.DialogTitle)
            Select Case Me.Result
                Case 1 'continue
                    Me._FileName = lpwiDoc.Filename
                    Me._ProjectID = Me._pwi.ProjectID
                    ReDim Me._ProjectWisePaths(0 To 0)
                    Me._ProjectWisePaths(0) = lpwiDoc.URL
                Case 2 'cancelled, do nothing
                Case Else 'unknown
                    ' Unknown results are reported as a cancel, leaving FileName, ProjectID and
                    ' ProjectWisePaths unchanged.
                    Me._Result = 2
            End Select

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Sub

    ''' <summary> Convert the concatenated filter string to a list of application names.</summary>
    ''' <returns>List of application names in the filter.</returns>
    ''' <remarks>VB version of the PwShared method.</remarks>
    Private Function FilterToApplications() As String()
        Try
            Dim lsStringArr As String() = Me.Filter.Split("|"c)
            Dim lsApplicationIndex As Integer = 0
            ' "/" is floating division, and CType rounds the result to an Integer. An even count
            ' of pieces gives one slot per pair, for example 4 pieces give 4 / 2 - 1 = 1, an upper
            ' bound of 1, so 2 slots. Filter must therefore hold description|pattern pairs.
            Dim lsApplicationArr(0 To CType((lsStringArr.Length / 2) - 1, Integer)) As String
            For lli As Integer = 0 To lsStringArr.Length - 1 Step 2
                lsApplicationArr(lsApplicationIndex) = lsStringArr(lli)
                lsApplicationIndex += 1
            Next
            Return (lsApplicationArr)
        Catch exc As System.Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + exc.Message)
        End Try
    End Function

    ''' <summary> Convert the filter string to an array of file extensions for each applicaiton.</summary>
    ''' <returns>List of file extensions in the filter.</returns>
    ''' <remarks>VB version of the PwShared method.</remarks>
    Private Function FilterToApplicationExtensions() As String()()
        Try
            Dim lsStringArr As String() = Me.Filter.Split("|"c)
            Dim lsApplicationIndex As Integer = 0
            Dim lsExtensionIndex As Integer = 0
            Dim lsExtensionArr(0 To CType(lsStringArr.Length / 2 - 1, Integer))() As String
            Dim lssubExtensionArr As String()
            ' Odd indexes after Split hold the patterns. For "Drawings|*.dgn;*.dwg|All|*.*" this
            ' returns {"dgn","dwg"} for group 0 and {"*"} for group 1.
            For lli As Integer = 1 To lsStringArr.Length - 1 Step 2
                lssubExtensionArr = lsStringArr(lli).Split(";"c)
                ReDim lsExtensionArr(lsApplicationIndex)(0 To lssubExtensionArr.Length - 1)
                For lslj As Integer = 0 To lssubExtensionArr.Length - 1
                    If lssubExtensionArr(lslj).Length >= 2 Then
                        ' Substring(2) drops the "*." prefix, so "*.dgn" becomes "dgn" and "*.*"
                        ' becomes "*". A two-character pattern such as "*." becomes "".
                        lsExtensionArr(lsApplicationIndex)(lslj) = lssubExtensionArr(lslj).Substring(2)
                    Else
                        lsExtensionArr(lsApplicationIndex)(lslj) = ""
                    End If
                Next
                lsApplicationIndex += 1
            Next
            Return (lsExtensionArr)
        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Function

    ''' <summary>Show a ProjectWise Select Folder dialog box. Sets the Result property. If dialog box is not cancelled Result is set to 1. If dialog box cancelled Result is set to 2.</summary>
    Public Sub ShowSelectFolder()
        Try
            Dim lsPath As String = ""
            Dim lvbDirectoryExists As Boolean
            Dim lli As Integer
            If Me.IntegrationEnabled Then
                lli = Me._pwi.SelectProjectDialog
                ' Any value of 0 or more is taken as the chosen project. A value below 0 is taken
                ' as a cancel.
                If lli > -1 Then
                    lsPath = PwShared.PwProjectWorkingDirectory(lli)
                    lvbDirectoryExists = Directory.Exists(lsPath)
                    If lvbDirectoryExists = False Then
                        ' A failure to create the working directory is only shown to the user.
                        ' Result is still set to 1 and the path is still returned.
                        Try
                            Directory.CreateDirectory(lsPath)
                        Catch pvsEX As Exception
                            MessageBox.Show("Error :" & pvsEX.Message & ": creating directory " & lsPath, "ProjectWise", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                    Me._Result = 1
                Else
                    Me._Result = 2
                End If
            End If
            ' FileName is written on every path. It becomes "" when the dialog is cancelled or
            ' integration is off. With integration off, Result keeps its value from the previous
            ' call.
            Me.FileName = lsPath

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Sub

    ''' <summary> Free any resources associated with this object.</summary>
    ''' <remarks>Call this method before setting the object to nothing.</remarks>
    Public Sub UnInitialize()
        Try
            ' The engine is uninitialized only while integration is enabled. _pwi is dropped in
            ' every case, so IsProjectWiseInstalled, LoggedIn and IntegrationEnabled then read
            ' False.
            If IntegrationEnabled Then
                _pwi.UnInitialize()
            End If
            _pwi = Nothing
        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Sub

    ''' <summary>Whether or not the pvsProjectWiseUrl can be found in the available ProjectWise data sources. If not then a throw of 58001 will occur.</summary>
    ''' <param name="pvsProjectWiseUrl">ProjectWise URL to test for.</param>
    ''' <returns>True if the URL is found, False if the URL is not found.</returns>
    Public Function UrlExists(ByVal pvsProjectWiseUrl As String) As Boolean
        Try
            If Not Me.IntegrationEnabled Then Return (False)

            Return (False)
        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Function

#End Region

#Region "  Other Legacy Commands"

    ' Legacy commands not likely to be used.

    ''' <summary> Check in all files in ProjectWise document collection</summary>
    Public Sub CheckIn()
        Try
            If Me.IntegrationEnabled Then
                ' Result is not updated by this call, so it keeps its value from the previous
                ' operation.
                Me._pwi.CheckInAllDocuments()
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod.Name + ":" + ex.Message)
        End Try
    End Sub

#End Region

End Class
End Namespace
