' Exposes database management over one shared connection. OpenDatabase is the entry point: it
' builds a new connection, picks the provider from the text before the first ';' of the connect
' string and opens the connection with the rest of that string. It then adds the opened database
' to the Databases collection. BeginTrans, CommitTrans and Rollback all act on the connection that
' the most recent OpenDatabase stored, so one of those calls must come first. Every failure is
' rethrown as a plain Exception whose message starts "Error in" and the method name.
Option Explicit On
Option Strict On

Namespace DBM.Net
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class NetDatabaseManager
    Implements IDAO.IDatabaseManager

    ''' <summary>
    ''' Stays Nothing until OpenDatabase assigns it. Each later OpenDatabase replaces it, so the
    ''' transaction methods always use the connection opened most recently.
    ''' </summary>
    Private Property Connection() As RAL.CRALConnection = Nothing

    ''' <summary>
    ''' Holds every database that CreateDatabase or OpenDatabase returned, in the order they were
    ''' added.
    ''' </summary>
    Private _Databases As New NetDatabases

#Region "IDatabaseManager Interfaces"
    ''' <summary>
    ''' Before any OpenDatabase call Connection is Nothing, so this fails and is rethrown as "Error
    ''' in BeginTrans : ..." with the original message.
    ''' </summary>
    Public Sub BeginTrans() Implements IDAO.IDatabaseManager.BeginTrans
        Try
            Connection.Provider.BeginTrans("NetDBM")
        Catch ex As System.Exception
            ' Only the inner message is kept; the original exception and its stack trace are not
            ' attached to the new one.
            Throw (New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message))
        End Try
    End Sub

    Public Sub CommitTrans() Implements IDAO.IDatabaseManager.CommitTrans
        Try
            Connection().Provider.CommitTrans()
        Catch ex As System.Exception
            Throw (New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message))
        End Try
    End Sub

    Public Sub CompactDatabase(ByVal pvsSrcName As String, ByVal pvsDstName As String, _
            Optional ByVal pvsLocale As String = Nothing, _
            Optional ByVal pveOptions As IDAO.IDAO_Constants.DatabaseTypeEnum = IDAO.IDAO_Constants.DatabaseTypeEnum.dbSameAsSourceDb) _
            Implements IDAO.IDatabaseManager.CompactDatabase
    End Sub

    ''' <summary>
    ''' Returns a new database object that has no connection when none has been opened, and one that
    ''' shares the current connection otherwise. Inside a property getter GetCurrentMethod.Name is
    ''' "get_CreateDatabase", so that is the name shown in error messages.
    ''' </summary>
    Public ReadOnly Property CreateDatabase(ByVal pvsName As String, ByVal pveLocale As IDAO.LanguageConstants.ABX_DB_LANGUAGE_ENUM, _
            Optional ByVal pveOptions As IDAO.IDAO_Constants.DatabaseTypeEnum = IDAO.IDAO_Constants.DatabaseTypeEnum.dbVersion30) As IDAO.IDatabase
        Get
            Try
                Dim objDB As NetDatabase
                Dim strReturnMessage As String
                strReturnMessage = ""
                If Connection Is Nothing Then
                    objDB = New NetDatabase(pvsName)
                Else
                    objDB = New NetDatabase(pvsName, Connection)
                    ' The provider is asked to create the database only when a connection exists;
                    ' strReturnMessage receives the provider's message.
                    If Connection.Provider.DatabaseCreate(pvsName, strReturnMessage) Then
                    End If
                End If
                ' The object is added to Databases in both branches, whether or not a connection
                ' exists.
                Databases.Add(objDB)
                CreateDatabase = objDB
            Catch ex As System.Exception
                Throw (New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message))
            End Try
        End Get
    End Property

    Public ReadOnly Property Databases() As IDAO.IDatabases Implements IDAO.IDatabaseManager.Databases
        Get
            Databases = _Databases
        End Get
    End Property

    Public ReadOnly Property OpenDatabase(ByVal pvsName As String, _
            Optional ByVal pvbExclusive As Boolean = False, _
            Optional ByVal pvbReadOnly As Boolean = False, _
            Optional ByVal pvsConnect As String = "") As IDAO.IDatabase Implements IDAO.IDatabaseManager.OpenDatabase
        Get
            Try
                Dim strReturnMessage As String
                Dim objNetDB As NetDatabase
                Dim objReturnDB As NetDatabase
                strReturnMessage = ""
                ' A fresh connection is built on every call, and it becomes the one that all later
                ' transaction calls use.
                Connection = New RAL.CRALConnection
                ' strReturnMessage comes back holding the connect string with the provider name
                ' removed, and that remainder is what Open receives next.
                Connection.ProviderType = ProviderNameToType(pvsConnect, strReturnMessage)
                Connection.Open(strReturnMessage)
                objNetDB = New NetDatabase(pvsName, Connection)
                ' The NetDatabase object built here only serves to open the database. The object
                ' that its OpenDatabase returns is what gets stored and returned.
                objReturnDB = CType(objNetDB.OpenDatabase(pvsName, pvbReadOnly), NetDatabase)
                Databases.Add(objReturnDB)
                OpenDatabase = objReturnDB
            Catch ex As System.Exception
                Throw (New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message))
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The text before the first ';' picks the provider, ignoring case. An unknown or empty name
    ''' gives NONE. The remaining non-blank segments are rejoined, each followed by
    ''' ';', without trimming them.
    ''' </summary>
    Friend Function ProviderNameToType(ByVal pvsConnectString As String, ByRef prsNewConnectString As String) As DAL.Constants.ProviderTypes
        Const ch As Char = ";"c
        Dim intCounter As Integer
        Dim achConnectStringParts() As String
        Dim ev As DAL.Constants.ProviderTypes = DAL.Constants.ProviderTypes.NONE
        Try
            ' Only the whole string is trimmed; single parts keep their spaces. Example:
            ' "MySql;Server=a; ;Db=b" gives MySQL and "Server=a;Db=b;". A Nothing argument makes
            ' Trim throw, and the catch block turns that into the wrapped error.
            achConnectStringParts = pvsConnectString.Trim.Split(ch)
            Select Case achConnectStringParts(0).ToUpper
                Case "DAO"
                    ev = DAL.Constants.ProviderTypes.DAO
                Case "MYSQL"
                    ev = DAL.Constants.ProviderTypes.MySQL
                Case "ORACLE"
                    ev = DAL.Constants.ProviderTypes.MSOracle
                Case "SQLSERVER", "SQL_NATIVE_CLIENT"
                    ev = DAL.Constants.ProviderTypes.SqlServer
                Case Else
                    ev = DAL.Constants.ProviderTypes.NONE
            End Select

            prsNewConnectString = ""
            For intCounter = 1 To achConnectStringParts.Length - 1
                ' A part of only spaces is dropped, but any other part is copied exactly as it
                ' was, spaces included.
                If Not achConnectStringParts(intCounter).Trim = "" Then
                    prsNewConnectString &= achConnectStringParts(intCounter) & ";"
                End If
            Next intCounter

            ProviderNameToType = ev
        Catch ex As System.Exception
            ' The ByRef output is cleared before the rethrow, so callers never get a half-built
            ' connect string.
            prsNewConnectString = ""
            ev = DAL.Constants.ProviderTypes.NONE
            Throw (New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message))
        End Try
    End Function


    Public Sub Rollback() Implements IDAO.IDatabaseManager.Rollback
        Try
            ' _Connection is the backing field of the Connection auto-property, so this is the
            ' same connection that BeginTrans and CommitTrans use.
            _Connection.Provider.Rollback()
        Catch ex As System.Exception
            Throw (New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message))
        End Try
    End Sub

#End Region

End Class
End Namespace
