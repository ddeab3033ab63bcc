' Maps ODBC driver names to provider types and turns a semicolon-separated connect string into a
' keyed collection. PropertyCollectionFromConnection stores each value under an upper-cased key,
' matching the CONNECTION_ constants. PropertyCollectionValue reads a value back by key and turns
' any failure into an empty string.
Imports dalnoNex.DAL.Constants
Namespace DbSelect8
Public Class CConnection

#Region "Constants"
    Public Const CONNECTION_DRIVER As String = "DRIVER"
    Public Const CONNECTION_SERVER As String = "SERVER"
    Public Const CONNECTION_DATABASE As String = "DATABASE"
    Public Const CONNECTION_UID As String = "UID"
    Public Const CONNECTION_PWD As String = "PWD"
#End Region

#Region "Shared Functions"


    ''' <summary>
    ''' Matches the driver name exactly against two known names; any other text yields
    ''' ProviderTypes.None rather than an error.
    ''' </summary>
    <CLSCompliant(False)> Public Shared Function TranslateDriverToProviderType(ByVal pvsDriver As String) As ProviderTypes
        Try
            Select Case pvsDriver
                Case "SQL Server"
                    Return ProviderTypes.SqlServer
                Case "Microsoft ODBC for Oracle"
                    Return ProviderTypes.MSOracle
                Case Else
                    Return ProviderTypes.None
            End Select
        Catch ex As Exception
            Throw New Exception("Error in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " :" & ex.Message)
        End Try
    End Function


    Public Shared Function PropertyCollectionFromConnection(ByVal pvsDAOConnectString As String) As Collection
        Dim PropertyCollection As New Collection
        Dim Pieces As String()
        Dim SubPieces() As String
        Try
            Pieces = pvsDAOConnectString.Split(";"c)      ' "ODBC;DSN=MS Access 97 Database;DATABASE=test.mdb"
            ' Fewer than three pieces gives Nothing, so "ODBC;DSN=x" is refused while
            ' "ODBC;DSN=x;DATABASE=test.mdb" (UBound 2) goes on.
            If UBound(Pieces) < 2 Then
                PropertyCollectionFromConnection = Nothing
                Exit Function
            End If

            ' Starts at 1 so the leading piece, such as "ODBC", is never stored; empty pieces, as
            ' after a trailing semicolon, are skipped.
            For i = 1 To UBound(Pieces)
                If Len(Pieces(i)) > 0 Then
                    SubPieces = Split(Pieces(i), "=")
                    ' A piece without "=" or a repeated key throws here, and the Catch rethrows it
                    ' wrapped with the method name.
                    PropertyCollection.Add(Trim(SubPieces(1)), UCase(Trim(SubPieces(0))))
                End If
            Next
            Return PropertyCollection
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    Public Shared Function PropertyCollectionValue(ByRef PropertyCollection As Collection, ByVal Key As String) As String
        Dim sRetVal As String = ""
        Try
            ' A missing key or a Nothing collection lands in the Catch, which returns the empty
            ' string.
            sRetVal = CType(PropertyCollection.Item(Key), String)
            Return sRetVal
        Catch ex As Exception
            Return sRetVal
        End Try
    End Function
#End Region

End Class


End Namespace
