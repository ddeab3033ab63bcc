' Collects the settings for a new ProjectWise document in a dialog and creates it when OK is
' pressed. The caller sets Applications and then ApplicationExtensions, which fill the application
' combo. It then sets SourceFilename, which picks a matching combo entry and prefills the name
' fields. The destination folder comes from ProjectID or the project picker. OK checks the inputs,
' fills in blank fields, adds an extension from the selected combo entry and calls
' PwCreateDocument. On success the form is hidden rather than closed, so the caller can still read
' its properties.
Imports Bentley.ProjectWise.Integration.PwShared

Public Class frmPwCreate

    '''' Class summary: Create a document dialog

#Region "  Form Creation & Initialization  "

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        System.Windows.Forms.Application.EnableVisualStyles()

        _ApplicationExtensions = Nothing
        _Applications = Nothing
        _DocumentID = 0
        ' -1 means no folder has been chosen yet; cmdOK_Click refuses to continue while ProjectID
        ' is negative.
        _ProjectID = -1

    End Sub

    Private Sub InitializeForm()

        Try

            cboDepartment.Items.Add("<none>")
            cboDepartment.SelectedIndex = 0

        Catch ex As Exception
            ' Rethrows with the method name put before the message; the original exception is not
            ' attached as an inner exception.
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod().Name + ":" + ex.Message)
        End Try

    End Sub

#End Region

    Private Sub LoadApplicationCombo()

        Try

            Dim i As Integer
            Dim sAppName As String
            cboApplication.Items.Clear()
            ' Combo item i always matches ApplicationExtensions(i), and cmdOK_Click uses that
            ' index to pick the extension. When no application name is known for an extension,
            ' Applications(i) is shown instead, so Applications must be at least as long.
            For i = 0 To ApplicationExtensions.Length - 1
                sAppName = PwApplicationNameFromExtension(ApplicationExtensions(i))
                If sAppName <> "" Then
                    cboApplication.Items.Add(sAppName + " (" + ApplicationExtensions(i) + ")")
                Else
                    cboApplication.Items.Add(Applications(i))
                End If
            Next

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod().Name + ":" + ex.Message)
        End Try

    End Sub

    Private Sub SetApplicationFromFilename(ByVal pvsFilename As String)

        Try

            Dim sApp As String = ""
            Dim sExt As String
            Dim sDoc As String = ""

            sExt = ""
            ' The extension comes back through sExt, and only that is used here.
            sDoc = dalnoNex.Library.CAx0.FileNameOnlyFnS(pvsFilename, sExt)
            sApp = PwApplicationNameFromExtension(sExt)
            If sApp <> "" Then
                ' Selects the first item whose text is sApp followed by its extension suffix.
                Dim i As Integer
                For i = 0 To cboApplication.Items.Count - 1
                    ' Matching on the " (" suffix means only entries built from a known
                    ' application name can match, not fallback entries from Applications.
                    If cboApplication.Items(i).ToString().StartsWith(sApp + " (") Then
                        cboApplication.SelectedIndex = i
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod().Name + ":" + ex.Message)
        End Try

    End Sub

    Private Sub SetDocumentFromFilename(ByVal pvsFilename As String)

        Try

            'remove path and extension
            Dim sDoc As String = ""
            Dim sExt As String = ""
            ' The path is stripped but the extension is kept, so for a source like
            ' "C:\work\plan.dgn" the name boxes get "plan.dgn" and the description gets "plan".
            sDoc = dalnoNex.Library.CAx0.FileNameExtractFnS(pvsFilename, "")
            txtDocumentName.Text = sDoc
            txtFileName.Text = sDoc
            txtDescription.Text = dalnoNex.Library.CAx0.FileNameOnlyFnS(sDoc, sExt)

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod().Name + ":" + ex.Message)
        End Try

    End Sub

#Region "  Events  "

    Private Sub frmCreate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeForm()
    End Sub

    Private Sub cmdSelectProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSelectProject.Click
        Try

            Dim nID As Integer
            Dim sFilterString As String

            nID = -1
            sFilterString = ""

            ' The picker opens on the current folder; a result of 0 or less is ignored and the
            ' previous choice stays.
            nID = PwSelectProjectDialog(ProjectID, "")

            If nID > 0 Then
                ProjectID = nID
            End If

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod().Name + ":" + ex.Message)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Try

            Dim lAppId As Integer
            Dim lResult As Integer
            Dim sExt As String = ""

            If ProjectID < 0 Then
                MessageBox.Show("Please select a destination Folder", "ProjectWise", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If FileName = "" Then
                MessageBox.Show("Please enter a File name", "ProjectWise", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            If Description = "" Then
                ' Because Description reads this text box, the new default is picked up by the
                ' PwCreateDocument call below.
                txtDescription.Text = dalnoNex.Library.CAx0.FileNameOnlyFnS(FileName, "")
            End If

            'Set the extension
            If FileName.IndexOf("."c) <= 0 Then
                If cboApplication.SelectedIndex > -1 Then
                    FileName = FileName + "." + ApplicationExtensions(cboApplication.SelectedIndex)
                Else
                    MessageBox.Show("Please enter a valid File extension", "ProjectWise", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If
            ' The extension is read from the final file name, so a typed extension takes priority
            ' over the combo.
            dalnoNex.Library.CAx0.FileNameOnlyFnS(FileName, sExt)
            lAppId = PwApplicationFromExtension(sExt)

            If DocumentName = "" Then
                txtDocumentName.Text = FileName
            End If

            ' All values are read from the text boxes now, including the defaults filled in above.
            lResult = PwCreateDocument(ProjectID, DocumentID, lAppId, DocumentName, Description, FileName, SourceFilename)

            ' Only a result of 1 counts as success; for any other result the dialog stays open so
            ' the user can correct the input.
            Select Case lResult
                Case 1 'Success
                Case Else
                    MessageBox.Show("Error (" + PwLastErrorID.ToString + ") Creating document :" + ControlChars.NewLine + PwLastErrorMessage(), "ProjectWise", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
            End Select

            ' Hiding instead of closing lets the caller read DocumentName, FileName and the other
            ' properties after ShowDialog returns.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Hide()

        Catch ex As Exception
            Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod().Name + ":" + ex.Message)
        End Try

    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

#End Region

#Region "  Properties  "

    Public Property Applications() As String()
        Get
            Return _Applications
        End Get
        Set(ByVal Value As String())
            _Applications = Value
        End Set
    End Property

    Public Property ApplicationExtensions() As String()
        Get
            Return _ApplicationExtensions
        End Get
        Set(ByVal Value As String())
            _ApplicationExtensions = Value
            ' The combo is rebuilt at once, so this must be set after Applications and before
            ' SourceFilename, which needs the combo entries to match against.
            LoadApplicationCombo()
        End Set
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return txtDescription.Text.Trim
        End Get
    End Property

    Public ReadOnly Property DocumentID() As Integer
        Get
            Return _DocumentID
        End Get
    End Property

    Public ReadOnly Property DocumentName() As String
        Get
            Return txtDocumentName.Text.Trim
        End Get
    End Property

    Public Property FileName() As String
        Get
            Return txtFileName.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtFileName.Text = Value.Trim
        End Set
    End Property

    Public ReadOnly Property FilterIndex() As Integer
        Get
            ' This index is also the index into ApplicationExtensions.
            Return cboApplication.SelectedIndex
        End Get
    End Property

    Public Property ProjectID() As Integer
        Get
            Return _ProjectID
        End Get
        Set(ByVal Value As Integer)
            Dim sPath As String
            Try
                ' The ID is stored before the path lookup, so it is kept even if the lookup
                ' throws.
                _ProjectID = Value
                'Get project path
                sPath = PwProjectNamePath(Value)
                ' Only the last part of the project path is shown.
                txtProject.Text = dalnoNex.Library.CAx0.FileNameExtractFnS(sPath, "")
            Catch ex As Exception
                Throw New Exception("Error in : " + System.Reflection.MethodBase.GetCurrentMethod().Name + ":" + ex.Message)
            End Try
        End Set
    End Property

    Public Property SourceFilename() As String
        Get
            ' Unlike the other text properties, this one is returned without trimming.
            Return txtSourceFile.Text
        End Get
        Set(ByVal Value As String)
            txtSourceFile.Text = Value
            ' The application is picked first, then the name fields are overwritten, replacing
            ' anything already typed in them.
            SetApplicationFromFilename(Value)
            SetDocumentFromFilename(Value)
        End Set
    End Property

    Public Property Title() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal Value As String)
            Me.Text = Value
        End Set
    End Property

#End Region

#Region "  Variables  "
    Private _Applications() As String
    Private _ApplicationExtensions() As String
    Private _DocumentID As Integer
    Private _ProjectID As Integer

#End Region
End Class
