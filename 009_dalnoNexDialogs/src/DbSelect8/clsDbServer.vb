' Fetches the names and creation dates of the databases on one server into a DataTable and
' announces completion through the DbListRetrieved event. Callers set ServerName, ProviderType and
' ConnectionString, call DbListGet, then read Databases from the event handler or afterwards. The
' fetch runs on the caller's thread. Two private flags record whether a fetch is under way or
' finished, and only Start_DbListGet, End_DbListGet and Cancel_DbListGet change them.
Option Strict On
Option Explicit On
Imports System.Threading
Namespace DbSelect8
    Friend Class clsDbServer
        Private _DBListRetrieving As Boolean = False
        Private _DBListRetrieved As Boolean = False
        Friend Property ConnectionString As String = ""
        Public Event DbListRetrieved()
        Friend Property ProviderType As DAL.Constants.ProviderTypes
        Friend Property ServerName As String = ""
        ''' <summary>
        ''' Stays Nothing until a SqlServer fetch runs. Each such fetch replaces it with a new table
        ''' rather than adding rows to the old one.
        ''' </summary>
        Private _Databases As DataTable = Nothing

        Friend Delegate Sub UpdateListProc()

        Public Sub New()
        End Sub

        Public Sub New(ByVal pveProviderType As DAL.Constants.ProviderTypes, _
                       ByVal pvsServerName As String)

            Me.New()
            ProviderType = pveProviderType
            ServerName = pvsServerName

        End Sub

        ''' <summary>
        ''' A blank or whitespace ServerName returns at once and raises no event. On any exception
        ''' the flags are reset and no event is raised. Only SqlServer runs a query; any other
        ''' provider still raises the event with Databases unchanged.
        ''' </summary>
        Friend Sub DbListGet()
            Try
                If Me.ServerName.Trim = "" Then Exit Sub
                Start_DbListGet()
                Select Case ProviderType
                    Case DAL.Constants.ProviderTypes.SqlServer

                        ' The connection is not opened here, because SqlDataAdapter.Fill opens a
                        ' closed connection itself and closes it again when done.
                        Dim theConn As New SqlClient.SqlConnection(Me._ConnectionString)
                        Dim cmd As SqlClient.SqlDataAdapter

                        ' Reads sysdatabases, giving columns named Name and Creation Date sorted
                        ' by name.
                        cmd = New SqlClient.SqlDataAdapter("SELECT sysdatabases.name as 'Name', sysdatabases.crdate as 'Creation Date' FROM sysdatabases order by sysdatabases.name", theConn)
                        Me._Databases = New DataTable
                        cmd.Fill(Me._Databases)
                        cmd.Dispose()
                        theConn.Close()
                        theConn.Dispose()
                End Select
                End_DbListGet()
                RaiseEvent DbListRetrieved()
            Catch ex As Exception
                Cancel_DbListGet()
            End Try
        End Sub

        Friend Sub DbListGetCancel()
            ' Resets the flags only while a fetch is marked in progress; otherwise the call does
            ' nothing.
            If _DBListRetrieving Then
                Try
                Catch ex As System.Threading.ThreadAbortException
                End Try
                Cancel_DbListGet()
            End If
        End Sub
        Private Sub Start_DbListGet()
            _DBListRetrieving = True
            _DBListRetrieved = False
        End Sub
        Private Sub Cancel_DbListGet()
            _DBListRetrieving = False
            _DBListRetrieved = False
        End Sub
        Private Sub End_DbListGet()
            _DBListRetrieving = False
            _DBListRetrieved = True
        End Sub
        ''' <summary>
        ''' Returns the table held by the class. If Fill throws after the new table is assigned,
        ''' this returns that new, possibly partly filled table.
        ''' </summary>
        Friend ReadOnly Property Databases As DataTable
            Get
                Return _Databases
            End Get
        End Property
    End Class
End Namespace
