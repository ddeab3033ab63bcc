' Backs an About dialog whose public string properties write straight into its text boxes and
' labels, so a caller fills it by setting properties after construction and then shows it. Several
' license-related setters hide their caption label when given an empty value, and the Note setter
' hides its own box. The constructor passes empty text through each of these setters, so unset
' rows start hidden. ProductTitle and ProductLevel share two fields, and either setter rebuilds
' the combined title text. The buttons hide the form, open a modal legal-notice dialog fed by
' LegalNotice, or launch a PDF found under EulaPath.
Imports System.Reflection
Imports System.Text
Imports dalnoNex.Utilities
Imports System.Windows.Forms

Public Class frmAbout

#Region " Interface "

    Public Property Copyright() As String
        Get
            Return Me.txtCopyright.Text
        End Get
        Set(ByVal value As String)
            Me.txtCopyright.Text = value
        End Set
    End Property

    Private _CopyrightYear As String
    Public Property CopyrightYear() As String
        Get
            Return _CopyrightYear
        End Get
        Set(ByVal value As String)
            _CopyrightYear = value
            Me.Copyright = "Copyright (c) " & Me.CopyrightYear & " Bentley Systems, Incorporated. All Rights Reserved"
        End Set
    End Property

    Private _EulaPath As String
    Public Property EulaPath() As String
        Get
            Return _EulaPath
        End Get
        Set(ByVal value As String)
            ' No separator is inserted when the file name is appended, so the path must already
            ' end in a directory separator. Nothing means "not configured" to the EULA button.
            _EulaPath = value
        End Set
    End Property

    Private _LegalNotice As String
    Public Property LegalNotice() As String
        Get
            Return Me._LegalNotice
        End Get
        Set(ByVal value As String)
            Me._LegalNotice = value
        End Set
    End Property

    Private ReadOnly Property DefaultCopyright() As String
        Get
            ' Builds the fixed notice: Append pieces join into one unbroken paragraph that
            ' AppendLine ends, then a blank line, a heading line, and the trademark paragraph with
            ' no trailing newline. Doubled quotes produce literal quote characters.
            Dim s As New StringBuilder
            s.Append("Including software, file formats, and audio-visual displays; ")
            s.Append("may be used pursuant to applicable software license agreement; ")
            s.Append("contains confidential and proprietary information of Bentley Systems and/or third parties ")
            s.Append("which is protected by copyright and trade secret law ")
            s.AppendLine("and may not be provided or otherwise made available without proper authorization.")
            s.AppendLine()
            s.AppendLine("TRADEMARK NOTICE")
            s.Append("Bentley, the ""B"" Bentley logo, belleLia, and the belleLia logo ")
            s.Append("are registered or non-registered trademarks of Bentley Systems, Inc. or Bentley Software, Inc. ")
            s.Append("All other marks are the property of their respective owners.")
            Return s.ToString
        End Get
    End Property

    Public Property LicenseStatusLabel() As String
        Get
            Return Me.lblLicenseStatus.Text
        End Get
        Set(ByVal value As String)
            Me.lblLicenseStatus.Text = value
        End Set
    End Property
    Public Property LicenseStatusText() As String
        Get
            Return Me.txtLicenseStatus.Text
        End Get
        Set(ByVal value As String)
            Me.txtLicenseStatus.Text = value
            ' VB's = treats Nothing as equal to "", so a null or empty value hides the caption
            ' label. The text box's own visibility is left unchanged.
            If value = "" Then
                Me.lblLicenseStatus.Visible = False
            Else
                Me.lblLicenseStatus.Visible = True
            End If
        End Set
    End Property

    Public Property LicenseTypeLabel() As String
        Get
            Return Me.lblLicenseType.Text
        End Get
        Set(ByVal value As String)
            Me.lblLicenseType.Text = value
        End Set
    End Property
    Public Property Note() As String
        Get
            Return Me.txtNote.Text
        End Get
        Set(ByVal value As String)
            ' Unlike the license rows, the note hides its own text box. Whitespace-only input
            ' trims to "" and is hidden too, so the getter always returns trimmed text.
            If value Is Nothing Then
                Me.txtNote.Text = ""
                Me.txtNote.Visible = False
            Else
                Me.txtNote.Text = value.Trim
                If Me.txtNote.Text = "" Then
                    Me.txtNote.Visible = False
                Else
                    Me.txtNote.Visible = True
                End If
            End If
        End Set
    End Property
    Public Property LicenseTypeText() As String
        Get
            Return Me.txtLicenseType.Text
        End Get
        Set(ByVal value As String)
            Me.txtLicenseType.Text = value
            If value = "" Then
                Me.lblLicenseType.Visible = False
            Else
                Me.lblLicenseType.Visible = True
            End If
        End Set
    End Property

    Public Property Organization() As String
        Get
            Return Me.txtOrganization.Text
        End Get
        Set(ByVal value As String)
            Me.txtOrganization.Text = value
        End Set
    End Property

    Private _ProductTitle As String
    Private _ProductLevel As String
    Public Property ProductTitle() As String
        Get
            Return Me._ProductTitle
        End Get
        Set(ByVal value As String)
            Me._ProductTitle = value
            ' The getter returns the raw field, not the displayed text. Example: title "Viewer"
            ' with level "Pro" displays "Viewer (Pro)", and an empty level displays just "Viewer".
            ' Both setters rebuild the display, so they can be set in either order.
            If Me.ProductLevel = "" Then
                Me.txtProductTitle.Text = Me._ProductTitle
            Else
                Me.txtProductTitle.Text = Me._ProductTitle & " (" & Me._ProductLevel & ")"
            End If
        End Set
    End Property

    Public Property ProductLevel() As String
        Get
            Return Me._ProductLevel
        End Get
        Set(ByVal value As String)
            Me._ProductLevel = value
            ' Mirrors the ProductTitle setter so the display stays consistent whichever property
            ' is changed last.
            If Me._ProductLevel = "" Then
                Me.txtProductTitle.Text = Me._ProductTitle
            Else
                Me.txtProductTitle.Text = Me._ProductTitle & " (" & Me._ProductLevel & ")"
            End If
        End Set
    End Property

    Public Property ProductDescription() As String
        Get
            Return Me.txtProductDescription.Text
        End Get
        Set(ByVal value As String)
            Me.txtProductDescription.Text = value
        End Set
    End Property

    Public Property LicenseSerialNumber() As String
        Get
            Return Me.txtLicenseSerialNumber.Text
        End Get
        Set(ByVal value As String)
            Me.txtLicenseSerialNumber.Text = value
            If value = "" Then
                Me.lblLicenseSerialNumber.Visible = False
            Else
                Me.lblLicenseSerialNumber.Visible = True
            End If
        End Set
    End Property

    Public Property LicenseServerLabel() As String
        Get
            Return Me.lblLicenseServerName.Text
        End Get
        Set(ByVal value As String)
            Me.lblLicenseServerName.Text = value
        End Set
    End Property
    Public Property LicenseServerText() As String
        Get
            Return Me.txtLicenseServerName.Text
        End Get
        Set(ByVal value As String)
            Me.txtLicenseServerName.Text = value
            If value = "" Then
                Me.lblLicenseServerName.Visible = False
            Else
                Me.lblLicenseServerName.Visible = True
            End If
        End Set
    End Property

    Public Property SelectServerSerialNumber() As String
        Get
            Return Me.txtSelectServerSerialNumber.Text
        End Get
        Set(ByVal value As String)
            Me.txtSelectServerSerialNumber.Text = value
            If value = "" Then
                Me.lblSelectServerSerialNumber.Visible = False
            Else
                Me.lblSelectServerSerialNumber.Visible = True
            End If
        End Set
    End Property


    Public Property SiteIdLabel() As String
        Get
            Return Me.lblSiteID.Text
        End Get
        Set(ByVal value As String)
            Me.lblSiteID.Text = value
        End Set
    End Property

    Public Property SiteIdText() As String
        Get
            Return Me.txtSiteID.Text
        End Get
        Set(ByVal value As String)
            Me.txtSiteID.Text = value
            If value = "" Then
                Me.lblSiteID.Visible = False
            Else
                Me.lblSiteID.Visible = True
            End If
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return Me.txtUserName.Text
        End Get
        Set(ByVal value As String)
            Me.txtUserName.Text = value
        End Set
    End Property

#End Region 'Interface

#Region " Creation and Disposal "

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Try

            ' TopMost is raised for the duration of setup and lowered again before the constructor
            ' returns, so the form is not left topmost when it is shown.
            Me.TopMost = True

            ' These fields are cleared directly rather than through the setters, so the title box
            ' is not rewritten here. Its text changes only once ProductTitle or ProductLevel is
            ' assigned.
            _ProductTitle = ""
            _ProductLevel = ""
            ' Passing "" through the setters hides every optional caption label and the note box
            ' until a caller supplies a real value.
            Me.ProductDescription = ""
            Me.UserName = ""
            Me.Organization = ""
            Me.SiteIdText = ""
            Me.LicenseServerText = ""
            Me.SelectServerSerialNumber = ""
            Me.LicenseStatusText = ""
            Me.LicenseTypeText = ""
            Me.LicenseSerialNumber = ""
            Me.Note = ""

            Me.CopyrightYear = Now.Year.ToString
            Me.rtbCopyrightNotice.Text = Me.DefaultCopyright
            ' Nothing rather than "" is used so the EULA button reports a missing path until
            ' EulaPath is assigned.
            Me._EulaPath = Nothing
            Me._LegalNotice = ""

            Me.TopMost = False

        Catch ex As Exception

            ' Inside a constructor GetCurrentMethod.Name yields ".ctor", so the caller receives a
            ' plain Exception reading "Error in : .ctor:" followed by the original message.
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

        End Try

    End Sub

#End Region 'Creation and Disposal

#Region " Event Handlers "

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' Hide does not dispose the form, so the owner can show the same instance again with all
        ' its property values intact.
        Me.Hide()

    End Sub

    Private Sub cmdLegalNotices_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLegalNotices.Click

        ' LegalNotice is read at click time, so a change made while this form is open appears on
        ' the next click.
        Dim frmLegalNotice As New frmLegalNotices("Legal and Patent Notices", Me.LegalNotice)
        frmLegalNotice.ShowDialog(Me)
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
        ' explicitly once the modal call returns.
        frmLegalNotice.Dispose()
        frmLegalNotice = Nothing

    End Sub

    Private Sub cmdEULA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEULA.Click

        If Me.EulaPath Is Nothing Then 'No path defined
            MessageBox.Show("No path to EULA defined", _
                            "End User License Agreement", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)

        Else
            ' Example: EulaPath "docs\" gives "docs\eula.pdf". The file name is fixed, so only its
            ' folder is configurable.
            Dim fn As String = Me.EulaPath & "eula.pdf"
            If System.IO.File.Exists(fn) Then

                ' Any exception from creating or launching the viewer process is reported in a
                ' message box instead of escaping the click handler.
                Try
                    Dim ed As New Utilities.MCP.CProcess
                    ed.StartProcessWithArgumentsAndWait(fn, "")

                Catch ex As Exception
                    MessageBox.Show("Error displaying EULA (" & fn & ") : " & ex.Message, _
                                    "End User License Agreement", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Exclamation)
                End Try

            Else
                ' The message includes the full composed path, which shows when EulaPath lacks its
                ' trailing separator.
                MessageBox.Show("No EULA found: " & fn, _
                                "End User License Agreement", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)

            End If
        End If
    End Sub

#End Region '[ Event Handlers ]

End Class
