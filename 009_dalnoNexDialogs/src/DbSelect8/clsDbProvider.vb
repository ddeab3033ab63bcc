' Holds a database provider type and builds connection strings for it. With ODBC, a SQL Server
' string is assembled here; without it, the string comes from ConnectString, and Windows
' authentication adds a trusted-connection flag to it. The provider type, set through a
' constructor or ProviderType, decides both the string format and the master database name.
Imports dalnoNex.DAL.Constants

Namespace DbSelect8
Friend Class clsDbProvider

    Sub New()
        MyBase.New()
        _ProviderType = ProviderTypes.None
    End Sub

    Sub New(ByVal pveProviderType As ProviderTypes)
        MyBase.New()
        _ProviderType = pveProviderType
    End Sub

    Friend Property ProviderType() As ProviderTypes
        Get
            Return Me._ProviderType
        End Get
        Set(ByVal Value As ProviderTypes)
            Me._ProviderType = Value
        End Set
    End Property
    Private _ProviderType As ProviderTypes

    ''' <summary>
    ''' Only SQL Server has a master database name; every other provider type gives Nothing.
    ''' </summary>
    Friend ReadOnly Property MasterDBName() As String
        Get
            Select Case _ProviderType
                Case ProviderTypes.SqlServer
                    Return "MASTER"
            End Select
            Return Nothing
        End Get
    End Property


    Friend Function ConnectionStringFnS(ByVal pvsServer As String, ByVal pvsDatabase As String, ByVal pvsUsername As String, _
    ByVal pvsPassword As String, ByVal pvbUseWindowsAuthentication As Boolean, ByVal pvbOdbc As Boolean) As String

        Dim sRetVal As String
        Try
            sRetVal = ""
            ' An empty server name returns an empty string without looking at any other argument.
            If pvsServer.Length > 0 Then

                If pvbOdbc Then
                    ' On the ODBC path only SQL Server is built; for server "S1", database "D" and
                    ' Windows authentication the result is "Driver={SQL
                    ' Server};SERVER=S1;DATABASE=D;Trusted_Connection=yes;".
                    Select Case _ProviderType
                        Case ProviderTypes.SqlServer
                            sRetVal = "Driver={SQL Server};" & "SERVER=" & pvsServer & ";" & "DATABASE=" & pvsDatabase & ";"
                            If pvbUseWindowsAuthentication Then
                                sRetVal &= "Trusted_Connection=yes;"
                            Else
                                sRetVal &= "UID=" & pvsUsername & ";" & "PWD=" & pvsPassword & ";"
                            End If
                        Case Else
                            sRetVal = ""
                    End Select

                Else
                    ' Without ODBC, credentials go to ConnectString only when Windows
                    ' authentication is off; otherwise the trusted flag is appended to its result.
                    If pvbUseWindowsAuthentication Then
                        sRetVal = ConnectString(Me._ProviderType, pvsServer, pvsDatabase)
                        sRetVal &= "Trusted_Connection=yes;"
                    Else
                        sRetVal = ConnectString(Me._ProviderType, pvsServer, pvsDatabase, pvsUsername, pvsPassword)
                    End If
                End If
            End If
            Return sRetVal

        Catch ex As Exception
            Throw New Exception("Error in ConnectionStringFnS: " & ex.Message)
        End Try
    End Function

    Public Overrides Function ToString() As String
        ' Returns the enum member name, such as "SqlServer" or "NONE".
        Return System.Enum.GetName(GetType(ProviderTypes), _ProviderType)
    End Function

End Class
End Namespace
