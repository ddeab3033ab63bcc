Option Strict On

Imports System.Runtime.InteropServices
Imports dalnoNex.IDAO
Imports dalnoNex.RAL

Namespace DBM.Ole
<ClassInterface(ClassInterfaceType.AutoDual)> _
Friend Class OleDatabaseManager
    Implements IDatabaseManager

    ''' <summary>
    ''' Shared by every call on this manager. OpenDatabase replaces it, so BeginTrans, CommitTrans,
    ''' Rollback and CreateDatabase all act on the connection of the most recently opened database.
    ''' </summary>
    Private _Connection As New CRALConnection
    Private _Database As OleDatabase
    Private WithEvents _Databases As New OleDatabases


#Region " --- HELPER Functions --- "
    ''Convert's a Provider connection string to an Provider Type and a new connection string.
    ''If it is an unsupported Provider, the provider type returned will equal Natives
    Friend Function ProviderNameToType(ByVal pvsConnectString As String, _
                                   ByRef prsNewConnectString As String) As dalnoNex.DAL.Constants.ProviderTypes
        'Returns the Provider Type
        Const vcDelim As Char = ";"c
        Dim viProviderType As dalnoNex.DAL.Constants.ProviderTypes = Nothing
        Dim viIndex As Integer
        Dim vsSplit() As String

        Try
            'Pull provider out of pvsConnectString
            vsSplit = pvsConnectString.Trim.Split(vcDelim)
            ' The first ';'-separated segment picks the provider, compared in upper case. An empty
            ' string splits to one empty segment, which gives Natives and an empty new string.
            Select Case vsSplit(0).ToUpper
                Case "DAO"
                    viProviderType = dalnoNex.DAL.Constants.ProviderTypes.Ddtek
                Case "SQLSERVER"
                    viProviderType = dalnoNex.DAL.Constants.ProviderTypes.SqlServer
                Case Else
                    'No need to Optimise - one time only function
                    'Build new provider connection string and RAL Provider Type
                    viProviderType = dalnoNex.DAL.Constants.ProviderTypes.Natives
            End Select

            'Build the new Connection string
            prsNewConnectString = ""
            ' Starts at 1 to drop the provider segment. Blank segments are skipped, and every kept
            ' segment gets a trailing ';'. For example, "SqlServer;Data Source=a;;Initial
            ' Catalog=b" gives SqlServer and "Data Source=a;Initial Catalog=b;".
            For viIndex = 1 To vsSplit.Length - 1
                If vsSplit(viIndex).Trim <> "" Then
                    prsNewConnectString &= vsSplit(viIndex) & vcDelim
                End If
            Next

            Return viProviderType

        Catch vpException As Exception
            ' The ByRef output is cleared before the rethrow, so callers never keep a partly built
            ' string.
            prsNewConnectString = ""
            viProviderType = dalnoNex.DAL.Constants.ProviderTypes.Natives
            ' Callers get a plain Exception whose message starts with this method's name. The
            ' original exception is not attached as the inner exception.
            Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " : " & vpException.Message)

        End Try

    End Function

#End Region


#Region "IDatabaseManager Implementation"

    Public Sub BeginTrans() Implements IDatabaseManager.BeginTrans
        Dim vsCallerName As String

        Try
            ' Uses the connection set by the last OpenDatabase, so a database must be opened
            ' before a transaction is begun.
            _Connection.Provider.BeginTrans("CNetDBM")

        Catch vpException As Exception
            vsCallerName = System.Reflection.MethodInfo.GetCurrentMethod.Name
            Throw New Exception("Error in " & vsCallerName & " : " & vpException.Message)

        End Try

    End Sub


    Public Sub CommitTrans() Implements IDatabaseManager.CommitTrans
        Dim vsCallerName As String

        Try
            _Connection.Provider.CommitTrans()

        Catch vpException As Exception
            vsCallerName = System.Reflection.MethodInfo.GetCurrentMethod.Name
            Throw New Exception("Error in " & vsCallerName & " : " & vpException.Message)

        End Try

    End Sub


    Public Sub CompactDatabase(ByVal pvsSrcName As String, ByVal pvsDstName As String, Optional ByVal pvsLocale As String = Nothing, Optional ByVal pveOptions As IDAO.IDAO_Constants.DatabaseTypeEnum = IDAO.IDAO_Constants.DatabaseTypeEnum.dbSameAsSourceDb) Implements IDatabaseManager.CompactDatabase

    End Sub

    ''' <summary>
    ''' Builds the database on the current shared connection without replacing it, unlike
    ''' OpenDatabase.
    ''' </summary>
    Public ReadOnly Property CreateDatabase(ByVal pvsName As String, ByVal pveLocale As LanguageConstants.ABX_DB_LANGUAGE_ENUM, Optional ByVal pveOptions As IDAO_Constants.DatabaseTypeEnum = IDAO_Constants.DatabaseTypeEnum.dbVersion30) As IDatabase
        Get
            Dim vsCallerName As String
            Dim vpDatabase As OleDatabase
            Dim vpOutput As OleDatabase

            Try
                vpDatabase = New OleDatabase(pvsName, _Connection)
                ' Added only after construction succeeds, so a failed constructor leaves Databases
                ' unchanged.
                Databases.Add(vpDatabase)

                vpOutput = vpDatabase

            Catch vpException As Exception
                vsCallerName = System.Reflection.MethodInfo.GetCurrentMethod.Name
                Throw New Exception("Error in " & vsCallerName & " : " & vpException.Message)

            End Try

            Return vpOutput
        End Get

    End Property

    ''dispense Properties not applicable to Native implementation
    Public ReadOnly Property Databases() As IDatabases Implements IDatabaseManager.Databases
        Get
            'Return the Databases Collection
            Return _Databases
        End Get
    End Property

    Public ReadOnly Property OpenDatabase(ByVal pvsName As String, Optional ByVal pvbExclusive As Boolean = False, Optional ByVal pvbReadOnly As Boolean = False, Optional ByVal pvsConnect As String = "") As IDatabase Implements IDatabaseManager.OpenDatabase
        Get
            Dim vsNewConnection As String
            Dim vsCallerName As String
            Dim vsConnectionString As String
            Dim vpDatabase As OleDatabase
            Dim vpOutput As OleDatabase

            Try
                'Convert the Connection string to a RAL CRALConnection object
                vsConnectionString = ""
                ' A fresh connection on every open. Transaction calls from now on go to this
                ' connection.
                _Connection = New CRALConnection
                ' The provider type is fixed to OleDb here, whatever pvsConnect contains.
                _Connection.ProviderType = dalnoNex.DAL.Constants.ProviderTypes.OleDb
                _Connection.ConnectionString = pvsConnect

                'Simply creating an empty Database object and attaching it's Connection 
                ' property to our CRALConnection object will create a functioning Database
                vpDatabase = New OleDatabase
                ' The connection must be attached before OpenDatabase is called on this object.
                vpDatabase.Connection = _Connection

                'Attempt to open the Database
                vpOutput = CType(vpDatabase.OpenDatabase(pvsName, pvbReadOnly), OleDatabase)

                'Record the Database
                Databases.Add(vpOutput)

            Catch vpException As Exception
                vsCallerName = System.Reflection.MethodInfo.GetCurrentMethod.Name
                Throw New Exception("Error in " & vsCallerName & " : " & vpException.Message)

            End Try

            Return vpOutput
        End Get

    End Property


    Public Sub Rollback() Implements IDatabaseManager.Rollback
        Dim vsCallerName As String

        Try
            _Connection.Provider.Rollback()

        Catch vpException As Exception
            vsCallerName = System.Reflection.MethodInfo.GetCurrentMethod.Name
            Throw New Exception("Error in " & vsCallerName & " : " & vpException.Message)

        End Try

    End Sub

#End Region


End Class

End Namespace
