' Groups the four inputs VB's CallByName takes (object, member name, CallType, arguments) into one
' structure.
Namespace Constants

Partial Friend Module xGint_Const
    Public Structure CallByNameStruct
        Dim objProcParent As Object
        Dim sProcName As String
        Dim iCallType As Microsoft.VisualBasic.CallType
        Dim vArgs As Object
    End Structure

End Module

End Namespace
