' A save-as dialog in which the user picks a destination project folder, an application type and a
' file name, and which then decides whether the file becomes a new document or overwrites an
' existing one by checking it out. The caller sets Applications, then ApplicationExtensions (whose
' setter fills the application combo), plus DefaultExt, Flags and ProjectID, and shows the form;
' the Load handler then appends a default combo entry. The seed button can prefill the names, the
' project and the application from an existing document. OK validates the name and extension,
' looks the document up by URL, sets DocumentAction and DocumentID, makes sure the working
' directory exists, and hides the form with DialogResult OK, so the caller can read FileName,
' DocumentName, Description, ApplicationID and FilterIndex from the controls, which are still
' live.
Imports System.IO
Imports Bentley.ProjectWise.Integration
Imports Bentley.ProjectWise.Integration.PwDocument
Imports dalnoNex.Library

Public Class frmPwSaveAs
    Private _ApplicationID As Integer
    ''' <summary>
    ''' Display names for combo rows whose extension yields no application name; row i pairs with
    ''' _ApplicationExtensions(i), so this must be set before ApplicationExtensions and be at least
    ''' as long.
    ''' </summary>
    Private _Applications As String()
    Private _ApplicationExtensions As String()()
    Private _DefaultExt As String
    ''' <summary>
    ''' What the caller should do after OK: NONE, CREATE for a new document, or CHECK_OUT to
    ''' overwrite an existing one.
    ''' </summary>
    Private _DocumentAction As PwDocumentActionEnum
    ''' <summary>
    ''' Holds -1 after OK for a new document; otherwise it holds the ID found from the URL or the
    ''' one picked as seed.
    ''' </summary>
    Private _DocumentID As Integer
    ''' <summary>
    ''' Only the bit with value 2 is read: when it is set, an existing document triggers the
    ''' overwrite prompt.
    ''' </summary>
    Private _Flags As Integer
    ''' <summary>
    ''' -1 means no folder has been chosen; cmdOK_Click refuses any negative value.
    ''' </summary>
    Private _ProjectID As Integer
    ''' <summary>
    ''' Project path set by the ProjectID setter and used as the middle segment of the document URL
    ''' in cmdOK_Click.
    ''' </summary>
    Private _url As String

    Public ReadOnly Property ApplicationID() As Integer
        Get
            ApplicationID = _ApplicationID
        End Get
    End Property

    Public Property Applications() As String()
        Get
            Applications = _Applications
        End Get
        Set(ByVal value As String())
            _Applications = value
        End Set
    End Property

    Public Property ApplicationExtensions() As String()()
        Get
            ApplicationExtensions = _ApplicationExtensions
        End Get
        Set(ByVal value As String()())
            _ApplicationExtensions = value
            ' Assigning the extensions rebuilds the combo at once, so Applications has to be in
            ' place before this setter runs.
            LoadApplicationCombo()
        End Set
    End Property

    Private Sub LoadApplicationCombo()
        Try
            Dim pwAppName As String
            ' Load from sent files
            cboApplication.Items.Clear()
            ' Row i of the combo matches row i of ApplicationExtensions. FilterIndex and
            ' GetExtensionFromCombo rely on that index lining up. Each row holds at least one
            ' extension, of which only the first one is shown, or is Nothing where the filter
            ' gives no pattern; such a row shows its application name.
            For i As Integer = 0 To ApplicationExtensions.Length - 1
                pwAppName = If(ApplicationExtensions(i) Is Nothing, "", PwShared.PwApplicationNameFromExtension(ApplicationExtensions(i)(0)))
                ' An extension that maps to no application also falls back to the Applications
                ' entry for that row.
                If pwAppName <> "" Then
                    ' Example: a name Writer with the extension txt gives the item "Writer (txt)",
                    ' which is the form SetApplicationFromFilename looks for.
                    cboApplication.Items.Add(pwAppName & " (" & ApplicationExtensions(i)(0) & ")")
                Else
                    cboApplication.Items.Add(Applications(i))
                End If
            Next i
        Catch ex As System.Exception
            ' Every handler here rewraps a failure as a plain Exception prefixed with the method
            ' name, e.g. "Error in : LoadApplicationCombo:..."; the original exception type and
            ' stack trace are not kept.
            Throw New System.Exception("Error in : " & _
            System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Public Property DefaultExt() As String
        Get
            DefaultExt = _DefaultExt
        End Get
        Set(ByVal value As String)
            _DefaultExt = value
        End Set
    End Property

    Public ReadOnly Property Description() As String
        Get
            Description = txtDescription.Text.Trim
        End Get
    End Property

    Public ReadOnly Property DocumentAction() As PwDocumentActionEnum
        Get
            DocumentAction = _DocumentAction
        End Get
    End Property

    Public ReadOnly Property DocumentID() As Integer
        Get
            DocumentID = _DocumentID
        End Get
    End Property

    Public ReadOnly Property DocumentName() As String
        Get
            DocumentName = txtDocumentName.Text.Trim
        End Get
    End Property

    Public ReadOnly Property FilterIndex() As Integer
        Get
            ' Returns -1 when nothing is selected; if the extensions were set before the form
            ' loaded, the "< Default >" entry sits after the application rows, at index
            ' ApplicationExtensions.Length.
            FilterIndex = cboApplication.SelectedIndex
        End Get
    End Property

    Public Property FileName() As String
        Get
            ' After a successful OK this holds the working directory joined to the file name, not
            ' the bare name.
            FileName = txtFileName.Text.Trim
        End Get
        Set(ByVal value As String)
            txtFileName.Text = value.Trim
        End Set
    End Property

    Public Property Flags() As Integer
        Get
            Flags = _Flags
        End Get
        Set(ByVal value As Integer)
            _Flags = value
        End Set
    End Property

    Public Property ProjectID() As Integer
        Get
            ProjectID = _ProjectID
        End Get
        Set(ByVal value As Integer)
            Try
                _ProjectID = value
                If value > 0 Then
                    ' This local _url shadows the field, so the field is written only through
                    ' Me._url, and only when a non-empty path comes back.
                    Dim _url As String = PwShared.PwProjectNamePath(value)

                    If _url <> "" Then
                        Me._url = _url
                        ' The label shows what FileNameExtractFnS returns for the path, while the
                        ' full path stays in the field.
                        txtProject.Text = CAx0.FileNameExtractFnS(_url, "")
                    End If
                Else
                    ' Zero or a negative value clears both the path and the label, yet only a
                    ' negative value blocks OK.
                    _url = ""
                    txtProject.Text = ""
                End If
            Catch ex As System.Exception
                ' Inside a setter GetCurrentMethod.Name returns the accessor name, so errors here
                ' read "Error in : set_ProjectID:...".
                Throw New System.Exception("Error in : " & _
                System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Set
    End Property

    Friend Property DialogTitle() As String
        Get
            ' Text is the form caption; it is also the title of the invalid-extension message in
            ' cmdOK_Click.
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Application.EnableVisualStyles()
        _ApplicationID = 0
        ' Written to the field rather than the property, so no path lookup runs and OK stays
        ' blocked until a folder is chosen.
        _ProjectID = -1
        _url = ""
        _ApplicationExtensions = Nothing
        _Applications = Nothing
        _DocumentAction = PwDocumentActionEnum.NONE
        _DocumentID = 0
    End Sub

    Private Sub InitializeForm()

        'Initialize comboboxes
        Try
            ' fill application combo
            cboApplication.Items.Add("< Default >")
            ' If ApplicationExtensions was set before the form was shown, this entry lands after
            ' those rows and index 0 selects the first application row; otherwise it is the only
            ' item.
            cboApplication.SelectedIndex = 0

            ' fill department combo
            cboDepartment.Items.Add("<none>")
            ' The department combo only ever holds this one entry.
            cboDepartment.SelectedIndex = 0

        Catch ex As System.Exception
            Throw New System.Exception("Error in : " & _
            System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Private Sub frmPwSaveAs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeForm()
    End Sub

    Private Sub cmdSelectProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectProject.Click
        Try
            Dim iProjectID As Integer = -1

            ' The current ProjectID is passed in; a result of zero or less leaves the selection
            ' unchanged.
            iProjectID = PwShared.PwSelectProjectDialog(ProjectID, "")
            If iProjectID > 0 Then ProjectID = iProjectID

        Catch ex As System.Exception
            Throw New System.Exception("Error in : " & _
            System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Private Sub cmdSeed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSeed.Click
        Try
            Dim iProjectID As Integer = ProjectID
            Dim iDocumentID As Integer = 0
            Dim sFilename As String = ""
            ' iProjectID and iDocumentID are read back after the call; only a return of 1 applies
            ' the picked document, and any other value changes nothing.
            Dim iRet As Integer = PwShared.PwSelectDocumentDialog(iProjectID, iDocumentID, "")
            Select Case iRet
                Case 1
                    sFilename = PwShared.PwDocumentFilename(iProjectID, iDocumentID)
                    sFilename = CAx0.FileNameExtractFnS(sFilename, "")
                    ' Order: the text boxes are filled first, then the ProjectID setter refreshes
                    ' the path and label, then the combo is matched to the file's extension.
                    SetDocumentFromFilename(sFilename)
                    txtSourceFile.Text = sFilename
                    ProjectID = iProjectID
                    ' Stored in the field, so DocumentID reports the seed document until OK
                    ' replaces it.
                    _DocumentID = iDocumentID
                    SetApplicationFromFilename(sFilename)
            End Select
        Catch ex As System.Exception
            Throw New System.Exception("Error in : " & _
            System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Private Sub SetApplicationFromFilename(ByVal pvsFilename As String)
        Dim sApp As String = ""
        Dim sExt As String = ""
        Dim sName As String = ""
        Try
            ' sExt is read after this call and used as the extension that is mapped to an
            ' application name.
            sName = CAx0.FileNameOnlyFnS(pvsFilename, sExt)
            sApp = PwShared.PwApplicationNameFromExtension(sExt)
            If sApp <> "" Then
                _ApplicationID = PwShared.PwApplicationFromExtension(sExt)
                ' _ApplicationID is set even when no combo item matches the name. In that case
                ' the selection stays as it was.
                For Each oItem As Object In cboApplication.Items
                    Dim sItem As String = oItem.ToString
                    ' The exact match covers rows filled from Applications; the "Name (" prefix
                    ' covers rows built in LoadApplicationCombo as a name plus an extension.
                    If sItem = sApp OrElse sItem.StartsWith(sApp & " (") Then
                        cboApplication.SelectedItem = oItem
                        Exit For
                    End If
                Next
            End If
        Catch ex As System.Exception
            Throw New System.Exception("Error in : " & _
            System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Private Sub SetDocumentFromFilename(ByVal pvsFilename As String)
        Dim sExt As String = ""
        Dim sName As String = ""
        Try
            ' The document name and file name take the text as given, while the description takes
            ' what FileNameOnlyFnS returns for it.
            txtDocumentName.Text = pvsFilename
            txtFileName.Text = pvsFilename
            sName = CAx0.FileNameOnlyFnS(pvsFilename, sExt)
            txtDescription.Text = sName
        Catch ex As System.Exception
            Throw New System.Exception("Error in : " & _
            System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim lRet As Integer
        Dim sProjectDirectory As String
        Dim sName, sExt, sUrl As String
        Try
            sProjectDirectory = ""
            ' Only a negative ID is rejected; the constructor's -1 lands here when no folder was
            ' picked.
            If ProjectID < 0 Then
                MessageBox.Show("Please select a destination Folder", "ProjectWise", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' Fetched before the name checks because both the validity check and the final path
            ' prefix it to the file name.
            sProjectDirectory = PwShared.PwProjectWorkingDirectory(ProjectID)

            'Get the Extension 
            If FileName = "" Then
                MessageBox.Show("Please enter a File name", "ProjectWise", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                If Description = "" Then
                    txtDescription.Text = CAx0.FileNameOnlyFnS(FileName, "")
                End If

                sExt = ""
                sName = ""
                ' A dot at index 0, as in ".txt", counts as no extension, so an extension is
                ' appended to it; "plan.txt" takes the validation route instead.
                If FileName.IndexOf("."c) > 0 Then
                    sName = CAx0.FileNameOnlyFnS(FileName, sExt)
                    If Not PwShared.IsValidExtension(sExt, ApplicationExtensions, DefaultExt) Then
                        MessageBox.Show("Not a valid extension", DialogTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                Else
                    If cboApplication.SelectedIndex > -1 Then
                        ' Example: "plan" with the combo on row 1 becomes "plan." plus the
                        ' extension GetExtensionFromCombo returns for row 1; the FileName setter
                        ' trims the result.
                        FileName = FileName & "." & PwShared.GetExtensionFromCombo(cboApplication.SelectedIndex, ApplicationExtensions, DefaultExt)
                    Else
                        Call MessageBox.Show("Please enter a valid File extension", "ProjectWise", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                End If
                ' The whole local path is validated, not only the name.
                If Not CAx0.FileNameValidFnB(sProjectDirectory & FileName) Then
                    MessageBox.Show("Please enter a valid File name", "ProjectWise", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                Else
                    sName = CAx0.FileNameOnlyFnS(FileName, sExt)
                    ' ApplicationID is taken from the final extension here, replacing any value
                    ' set from a seed document.
                    _ApplicationID = PwShared.PwApplicationFromExtension(sExt)
                    If DocumentName = "" Then
                        txtDocumentName.Text = FileName
                    End If
                    ' This sets the document name and description again from the bare file name,
                    ' so the DocumentName used in the URL below equals the file name.
                    SetDocumentFromFilename(FileName)
                    ' Only from this point does FileName hold the full local path that the
                    ' check-out and the caller use.
                    FileName = sProjectDirectory & FileName
                End If
                ' check if file already exists
                sUrl = "pw:\\" & PwShared.PwActiveDatasourceName & "\Documents\" & _url & "\" & DocumentName
                If PwShared.UrlExists(sUrl) Then
                    Dim iProjectID As Integer
                    Dim iDocumentID As Integer
                    Dim iRet As DialogResult
                    ' A return of 1 gives the IDs of the existing document; otherwise the IDs
                    ' already held are the ones the check-out uses.
                    If PwShared.PwUrlToDocumentID(sUrl, iProjectID, iDocumentID) = 1 Then
                        _ProjectID = iProjectID
                        _DocumentID = iDocumentID
                    End If
                    ' file exists ... what to do?
                    If (Flags And 2) <> 0 Then
                        iRet = MessageBox.Show("File '" & DocumentName & "' exists. Overwrite ?", "ProjectWise", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                        Select Case iRet
                            Case DialogResult.No
                                Me._DocumentAction = PwDocumentActionEnum.NONE
                                Exit Sub
                            Case DialogResult.Yes
                                _DocumentAction = PwDocumentActionEnum.CHECK_OUT
                                ' The check-out targets the full local path, and only a return of
                                ' 1 counts as success; any other code is shown and leaves the
                                ' dialog open with the action NONE.
                                lRet = PwShared.PwCheckOutDocument(ProjectID, DocumentID, FileName, "")
                                Select Case lRet
                                    Case 1
                                    Case Else
                                        Call MessageBox.Show("Error (" & lRet.ToString & ") Checking out document", "ProjectWise", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        _DocumentAction = PwDocumentActionEnum.NONE
                                        Exit Sub
                                End Select
                        End Select
                    End If
                Else
                    _DocumentAction = PwDocumentActionEnum.CREATE
                    ' A new document has no ID yet, which is marked with -1.
                    _DocumentID = -1
                End If
                'create project directory if not exist
                If Not Directory.Exists(sProjectDirectory) Then
                    Try
                        Directory.CreateDirectory(sProjectDirectory)
                    Catch ex2 As System.Exception
                        ' The error is reported and the dialog stays open.
                        Call MessageBox.Show("Error :" & ex2.Message & ": creating directory " & sProjectDirectory, "ProjectWise", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                End If
                DialogResult = DialogResult.OK
                ' Hiding instead of closing keeps the controls alive, so the caller can still read
                ' FileName, DocumentName and Description after the dialog returns.
                Hide()
            End If
        Catch ex As System.Exception
            Throw New System.Exception("Error in : " & _
            System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            ' Cancel leaves DocumentAction and the other fields as they were, so only DialogResult
            ' tells this outcome apart from OK.
            DialogResult = DialogResult.Cancel
            Hide()
        Catch ex As System.Exception
            Throw New System.Exception("Error in : " & _
            System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Private Sub cboApplication_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboApplication.SelectedIndexChanged
        Try
        Catch ex As System.Exception
            Throw New System.Exception("Error in : " & _
            System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class
