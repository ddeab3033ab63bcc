Imports System.Runtime.InteropServices
Namespace dalnoNex.Library
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class belleLia_Constants

    Public Const gs_BackSlash As String = "\"
    ''' <summary>
    ''' Used to find doubled separators in paths; the path checks allow a pair only at the start, as
    ''' in "\\server".
    ''' </summary>
    Public Const gs_2BackSlash As String = gs_BackSlash & gs_BackSlash
    Public Const gs_Comma As String = ","
    Public Const gs_Period As String = "."
    Public Const gs_Dot As String = "."
    Public Const gs_Empty As String = ""
    Public Const gs_Eq As String = "="
    Public Const gs_LParen As String = "("
    Public Const gs_RParen As String = ")"
    Public Const gs_Space As String = " "
    Public Const gs_FileDelimiter As String = Chr(0)
    ''' <summary>
    ''' Backslash and colon are left out because they are legal as path separators; FileNameValidFnB
    ''' checks them separately.
    ''' </summary>
    Public Const gs_FileSpecCharsIllegal As String = "*?/<>|"

    'Single Quote <1Q> Used to enclose Criteria Constants
    Public Const gs_1Q As String = "'"

    ' -----------------------------------------------------------------------
    ' belleLia_System_Configuration_Table
    ' -----------------------------------------------------------------------
    Public Const gi_Bellelia_Sys_Table As Integer = 127
    Public Const gs_Bellelia_Sys_Table As String = Chr(gi_Bellelia_Sys_Table) ' DEL: Delete System Database

    Public Const gs_Field_ProjID As String = "belleLiaProjectID"
    ''' <summary>
    ''' The bracketed forms are built from the plain names, so renaming a plain constant updates
    ''' both.
    ''' </summary>
    Public Const gs_Field_ProjID_Brackets As String = "[" & gs_Field_ProjID & "]"
    Public Const gs_Field_Point As String = "PointID"
    Public Const gs_Field_Point_Brackets As String = "[" & gs_Field_Point & "]"

    Public Const gs_Table_Project As String = "PROJECT"
    Public Const gs_Table_Project_Brackets As String = "[" & gs_Table_Project & "]"
    ''' <summary>
    ''' Goes between field names to join them with a literal comma in SQL that concatenates with +,
    ''' as in [A] +','+ [B].
    ''' </summary>
    Public Const gs_ConcatenateFieldsEnterprise As String = " +','+ "

    Public Const gs_PropName_GroupSequence As String = "belleliaGroupSequence"
    Public Const gs_Field_PropTables_ProjectID As String = "ProjectID"
    Public Const gs_Table_WH_Props_Column As String = "WH_ColumnProperties"
    Public Const gs_Table_WH_Props_Project As String = "WH_ProjectProperties"
    Public Const gs_Table_WH_Props_Table As String = "WH_TableProperties"

    ' -----------------------------------------------------------------------
    ' SQL Statements
    ' -----------------------------------------------------------------------
    Public Const gs_FROM As String = " FROM "
    Public Const gs_LB As String = "["
    ''' <summary>
    ''' Clause constants carry their own spaces so they can be joined directly: gs_Select &amp;
    ''' "[A]" &amp; gs_FROM &amp; "[T]" gives "SELECT [A] FROM [T]".
    ''' </summary>
    Public Const gs_OrderBy As String = " ORDER BY "
    Public Const gs_RB As String = "]"
    Public Const gs_Select As String = "SELECT "
    Public Const gs_WHERE As String = " WHERE "
    Public Const gs_AND As String = " AND "

    Public Const gs_Create_Table As String = "CREATE TABLE "
    Public Const gs_DeleteFrom As String = "DELETE FROM "
    Public Const gs_InsertInto As String = "INSERT INTO "

    Public Const gs_SelectCount As String = "SELECT Count(*) "
    ''' <summary>
    ''' Opens the value list; the caller adds the closing gs_RParen.
    ''' </summary>
    Public Const gs_VALUES As String = " VALUES ("

    ' -----------------------------------------------------------------------
    ' Constants used for Fields
    ' -----------------------------------------------------------------------
    Public Const gs_FieldStart As String = "<<"
    Public Const gs_FieldEnd As String = ">>"
    Public Const gs_FieldToken As String = gs_FieldStart & gs_FieldEnd

    ' -----------------------------------------------------------------------
    ' File Created Properties
    ' -----------------------------------------------------------------------
    Public Const gs_VALUE_TYPE_FILE_NAME As String = "File Name"
    Public Const gs_VALUE_TYPE_FILE_NAME_EXT As String = "File Name and Extension"
    Public Const gs_VALUE_TYPE_FILE_NAME_AND_PATH As String = "Path and File Name"
    Public Const gs_VALUE_TYPE_FILE_PATH As String = "File Path"
    Public Const gs_VALUE_TYPE_TEXT As String = "Text"

    ' -----------------------------------------------------------------------
    ' Project Data
    ' -----------------------------------------------------------------------
    Public Const gs_VALUE_TYPE_PROJECT_COLUMN As String = "Project Column"

    ''' <summary>
    ''' Each member is a separate bit, so any of them can be combined with Or despite the "mutually
    ''' exclusive" heading.
    ''' </summary>
    <Flags()>
    Public Enum enFileFlags
        '  -------- This enum was derived from the VB OFN_ enum from the Global file

        ' mutually exclusive options
        cdlOFNAllowMultiselect = &H200 ' Allow user to select more than one filename to open.
        cdlOFNCreatePrompt = &H2000    ' If user types name of file that doesn't already exist, offers to create it for them.
        cdlOFNExtensionDifferent = &H400 ' This flag is returned when file name entered has a different extension (cdlOFNNoValidate flag overrides this).
        cdlOFNFileMustExist = &H1000   ' If user enters an invalid filename, this flag displays a Windows warning box.
        cdlOFNHideReadOnly = &H4       ' Check box is hidden.
        cdlOFNNoChangeDir = &H8           ' causes the dialog box to restore the current directory to its original value if the user changed the directory while searching for files.
        cdlOFNNoReadOnlyReturn = &H8000 ' If user selects a read-only file, a warning message is automatically displayed, and the open dialog box does not return until the user selects a non-read-only file or chooses the Cancel button.
        cdlOFNNoValidate = &H100          ' Permits filenames with invalid characters to be returned to the calling program.
        cdlOFNOverwritePrompt = &H2    ' With a save-as dialog, causes a warning to be displayed if the file already exists.
        cdlOFNPathMustExist = &H800
        cdlOFNReadOnly = &H1           ' Check box is checked
        cdlOFNShareAware = &H4000      ' SHARE enhancements added to Windows 95 and NT 3.51. Not usually set.

        '  non-mutually exclusive options
        cdlOFNHelpButton = &H10      ' Boolean flag that shows and hides Help button on the dialog window.
    End Enum
    ''' <summary>
    ''' The members are 0 to 3 in order and are not bit flags. TrimCommas tests them by equality, so
    ''' trimming both sides must be written as LeftRight.
    ''' </summary>
    Public Enum FileReadTrimCommas
        fr_TrimCommas_No 'Do not trim commas
        fr_TrimCommas_Left
        fr_TrimCommas_Right
        fr_TrimCommas_LeftRight
    End Enum

End Class
''' <summary>
''' The host program's name for these constants: gINT_Constants.enFileFlags is belleLia_Constants.enFileFlags.
''' </summary>
Public Class gINT_Constants
    Inherits belleLia_Constants
End Class
End Namespace
