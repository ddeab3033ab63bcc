Imports VB = Microsoft.VisualBasic

Namespace Constants
Partial Friend Module xGint_Const

    Public Const gs_AppName = "gINT(R)"

    ''' <summary>
    ''' A single space, not an empty string.
    ''' </summary>
    Public Const gs_HelpKey_Default As String = " "
    Public Const gs_SpecPopup_NotAttached As String = "!!"

    ''' <summary>
    ''' Jet SQL joins strings with &amp; and T-SQL with +. For example, "[A]" &amp;
    ''' gs_ConcatenateFields &amp; "[B]" gives "[A] &amp;','&amp; [B]", which is both fields with a
    ''' comma between them.
    ''' </summary>
    Public Const gs_ConcatenateFields As String = " &','& "
    Public Const gs_ConcatenateFieldsEnterprise As String = " +','+ "

    'CTRL related constants
    Public Const gl_Color_Required As Integer = 8454143

    ''' <summary>
    ''' For example, a text width of 200 becomes 206 when bold.
    ''' </summary>
    Public Const gd_BoldFudgeFac = 1.03     'Font width is fudged to this ratio when the font is bolded.

    ''' <summary>
    ''' With no As clause the type comes from the literal, so this is a Double and arithmetic with
    ''' it yields Double.
    ''' </summary>
    Public Const gi_CtrlGapH = 57.6
    Public Const gi_CtrlHeight As Short = 315        'Size of input cells, command buttons, etc.
    Public Const gi_CmdWidth As Short = 1215

    ''' <summary>
    ''' A real RGB colour is zero or more, so -1 here and -2 for by-layer can never equal a colour
    ''' that has been set.
    ''' </summary>
    Public Const gl_NoColor As Integer = -1 'Item that needs a Color set starts as this color

    ''' <summary>
    ''' Shares -1 and -2 with gl_NoColor and gl_ColorByLayer; compare each setting only against the
    ''' constant of its own kind.
    ''' </summary>
    Public Const gi_NoLine As Integer = -1 'Item that needs a Line Type / Width set starts as this width
    Public Const gl_ColorByLayer As Integer = -2
    Public Const gi_LineTypeByLayer = -2

    Public Const gs_Company_URL = "vendor.example"

    Public Const gs_TabCaption_MainGroup As String = "Main Group"
    Public Const gs_Table_SiteMapAlias As String = "Site Map"

    Public Const gs_TblGroup_Labtest As String = "Lab Testing"
    Public Const gs_TblGroup_Surfaces As String = "Surfaces"
    Public Const gs_TblGroup_FenceDrapes As String = "Fence Drapes"
    'Base Data Tables, gBase.db
    Public Const gs_Table_Bse_ADDLCMDS = "ADDLCMDS"
    Public Const gs_Table_Bse_AGS4FIELDS = "AGS4FIELDS"
    Public Const gs_Table_Bse_AGS4GROUPS = "AGS4GROUPS"
    Public Const gs_Table_Bse_APPGROUP = "APPGROUPS"
    Public Const gs_Table_Bse_APPPARM = "APPPARM"
    Public Const gs_Table_Bse_BaseColors = "BASECOLORS"
    Public Const gs_Table_Bse_CMDPRMPT = "CMDPRMPT"
    Public Const gs_Table_Bse_DIALOGS = "DIALOGS"
    Public Const gs_Table_Bse_DXFCodes = "DXFCODES"
    Public Const gs_Table_Bse_EntAttr = "ENTITYATTR"
    Public Const gs_Table_Bse_EntMark = "ENTITYMARKERS"
    Public Const gs_Table_Bse_MathFunctions = "MATHFUNCTIONS"
    Public Const gs_Table_Bse_ConstOpers = "CONSTSOPERS"
    Public Const gs_Table_Bse_Formats = "FORMATCODES"
    Public Const gs_Table_Bse_Functions = "SYSFUNCTIONS"
    Public Const gs_Table_Bse_GICMDS = "GICOMMANDS"
    Public Const gs_Table_Bse_GGLAlias = "GGLALIAS"
    Public Const gs_Table_Bse_LangAttr = "LANGUAGEATTR"
    Public Const gs_Table_Bse_LegalNotices = "LEGALNOTICES"
    Public Const gs_Table_Bse_LISTBOX = "LISTBOX"
    Public Const gs_Table_Bse_MENUCOMP = "MENUCOMP"
    Public Const gs_Table_Bse_MENUMAIN = "MENUMAIN"
    Public Const gs_Table_Bse_PaperSizes = "PAPERSIZES"
    Public Const gs_Table_Bse_PROPATTR = "PROPATTR"
    Public Const gs_Table_Bse_PropEnt = "ENTITYPROPERTIES"
    Public Const gs_Table_Bse_PropPage = "PAGEPROPERTIES"
    Public Const gs_Table_Bse_PropGridDlg = "GRIDDIALOGPROPERTIES"
    Public Const gs_Table_Bse_Tables = "SystemDataTables"
    Public Const gs_Table_Bse_SYSFIELDS = "SYSFIELD"
    Public Const gs_Table_Bse_SYSKEY = "SYSKEY"
    Public Const gs_Table_Bse_TextStrings = "TEXTSTRINGS"
    Public Const gs_Table_Bse_CmdScript = "CMDSCRIPT"
    Public Const gs_Table_Bse_AppAlias = "APPALIAS"
    Public Const gs_Table_Bse_Lines = "LINES"
    Public Const gs_Table_Bse_LicenseCodes = "LICENSECODES"
    Public Const gs_Table_Bse_ParentChild = "PARENTCHILD"
    Public Const gs_Table_Bse_PgTypAlias = "PGTYPALIAS"
    Public Const gs_Table_ProjectList As String = "PROJECTS"
    'End Base Data Tables

    Public Const gi_Gint_Sys_Table As Short = 127
    ''' <summary>
    ''' Chr counts as a constant expression only for low ASCII codes, so moving gi_Gint_Sys_Table
    ''' well above 127 would stop this Const from compiling. Code 127 is the non-printing DEL
    ''' character. It starts every system table name below; for example, gs_Table_Page is Chr(127)
    ''' &amp; "GIDPAGE".
    ''' </summary>
    Public Const gs_Gint_Sys_Table As String = Chr(gi_Gint_Sys_Table)
    Public Const gs_LinkTableSuffix = "LINK"

    'start of dup code in gGINT_Tables.bas and gLib_Const.bas
    Public Const gs_Table_UserSysData = gs_Gint_Sys_Table + "USERSYSDATA"
    Public Const gs_Table_TextMacro = gs_Gint_Sys_Table + "TEXTMACRO"
    Public Const gs_Table_FieldUnits = gs_Gint_Sys_Table + "FIELDUNITS"

    Public Const gs_Table_UserSysDataAlias = "User System Data"
    ''' <summary>
    ''' The alias followed by gs_Expr_Dot. gs_USD_Prefix below puts gs_Expr_PrefixBracket in front
    ''' of that.
    ''' </summary>
    Public Const gs_USD_Dot = gs_Table_UserSysDataAlias & gs_Expr_Dot
    Public Const gs_USD_Prefix = gs_Expr_PrefixBracket & gs_USD_Dot
    Public Const gs_Table_TextMacroAlias = "Text Macros"
    Public Const gs_Table_FieldUnitsAlias = "Field Units"
    '~'~'~'

    Public Const gs_Table_Page = gs_Gint_Sys_Table + "GIDPAGE"
    Public Const gs_Table_Layer = gs_Gint_Sys_Table + "GIDLAYER"
    Public Const gs_Table_Entity = gs_Gint_Sys_Table + "GIDENTITY"
    ''' <summary>
    ''' These are bracketed forms for SQL text, e.g. "[" &amp; Chr(127) &amp; "GIDPAGE]", so the
    ''' name with its leading control character is quoted as one identifier.
    ''' </summary>
    Public Const gs_Table_Page_Brackets As String = "[" & gs_Table_Page & "]"
    Public Const gs_Table_Layer_Brackets As String = "[" & gs_Table_Layer & "]"
    Public Const gs_Table_Entity_Brackets As String = "[" & gs_Table_Entity & "]"

    Public Const gs_Table_PasteBuff = gs_Gint_Sys_Table + "GIDPASTEBUFF"

    'gTable_GintHeader.
    Public Const gs_Table_GintHeader = gs_Gint_Sys_Table + "GINTHEADER"

    'end of dup code in gGint_Tables.bas and gGINT_Const.bas

    'In Base Directory
    Public Const gs_Table_FieldUnitsImport = gs_Gint_Sys_Table + "FIELDUNITSIMPORT"

    Public Const gs_Table_Point As String = "POINT"
    Public Const gs_Table_Point_Brackets As String = "[" + gs_Table_Point + "]"
    Public Const gs_Table_Project As String = "PROJECT"
    Public Const gs_Table_Project_Brackets As String = "[" + gs_Table_Project + "]"
    ''' <summary>
    ''' Contains a space, so SQL text must bracket it as "[Lab Specimen]".
    ''' </summary>
    Public Const gs_Table_LabTestMaster = "Lab Specimen"

    Public Const gs_Table_CompactError = "MSysCompactError"

    Public Const gs_Table_AlignmentMain = "GINT_ALIGNMENTS"
    Public Const gs_Table_AlignmentCoord = "GINT_ALIGNMENT_COORDS"
    Public Const gs_Table_Orientation = "GINT_ORIENTATION"

    'Word Handler Tables.
    Public Const gs_Table_WH_Link = "WH_LinkTables"
    Public Const gs_Table_WH_Lock = "WH_Lock"
    Public Const gs_Table_WH_Lock_Data = "WH_LockData"
    Public Const gs_Table_WH_Props_Column = "WH_ColumnProperties"
    Public Const gs_Table_WH_Props_Project = "WH_ProjectProperties"
    Public Const gs_Table_WH_Props_Table = "WH_TableProperties"
    Public Const gs_Table_WH_Table_Columns = "WH_TableColumns"
    Public Const gs_Table_WH_Tables = "WH_Tables"
    Public Const gs_Table_WH_Upsize_Info = "WH_UpsizeInfo"
    Public Const gs_Table_WH_Upsize_Log = "WH_UpsizeLog"
    ''' <summary>
    ''' Eight table names joined by gs_Delim_TableNames. gs_Table_WH_Lock and gs_Table_WH_Lock_Data
    ''' are not in this list, so a check against it does not require them.
    ''' </summary>
    Public Const gs_Table_WH_Required = gs_Table_WH_Link & gs_Delim_TableNames & gs_Table_WH_Props_Column & gs_Delim_TableNames & gs_Table_WH_Props_Project & gs_Delim_TableNames & gs_Table_WH_Props_Table & gs_Delim_TableNames & gs_Table_WH_Table_Columns & gs_Delim_TableNames & gs_Table_WH_Tables & gs_Delim_TableNames & gs_Table_WH_Upsize_Info & gs_Delim_TableNames & gs_Table_WH_Upsize_Log

    'Field Names.
    Public Const gs_Field_DATA = "Data"
    Public Const gs_Field_DEFAULTS = "Defaults"
    Public Const gs_Field_TableDotField As String = "TableDotField"
    Public Const gs_Field_UserID = "UserID"
    Public Const gs_Field_Value = "Value"

    Public Const gs_Unnamed As String = ">Unnamed<"
    Public Const gs_Unknown As String = "?????"

    Public Const gs_Report_VarTableAlias As String = "Report Var"

    Public Const gs_Field_Updated As String = "GintUpdated"
    Public Const gs_Field_Caption As String = "Caption"
    Public Const gs_Field_Group As String = "Group"
    Public Const gs_Field_Parent As String = "Parent"
    Public Const gs_Field_Records As String = gs_Records

    'Fixed system fields
    Public Const gs_Field_PointSort As String = "GintPointSort"
    ''' <summary>
    ''' "GintUpdated" &amp; gs_Delim_FieldNames &amp; "GintPointSort", in that order.
    ''' </summary>
    Public Const gs_SystemFieldsWOFieldRules As String = gs_Field_Updated & gs_Delim_FieldNames & gs_Field_PointSort
    'End Fixed system fields

    Public Const gs_Field_RecID = "GintRecID"
    Public Const gs_Field_Point = "PointID"
    ''' <summary>
    ''' Bracketed field names for SQL text, e.g. "[PointID]".
    ''' </summary>
    Public Const gs_Field_Point_Brackets As String = "[" + gs_Field_Point + "]"
    Public Const gs_Field_Depth = "Depth"
    Public Const gs_Field_Depth_Brackets As String = "[" + gs_Field_Depth + "]"
    Public Const gs_Field_Reading = "Reading"
    Public Const gs_Field_DateTime = "DateTime"
    Public Const gs_Field_ItemKey = "ItemKey"
    Public Const gs_Field_ItemKey2 = "ItemKey2"
    Public Const gs_Field_ElapsedTime = "ElapsedTime"
    Public Const gs_Field_AlignID = "AlignID"
    Public Const gs_Field_GintSequence = "GintSequence"
    Public Const gs_Field_ParticleSize = "Particle_Size"

    Public Const gs_Field_Coord_System As String = "GintCoordinateSystem"
    Public Const gs_Field_Elev_Offset As String = "GintElevationOffset"
    Public Const gs_Field_Coord_Units As String = "GintCoordinateUnits"
    Public Const gs_Field_Coord_Lat As String = "GintCoordinateLatitude"
    Public Const gs_Field_Coord_Long As String = "GintCoordinateLongitude"

    'Fields in PROJECTS table.
    Public Const gs_Field_BaseKey = "BaseKey"

    Public Const gs_Field_PageID = "PageID"

    Public Const gs_Field_PageType = "PageType"
    Public Const gs_Field_LayerID = "LayerID"
    Public Const gs_Field_PageID_Brackets As String = "[" + gs_Field_PageID + "]"
    Public Const gs_Field_PageType_Brackets As String = "[" + gs_Field_PageType + "]"

    Public Const gs_Field_Name = "Name"
    Public Const gs_Field_Date = "Date"
    Public Const gs_Field_Desc = "Description"
    Public Const gs_Field_Desc_Brackets As String = "[" & gs_Field_Desc & "]"
    Public Const gs_Field_Name_Brackets As String = "[" & gs_Field_Name & "]"
    Public Const gs_Field_Caption_Brackets As String = "[" & gs_Field_Caption & "]"
    Public Const gs_Field_Thumbnail = "Thumbnail"
    Public Const gs_Field_Props = "Properties"
    Public Const gs_Field_Props_Brackets As String = "[" & gs_Field_Props & "]"

    Public Const gs_Field_Color = "Color"
    Public Const gs_Field_Hidden = "Hidden"
    Public Const gs_Field_Locked = "Locked"
    Public Const gs_Field_System = "System"
    Public Const gs_Field_EntityID = "EntityID"
    Public Const gs_Field_Type = "Type"
    Public Const gs_Field_MinX = "MinX"
    Public Const gs_Field_MinY = "MinY"
    Public Const gs_Field_MaxX = "MaxX"
    Public Const gs_Field_MaxY = "MaxY"

    Public Const gs_Field_Coor = "Coor"

    ''' <summary>
    ''' Same value as gs_Field_Props.
    ''' </summary>
    Public Const gs_Field_Properties = "Properties"
    Public Const gs_Field_PrintOrder = "PrintOrder"
    Public Const gs_Field_Opaque = "Opaque"

    Public Const gs_Field_Private_Block = "PrivateBlock"

    Public Const gs_Field_HoleDepth As String = "HoleDepth"
    Public Const gs_Field_Elev As String = "Elevation"
    Public Const gs_Field_North As String = "North"
    Public Const gs_Field_East As String = "East"
    Public Const gs_Field_Plunge As String = "Plunge"
    Public Const gs_Field_Bearing As String = "Bearing"

    ''' <summary>
    ''' A literal token written as &lt;&lt;TABLE.Field&gt;&gt;. Renaming gs_Table_Point or
    ''' gs_Field_HoleDepth does not change this text.
    ''' </summary>
    Public Const gs_PointID_HoleDepth_Token As String = "<<POINT.HoleDepth>>"

    'Point fields required for 3D Graphics
    'PointDateTime may be optionally included as a point field (set in code by gHole_GetPointByDateTime rather than required)
    Public Const gs_PointFieldsRequired As String = gs_Field_HoleDepth & gs_Delim_FieldNames & gs_Field_Elev & gs_Delim_FieldNames & gs_Field_North & gs_Delim_FieldNames & gs_Field_East & gs_Delim_FieldNames & gs_Field_Plunge

    'Fields in PROPATTR table. Other field names in Constants are name values for their Matrix rows
    Public Const gs_Field_WaterUW = "Water_Unit_Wt"
    Public Const gs_Field_CoeffConsol = "Coeff_of_Consol_Factor"
    Public Const gs_Field_InitialStation = "Initial_Station"
    Public Const gs_Field_SuppressAlignment = "Do_not_display_on_Site_Maps"
    Public Const gs_Field_Line_Thickness_in_inches = "Line_Thickness_in_inches"
    Public Const gs_Field_Alignment_Line_Type = "Alignment_Line_Type"
    Public Const gs_Field_Alignment_Line_Thickness = "Alignment_Line_Thickness"
    Public Const gs_Field_Alignment_Line_Color = "Alignment_Line_Color"
    Public Const gs_Field_Z1_Description = "Z1_Description"
    Public Const gs_Field_Z1_Line_Type = "Z1_Line_Type"
    Public Const gs_Field_Z1_Line_Thickness = "Z1_Line_Thickness"
    Public Const gs_Field_Z1_Line_Color = "Z1_Line_Color"

    Public Const gs_Field_Station = "Station"

    ''' <summary>
    ''' Has a space, unlike gs_Field_PrintOrder ("PrintOrder"); the two values are not
    ''' interchangeable.
    ''' </summary>
    Public Const gs_Field_Print_Order = "Print Order"

    Public Const gs_Field_ProjectUniqueID As String = "gINTProjectUniqueID"
    ''' <summary>
    ''' Differs from gs_Field_ProjectUniqueID by the missing prefix; the two name different columns
    ''' and are not interchangeable.
    ''' </summary>
    Public Const gs_Field_Upsize_ProjectUniqueID As String = "ProjectUniqueID"
    Public Const gs_Field_PropTables_ProjectID As String = "ProjectID"

    Public Const gs_Field_ProjID As String = "gINTProjectID"
    Public Const gs_Field_ProjID_Brackets As String = "[" & gs_Field_ProjID & "]"

    Public Const gs_Field_UserProjID_Alias As String = "gINTUserProjIDAlias"

    Public Const gs_Field_ProjectDescription As String = "gINTProjectDescription"

    ''' <summary>
    ''' Joined with gs_Delim_Fields, not with gs_Delim_FieldNames as the gs_KeySet_ values are, so
    ''' it must be split with gs_Delim_Fields. It holds ten names and ends with gs_Field_ProjID.
    ''' </summary>
    Public Const gs_KeysetFieldNamesAll As String = gs_Field_Point & gs_Delim_Fields & gs_Field_Depth & gs_Delim_Fields & gs_Field_Reading & gs_Delim_Fields & gs_Field_DateTime & gs_Delim_Fields & gs_Field_ItemKey & gs_Delim_Fields & gs_Field_ItemKey2 & gs_Delim_Fields & gs_Field_ElapsedTime & gs_Delim_Fields & gs_Field_AlignID & gs_Delim_Fields & gs_Field_GintSequence & gs_Delim_Fields & gs_Field_ProjID

    Public Const gs_UserProjID_Point_Output_Sep As String = ":"

    'End Other databases.
    'gtbl_BASEDATA table names.
    Public Const gs_Zipped As String = "gINT_Compressed"
    Public Const gs_Zipped_WB As String = "gINT_CompressWB"
    Public Const gs_Zipped_UF As String = "gINT_CompressUF" 'Used in gVal for BNF_Define... For now.

    Public Const gs_DefaultValueCopy As String = "<<Copy previous record>>"

    'Used for pre-process field rules to indicate field is within the transaction being evaluated
    Public Const gi_IncExc_None As Short = 0
    ''' <summary>
    ''' Both (3) equals First Or Last (1 Or 2), so the four values behave as two bit flags.
    ''' </summary>
    Public Const gi_IncExc_First As Short = 1
    Public Const gi_IncExc_Last As Short = 2
    Public Const gi_IncExc_Both As Short = 3

    Public Const gi_TRNS_BEGIN As Short = 1
    Public Const gi_TRNS_ROLLBACK As Short = 2
    Public Const gi_TRNS_COMMIT As Short = 3

    'Error numbers.
    Public Const gl_Err_SubscriptOutOfRange As Short = 9
    ''' <summary>
    ''' Visual Basic run-time error numbers as seen in Err.Number: 13 is Type mismatch, 53 File not
    ''' found, 438 Object doesn't support this property or method.
    ''' </summary>
    Public Const gl_Err_TypeMismatch As Short = 13
    Public Const gl_Err_FileNotFound As Short = 53
    Public Const gl_Err_MethodNotSupported As Short = 438

    'DAO Data Integrity Errors - table refers to record in another table
    Public Const gl_Err_TableExists As Short = 3010         'Table already exists
    Public Const gl_Err_ObjNotInCollection As Short = 3011  'MSysCompactError in PRJECTS table 
    Public Const gl_Err_ObjectNameDupe As Short = 3012
    Public Const gl_Err_FieldNotFound As Short = 3018       'Field not found
    Public Const gl_Err_DupeKey As Short = 3022             'Duplicate key value could not be updated
    Public Const gl_Err_DAOFileNotFound As Short = 3024
    Public Const gl_Err_InvalidPassword As Short = 3031
    Public Const gl_Err_DAOCommitWithoutBegin As Short = 3034
    Public Const gl_Err_DAOPathInvalid As Short = 3044
    Public Const gl_Err_DAOFileInUse As Short = 3045
    Public Const gl_Err_DAOCantOpenCorrupted As Short = 3049
    Public Const gl_Err_DAOCantLockFile As Short = 3050
    Public Const gl_Err_DAOCantOpenForWrite As Short = 3051

    Public Const gl_Err_DataHasChanged As Short = 3197      'The data has changed; operation stopped.
    Public Const gl_Err_NoParentRecord As Short = 3201   'Database has parent-child relationship with another table - Can't delete this record.
    Public Const gl_Err_NotInCollection As Short = 3265     'DMS table records
    Public Const gl_Err_DAOPropNotFound As Short = 3270     'Property not found in collection
    Public Const gl_Err_NullNotAllowed As Short = 3314
    Public Const gl_Err_CantBeZeroLen As Short = 3315
    Public Const gl_Err_DAOAlreadyOpened As Short = 3356 'Database already opened by you
    Public Const gl_Err_DupeCascade As Short = 3399
    Public Const gl_Err_DataTypeConversion As Short = 3421

    Public Const gl_Err_TooFewParameters As Short = 3061
    Public Const gl_Err_CantFindTable As Short = 3078
    Public Const gl_Err_QueryTooComplex As Short = 3360
    Public Const gl_Err_InvalidDBFormat As Short = 3343
    Public Const gl_Err_DAOMustRepair As Short = 3428 'Database requires repair. - When index is needed will refer to gtbl_basedata as the table in error.

    Public Const gl_Err_DAOFieldNotUpdatable As Short = 3164
    Public Const gl_Err_ODBC_CallFailed As Short = 3146
    ''' <summary>
    ''' SQL Server error numbers: 2601 is a duplicate key in a unique index and 547 a constraint
    ''' conflict. They are the ODBC counterparts of gl_Err_DupeKey and gl_Err_NoParentRecord.
    ''' </summary>
    Public Const gl_Err_ODBC_DupeKey As Short = 2601
    Public Const gl_Err_ODBC_NoParentRecord As Short = 547
    'End Data Integrity Errors

    'Logging Constants
    Public Const gs_DebugFileName = "gintlog_transmit_to_gint_product_tsg.txt"
    Public Const gs_DebugLiceseFileName = "gintliclog_transmit_to_gint_product_tsg.txt"

    'Record Menu constants.        (The description of the direction in the arrow button on the Record Navigation Menu).
    Public Const gi_Tlb_Up As Short = 0
    Public Const gi_Tlb_Down As Short = 1
    Public Const gi_Dir_Left As Short = 0
    Public Const gi_Dir_Right As Short = 1

    'Color Constants. '(General colors for structures. Currently Font only)
    Public Const gl_Color_ItemRequired As Integer = 8454143        'MinYellow 8454143  'Pastel Yellow ' (This is the generic, default value for a required item).
    'some additional colors in gLbl for setup tables
    Public Const gl_Color_ItemLocked As Integer = 12698049  'RGB(193, 193, 193)
    ''' <summary>
    ''' Colours here are Windows RGB integers, R + 256*G + 65536*B. For example, RGB(193, 193, 193)
    ''' = 193 * 65793 = 12698049, the locked colour above. gl_Color_ItemRequired holds the same
    ''' value as gl_Color_Required.
    ''' </summary>
    Public Const gl_Color_MessageBackground As Integer = 16383674   ' Use for msg box background color.

    'Set PAGE TYPE mode. (set it so that You will get a New, saved, Unsaved, or other variety of page).
    Public Const gi_Page_New As Short = 0 'new page
    ''' <summary>
    ''' Values 6 and 9 are not assigned in this series, and ai_Page_NewBlk takes 8. A new mode needs
    ''' a number not already listed.
    ''' </summary>
    Public Const gi_Page_Get As Short = 1 'Existing page retrieved from binary data
    Public Const gi_Page_Save As Short = 2 'Save Existing page - replaces current binary data in Table.
    Public Const gi_Page_Restore As Short = 3 'Return Page to the last saved version of it.
    Public Const gi_Page_Update As Short = 4 'Save current changes to page, and don't let them restore the old page.
    Public Const gi_Page_RecentPage As Short = 5 '(Saves page to HD for recent file ltb).
    Public Const gi_Page_SaveAs As Short = 7 '(Like save existing page only for a new name or description).
    Public Const ai_Page_NewBlk As Short = 8
    Public Const gi_Page_MergeTable As Short = 10   '(Table that details project to place into current drawing). 

    Public Const gi_PrnMth_ToScale As Short = 0
    Public Const gi_PrnMth_FitToPage As Short = 1

    'Scale method for take widths and create widths to be used to reduce or stretch them as needed.
    Public Const gi_Scale_Arith As Short = 0
    Public Const gi_Scale_Log As Short = 1 'Logarithmic
    ''' <summary>
    ''' Square root compresses large counts: 100 records scale to 10 and 10000 records to 100.
    ''' </summary>
    Public Const gi_Scale_Sqr As Short = 2  'Square Root. (To scale to the number of records in table - So slope is viewable).

    'gtbl_Pages.Types.
    Public Const gi_Tbl_Page As Short = 1
    Public Const gi_Tbl_Layer As Short = 2
    Public Const gi_Tbl_Entity As Short = 3
    'Paste buffer table 
    Public Const gi_Tbl_PasteBuff As Short = 4

    'List separators
    Public Const gs_List_Col_Sep As String = "|"
    Public Const gs_Delim_FieldNames As String = ","
    Public Const gs_Delim_TableNames As String = ","
    Public Const gs_Delim_Fields As String = ";"

    'Expression tokens: <<Table.Field>>, as gs_PointID_HoleDepth_Token.
    Public Const gs_Expr_PrefixBracket As String = "<<"
    Public Const gs_Expr_SuffixBracket As String = ">>"
    Public Const gs_Expr_Dot As String = "."
    Public Const gs_EmptyString As String = ""
    Public Const gs_Records As String = "Records"

    'Item Format constants.
    Private Const s_Format_Left As String = "L"
    Private Const s_Format_Center As String = "C"
    Private Const s_Format_Right As String = "R"
    Private Const s_Format_Bold As String = "B"
    Private Const s_Format_ULine As String = "U"
    Private Const s_Format_Italics As String = "I"
    Private Const s_Format_CrLf As String = "CR"
    Private Const s_Format_NewLine As String = "NL"
    Private Const s_Format_Subscript As String = "SUB"
    Private Const s_Format_Superscript As String = "SUP"
    Private Const s_Format_GlueWord As String = "G"
    Private Const s_Format_Indent As String = "N"
    ''' <summary>
    ''' Public, unlike the other s_Format_ letters. "#" is also the value of gs_DateDelim.
    ''' </summary>
    Public Const s_Format_RepeatWildCard As String = "#" 'Wildcard used to repeat character as needed to fill length of autos/ table
    Private Const s_Format_DMK As String = "DMK!"
    Private Const s_Format_Overstrike As String = "OS!"
    Private Const s_Format_Tab As String = "TAB!"
    Private Const s_Format_Color As String = "CLR!"

    Public Const gs_ErrorFlag As String = "!!!"
    'Replacement for >>currentgroup<<. Each time the replaceinvalidnames function is 
    'called, the existing >>currentgroup<< is replaced with this token. After each pass 
    'through the record, can check to see if the token exists.
    'Currently, >>currentgroup<< in custom header is the only structure that will
    'have more than one if it was imported from a system file without aliascomments.
    'In addition, LayerProperties will be loaded after (and contain) all of the attached
    ' blocks.
    Public Const gs_UseCurrentGroup As String = "!Group"

    'Support files, Temporary directory file extensions.
    Public Const gs_DELIM_COL As String = vbTab

    ''' <summary>
    ''' Carries a leading dot, while the two-letter gs_EXT_ values below have none.
    ''' </summary>
    Public Const gs_EXT_GINT As String = ".g"

    Public Const gs_EXT_TEMP As String = "tm"

    Public Const gs_EXT_Backup As String = "bk"

    Public Const gs_EXT_DATATMPL As String = "dt"
    Public Const gs_EXT_DRAWING As String = "dw"
    Public Const gs_EXT_LIBRARY As String = "lb"
    Public Const gs_EXT_PROJECT As String = "pj"
    Public Const gs_EXT_SCRIPT As String = "sc"
    Public Const gs_EXT_SHARED As String = "sh"  'shared text layer for gInt in TransmittalPackaging
    Public Const gs_EXT_SYSTEM As String = "sy"
    Public Const gs_EXT_CORRESPONDENCE_IMPORT As String = "ci"
    Public Const gs_EXT_CORRESPONDENCE_EXPORT As String = "cx"

    Public Const gs_EXT_CSV = ".csv"
    Public Const gs_EXT_AGS = ".ags"
    Public Const gs_Ext_DXF = ".dxf"
    Public Const gs_Ext_DGN = ".dgn"
    ''' <summary>
    ''' Path.GetExtension returns ".dgn" for "a.i.dgn", so matching this needs an ends-with test on
    ''' the full file name. Such a name also ends with gs_Ext_DGN, so test for this one first.
    ''' </summary>
    Public Const gs_Ext_IDGN = ".i.dgn"
    Public Const gs_Ext_TXT = ".txt"
    Public Const gs_EXT_DAT = ".dat"
    Public Const gs_EXT_GEO5TerrainSurface As String = ".gi1"
    Public Const gs_EXT_KML As String = ".kml"
    Public Const gs_EXT_PGF As String = ".pgf"
    Public Const gs_EXT_XML = ".xml"
    ''' <summary>
    ''' Same ".dat" as gs_EXT_DAT, so the extension alone cannot tell these two formats apart.
    ''' </summary>
    Public Const gs_EXT_LogPlot = ".dat"
    Public Const gs_EXT_XBase = ".dbf"
    Public Const gs_EXT_DataLink = ".gdl"
    Public Const gs_EXT_Excel = ".xls"
    Public Const gs_EXT_Access = ".mdb"
    Public Const gs_EXT_ZIP = ".zip"
    Public Const gs_EXT_EXE = ".exe"

    Public Const gs_Ext_BMP = ".bmp" 'Styles.
    Public Const gs_Ext_JPG = ".jpg"
    Public Const gs_Ext_PCX = ".pcx"
    Public Const gs_Ext_PNG = ".png"
    Public Const gs_Ext_PPM = ".ppm"
    Public Const gs_Ext_TGA = ".tga"
    Public Const gs_Ext_TIF = ".tif"

    Public Const gs_Ext_PDF As String = ".pdf"
    Public Const gs_Ext_ProcessLog As String = ".log"

    'Setup files.
    Public Const gs_File_Setup As String = "setup.gsh"
    Public Const gs_File_SetupToConvert As String = "setup to be converted.gsh"

    'Return value from wait function or modebutton click.
    Public Const gs_Mesg_CancelApp = "!"

    'Databank flags and names.
    Public Const gs_PropName_AllowZeroLength As String = "AllowZeroLength"
    ''' <summary>
    ''' AllowZeroLength, DefaultValue, OrdinalPosition and Required are DAO's built-in Field
    ''' property names and must keep that exact spelling. The gint-prefixed names are the program's
    ''' own properties.
    ''' </summary>
    Public Const gs_PropName_BackColor As String = "gintBackColor"
    Public Const gs_PropName_BlobType As String = "gintBlobType"
    Public Const gs_PropName_Caption As String = "gintCaption"
    Public Const gs_PropName_CaptionVertical As String = "gintCaptionVertical"
    Public Const gs_PropName_DefaultExpr As String = "gintDefaultExpr"
    Public Const gs_PropName_DefaultValue As String = "DefaultValue"
    Public Const gs_PropName_Desc As String = "gintDesc"
    Public Const gs_PropName_FileRefData As String = "gintFileRefData"
    Public Const gs_PropName_Flags As String = "gintFlags"
    Public Const gs_PropName_GintDate As String = "gintDate"
    Public Const gs_PropName_Lookup As String = "gintLookup"
    Public Const gs_PropName_LookupFilter As String = "gintLookupFilter"
    Public Const gs_PropName_OrdinalPosition As String = "OrdinalPosition" 'Base dao property. Stores order fields were added.
    Public Const gs_PropName_Required As String = "Required" 'Base dao property. Realized something was not required.
    Public Const gs_PropName_Rules As String = "gintRules"
    Public Const gs_PropName_Units As String = "gintUnits"
    ''' <summary>
    ''' Width in twips, 1440 to the inch, so 2880 is a two-inch column.
    ''' </summary>
    Public Const gs_PropName_ViewWidth As String = "gintViewWidTwips"

    Public Const gs_PropName_ColHeadingLines As String = "gintColHeadingLines" 'Character array containing up to 10 lines of text.
    Public Const gs_PropName_DisplayPs As String = "gintDisplayPs"
    Public Const gs_PropName_GintRulesPreProc As String = "gintRulesPreProc"
    Public Const gs_PropName_GintRulesProc As String = "gintGintRulesProc"
    Public Const gs_PropName_GroupName As String = "gintGroupName"
    Public Const gs_PropName_GroupParent As String = "gintGroupParent"
    Public Const gs_PropName_HelpText As String = "gintHelpText"
    Public Const gs_PropName_LookupKeyHide As String = "gintLookupKeyHide"
    Public Const gs_PropName_LookupFieldCount As String = "gintLookupFieldCount" ' How many fields created after point field.
    Public Const gs_PropName_NoDisplay As String = "gintNoDisplay"
    Public Const gs_PropName_PointCategory As String = "gintPointCategory"
    Public Const gs_PropName_PostProc As String = "gintPostProc"
    Public Const gs_PropName_PreviewReport As String = "gintPreviewReport"
    Public Const gs_PropName_SourceName As String = "gintSourceName"
    Public Const gs_PropName_SplitScreenChild As String = "gintSplitScreenChild"
    Public Const gs_PropName_TablePreviewOnly As String = "gintTablePreviewOnly"
    Public Const gs_PropName_ViewRowHtTwips As String = "gintViewRowHtTwips"
    Public Const gs_PropName_KeyIsCounter As String = "gintKeyIsCounter"

    Public Const gs_PropName_KeepDataInClone As String = "gintKeepDataInClone"

    Public Const gs_PropName_ShowAllParentKeys As String = "gintShowAllParentKeys"
    Public Const gs_PropName_AutoCreateImport As String = "gintAutoCreateImport"
    Public Const gs_PropName_AutoCreateInput As String = "gintAutoCreateInput"

    Public Const gs_PropName_SystemTable As String = "gintSystemTable"

    Public Const gs_PropName_EditEntireTable As String = "gintEditEntireTable"

    Public Const gs_PropName_SplitterPosition As String = "gintSplitterPosition"

    'End Table Level Properties in data tables in base directory. 
    Public Const gi_TablePropStatus As Short = 6

    Public Const gs_PropName_GintVersion As String = "GintVersion"
    Public Const gs_PropName_Checksum As String = "Checksum"
    Public Const gs_Propname_Checksum2 As String = "Checksum2"
    Public Const gs_PropName_CheckAuxSum As String = "CheckAuxSum"
    Public Const gs_PropName_ContactInfo As String = "ContactInfo"
    Public Const gs_PropName_ValidationRulesRemoved As String = "ValRulesRemoved"
    Public Const gs_PropName_GroupSequence As String = "gintGroupSequence"
    Public Const gs_PropName_SurfacesPresent As String = "gintSurfacesPresent" 'Surface Tables exist in drawing database.
    Public Const gs_PropName_FenceDrapesPresent As String = "gintFenceDrapesPresent"
    Public Const gs_PropName_GDIReport As String = "gintGDIReport"      'report used to edit GID, from setup params

    Public Const gs_PropName_Enterprise_ProjectID As String = "gintEnterpriseProjectID"
    Public Const gs_PropName_Enterprise_Server As String = "gintEnterpriseServer"
    Public Const gs_PropName_Enterprise_UpsizeDate As String = "gintEnterpriseUpsizeDate"
    Public Const gs_PropName_Enterprise_Database As String = "gintEnterpriseDB"
    Public Const gs_PropName_UserFileVersion As String = "gintUserFileVersion"
    'End System Data Table properties.

    'File properties array.
    Public Const gl_FileProps As Short = 0

    'Library / Project structure navigation combo constants.
    Public Const gi_CboType_None As Short = -1
    Public Const gi_CboType_Library As Short = 0
    Public Const gi_CboType_Project As Short = 1

    'Fill direction constants.
    Public Const gi_Dir_X As Short = 0
    Public Const gi_Dir_Y As Short = 1

    'File images
    Public Const gs_FileImage_LAB = "LAB"
    Public Const gs_FileImage_DWG = "DWG"
    Public Const gs_FileImage_WRK = "WRK"
    Public Const gs_FileImage_SETUP = "SUP"
    Public Const gs_FileImage_GDL = "GDL"
    Public Const gs_FileImage_LIBRARY = "LIBRARY"
    Public Const gs_FileImage_Alignment = "ALIGNMENT"
    Public Const gs_FileImage_Orientation = "ORIENTATION"

    Public Const gi_ScrollButton_Right100 As Short = 0
    Public Const gi_ScrollButton_Left100 As Short = 1
    Public Const gi_ScrollButton_Down100 As Short = 2
    Public Const gi_ScrollButton_Up100 As Short = 3

    'Ctrls used in Reset procedure. Also used to set help button context for reset.
    Public Const gi_RST_PAGE As Short = 0
    Public Const gi_RST_LAYER As Short = 1
    Public Const gi_RST_PROJECT As Short = 2
    Public Const gi_RST_POINTFILTER As Short = 3

    Public Const gi_Aln_Default As Short = -1

    ''' <summary>
    ''' Each code is gs_Expr_PrefixBracket, then a letter from the private s_Format_ constants
    ''' above, then gs_Expr_SuffixBracket. Text already written with an old letter would no longer
    ''' match if a letter here changes.
    ''' </summary>
    Public Const gs_Code_Left As String = gs_Expr_PrefixBracket & s_Format_Left & gs_Expr_SuffixBracket
    Public Const gs_Code_Center As String = gs_Expr_PrefixBracket & s_Format_Center & gs_Expr_SuffixBracket
    Public Const gs_Code_Right As String = gs_Expr_PrefixBracket & s_Format_Right & gs_Expr_SuffixBracket

    Public Const gs_Code_Bold As String = gs_Expr_PrefixBracket & s_Format_Bold & gs_Expr_SuffixBracket
    Public Const gs_Code_ULine As String = gs_Expr_PrefixBracket & s_Format_ULine & gs_Expr_SuffixBracket
    Public Const gs_Code_Italics As String = gs_Expr_PrefixBracket & s_Format_Italics & gs_Expr_SuffixBracket

    Public Const gs_Code_CrLf As String = gs_Expr_PrefixBracket & s_Format_CrLf & gs_Expr_SuffixBracket

    Public Const gs_Code_NewLine As String = gs_Expr_PrefixBracket & s_Format_NewLine & gs_Expr_SuffixBracket

    Public Const gs_Code_Subscript As String = gs_Expr_PrefixBracket & s_Format_Subscript & gs_Expr_SuffixBracket
    Public Const gs_Code_Superscript As String = gs_Expr_PrefixBracket & s_Format_Superscript & gs_Expr_SuffixBracket

    Public Const gs_Code_GlueWord As String = gs_Expr_PrefixBracket & s_Format_GlueWord & gs_Expr_SuffixBracket

    Public Const gs_Code_Indent As String = gs_Expr_PrefixBracket & s_Format_Indent & gs_Expr_SuffixBracket

    Public Const gs_Code_RepeatWildCard As String = gs_Expr_PrefixBracket & s_Format_RepeatWildCard & gs_Expr_SuffixBracket

    ''' <summary>
    ''' Unlike the gs_Code_ constants, these aliases end at the "!" with no gs_Expr_SuffixBracket,
    ''' so text built from them has to close the bracket itself.
    ''' </summary>
    Public Const gs_Alias_DMK As String = gs_Expr_PrefixBracket & s_Format_DMK
    Public Const gs_Alias_Overstrike As String = gs_Expr_PrefixBracket & s_Format_Overstrike
    Public Const gs_Alias_TAB As String = gs_Expr_PrefixBracket & s_Format_Tab
    Public Const gs_Alias_Color As String = gs_Expr_PrefixBracket & s_Format_Color
    'End Item Formats.

    Public Const gi_MaxTransactions As Short = 100

    'Page Numbers for the buttons. See gmnu.table_page in base directory.
    Public Const gi_MenuMain_Preview_GID_ScriptMode As Short = 14
    Public Const gi_MenuMain_NoRecords_FenceDrapes As Short = 166
    Public Const gi_MenuMain_LibTblDsgn_NoTables As Short = 161
    Public Const gi_MenuMain_PrjTblDsgnNoData As Short = 132
    Public Const gi_MenuMain_Output_NoReports As Short = 145
    Public Const gi_MenuMain_NoRecords As Short = 156
    Public Const gi_MenuMain_NoRecords_SitemapReports As Short = 158
    Public Const gi_MenuMain_NoRecords_GIDwBlocks As Short = 163
    Public Const gi_MenuMain_Hatches_NoReports As Short = 160
    Public Const gi_MenuMain_CompSymb_NoRecords As Short = 164

    Public Const gi_MenuMain_InputPrjNoPrj As Short = 2003
    Public Const gi_MenuMain_ProjManager As Short = 148

    Public Const gi_MenuMain_InputGDI As Short = 159

    'Page Name for SITEMAP in gtbl_PageTypes
    Public Const gs_SiteMapPageName As String = "SITEMAP"

    'Report format
    Public Const gi_Rpt_None As Short = -1
    Public Const gi_Rpt_Vert As Short = 0
    Public Const gi_Rpt_Horz As Short = 1
    Public Const gi_Rpt_Horz_NS As Short = 2
    Public Const gi_Rpt_Horz_NS_Cont As Short = 3


    'Character set (valid characters) for tokens
    Public Const gi_CharSet_InternalSpaces As Short = 1
    Public Const gi_CharSet_VBName As Short = 8
    'Current gint table
    'Chars allowed by Access (Name must begin with a letter or underscore character in VBA)
    Public Const gi_CharSet_Name_DAO As Short = 256 'Can't begin with numbers.
    Public Const gi_CharSet_Name_TableDotField As Short = 257
    Public Const gi_CharSet_Name_Page As Short = 258 'Can not include "."
    ''' <summary>
    ''' Same value 258 as gi_CharSet_Name_Page, so a Select Case on the character set cannot tell
    ''' these two apart.
    ''' </summary>
    Public Const gi_Charset_TextKey As Short = 258
    'Additional characters allowed, generally for named entities
    Public Const gs_NameCharsAddl As String = "~@#$%^&*()-_=+{}\;:<>/?'[]." 'NOTE: VBname chars also allowed
    Public Const gs_NameCharsAddlDAO As String = "~@#$%^&*()-_=+{}\;:<>/?|" 'NOTE: DAO name chars also allowed
    ''' <summary>
    ''' Comma and pipe are barred in text keys; | is also the value of gs_List_Col_Sep.
    ''' </summary>
    Public Const gs_TextKeyNotAllowedChar As String = ",|"

    ''' <summary>
    ''' Jet SQL writes a date literal between two # characters.
    ''' </summary>
    Public Const gs_DateDelim As String = "#"

    Public Const gs_Err_ReadOnly = "(/)" 'moved from gstr.public const to help break reference loop

    'gtbl_GraphSets.GroupAs - graph group settings
    Public Const gi_GraphSets_Each As Short = 0
    Public Const gi_GraphSets_SepSets As Short = 1
    Public Const gi_GraphSets_All As Short = 2
    Public Const gi_GraphSets_Points As Short = 3

    Public Const gs_ListCodeNegativeOneGCA As String = "#-1;"
    ''' <summary>
    ''' -32768 is Short.MinValue, the lowest value a Short can hold. Each text code is "#" &amp;
    ''' value &amp; ";", matching its numeric pair below.
    ''' </summary>
    Public Const gs_ListCodeNegativeOneFlex As String = "#-32768;"

    Public Const gl_ListCodeValNegativeOneGCA As Short = -1
    Public Const gl_ListCodeValNegativeOneFlex As Short = -32768

    Public Const gi_Sent_Open As Short = 0
    Public Const gi_Sent_Close As Short = 1
    Public Const gi_Sent_Random As Short = 2
    Public Const gi_Sent_Query As Short = 3

    'Upsize constants.
    Public Const gs_PropName_PointIDDisplay As String = "gintPointIDDisplay"
    Public Const gs_PropName_ImodelPointIDDisplay As String = "gintImodelDisplay"

    'Plaxis 3D import constant.
    Public Const gs_PropName_Plaxis3DDisplay As String = "gintPlaxis3DDisplay"

    Public Const gi_Lic_Cache_Interval As Short = 1
    Public Const gi_IndexKeysMax As Short = 10 'Was gLibrary snTbl.

    Public Const gi_FieldType_Counter As Short = 24 'Used in here and gcls_Table_Base.

    'KeySets moved to gLib.Const.w/support for external tables in gVal
    Public Const gs_KeySet_Prj As String = gs_EmptyString
    Public Const gs_KeySet_Pt As String = gs_Field_Point
    ''' <summary>
    ''' For example, "PointID" &amp; gs_Delim_FieldNames &amp; "Depth". Field order is part of the
    ''' value, so a text compare of two key sets depends on it.
    ''' </summary>
    Public Const gs_KeySet_PtDph As String = gs_Field_Point & gs_Delim_FieldNames & gs_Field_Depth
    Public Const gs_KeySet_PtDphRdg As String = gs_Field_Point & gs_Delim_FieldNames & gs_Field_Depth & gs_Delim_FieldNames & gs_Field_Reading
    Public Const gs_KeySet_PtDT As String = gs_Field_Point & gs_Delim_FieldNames & gs_Field_DateTime
    ''' <summary>
    ''' Same delimiter as the gs_KeySet_ values, so it splits them back into field names.
    ''' </summary>
    Public Const gs_KeyDelim = gs_Delim_FieldNames
    Public Const gs_KeySet_None = "None"
    Public Const gs_KeySet_ExternalData As String = "XData" 'key name for the external data base

    'Index names defined in these db's not listed in the TBLSINDEXES table
    Public Const gs_Index_gINT As String = "GINTINDEX"
    Public Const gs_Index_Primary As String = "Primary"
    Public Const gs_Index_LayerID As String = "LayerID"
    Public Const gs_Index_PageTypeAndName As String = "TypeAndName"
    Public Const gs_Index_Project_UniqueID As String = "gINTProject_UID"
    Public Const gs_Index_ProjectID As String = "gINTProjectID_IX"

    'added for proper sorting of field properties at file import, transmittal export
    Public Const gs_SortKeyPrefixStart As String = vbTab 'otherwise checkprecedence takes ObjectPorps/Value into account.
    ''' <summary>
    ''' The trailing space is part of the value, e.g. "Column " &amp; 3 gives "Column 3".
    ''' </summary>
    Public Const gs_DataField_Column As String = "Column " 'at transmittal export/import

    Public Const gl_Err_Module As Decimal = -2147220504
End Module
End Namespace
