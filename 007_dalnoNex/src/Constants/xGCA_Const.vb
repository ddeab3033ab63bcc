Namespace Constants

    Friend Module xGCA_Const
#Region "gCA-specific constants"
        ' General gint Application constants
        Public Const gs_GS_WinMsg_UpdNotify As String = "dalnoNex_Updater_Notification"
        Public Const gs_UserQueryPrefix As String = "UQ_"

        ' Report field markers
        Public Const gs_FieldStart As String = "<<"
        Public Const gs_FieldEnd As String = ">>"
        ''' <summary>
        ''' This is gs_FieldStart &amp; gs_FieldEnd with nothing between them.
        ''' </summary>
        Public Const gs_FieldToken As String = "<<>>"
        Public Const gs_DataFieldMarker As String = "]"
        ''' <summary>
        ''' This must stay equal to gs_FieldStart &amp; gs_DataFieldMarker, with gs_LB added for the
        ''' zero-level form below.
        ''' </summary>
        Public Const gs_FieldStartDataFieldMarker As String = "<<]"
        Public Const gs_FieldStartZeroLevelDataFieldMarker As String = "<<]["

        ''' <summary>
        ''' These numbers differ from the gi_Level_ licence values, for example Logs is 3 here but 0
        ''' as a level, so the two must not be cast into each other.
        ''' </summary>
        Public Enum ProductCode As Integer ' When the database is built, if empty, gINT will populate these values in the FieldData.FieldsData.x_gINT_Product_Code field
            gl_ProductCode_LogsPlus = 0
            gl_ProductCode_Pro = 1
            gl_ProductCode_Script = 2
            gl_ProductCode_Logs = 3
            gl_ProductCode_Enterprise = 4
            gl_ProductCode_BetaSite = 5
            gl_ProductCode_Developer = 6
            gl_ProductCode_VBEnv = 7
            gl_ProductCode_GintRules = 8
        End Enum
#End Region

#Region "Licensing Flags"

        ''' <summary>
        ''' This shares 0 with gi_Level_gINTLogs, so a level test cannot tell the two apart.
        ''' </summary>
        Public Const gi_Level_InCodeOnly As Short = 0

        ' Currently using these in the code base
        Public Const gi_Level_gINTLogs As Short = 0 ' for logs (any size site)
        Public Const gi_Level_gINTLogsPlus As Short = 1 ' for LogPlus 
        Public Const gi_Level_gINTPro As Short = 2 ' all other cases except as noted below
        Public Const gi_Level_gINTEnterprise As Short = 3 ' for future 
        Public Const gi_Level_gINTScript As Short = 4
        Public Const gi_Level_gINTBeta As Short = 5 ' for Beta test/updates
        Public Const gi_Level_gINTDeveloper As Short = 6 ' for gINT development sites and training sites using Instruction Scripts
        Public Const gi_Level_gINTVBEnv As Short = 7 ' for gINT VBEnviornment - this is used for gINT developement purposes only, no clients
        ''' <summary>
        ''' This shares 7 with gi_Level_gINTVBEnv, so both pass the same level checks.
        ''' </summary>
        Public Const gi_Level_gINTVBEnvBeta As Short = 7 ' No difference from the full VBEnv
        Public Const gi_Level_gINTRules As Short = 8
#End Region


    End Module

End Namespace
