' Answers questions about the current user and machine, partly from the process environment and
' partly from Active Directory over LDAP. The class's UserProperty lower-cases the requested name
' and answers computer, domain and user from Environment through the module's functions. Every
' other name, including department, goes to the module's UserProperty, which looks up the current
' account and returns one attribute. ComputerNames lists the names of all computer objects under a
' domain root built from the user's domain name. Most members rethrow a failure as a new exception
' whose message starts with the method name, but the module's UserProperty returns an empty string
' instead.
Imports System.Collections
Imports System.Runtime.InteropServices

Namespace dalnoNex.Library.AD
    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Public Class CActiveDirectory
        ''' <summary>
        ''' The values are lower case because UserProperty compares them against the lower-cased
        ''' input.
        ''' </summary>
        Public Const gs_AD_UserProperty_computer As String = "computer"
        Public Const gs_AD_UserProperty_department As String = "department"
        Public Const gs_AD_UserProperty_domain As String = "domain"
        Public Const gs_AD_UserProperty_user As String = "user"

        Public Function UserProperty( _
            ByVal pvsPropertyName As String _
        ) As String

            Try
                ' A Nothing name fails here and surfaces as the wrapped exception; the Case Else
                ' branch passes the name on in its original casing.
                Select Case pvsPropertyName.ToLower
                    Case gs_AD_UserProperty_computer
                        Return MyComputerName()
                    Case gs_AD_UserProperty_domain
                        Return MyDomainName()
                    Case gs_AD_UserProperty_user
                        Return MyUserName()
                    Case Else
                        Return MActiveDirectory.UserProperty(pvsPropertyName)
                End Select
            Catch ex As Exception
                Throw New System.Exception("Error in UserProperty():" & ex.Message)
            End Try

        End Function

    End Class

    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Public Module MActiveDirectory

        Public Function ComputerNames() As Collections.ArrayList
            Dim acComputerNames As Collections.ArrayList
            Dim entry As System.DirectoryServices.DirectoryEntry
            Dim searcher As System.DirectoryServices.DirectorySearcher
            Dim result As System.DirectoryServices.SearchResult

            Try
                acComputerNames = New Collections.ArrayList
                entry = New System.DirectoryServices.DirectoryEntry("LDAP://DC=" & MyDomainName() & ",DC=local")
                searcher = New System.DirectoryServices.DirectorySearcher(entry)
                searcher.Filter = "(objectClass=computer)"

                Using results As System.DirectoryServices.SearchResultCollection = searcher.FindAll
                    For Each result In results
                        Using resultEntry As System.DirectoryServices.DirectoryEntry = result.GetDirectoryEntry
                            ' Entry names come back in the form CN=PC01, and dropping the first
                            ' three characters leaves PC01.
                            acComputerNames.Add(resultEntry.Name.Substring(3))
                        End Using
                    Next
                End Using

                ComputerNames = acComputerNames
            Catch ex As Exception
                Throw New System.Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
            Finally
                ' Either variable is still Nothing if the failure came before it was created,
                ' hence the checks.
                If searcher IsNot Nothing Then searcher.Dispose()
                If entry IsNot Nothing Then entry.Dispose()
            End Try
        End Function

        Public Function MyDepartment() As String
            Try
                ' Inside the module this resolves to the module's own UserProperty, so the
                ' department comes straight from the directory query.
                Return UserProperty(CActiveDirectory.gs_AD_UserProperty_department)
            Catch ex As Exception
                Throw New System.Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
            End Try
        End Function

        Public Function MyComputerName() As String
            Try
                Return Environment.MachineName
            Catch ex As Exception
                Throw New System.Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
            End Try
        End Function

        Public Function MyDomainName() As String
            Try
                Return Environment.UserDomainName
            Catch ex As Exception
                Throw New System.Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
            End Try
        End Function

        Public Function MyUserName() As String
            Try
                Return Environment.UserName
            Catch ex As Exception
                Throw New System.Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
            End Try
        End Function

        Public Function UserProperty( _
            ByVal pvsPropertyName As String _
        ) As String

            Try
                Using entry As New System.DirectoryServices.DirectoryEntry("LDAP://DC=" & MyDomainName() & ",DC=com")
                    Using searcher As New System.DirectoryServices.DirectorySearcher(entry)
                        searcher.Filter = "(&(objectClass=user) (sAMAccountName=" & MyUserName() & "))"
                        searcher.PropertiesToLoad.Add(pvsPropertyName)
                        Dim result As System.DirectoryServices.SearchResult = searcher.FindOne()
                        If result Is Nothing Then
                            Return ("")
                        End If
                        ' A result with one property or fewer counts as lacking the attribute.
                        ' Otherwise the first value of the requested attribute is returned; if
                        ' that attribute is absent, the index fails and the catch below yields an
                        ' empty string.
                        If result.Properties.Count > 1 Then
                            Return CStr(result.Properties(pvsPropertyName)(0).ToString)
                        Else
                            Return ("")
                        End If
                    End Using
                End Using

            Catch ex As Exception
                ' Any failure, such as an unreachable directory, ends in an empty string, so
                ' callers cannot tell an error from an unset attribute.
                Return ("")
            End Try

        End Function
    End Module

End Namespace
