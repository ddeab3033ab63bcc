Namespace Constants

    Friend Module xGeneralConsts

#Region "INTEGERS (Long, Double, and Trippel Integers)"

        ' Feet to meters
        Public Const gd_Feet_to_Meters As Double = 0.304800609601219
        ' Inverse multiplier is...
        Public Const gd_Meters_to_Feet As Double = 3.2808333333333355

        ' Maximum 2-byte INTEGER
        Public Const gi_MaxShortInt As Short = 32767
        ' Maximum 4-byte LONG
        Public Const gl_MaxLongInt As Integer = 2147483647 ' &H7FFFFFFF

        ' Used for testing if value is negative
        Public Const gi_Neg_Test As Integer = gi_MaxShortInt + 1

        Public Const gd_Pi As Double = 3.14159265358979
        Public Const gd_Half_Pi As Double = 1.570796326794895
        Public Const gd_2Pi As Double = 6.28318530717958
        ''' <summary>
        ''' This is 180/Pi. Radians times this gives degrees, so 1 rad × 57.2958 = 57.2958°.
        ''' </summary>
        Public Const gd_Deg_Radian As Double = 57.29577951308238

        ' Num below are much smaller or larger than ANY reasonable numbers we may want to use.
        Public Const gd_LargeNumber As Double = 9.0E+99 'top end on NTFS On other OS (FAT16/32) is 4.3E+9 (4 Gig)
        Public Const gd_SmallNumber As Double = 0.000000005

        ''' <summary>
        ''' 0 is what StrComp and String.Compare return for equal strings.
        ''' </summary>
        Public Const gi_CompareResultEqual As Short = 0

#End Region

#Region "CHARACTER SYMBOLS"

        Public Const gs_AlphabetCaps As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Public Const gs_Numbers As String = "0123456789"

        ' Symbolic and Character Type Constants
        Public Const gi_Asc_Comma As Short = 44

#Region "SINGLE SPECIAL CHARACTERS"
        Public Const gs_Empty As String = ""
        Public Const gs_Bang As String = "!"
        Public Const gs_BackSlash As String = "\"
        Public Const gs_2BackSlash As String = "\\" ' for Network Paths, etc, where backslashes will be used as delimiters
        Public Const gs_Colon As String = ":"
        Public Const gs_ColonBackSlash As String = ":\"
        Public Const gs_ColonSpace As String = ": "
        Public Const gs_Comma As String = ","
        Public Const gs_2Comma As String = ",," ' For SQL delimiters
        Public Const gs_Eq As String = "="
        Public Const gs_NEq As String = "<>"
        Public Const gs_Plus As String = "+"
        Public Const gs_FwdSlash As String = "/"
        Public Const gs_LParen As String = "("
        Public Const gs_RParen As String = ")"
        Public Const gs_Period As String = "."
        Public Const gs_Dot As String = "." ' Same as a period
        Public Const gs_Semi As String = ";"
        Public Const gs_Space As String = " "
        Public Const gs_2Space As String = "  "
        Public Const gs_SpcDshSpc As String = " - "
        Public Const gs_SpcEqSpc As String = " = "
        Public Const gs_Quote As String = """"
        ''' <summary>
        ''' These are two double-quote characters. Inside a quoted literal they stand for one quote.
        ''' </summary>
        Public Const gs_2Quote As String = """"""
        Public Const gs_1Q As String = "'"
        ''' <summary>
        ''' This is an escaped single quote inside a SQL literal. gs_EmptyVal has the same text but
        ''' means an empty literal.
        ''' </summary>
        Public Const gs_21Q As String = "''"
        Public Const gs_Comma_In_Qu As String = ""","""
        Public Const gs_Comma_In_1Q As String = "','"
        Public Const gs_Asterisk As String = "*"
        Public Const gs_DoubleAsterisk As String = "**"
        Public Const gs_Pipe As String = "|"
        Public Const gs_Ampersand As String = "&"
        Public Const gs_AtSign As String = "@"
        Public Const gs_Under As String = "_"
        ' Feed/CR characters ----------------------------------------------------------------------------------------------

        Public Const gs_2CrLf As String = vbCrLf & vbCrLf

        ' Special Multi character strings
        Public Const gs_Ellipsis As String = "..."
        ''' <summary>
        ''' Chr(0) cannot occur in a Windows file name, so it can separate file names.
        ''' </summary>
        Public Const gs_FileDelimiter As String = vbNullChar
        ''' <summary>
        ''' This is the ASCII unit separator control character, which is not typed in normal text.
        ''' </summary>
        Public Const gs_FuncParmDelimiter As String = ChrW(31)
        Public Const gs_FuncFlag As String = "("
        Public Const gs_StarDotStar As String = "*.*"
        Public Const gs_Dash As String = "-" ' Use instead of "-" which was used as mCHR$(11)
        Public Const gs_Percent As String = "%"
        Public Const gs_Tilda As String = "~"
        Public Const gs_PipeSeparator As String = " | "
#End Region

#Region "MULTIPLE CHARACTER SYMBOL SETS"
        ' Strings inidicating LEGAL character sets for names and file names
#Region "NAME / FILE NAME checks"
        ' Note: "." may be illegal for MDB/GDB objects (Listed below as NameCharsIllegalDAO)
        Public Const gs_NameCharsIllegalDAO As String = "![]`.,"
        Public Const gs_LineCont As String = "_" & vbCrLf
        ''' <summary>
        ''' Backslash and colon are not in this list, so full paths pass the check.
        ''' </summary>
        Public Const gs_FileSpecCharsIllegal As String = "*?/<>|"
#End Region

#End Region

#End Region

#Region "XBASE data file access definitions"

        ''' <summary>
        ''' This is a Jet ISAM connect string. The trailing semicolon lets further settings follow.
        ''' </summary>
        Public Const gs_XBaseConnect As String = "DBase IV;"

#End Region

#Region "SQL text constants"

#Region "TABLE USERS/GROUPS (def as TableGroups)"

        ''' <summary>
        ''' It is bracketed because the name contains a space.
        ''' </summary>
        Public Const gs_TableGroupsAll As String = "[All Groups]"

#End Region

#End Region

#Region "USER TABLE MASKs:"
        Public Const gi_UserTable_AllData As Short = 1 'Only accessable by System Administartors
        ''' <summary>
        ''' This is &amp;H7FFF, all non-sign bits of a Short set, so it includes the
        ''' gi_UserTable_AllData bit.
        ''' </summary>
        Public Const gi_UserTable_AllGintData As Short = 32767  'Only accessable by gINT Developers
#End Region

#Region "TIME STRINGS"

        Public Const gs_TimeAM As String = "AM"
        Public Const gs_Timeam_ As String = "am"
        Public Const gs_TimePM As String = "PM"
        Public Const gs_Timepm_ As String = "pm"

#End Region

        Public Const gs_EmptyVal As String = "''"

    End Module


End Namespace
