Namespace IDAO
''' <summary>
''' The public database manager. OpenDatabase picks the back end from the connect string as the
''' managers parse it: the text before the first ';' names the provider. Empty or DAO opens through
''' DAO (Jet), SQLSERVER, SQL_NATIVE_CLIENT, MYSQL or ORACLE through the RAL (Net), anything else is
''' taken as an OLE DB connect string (Ole). Every other call goes to the manager last opened
''' through, the Jet one before any.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class DatabaseManager
    Implements IDatabaseManager

    Private _Jet As IDatabaseManager
    Private _Net As IDatabaseManager
    Private _Ole As IDatabaseManager
    Private _Current As IDatabaseManager

    Public Sub New()
        _Jet = New DBM.Jet.JetDatabaseManager
        _Current = _Jet
    End Sub

    ''' <summary>
    ''' The back end a connect string names: "Jet", "Net" or "Ole".
    ''' </summary>
    Friend Shared Function BackEndOf(ByVal pvsConnect As String) As String
        Select Case If(pvsConnect, "").Trim.Split(";"c)(0).Trim.ToUpper
            Case "", "DAO"
                Return "Jet"
            Case "SQLSERVER", "SQL_NATIVE_CLIENT", "MYSQL", "ORACLE"
                Return "Net"
            Case Else
                Return "Ole"
        End Select
    End Function

    Private Function ManagerFor(ByVal pvsConnect As String) As IDatabaseManager
        Select Case BackEndOf(pvsConnect)
            Case "Jet"
                Return _Jet
            Case "Net"
                If _Net Is Nothing Then _Net = New DBM.Net.NetDatabaseManager
                Return _Net
            Case Else
                If _Ole Is Nothing Then _Ole = New DBM.Ole.OleDatabaseManager
                Return _Ole
        End Select
    End Function

    Public ReadOnly Property Databases() As IDatabases Implements IDatabaseManager.Databases
        Get
            Return _Current.Databases
        End Get
    End Property

    Public ReadOnly Property OpenDatabase(ByVal pvsName As String, Optional ByVal pvbExclusive As Boolean = False, Optional ByVal pvbReadOnly As Boolean = False, Optional ByVal pvsConnect As String = "") As IDatabase Implements IDatabaseManager.OpenDatabase
        Get
            _Current = ManagerFor(pvsConnect)
            Return _Current.OpenDatabase(pvsName, pvbExclusive, pvbReadOnly, pvsConnect)
        End Get
    End Property

    ''' <summary>
    ''' Creates a database through the current manager, the Jet one unless a database was opened
    ''' through another.
    ''' </summary>
    Public ReadOnly Property CreateDatabase(ByVal pvsName As String, ByVal pveLocale As LanguageConstants.ABX_DB_LANGUAGE_ENUM, Optional ByVal pveOptions As IDAO_Constants.DatabaseTypeEnum = IDAO_Constants.DatabaseTypeEnum.dbVersion30) As IDatabase
        Get
            If TypeOf _Current Is DBM.Net.NetDatabaseManager Then
                Return CType(_Current, DBM.Net.NetDatabaseManager).CreateDatabase(pvsName, pveLocale, pveOptions)
            ElseIf TypeOf _Current Is DBM.Ole.OleDatabaseManager Then
                Return CType(_Current, DBM.Ole.OleDatabaseManager).CreateDatabase(pvsName, pveLocale, pveOptions)
            Else
                Return CType(_Current, DBM.Jet.JetDatabaseManager).CreateDatabase(pvsName, pveLocale, pveOptions)
            End If
        End Get
    End Property

    Public Sub CompactDatabase(ByVal SrcName As String, ByVal DstName As String, Optional ByVal Locale As String = Nothing, Optional ByVal Options As IDAO_Constants.DatabaseTypeEnum = IDAO_Constants.DatabaseTypeEnum.dbSameAsSourceDb) Implements IDatabaseManager.CompactDatabase
        _Current.CompactDatabase(SrcName, DstName, Locale, Options)
    End Sub

    Public Sub BeginTrans() Implements IDatabaseManager.BeginTrans
        _Current.BeginTrans()
    End Sub

    Public Sub CommitTrans() Implements IDatabaseManager.CommitTrans
        _Current.CommitTrans()
    End Sub

    Public Sub Rollback() Implements IDatabaseManager.Rollback
        _Current.Rollback()
    End Sub

End Class
End Namespace
