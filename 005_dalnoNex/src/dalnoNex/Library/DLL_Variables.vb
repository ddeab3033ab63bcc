' Public instance fields holding run flags, application and work paths, number separators and
' table names; nothing in this class reads or sets them.
Namespace dalnoNex.Library
Public Class DLL_Variables
    Public gbAbort As Boolean
    Public gbEnding As Boolean
    Public gbVBEnv As Boolean
    Public gsAppPath As String
    Public gsWorkPath As String

    Public gsDecimal As String
    Public gsThousand As String
    Public gsTblEntity As String
    Public gsTblFieldUnits As String
    Public gsTblLayer As String
    Public gsTblPage As String
    Public gsTblPasteBuff As String
    Public gsTblTextMacro As String
    Public gsTblUserSysData As String
End Class
End Namespace
