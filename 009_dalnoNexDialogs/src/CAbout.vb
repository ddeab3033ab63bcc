Option Strict Off
Option Explicit On
Imports System.Reflection
Imports System.Runtime.InteropServices
''' <summary>
''' AutoDual exposes every public member of this class to COM clients, early-bound ones included,
''' through an interface whose layout follows member order. Adding, removing or reordering public
''' members changes that layout, so clients built against the old layout must be rebuilt.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class CAbout

  '**************************************************************************************************
  ' private module variable
  '**************************************************************************************************
  Private _About As frmAbout

  '*********************************************************************************************
  '  Member: CopyrightYear As String
  '     Get property returns the text string of _About.CopyrightYear
  '     Set property assigns the string value to _About.CopyrightYear.
  ' Comments:
  '    to link a string resource, assign to this property    the string resource value as follows:
  '      Object.CopyrightYear = [ResourceString("name")]
  '*********************************************************************************************
  Public Property CopyrightYear() As String
    Get
      ' The getters return whatever the form currently holds. Nothing is cached here, so reading a
      ' property before setting it returns the form's own initial value.
      Return _About.CopyrightYear
    End Get
    Set(ByVal Value As String)
      _About.CopyrightYear = Value
    End Set
  End Property

  '**************************************************************************************************
  '  Member: EulaPath As String
  '     Get property returns the text string of _About.EulaPath
  '     Set property assigns the string value to _About.EulaPath.
  ' Comments:
  '    to link a string resource, assign
  '      to this property    the string resource value as follows:
  '      Object.EulaPath = [ResourceString("name")]
  '**************************************************************************************************
  Public Property EulaPath() As String
    Set(ByVal Value As String)
      _About.EulaPath = Value
    End Set
    Get
      ' Inside a Get, assigning to the property's own name sets the return value, the same as
      ' Return does; it does not call the getter again. The getters below use the same form.
      EulaPath = _About.EulaPath
    End Get
  End Property

  '**************************************************************************************************
  '  Member: LegalNotice As String
  '     Get property returns the text string of _About.LegalNotice
  '     Set property assigns the string value to _About.LegalNotice.
  ' Comments:
  '    to link a string resource, assign
  '      to this property    the string resource value as follows:
  '      Object.LegalNotice = [ResourceString("name")]
  '**************************************************************************************************
  Public Property LegalNotice() As String
    Set(ByVal Value As String)
      _About.LegalNotice = Value
    End Set
    Get
      LegalNotice = _About.LegalNotice
    End Get
  End Property

  '**************************************************************************************************
  '  Member: LicenseStatusLabel As String
  '     Get property returns the text string of _About.LicenseStatusLabel
  '     Set property assigns the string value to _About.LicenseStatusLabel.
  ' Comments:
  '    to link a string resource, assign to this property    the string resource value as follows:
  '      Object.LicenseStatusLabel = [ResourceString("name")]
  '**************************************************************************************************
  Public Property LicenseStatusLabel() As String
    Set(ByVal Value As String)
      _About.LicenseStatusLabel = Value
    End Set
    Get
      LicenseStatusLabel = _About.LicenseStatusLabel
    End Get
  End Property

  '**************************************************************************************************
  '  Member: LicenseStatusText As String
  '     Get property returns the text string of _About.LicenseStatusText
  '     Set property assigns the string value to _About.LicenseStatusText.
  ' Comments:
  '    to link a string resource, assign
  '      to this property    the string resource value as follows:
  '      Object.LicenseStatusText = [ResourceString("name")]
  '**************************************************************************************************
  Public Property LicenseStatusText() As String
    Set(ByVal Value As String)
      _About.LicenseStatusText = Value
    End Set
    Get
      LicenseStatusText = _About.LicenseStatusText
    End Get
  End Property

  '**************************************************************************************************
  '  Member: LicenseTypeLabel As String
  '     Get property returns the text string of _About.LicenseTypeLabel
  '     Set property assigns the string value to _About.LicenseTypeLabel.
  ' Comments:
  '    to link a string resource, assign to this property    the string resource value as follows:
  '      Object.LicenseTypeLabel = [ResourceString("name")]
  '**************************************************************************************************
  Public Property LicenseTypeLabel() As String
    Set(ByVal Value As String)
      _About.LicenseTypeLabel = Value
    End Set
    Get
      LicenseTypeLabel = _About.LicenseTypeLabel
    End Get
  End Property

  '**************************************************************************************************
  '  Member: LicenseTypeText As String
  '     Get property returns the text string of _About.LicenseTypeText
  '     Set property assigns the string value to _About.LicenseTypeText.
  ' Comments:
  '    to link a string resource, assign
  '      to this property    the string resource value as follows:
  '      Object.LicenseTypeText = [ResourceString("name")]
  '**************************************************************************************************
  Public Property LicenseTypeText() As String
    Set(ByVal Value As String)
      _About.LicenseTypeText = Value
    End Set
    Get
      LicenseTypeText = _About.LicenseTypeText
    End Get
  End Property

  '**************************************************************************************************
  '  Member: Note As String
  '     Get property returns the text string of _About.Note
  '     Set property assigns the string value to _About.Note.
  ' Comments:
  '    to link a string resource, assign to this property    the string resource value as follows:
  '      Object.Note = [ResourceString("name")]
  '**************************************************************************************************
  Public Property Note() As String
    Set(ByVal Value As String)
      _About.Note = Value
    End Set
    Get
      Note = _About.Note
    End Get
  End Property

  '**************************************************************************************************
  '  Member: Organization As String
  '     Get property returns the text string of _About.Organization
  '     Set property assigns the string value to _About.Organization.
  ' Comments:
  '    to link a string resource, assign to this property    the string resource value as follows:
  '      Object.Organization = [ResourceString("name")]
  '**************************************************************************************************
  Public Property Organization() As String
    Set(ByVal Value As String)
      _About.Organization = Value
    End Set
    Get
      Organization = _About.Organization
    End Get
  End Property

  '**************************************************************************************************
  '  Member: ProductTitle As String
  '     Get property returns the text string of _About.ProductTitle
  '     Set property assigns the string value to _About.ProductTitle.
  ' Comments:
  '    to link a string resource, assign to this property    the string resource value as follows:
  '      Object.ProductTitle = [ResourceString("name")]
  '**************************************************************************************************
  Public Property ProductTitle() As String
    Set(ByVal Value As String)
      ' Besides being passed to the form, this value also supplies the window caption that
      ' ShowDialog builds.
      _About.ProductTitle = Value
    End Set
    Get
      ProductTitle = _About.ProductTitle
    End Get
  End Property

  '**************************************************************************************************
  '  Member: ProductDescription As String
  '     Get property returns the text string of _About.ProductDescription
  '     Set property assigns the string value to _About.ProductDescription.
  ' Comments:
  '    to link a string resource, assign to this property    the string resource value as follows:
  '      Object.ProductDescription = [ResourceString("name")]
  '**************************************************************************************************
  Public Property ProductDescription() As String
    Set(ByVal Value As String)
      _About.ProductDescription = Value
    End Set
    Get
      ProductDescription = _About.ProductDescription
    End Get
  End Property

  '**************************************************************************************************
  '  Member: ProductLevel As String
  '     Get property returns the text string of _About.ProductLevel
  '     Set property assigns the string value to _About.ProductLevel.
  ' Comments:
  '    to link a string resource, assign to this property    the string resource value as follows:
  '      Object.ProductLevel = [ResourceString("name")]
  '**************************************************************************************************
  Public Property ProductLevel() As String
    Set(ByVal Value As String)
      _About.ProductLevel = Value
    End Set
    Get
      ProductLevel = _About.ProductLevel
    End Get
  End Property

  '**************************************************************************************************
  '  Member: LicenseServerLabel As String
  '     Get property returns the text string of _About.LicenseServerLabel
  '     Set property assigns the string value to _About.LicenseServerLabel.
  ' Comments:
  '    to link a string resource, assign to this property    the string resource value as follows:
  '      Object.LicenseServerLabel = [ResourceString("name")]
  '**************************************************************************************************
  Public Property LicenseServerLabel() As String
    Set(ByVal Value As String)
      _About.LicenseServerLabel = Value
    End Set
    Get
      LicenseServerLabel = _About.LicenseServerLabel
    End Get
  End Property

  '**************************************************************************************************
  '  Member: LicenseServerText As String
  '     Get property returns the text string of _About.LicenseServerText
  '     Set property assigns the string value to _About.LicenseServerText.
  ' Comments:
  '    to link a string resource, assign
  '      to this property    the string resource value as follows:
  '      Object.LicenseServerText = [ResourceString("name")]
  '**************************************************************************************************
  Public Property LicenseServerText() As String
    Set(ByVal Value As String)
      _About.LicenseServerText = Value
    End Set
    Get
      LicenseServerText = _About.LicenseServerText
    End Get
  End Property

  '**************************************************************************************************
  '  Member: LicenseSerialNumber As String
  '     Get property returns the text string of _About.LicenseSerialNumber
  '     Set property assigns the string value to _About.LicenseSerialNumber.
  ' Comments:
  '    to link a string resource, assign to this property    the string resource value as follows:
  '      Object.LicenseSerialNumber = [ResourceString("name")]
  '**************************************************************************************************
  Public Property LicenseSerialNumber() As String
    Set(ByVal Value As String)
      _About.LicenseSerialNumber = Value
    End Set
    Get
      LicenseSerialNumber = _About.LicenseSerialNumber
    End Get
  End Property

  '**************************************************************************************************
  '  Member: SelectServerSerialNumber As String
  '     Get property returns the text string of _About.SelectServerSerialNumber
  '     Set property assigns the string value to _About.SelectServerSerialNumber.
  ' Comments:
  '    to link a string resource, assign to this property    the string resource value as follows:
  '      Object.SelectServerSerialNumber = [ResourceString("name")]
  '**************************************************************************************************
  Public Property SelectServerSerialNumber() As String
    Set(ByVal Value As String)
      _About.SelectServerSerialNumber = Value
    End Set
    Get
      SelectServerSerialNumber = _About.SelectServerSerialNumber
    End Get
  End Property

  '**************************************************************************************************
  '  Member: SiteIdLabel As String
  '     Get property returns the text string of _About.SiteIdLabel
  '     Set property assigns the string value to _About.SiteIdLabel.
  ' Comments:
  '    to link a string resource, assign to this property    the string resource value as follows:
  '      Object.SiteIdLabel = [ResourceString("name")]
  '**************************************************************************************************
  Public Property SiteIdLabel() As String
    Set(ByVal Value As String)
      _About.SiteIdLabel = Value
    End Set
    Get
      SiteIdLabel = _About.SiteIdLabel
    End Get
  End Property

  '**************************************************************************************************
  '  Member: SiteIdText As String
  '     Get property returns the text string of _About.SiteIdText
  '     Set property assigns the string value to _About.SiteIdText.
  ' Comments:
  '    to link a string resource, assign to this property    the string resource value as follows:
  '      Object.SiteIdText = [ResourceString("name")]
  '**************************************************************************************************
  Public Property SiteIdText() As String
    Set(ByVal Value As String)
      _About.SiteIdText = Value
    End Set
    Get
      SiteIdText = _About.SiteIdText
    End Get
  End Property

  '**************************************************************************************************
  '  Member: UserName As String
  '     Get property returns the text string of _About.UserName
  '     Set property assigns the string value to _About.UserName.
  ' Comments:
  '    to link a string resource, assign to this property    the string resource value as follows:
  '      Object.UserName = [ResourceString("name")]
  '**************************************************************************************************
  Public Property UserName() As String
    Set(ByVal Value As String)
      _About.UserName = Value
    End Set
    Get
      UserName = _About.UserName
    End Get
  End Property

  '*************************************************************************************************
  ' Member: Sub New()
  ' Purpose: create a dialog  object to get access to its various properties
  '*************************************************************************************************
  Public Sub New()

    MyBase.New()
    Try
      ' The form is created here so that every property has a target. Each property reads and
      ' writes the form directly, and this class keeps no copy of its own. If creation throws, the
      ' constructor throws too, so an instance of this class never exists with _About unset.
      _About = New frmAbout
    Catch ex As Exception
      ' In a constructor the current method's name is ".ctor", so the message reads "Error in :
      ' .ctor:" followed by the original message. Only that text is carried over; the original
      ' exception is not attached to the new one.
      Throw New Exception("Error in : " + MethodBase.GetCurrentMethod().Name + ":" + ex.Message)
    End Try
  End Sub

  '*************************************************************************************************
  ' Member: ShowDialog
  ' Purpose: show the dialog to the user
  '*************************************************************************************************    
  Public Sub ShowDialog()

    ' The caption is rebuilt on every call from the current ProductTitle, so ProductTitle must be
    ' set before this call. For example, a ProductTitle of "Editor" gives the caption "About
    ' Editor". If ProductTitle is Nothing, the caption is just "About ", because VB string
    ' concatenation treats Nothing as an empty string.
    _About.Text = "About " + Me.ProductTitle
    ' TopMost is set before the modal call because ShowDialog does not return until the dialog
    ' closes. If it were set afterwards, it would only take effect the next time the dialog is
    ' shown.
    ShowTop(_About, True)    ' modal about 

    ' This call blocks the calling thread until the user closes the dialog. A form shown this way
    ' is hidden rather than disposed when it closes. The same instance can therefore be shown
    ' again, and its properties still return the values set earlier.
    _About.ShowDialog()
  End Sub

  '*************************************************************************************************
  ' Member: ShowTop()
  ' Purpose: stick the dialog window on top (or not)
  ' Inputs: fm - the window to set as top most
  '         isTop - whether to set it as top most or NO TO set as top most
  ' Outputs: none
  '*************************************************************************************************
  Private Sub ShowTop(ByRef fm As frmAbout, ByVal isTop As Boolean)

    ' While TopMost is set, the window stays above all non-topmost windows, including those of
    ' other applications. The isTop argument decides the direction: True sets it and False clears
    ' it.
    _About.TopMost = isTop
  End Sub
End Class
