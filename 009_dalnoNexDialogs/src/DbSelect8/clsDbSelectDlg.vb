' Wraps the database select/create form so COM callers (the class exposes an AutoDual interface)
' can set it up, show it and read back what the user chose. Initialize must run first: it builds
' the form once, and until then every form-backed getter returns "", 0, False or NotSpecified and
' every setter does nothing. ShowDialog then shows the form modally over a caller's window handle,
' and afterwards the server, database, credentials and connection strings are read live from the
' form. DatabaseInit checks that the chosen database exists and holds the WH_ tables, and loads
' the identifier and description field names and types. The SQL builders (ProjectSelectionSQL,
' UniqueIDSQL, SqlExpressions) depend on those fields. The remaining helpers translate provider
' types between enum values and upper-case names and test or open connections.
#Region " Database Select - Option Statements & Imports "

Option Strict Off
Option Explicit On

Imports dalnoNex.DAL
Imports dalnoNex.Library.CAx0
Imports dalnoNex.Dialogs.dalnoNex.Upsize

#End Region

#Region " cls dalnoNex.Dialogs.DbSelect8.clsDbSelectDlg "
'**************************************************************************************************
' cls dalnoNex.Dialogs.DbSelect8.clsDbSelectDlg - This is a wrapper class for the
'    Database selection (select/create) form that allows the form development details to be
'    encapsulated in the ActiveX DLL.
'**************************************************************************************************

Namespace DbSelect8

#Region " clsDbSelectDlg - Declarations "
'**************************************************************************************************
' clsDbSelectDlg - Declarations
'**************************************************************************************************

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class clsDbSelectDlg

    ''' <summary>
    ''' Cancel is 0, so the field default and the "form never created" path in ShowDialog both
    ''' report a cancel.
    ''' </summary>
    Public Enum eDialogResult
        DialogResult_Cancel = 0
        DialogResult_OK = 1
    End Enum

    ''' <summary>
    ''' NotSpecified comes back only from the AuthenticationType getter when no form exists; the
    ''' setter treats every value other than Server as Windows.
    ''' </summary>
    Public Enum eAuthenticationType
        NotSpecified = 0
        Server = 1
        Windows = 2
    End Enum

    ''' <summary>
    ''' Becomes True only after the form constructor returns; every form-backed property checks it
    ''' before touching moDialog.
    ''' </summary>
    Private _IsFormCreated As Boolean

    ''' <summary>
    ''' Declared WithEvents so the form's OkClicked event reaches moDialog_OkClicked.
    ''' </summary>
    Private WithEvents moDialog As frmDbSelect
  ''' <summary>
  ''' Last result of ShowDialog; it starts as Cancel.
  ''' </summary>
  Private miDlgResult As eDialogResult = eDialogResult.DialogResult_Cancel
  Private _Connection As Global.dalnoNex.RAL.CRALConnection
  ''' <summary>
  ''' Filled only by the OkClicked handler; the public ConnectionString and ConnectionStringODBC
  ''' properties rebuild their text from the form instead of reading these fields.
  ''' </summary>
  Private _ConnectionString As String = ""
  Private _ConnectionStringODBC As String = ""
  ''' <summary>
  ''' These four strings stay empty until DatabaseInit succeeds; an empty IdentifierFieldName makes
  ''' UniqueIDSQL return its key unchanged.
  ''' </summary>
  Private _IdentifierFieldName As String
  Private _IdentifierFieldType As String
  Private _DescriptionFieldName As String
  Private _DescriptionFieldType As String

  ''' <summary>
  ''' Only SqlServer is supported. The first entry is DefaultProviderType, so this array
  ''' must never be empty.
  ''' </summary>
  Private _SupportedProviderTypes() As Constants.ProviderTypes = new Constants.ProviderTypes() _
    {Constants.ProviderTypes.SqlServer}.ToArray

#End Region

#Region " clsDbSelectDlg Methods "

  ''' <summary>
  ''' Sets the field strings to "" rather than Nothing so IDAndDescription can call Trim before
  ''' DatabaseInit has run; the form is not created here, so Initialize must still be called.
  ''' </summary>
  Public Sub New()
    Try
      _IdentifierFieldName = ""
      _IdentifierFieldType = ""
      _DescriptionFieldName = ""
      _DescriptionFieldType = ""
      _Connection = Nothing
    Catch ex As System.Exception
      Throw New System.Exception("Error in clsDbSelectDlg.New(): " & ex.Message)
    End Try
  End Sub

  Private ReadOnly Property IsFormCreated() As Boolean
    Get
      Return _IsFormCreated
    End Get
  End Property

    ''' <summary>
    ''' The flag is cleared before construction, so if the frmDbSelect constructor throws, the flag
    ''' stays False and all properties keep their form-less defaults; the exception is rethrown with
    ''' the method name prefixed.
    ''' </summary>
    Private Sub CreateForm()
        Try
            '*** Set the display form flag to indicate you're attempting to create it.
            _IsFormCreated = False

            '*** Create the form.
            moDialog = New frmDbSelect

            '*** Make sure it was created before changing the create flag.
            _IsFormCreated = True

        Catch ex As System.Exception
            Throw New System.Exception("Error in clsDbSelectDlg.CreateForm(): " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Safe to call more than once, because the form is built and initialized only on the first
    ''' call; it must come before ShowDialog and before any property set, or those sets are silently
    ''' dropped.
    ''' </summary>
    Public Sub Initialize()
        Try
            If IsFormCreated = False Then
                '*** Create the form.
                CreateForm()

                If IsFormCreated Then
                    '*** Initialize the form.
                    moDialog.Initialize()
                End If
            End If

        Catch ex As System.Exception
            Throw New System.Exception("Error in clsDbSelectDlg.Initialize(): " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the text form from AuthenticationTypeString back to an enum value: "Server" gives 1,
    ''' while "Windows", "", Nothing or any other text gives 2 (Windows).
    ''' </summary>
    Public Function AuthenticationTypeTranslate(ByVal pvsAuthenticationType As String) As Integer
        Dim liTemp As Integer
        Try
            Select Case pvsAuthenticationType
                Case "Windows"
                    liTemp = eAuthenticationType.Windows
                Case "Server"
                    liTemp = eAuthenticationType.Server
                Case Else
                    liTemp = eAuthenticationType.Windows
            End Select

            Return liTemp
        Catch ex As System.Exception
            Throw New System.Exception("Error in AuthenticationTypeTranslate: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works in both directions through the ByRef arguments. If priProviderType is 0, it looks up
    ''' prsProviderType among the enum names, ignoring case, and writes the matching value back; no
    ''' match leaves it at 0. Otherwise, it writes the upper-case name into prsProviderType. For
    ''' example, (0, "sqlserver") sets priProviderType to SqlServer's value.
    ''' </summary>
    Public Sub ProviderTypeTranslate(ByRef priProviderType As Integer, ByRef prsProviderType As String)
        Try
            Dim liTemp As Constants.ProviderTypes = 0
            Dim lsTemp As String = "SQLSERVER"

            If priProviderType = 0 Then
                '*** You're attempting to get the gINT value for a Provider Type ***
                If Not (prsProviderType Is Nothing) Then
                    ' Enum.GetValues returns members in ascending order of value, and the first
                    ' name that matches wins.
                    For Each liTemp In [Enum].GetValues(GetType(Constants.ProviderTypes))
                        lsTemp = [Enum].GetName(GetType(Constants.ProviderTypes), liTemp)
                        'Set Provider Type long value.
                        If String.Compare(prsProviderType, lsTemp, True) = 0 Then
                            priProviderType = liTemp
                            Exit Sub
                        End If
                    Next
                End If
            Else
                '*** You're attempting to get the Provider Type name for a gINT value ***
                liTemp = CType(priProviderType, Constants.ProviderTypes)
                ' Enum.GetName returns Nothing for a number that is not a defined member, so
                ' ToUpper then throws and the caller gets the wrapped exception.
                prsProviderType = [Enum].GetName(GetType(Constants.ProviderTypes), liTemp).ToUpper
            End If

        Catch ex As System.Exception
            Throw New System.Exception("Error in ProviderTypeTranslate: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' One-way version of the name branch above; for example, SqlServer gives "SQLSERVER".
    ''' DatabaseInit uses this to prefix the IDAO connection string, and an undefined number throws.
    ''' </summary>
    Public Function ProviderTypeToString(ByVal pviProviderType As Integer) As String
        Try
            Dim liTemp As Constants.ProviderTypes = CType(pviProviderType, Constants.ProviderTypes)
            ProviderTypeToString = [Enum].GetName(GetType(Constants.ProviderTypes), liTemp).ToUpper

        Catch ex As System.Exception
            Throw New System.Exception("Error in ProviderTypeToString: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same case-insensitive name lookup as ProviderTypeTranslate, but it returns 0 for Nothing or
    ''' for an unknown name instead of using ByRef arguments; any error message includes the input
    ''' text.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Function ProviderTypeFromString(ByVal pvsProviderType As String) As Constants.ProviderTypes
        Try
            Dim liTemp As Constants.ProviderTypes
            Dim lsTemp As String = "SQLSERVER"

            If Not (pvsProviderType Is Nothing) Then
                For Each liTemp In [Enum].GetValues(GetType(Constants.ProviderTypes))
                    lsTemp = [Enum].GetName(GetType(Constants.ProviderTypes), liTemp)
                    'Set Provider Type long value.
                    If String.Compare(pvsProviderType, lsTemp, True) = 0 Then
                        ProviderTypeFromString = liTemp
                        Exit Function
                    End If
                Next
            End If
            'Set Provider Type long value.
            ProviderTypeFromString = 0

        Catch ex As System.Exception
            Throw New System.Exception("Error in ProviderTypeFromString(" & pvsProviderType & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' phWndOwner is a raw Win32 window handle wrapped in clsIWin32Window so the form is modal to
    ''' the caller's window. Any form result other than OK maps to Cancel, and without Initialize
    ''' the method returns Cancel without showing anything.
    ''' </summary>
    Public Function ShowDialog(ByVal phWndOwner As Integer) As eDialogResult
        Try
            If IsFormCreated Then
                Dim owner As New clsIWin32Window(phWndOwner)

                If moDialog.ShowDialog(owner) = DialogResult.OK Then
                    miDlgResult = eDialogResult.DialogResult_OK
                Else
                    miDlgResult = eDialogResult.DialogResult_Cancel
                End If
                owner = Nothing
            Else
                miDlgResult = eDialogResult.DialogResult_Cancel
            End If

            Return miDlgResult

        Catch ex As System.Exception
            Throw New System.Exception("Error in ShowDialog: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies both strings from the form event; pbCancel is left unchanged, so the form's OK
    ''' proceeds.
    ''' </summary>
    Private Sub moDialog_OkClicked(ByVal psConnectionString As String, ByVal psConnectionStringODBC As String, ByRef pbCancel As Boolean) Handles moDialog.OkClicked
    _ConnectionString = psConnectionString
    _ConnectionStringODBC = psConnectionStringODBC
  End Sub

#End Region

#Region " clsDbSelectDlg Properties "
  ''' <summary>
  ''' Reads and writes the form's WindowsAuthentication flag; setting NotSpecified turns on Windows
  ''' authentication, the same as setting Windows.
  ''' </summary>
  Public Property AuthenticationType() As eAuthenticationType
    Get
      If IsFormCreated Then
        If moDialog.WindowsAuthentication Then
          Return eAuthenticationType.Windows
        Else
          Return eAuthenticationType.Server
        End If
      Else
        Return eAuthenticationType.NotSpecified
      End If
    End Get
    Set(ByVal Value As eAuthenticationType)
      If IsFormCreated Then
        If Value = eAuthenticationType.Server Then
          moDialog.WindowsAuthentication = False
        Else
          moDialog.WindowsAuthentication = True
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Produces the text that AuthenticationTypeTranslate accepts; NotSpecified (no form) gives "".
  ''' </summary>
  Public ReadOnly Property AuthenticationTypeString() As String
    Get
      Dim lsAuthenticationType As String = ""
      Select Case AuthenticationType
        Case eAuthenticationType.Windows
          lsAuthenticationType = "Windows"
        Case eAuthenticationType.Server
          lsAuthenticationType = "Server"
        Case Else
          lsAuthenticationType = ""
      End Select
      Return lsAuthenticationType
    End Get
  End Property

  <CLSCompliant(False)> _
  Public Property Connection() As Global.dalnoNex.RAL.CRALConnection
    Get
      Return _Connection
    End Get
    Set(ByVal Value As Global.dalnoNex.RAL.CRALConnection)
      _Connection = Value
    End Set
  End Property

  ''' <summary>
  ''' Built at each read from the current form fields through the selected provider, so it reflects
  ''' the form's state even if OK was never clicked; the final False selects the non-ODBC format.
  ''' </summary>
  Public ReadOnly Property ConnectionString() As String
    Get
      If IsFormCreated Then
        Return moDialog.Provider.ConnectionStringFnS(moDialog.ServerName, _
          moDialog.DatabaseName, moDialog.UserName, moDialog.Password, moDialog.WindowsAuthentication, False)
      End If
      Return ""
    End Get
  End Property

  ''' <summary>
  ''' Same as ConnectionString, except the final True asks the provider for the ODBC form.
  ''' </summary>
  Public ReadOnly Property ConnectionStringODBC() As String
    Get
      If IsFormCreated Then
        Return moDialog.Provider.ConnectionStringFnS(moDialog.ServerName, _
          moDialog.DatabaseName, moDialog.UserName, moDialog.Password, moDialog.WindowsAuthentication, True)
      End If
      Return ""
    End Get
  End Property

  Public Property DatabaseMustExist() As Boolean
    Get
      If IsFormCreated Then
        Return moDialog.DatabaseMustExist
      End If
      Return False
    End Get
    Set(ByVal Value As Boolean)
      If IsFormCreated Then
        moDialog.DatabaseMustExist = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Nothing is stored as "" so later string comparisons and connection-string building never see a
  ''' null name.
  ''' </summary>
  Public Property DatabaseName() As String
    Get
      If IsFormCreated Then
        Return moDialog.DatabaseName
      End If
      Return ""
    End Get
    Set(ByVal Value As String)
      If IsFormCreated Then
        If Value Is Nothing Then
          moDialog.DatabaseName = ""
        Else
          moDialog.DatabaseName = Value
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Reads .Connect late-bound (Option Strict Off) and passes it to OpenConnection. If a connection
  ''' opens, the method returns that connection's Provider and sets bEnterprise to True; otherwise
  ''' it returns the original object unchanged with bEnterprise False. Any exception, including an
  ''' object with no Connect member, takes the fallback path.
  ''' </summary>
  Public Function DataProvider(ByRef proDAODatabase As Object, Optional ByRef bEnterprise As Boolean = False) As Object
    Try
      Dim lConnection As Global.dalnoNex.RAL.CRALConnection = Nothing
      Dim sConnect As String = proDAODatabase.Connect
      lConnection = OpenConnection(sConnect)

      If lConnection Is Nothing Then
        bEnterprise = False
        DataProvider = proDAODatabase
      Else
        bEnterprise = True
        DataProvider = lConnection.Provider
      End If

    Catch ex As Exception
      bEnterprise = False
      DataProvider = proDAODatabase
    End Try
  End Function

  ''' <summary>
  ''' Returned as a plain Integer for COM callers; the ProviderType setter falls back to this value
  ''' for unsupported input.
  ''' </summary>
  Public ReadOnly Property DefaultProviderType() As Integer
    Get
      Return SupportedProviderTypes(0)
    End Get
  End Property

  Public Property DialogTitle() As String
    Get
      If IsFormCreated Then
        Return moDialog.Text
      End If
      Return ""
    End Get
    Set(ByVal Value As String)
      If IsFormCreated Then
        moDialog.Text = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' The identifier and description properties are read-only views of the fields that DatabaseInit
  ''' fills.
  ''' </summary>
  Public ReadOnly Property IdentifierFieldName() As String
    Get
      Return _IdentifierFieldName
    End Get
  End Property

  Public ReadOnly Property IdentifierFieldType() As String
    Get
      Return _IdentifierFieldType
    End Get
  End Property

  Public ReadOnly Property DescriptionFieldName() As String
    Get
      Return _DescriptionFieldName
    End Get
  End Property

  Public ReadOnly Property DescriptionFieldType() As String
    Get
      Return _DescriptionFieldType
    End Get
  End Property

  ''' <summary>
  ''' Each name is trimmed and the two are joined with a comma, so " ProjNo " and "Title" give
  ''' "ProjNo,Title". Before DatabaseInit the result is just ",".
  ''' </summary>
  Public ReadOnly Property IDAndDescription() As String
    Get
      Return IdentifierFieldName.Trim & "," & DescriptionFieldName.Trim
    End Get
  End Property

  ''' <summary>
  ''' Forwarded to the form; WhereProjectIDEqCurrentInputID builds its filter from this value.
  ''' </summary>
  Public Property InputProjectID() As Integer
    Get
      If IsFormCreated Then
        Return moDialog.InputProjectID
      End If
      Return 0
    End Get
    Set(ByVal Value As Integer)
      If IsFormCreated Then
        moDialog.InputProjectID = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' AndAlso skips the second, heavier check when the database does not exist or there is no form.
  ''' DatabaseIsValidFnB reconnects and checks the WH_ tables, and its ByRef flags are discarded
  ''' here. Because that function rethrows errors, reading this property can throw.
  ''' </summary>
  Public ReadOnly Property IsDatabaseValid() As Boolean
    Get
      Dim lbDbExists As Boolean = False
      Dim lbIsValid As Boolean = False

      Return DatabaseExists AndAlso
        DatabaseIsValidFnB(ProviderType, ServerName, DatabaseName, UserName, Password, lbDbExists, lbIsValid)
    End Get
  End Property

  ''' <summary>
  ''' Parses a DAO/ODBC-style connect string into a property collection, reads DRIVER, SERVER,
  ''' DATABASE, UID and PWD, maps the driver to a provider type and opens a connection with those
  ''' values. An unrecognised driver (type 0) returns Nothing without connecting, and any failure,
  ''' including a failed Open, also returns Nothing.
  ''' </summary>
  <CLSCompliant(False)> _
  Public Function OpenConnection(ByVal pvsDAOConnectString As String) As Global.dalnoNex.RAL.CRALConnection
    Try
      Dim lConnection As Global.dalnoNex.RAL.CRALConnection = Nothing
      Dim lcolProperties As Collection = CConnection.PropertyCollectionFromConnection(pvsDAOConnectString)

      If lcolProperties Is Nothing Then
        Return Nothing
      End If

      Dim liProviderType As Constants.ProviderTypes
      Dim lsConnectString As String
      Dim lsDriver As String = ""
      Dim lsPassword As String
      Dim lsServer As String = ""
      Dim lsDatabase As String
      lsDatabase = ""
      Dim lsUserName As String = ""
      lsPassword = ""

      lsDriver = CConnection.PropertyCollectionValue(lcolProperties, "DRIVER")
      lsServer = CConnection.PropertyCollectionValue(lcolProperties, "SERVER")
      lsDatabase = CConnection.PropertyCollectionValue(lcolProperties, "DATABASE")
      lsUserName = CConnection.PropertyCollectionValue(lcolProperties, "UID")
      lsPassword = CConnection.PropertyCollectionValue(lcolProperties, "PWD")

      ' A blank or whitespace-only password also drops the user name, so ConnectStringNetUP
      ' receives empty credentials for both.
      If Len(Trim(lsPassword)) = 0 Then
        lsUserName = ""
      End If

      liProviderType = CConnection.TranslateDriverToProviderType(lsDriver)
      If liProviderType <> 0 Then
        lConnection = New Global.dalnoNex.RAL.CRALConnection
        lConnection.ProviderType = liProviderType
        lsConnectString = lConnection.ConnectStringNetUP(lsServer, lsDatabase, lsUserName, lsPassword)
        ' ServerName and DatabaseName are recorded only after Open succeeds; a failed Open goes to
        ' the Catch and returns Nothing.
        lConnection.Open(lsConnectString)
        lConnection.ServerName = lsServer
        lConnection.DatabaseName = lsDatabase
      End If

      lcolProperties = Nothing
      Return lConnection

    Catch ex As Exception
      Return Nothing
    End Try
  End Function

#Region " ProjectSelectionSQL "

  ''' <summary>
  ''' Selects the identifier, description and gINTProjectID columns from [PROJECT], bracketed by
  ''' AddBracketsToListFnS, using SQL Server syntax for the sort. It depends on DatabaseInit having
  ''' set the field names; before that the column list holds empty names.
  ''' </summary>
  Public ReadOnly Property ProjectSelectionSQL() As String
    Get
      Dim lsProjectSelectionSQL As String = ""

      lsProjectSelectionSQL = "SELECT " & _
        AddBracketsToListFnS(IDAndDescription & ",gINTProjectID") & _
        " FROM [PROJECT]" & _
        " ORDER BY " & _
        SortFormatSqlSrvrFnS(AddBracketsFnS(IdentifierFieldName))

      Return lsProjectSelectionSQL
    End Get
  End Property

  ''' <summary>
  ''' Identical to ProjectSelectionSQL except that the ORDER BY uses the Jet/DAO expression from
  ''' SortFormatDAOFnS.
  ''' </summary>
  Public ReadOnly Property ProjectSelectionSQLDAO() As String
    Get
      Dim lsProjectSelectionSQL As String = ""

      lsProjectSelectionSQL = "SELECT " & _
        AddBracketsToListFnS(IDAndDescription & ",gINTProjectID") & _
        " FROM [PROJECT]" & _
        " ORDER BY " & _
        SortFormatDAOFnS(AddBracketsFnS(IdentifierFieldName))

      Return lsProjectSelectionSQL
    End Get
  End Property

  ''' <summary>
  ''' Builds a T-SQL sort key so that whole numbers sort by value even though the column is text. A
  ''' numeric value with no '.' is left-padded with spaces to 12 characters: '7' becomes 11 spaces
  ''' plus '7', which sorts before '10' (10 spaces plus '10'). Decimal and non-numeric values sort
  ''' as they are.
  ''' </summary>
  Private Function SortFormatSqlSrvrFnS(ByVal psSortField As String) As String
    Dim lsTempSortExpr As String
    AddBrackets(psSortField)
    lsTempSortExpr = psSortField

    SortFormatSqlSrvrFnS = "CASE WHEN IsNumeric(" & psSortField & ")=1 " & _
        "THEN CASE WHEN CHARINDEX('.'," & psSortField & ")= 0 " & _
        "THEN SPACE(12 - LEN(" & psSortField & "))+ " & psSortField & _
        " ELSE " & psSortField & " END " & _
        "ELSE " & lsTempSortExpr & " END"

  End Function

  ''' <summary>
  ''' Builds a Jet/DAO IIf sort key. Values that pass TestNumericSQLFnS are formatted to a fixed
  ''' 11.5-digit pattern so text order follows numeric order: '12' becomes '00000000012.00000',
  ''' which sorts after '00000000003.00000'. A negative value is replaced by the formatted
  ''' reciprocal (-4 gives Format(-0.25, ...)), and non-numeric values sort as themselves.
  ''' </summary>
  Private Function SortFormatDAOFnS(ByVal psSortField As String) As String
    SortFormatDAOFnS = "IIf(" & TestNumericSQLFnS(psSortField) & _
            ",IIf(Val(" & psSortField & ")< 0" & _
            ",Format(1/Val(" & psSortField & ")" & ",'00000000000.00000')," & _
            "Format(" & psSortField & ",'00000000000.00000')),"
    SortFormatDAOFnS = SortFormatDAOFnS & psSortField & ")"
  End Function

  ''' <summary>
  ''' Uses the Jet wildcard '*'; the NOT LIKE '*[de]*' part rejects values containing d or e, such
  ''' as exponent forms like '1e5' that ISNUMERIC can accept.
  ''' </summary>
  Private Function TestNumericSQLFnS(ByVal psField As String) As String
    TestNumericSQLFnS = "ISNUMERIC(" & psField & ")" & "AND " & psField & " NOT LIKE '*[de]*'"
  End Function

#End Region

  ''' <summary>
  ''' This default indexed property turns a key into a project-identifier SQL fragment. With no
  ''' identifier field loaded, it returns the key as is. Otherwise, it takes the table part of the
  ''' key through ParseStringFnS and builds the subquery with SqlExpressions. Everything up to the
  ''' first comma is dropped, which removes the leading "[gINTProjectID]," and leaves the "(SELECT
  ''' ... )" text.
  ''' </summary>
  Default Public ReadOnly Property UniqueIDSQL(ByVal pvsReplaceKey As String) As String
    Get
      Dim lsUniqueIdSQL As String = ""
      Dim lsReplace As String
      Dim lsTable As String
      Dim lsProjectAlias As String = ""
      Dim TempProjectName As String
      Dim lsSortField As String
      Dim lsSplitEquationPart As String
      Dim sBasePart() As String

      If Len(IdentifierFieldName) = 0 Then
        lsReplace = pvsReplaceKey

      Else
        lsTable = ParseStringFnS(1, pvsReplaceKey, ".")
        lsProjectAlias = ""
        lsSortField = ""

        TempProjectName = ""
        ' The arguments are passed in the order (table, alias variable, sort variable, ...), which
        ' differs from SqlExpressions' (table, sort field, alias, ...); both variables are ""
        ' here, so the subquery ends with an empty alias. TempProjectName receives the ORDER BY
        ' text, which is not used afterwards.
        SqlExpressions(lsTable, lsProjectAlias, lsSortField, lsUniqueIdSQL, TempProjectName)
        lsReplace = Mid(lsUniqueIdSQL, InStr(lsUniqueIdSQL, ",") + 1)

        ' A numeric key is used as the compared value itself. Mid drops the opening "(", Split on
        ' "=" separates the WHERE comparison, and the right-hand side (table reference, ")" and
        ' alias) is replaced by the key. Key "5" gives "SELECT <id> FROM [PROJECT] WHERE
        ' [PROJECT].[gINTProjectID]=5", provided the bracketed names contain no "=".
        If IsNumeric(pvsReplaceKey) Then
          ' Split apart string and find out which side is numeric, replace number without leading space
          sBasePart = Split(Mid(lsReplace, 2), "=")
          sBasePart(1) = pvsReplaceKey
          lsSplitEquationPart = Join(sBasePart, "=")
          lsReplace = lsSplitEquationPart
        End If
      End If

      Return lsReplace
    End Get
  End Property

  ''' <summary>
  ''' Fills the three "&lt;&lt;&gt;&gt;" placeholders one at a time, because Replace with start 1
  ''' and count 1 changes only the first remaining one: first the identifier field, then the table,
  ''' then the alias. The order matters because each call consumes the next placeholder.
  ''' </summary>
  Public Sub SqlExpressions(ByVal pvsTable As String, ByVal pvsSortField As String, ByVal pvsProjectAlias As String, _
      ByRef prsProjectIDExpression As String, ByRef prsOrderBy As String)
    prsProjectIDExpression = Replace("(SELECT <<>> FROM [PROJECT] WHERE [PROJECT].[gINTProjectID]=<<>>.[gINTProjectID]) <<>>", "<<>>", _
      AddBracketsFnS(IdentifierFieldName), 1, 1)

    prsProjectIDExpression = Replace(prsProjectIDExpression, "<<>>", _
      AddBracketsFnS(pvsTable), 1, 1)

    ' Cut at the first ")", so the ORDER BY text is the subquery without the alias, followed by a
    ' comma and the bracketed sort field.
    prsOrderBy = Left(prsProjectIDExpression, InStr(prsProjectIDExpression, ")")) & "," & _
        AddBracketsFnS(pvsSortField)

    ' The alias goes into the last placeholder after the ")", and the whole expression is prefixed
    ' with "[gINTProjectID],"; with alias P, the text ends in ".[gINTProjectID]) P".
    prsProjectIDExpression = "[gINTProjectID]," & Replace(prsProjectIDExpression, "<<>>", pvsProjectAlias, _
        1, 1)
  End Sub

  'Combine Project ID and Point ID for Point identification
  Public Function ProjIDPointIDConcatenation(Optional ByVal psDelim As String = ",") As String
    ' Replaces the comma inside the template with the delimiter: the default "," leaves " +','+ ",
    ' while "-" gives " +'-'+ ". The result is, for example, "CONVERT(VARCHAR(12),[gINTProjectID])
    ' +','+ [PointID]", and 12 characters hold any Int32 including its sign.
    psDelim = Replace(" +','+ ", ",", psDelim)
    Dim lsConcatenation As String = "CONVERT(VARCHAR(12),[gINTProjectID])" _
      & psDelim & "[PointID]"
    Return lsConcatenation
  End Function


  Public Property OutputProjectIdList() As String
    Get
      If IsFormCreated Then
        Return moDialog.OutputProjectIdList
      End If
      Return ""
    End Get
    Set(ByVal Value As String)
      If IsFormCreated Then
        moDialog.OutputProjectIdList = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Nothing is stored as "", the same as for the other text properties forwarded to the form.
  ''' </summary>
  Public Property Password() As String
    Get
      If IsFormCreated Then
        Return moDialog.Password
      End If
      Return ""
    End Get
    Set(ByVal Value As String)
      If IsFormCreated Then
        If Value Is Nothing Then
          moDialog.Password = ""
        Else
          moDialog.Password = Value
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Returns the same array instance as SupportedProviderTypes.
  ''' </summary>
  <CLSCompliant(False)> _
  Public ReadOnly Property PrefetchProviderTypes() As Constants.ProviderTypes()
    Get
      Return SupportedProviderTypes
    End Get
  End Property

  ''' <summary>
  ''' The setter replaces an unsupported value with DefaultProviderType; since the list holds only
  ''' SqlServer, setting OleDb stores SqlServer. The getter returns 0 without a form, and 0 makes
  ''' DatabaseInit exit early.
  ''' </summary>
  Public Property ProviderType() As Integer
    Get
      If IsFormCreated Then
        Return moDialog.ProviderType
      End If
      Return 0
    End Get
    Set(ByVal Value As Integer)
      If IsFormCreated Then
        If Me.ValidProviderType(Value) Then
          moDialog.ProviderType = Value
        Else
          moDialog.ProviderType = DefaultProviderType
        End If
      End If
    End Set
  End Property

  Public ReadOnly Property ProviderTypeString() As String
    Get
      Dim lsProviderType As String = ""
      ' The parentheses pass a copy, so the ByRef write cannot target the property. When
      ' ProviderType is 0, the name-lookup branch runs with "" and finds no match, so the result
      ' is "".
      ProviderTypeTranslate((ProviderType), lsProviderType)
      Return lsProviderType
    End Get
  End Property

  Public Property ServerName() As String
    Get
      If IsFormCreated Then
        Return moDialog.ServerName
      End If
      Return ""
    End Get
    Set(ByVal Value As String)
      If IsFormCreated Then
        If Value Is Nothing Then
          moDialog.ServerName = ""
        Else
          moDialog.ServerName = Value
        End If
      End If
    End Set
  End Property

  <CLSCompliant(False)> _
  Public ReadOnly Property SupportedProviderTypes() As Constants.ProviderTypes()
    Get
      Return _SupportedProviderTypes
    End Get
  End Property

  ''' <summary>
  ''' An empty UserName makes DatabaseExistsFnB, DatabaseIsValidFnB and DatabaseInit choose the
  ''' connection strings that take no credentials.
  ''' </summary>
  Public Property UserName() As String
    Get
      If IsFormCreated Then
        Return moDialog.UserName
      End If
      Return ""
    End Get
    Set(ByVal Value As String)
      If IsFormCreated Then
        If Value Is Nothing Then
          moDialog.UserName = ""
        Else
          moDialog.UserName = Value
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' InputProjectID 42 gives "[gINTProjectID] = 42"; without a form the input is 0.
  ''' </summary>
  Public ReadOnly Property WhereProjectIDEqCurrentInputID() As String
    Get
      Return "[gINTProjectID] = " & InputProjectID.ToString
    End Get
  End Property

#End Region


#Region " clsDbSelectDlg - Private Functions "
'**************************************************************************************************
' clsDbSelectDlg - Private Functions
'**************************************************************************************************

#End Region

#Region " clsDbSelectDlg - Public Functions "
'**************************************************************************************************
' clsDbSelectDlg - Public Functions
'**************************************************************************************************

  Public ReadOnly Property DatabaseExists() As Boolean
    Get
      ' Returns False without connecting when there is no form; otherwise it tests the form's
      ' current server, database and credentials.
      Return _
        IsFormCreated AndAlso _
        DatabaseExistsFnB(ProviderType, ServerName, DatabaseName, UserName, Password)
    End Get
  End Property

  ''' <summary>
  ''' Connects at server level and asks the provider whether pvsDestDbName exists. Any exception
  ''' returns False. Only SqlServer gets a connection string here.
  ''' </summary>
  Public Function DatabaseExistsFnB(ByVal pviProviderType As Integer, _
      ByVal pvsDestDbServer As String, ByVal pvsDestDbName As String, _
      Optional ByVal pvsUserName As String = "", Optional ByVal pvsPassword As String = "") As Boolean
    ' The connection object is created before the Try so the Catch can always close it. A provider
    ' type other than SqlServer gets no connection string, and the DatabaseExists call then fails
    ' into the Catch.
    Dim lConnection As New Global.dalnoNex.RAL.CRALConnection
    Try

      lConnection.ProviderType = pviProviderType
      Select Case pviProviderType
        Case Constants.ProviderTypes.SqlServer
          ' An empty user name uses the server-only string; otherwise it connects to master with
          ' the given credentials.
          If pvsUserName = "" Then
            lConnection.ConnectionString = lConnection.ConnectStringNet1(pvsDestDbServer)
          Else
            lConnection.ConnectionString = lConnection.ConnectStringNetUP(pvsDestDbServer, "master", pvsUserName, pvsPassword)
          End If
      End Select

      DatabaseExistsFnB = lConnection.Provider.DatabaseExists(pvsDestDbName)

      lConnection.Close()
      lConnection = Nothing

    Catch ex As System.Exception
      ' If Close itself throws here, that exception escapes instead of the method returning False.
      lConnection.Close()
      lConnection = Nothing

      ' Handles case of connection string not working
      DatabaseExistsFnB = False
    End Try
  End Function


  ''' <summary>
  ''' Works in two phases. A server-level connection checks that the database exists; if it does, a
  ''' new connection to that database checks that every WH_ table is present. The result is exists
  ''' And valid, with both flags also returned ByRef. Unlike DatabaseExistsFnB, errors are rethrown
  ''' after the connection is closed.
  ''' </summary>
  Public Function DatabaseIsValidFnB(ByVal pviProviderType As Integer, _
      ByVal pvsDestDbServer As String, ByVal pvsDestDbName As String, _
      ByVal pvsUserName As String, ByVal pvsPassword As String, ByRef pbExists As Boolean, ByRef pbIsValid As Boolean) As Boolean
    Dim lConnection As Global.dalnoNex.RAL.CRALConnection = Nothing
    Try
      Dim liTable As Integer
      ' All five tables must exist for the database to count as valid.
      Dim lasTables() As String _
          = New String() {"WH_ColumnProperties", "WH_ProjectProperties", "WH_TableProperties", "WH_UpsizeInfo", "WH_UpsizeLog"}

      lConnection = New Global.dalnoNex.RAL.CRALConnection
      Select Case pviProviderType
        Case Constants.ProviderTypes.SqlServer
          lConnection.ProviderType = pviProviderType
          If pvsUserName = "" Then
            lConnection.ConnectionString = lConnection.ConnectStringNet1(pvsDestDbServer)
          Else
            lConnection.ConnectionString = lConnection.ConnectStringNetUP(pvsDestDbServer, "master", pvsUserName, pvsPassword)
          End If

        ' OleDb passes the placeholder database name "ignored" for the existence check.
        Case Constants.ProviderTypes.OleDb
          lConnection.ProviderType = pviProviderType
          lConnection.ConnectionString = lConnection.ConnectStringNetUP(pvsDestDbServer, "ignored", pvsUserName, pvsPassword)

        ' Unsupported providers return False before either ByRef flag is written.
        Case Else
          lConnection = Nothing
          Return False
      End Select

      pbExists = lConnection.Provider.DatabaseExists(pvsDestDbName)

      ' The server-level connection is closed and replaced by one opened on the target database
      ' itself, so TableExists looks inside that database.
      If pbExists = True Then
        lConnection.Close()
        lConnection = Nothing

        lConnection = New Global.dalnoNex.RAL.CRALConnection
        lConnection.ProviderType = pviProviderType
        If pvsUserName = "" Then
          lConnection.ConnectionString = lConnection.ConnectStringNet2(pvsDestDbServer, pvsDestDbName)
        Else
          lConnection.ConnectionString = lConnection.ConnectStringNetUP(pvsDestDbServer, pvsDestDbName, pvsUserName, pvsPassword)
        End If

        ' The loop stops at the first missing table, leaving pbIsValid False; if the database does
        ' not exist, pbIsValid keeps the caller's value, but the result is still False.
        For liTable = 0 To UBound(lasTables)
          pbIsValid = lConnection.Provider.TableExists(lasTables(liTable))
          If pbIsValid = False Then
            Exit For
          End If
        Next liTable

      End If

      DatabaseIsValidFnB = pbExists And pbIsValid

      lConnection.Close()
      lConnection = Nothing

    Catch ex As System.Exception
      If lConnection IsNot Nothing Then
        lConnection.Close()
        lConnection = Nothing
      End If
      Throw New System.Exception("Error in DatabaseIsValidFnB: " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Linear search of SupportedProviderTypes; each enum element converts to Integer for the
  ''' comparison. 0 or any unlisted number gives False.
  ''' </summary>
  Public Function ValidProviderType(ByVal pviProviderType As Integer) As Boolean
    Dim liProviderType As Integer

    Try
      For Each liProviderType In SupportedProviderTypes
        If pviProviderType = liProviderType Then
          ValidProviderType = True
          Exit Function
        End If
      Next liProviderType

      ValidProviderType = False

    Catch ex As System.Exception
      Throw New System.Exception("Error in ValidProviderType: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Loads the identifier and description field names and types from the chosen database's upsize
  ''' info into the private fields that the SQL builders read. It exits silently when ProviderType
  ''' is 0 (no form or no provider) or the database is not valid, so the fields keep their previous
  ''' values. It opens a RAL connection only to build the connection string, then opens the database
  ''' through the IDAO manager.
  ''' </summary>
  Public Sub DatabaseInit()
    Dim lsDbConnectionString As String
    Dim loConnection As New Global.dalnoNex.RAL.CRALConnection
    Dim loDatabase As Global.dalnoNex.IDAO.IDatabase = Nothing
    Dim loDatabaseManager As Global.dalnoNex.IDAO.DatabaseManager
    Dim loUpsizeInfo As New CUpsizeInfo
    Dim lsIdentifierFieldType As String = ""
    Dim lsIdentifierFieldName As String = ""
    Dim lsDescriptionFieldType As String = ""
    Dim lsDescriptionFieldName As String = ""

    Try
      ' Checked before anything is opened; IsDatabaseValid already makes two connections of its
      ' own.
      If ProviderType = 0 OrElse Not IsDatabaseValid Then
        Exit Sub
      End If

      ' Open connection to destination
      loConnection.ProviderType = ProviderType

      ' Without a user name the string is built from server and database only; otherwise the
      ' credentials are included.
      If UserName = "" Then
        loConnection.ConnectionString = _
          loConnection.ConnectStringNet2(ServerName, DatabaseName)
      Else
        loConnection.ConnectionString = loConnection.ConnectStringNetUP(ServerName, DatabaseName, UserName, Password)
      End If

      loDatabaseManager = New Global.dalnoNex.IDAO.DatabaseManager
      ' The IDAO database manager expects the upper-case provider name and ";" in front of the
      ' connection string, such as "SQLSERVER;" followed by the string.
      lsDbConnectionString = ProviderTypeToString(ProviderType) & ";"
      loDatabase = loDatabaseManager.OpenDatabase("", False, True, lsDbConnectionString & loConnection.ConnectionString)

      ' The four values come back through ByRef arguments and are copied into the fields only
      ' after this call succeeds.
      loUpsizeInfo.GetUpsizeInfoIDAO(loDatabase, lsIdentifierFieldType, lsIdentifierFieldName, lsDescriptionFieldType, lsDescriptionFieldName)

      ' Set Identifier field name and type and Description field name and type
      _IdentifierFieldType = lsIdentifierFieldType
      _IdentifierFieldName = lsIdentifierFieldName
      _DescriptionFieldType = lsDescriptionFieldType
      _DescriptionFieldName = lsDescriptionFieldName

      ' The IDAO database is closed before the RAL connection whose string it was opened with.
      loDatabase.Close()
      loDatabase = Nothing

      loConnection.Close()
      loConnection = Nothing

    Catch ex As System.Exception
      ' Err.Number is saved before the cleanup Close calls, which could reset Err. The raise
      ' passes only this number, so the caller does not get the original message.
      Dim liErrNumber As Integer = Err.Number
      If loDatabase IsNot Nothing Then
        loDatabase.Close()
        loDatabase = Nothing
      End If
      If loConnection IsNot Nothing Then
        loConnection.Close()
        loConnection = Nothing
      End If
      Err.Raise(liErrNumber)
    End Try
  End Sub


#End Region
End Class

End Namespace

#End Region
