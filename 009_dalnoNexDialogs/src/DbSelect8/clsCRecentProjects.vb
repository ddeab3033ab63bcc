' Holds the settings of one remembered database connection as plain settable properties.
' CRecentProjects declares no members, and ConnectionString starts as an empty string.
Option Strict On
Option Explicit On
Namespace DbSelect8
    Public Class CRecentProjects
    End Class

    Public Class CRecentProject
        Property Name As String
        Property AuthenticationType As clsDbSelectDlg.eAuthenticationType
        Property ConnectionString As String = ""
        Property DatabaseName As String
        Property ProviderType As Int32
        Property ServerName As String
    End Class
End Namespace
