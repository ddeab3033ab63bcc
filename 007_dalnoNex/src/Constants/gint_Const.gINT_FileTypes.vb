Namespace Constants
Partial Friend Module xGint_Const
    ''' <summary>
    ''' Zero is the normal end; the non-zero codes mark an error or an instance closed through DDE.
    ''' </summary>
    Public Enum genumEndCode
        gi_End_Normal = 0
        gi_End_Error = 1
        gi_End_Instance = 2 'gi_End_Instance - Closing instance of application via DDE.
    End Enum

End Module

End Namespace
