' Declares the contract between the host program and rules code: properties that expose the
' current project database, batch and startup state, folder paths and helper objects, and methods
' for dialogs, alignment and surface coordinates, area tests and table lookups. Nested enums
' supply the argument and error codes these members take or raise, plus the numeric command IDs.
' Success, ProcedureName and ErrorMessage are the only read-write properties; every other property
' is either ReadOnly or WriteOnly. PointInsideAreaInit hands back an area index by reference, and
' PointInsideArea takes an index of the same type with the same default of 0.
Imports System.Runtime.InteropServices
Imports DAO
Namespace Interfaces
''' <summary>
''' A dual interface lets COM clients bind either early through the vtable or late through
''' IDispatch, so reordering members or changing signatures breaks clients already compiled against
''' this layout.
''' </summary>
<InterfaceType(ComInterfaceType.InterfaceIsDual)>
Public Interface IGintRulesData

    ''' <summary>
    ''' As the Default member, this lets a caller index the object directly with a property name
    ''' string instead of naming the property.
    ''' </summary>
    Default ReadOnly Property ActiveDirPropertyByName(psPropertyName As String) As String
    ''' <summary>
    ''' Takes grActiveDirProps, whose members carry implicit values 0 to 10, so an integer in that
    ''' range can be cast to the enum.
    ''' </summary>
    ReadOnly Property ActiveDirPropertyByNumber(piPropertyNumber As grActiveDirProps) As String
    ReadOnly Property BatchModeType As grBatchModeType
    ReadOnly Property BatchMode As Boolean
    ''' <summary>
    ''' Callers can set this flag but cannot read it back through the interface; the same holds for
    ''' Owner, CancelChanges and ExternalLaunchWindowHandle.
    ''' </summary>
    WriteOnly Property CancelCommand As Boolean
    ReadOnly Property CurrentApplication As Short
    ''' <summary>
    ''' Returns a Short; the largest value in gINTCommandIDs is 1212, so any command ID converts to
    ''' and from this type without overflow.
    ''' </summary>
    ReadOnly Property CurrentCommand As Short
    ''' <summary>
    ''' Returns a DAO.Database, so callers need the DAO library referenced to use the result.
    ''' </summary>
    ReadOnly Property CurrentProject As DAO.Database
    ReadOnly Property EnterpriseCurrPrjID As Integer
    ''' <summary>
    ''' This is a parameterized read-only property, not a method, yet it takes two strings and
    ''' returns a Boolean.
    ''' </summary>
    ReadOnly Property EnterpriseDB(psProjectIDField As String, psProjectDescField As String) As Boolean
    ReadOnly Property FieldCaption(psTableName As String, psFieldName As String) As String
    ReadOnly Property FolderPath(piPathIndex As gINTFolderPath) As String
    ReadOnly Property GintConfig As IGintConfig
    ReadOnly Property GoogleEarth As IGoogleEarth
    ReadOnly Property GridData As IGridData
    WriteOnly Property Owner As String
    ''' <summary>
    ''' plAreaIndex defaults to 0, the same default that PointInsideAreaInit uses for its
    ''' by-reference index.
    ''' </summary>
    ReadOnly Property PointInsideArea(pdPointX As Double, pdPointY As Double, Optional plAreaIndex As Integer = 0) As Boolean
    ReadOnly Property SoilClass As ISoilClass
    Property Success As Boolean
    ReadOnly Property Startup As Boolean
    Property ProcedureName As String
    ''' <summary>
    ''' Returns a late-bound Object, so the caller must cast it or use late binding to reach its
    ''' members.
    ''' </summary>
    ReadOnly Property PersistentDLL(psDLLName As String, psDLLClassName As String) As Object
    Property ErrorMessage As String
    ''' <summary>
    ''' The grSurfaceErrors enum below lists the two codes named for this kind of lookup: an unknown
    ''' surface and an XY point outside the surface.
    ''' </summary>
    ReadOnly Property SurfaceZValueFromXY(psSurfaceName As String, pdX As Double, pdY As Double) As Double
    ReadOnly Property TableCaption(psTableName As String) As String
    ReadOnly Property Zones As IZones
    WriteOnly Property CancelChanges As Boolean
    ReadOnly Property SavePendingBeforeCommand As Boolean
    ''' <summary>
    ''' The handle is typed Integer, so it holds a 32-bit value.
    ''' </summary>
    WriteOnly Property ExternalLaunchWindowHandle As Integer

    ''' <summary>
    ''' The outputs come back through the ByRef pdNorth and pdEast arguments; the codes in
    ''' grAlignmentErrors carry names for a missing table, an unknown alignment, missing coordinates
    ''' and a point outside the alignment.
    ''' </summary>
    Sub AlignmentCoorFromStaOff(psAlignmentName As String, pdStation As Double, pdOffset As Double, ByRef pdNorth As Double, ByRef pdEast As Double)
    ''' <summary>
    ''' This is the reverse of AlignmentCoorFromStaOff: north and east go in, and station and offset
    ''' come back by reference.
    ''' </summary>
    Sub AlignmentStaOffFromCoor(psAlignmentName As String, pdNorth As Double, pdEast As Double, ByRef pdStation As Double, ByRef pdOffset As Double)
    Sub EndProgram()
    ''' <summary>
    ''' Every argument is optional, so a bare call passes an empty command line, an empty
    ''' application and a window style of 2; grExePrgmErrors names the codes for no data, no
    ''' extension and no associated application.
    ''' </summary>
    Sub ExecuteProgram(Optional psCommandLine As String = "", Optional psApplication As String = "", Optional piWindowStyle As Short = 2)
    ''' <summary>
    ''' plFlags takes FileFlags bits combined with Or, and piAction chooses between open and save;
    ''' the selection comes back in the ByRef string and the Boolean result is separate from it.
    ''' </summary>
    Function FileDialogFnB(psDialogTitle As String, psFilter As String, psDftExtension As String, psInitFolder As String, psFileSpec As String, plFlags As FileFlags, piAction As gINTFileAction, ByRef psFilesSelectedList As String) As Boolean
    ''' <summary>
    ''' The flags parameter uses an enum from another namespace rather than the nested FileFlags, so
    ''' a FileFlags value has to be converted before it can be passed here.
    ''' </summary>
    Function FolderDialogFnB(pvsDialogTitle As String, pvsInitFolder As String, pvsFilter As String, pvlFlags As Global.dalnoNex.Library.gINT_Constants.enFileFlags, ByRef prsFolderSelected As String) As Boolean
    ''' <summary>
    ''' All three arguments are optional, and the last is typed Object so that any object can be
    ''' passed.
    ''' </summary>
    Sub DisplayQueryResults(Optional psQuery As String = "", Optional psQueryName As String = "", Optional pobjDBorRS As Object = Nothing)
    ''' <summary>
    ''' The selected text is the return value, while cancellation is reported separately through the
    ''' ByRef pbCanceled.
    ''' </summary>
    Function PickListFnS(psListSeparator As String, psDataList As String, psFormCaption As String, psFieldCaption As String, pbMultiSelect As Boolean, ByRef pbCanceled As Boolean) As String
    ''' <summary>
    ''' The coordinate array is passed ByRef, and so is the optional area index; grAreaArrayErrors
    ''' names the shape checks involved, such as at least four vertices and a first vertex equal to
    ''' the last.
    ''' </summary>
    Sub PointInsideAreaInit(ByRef pdAreaCoorA As Double(), Optional ByRef plAreaIndex As Integer = 0)
    ''' <summary>
    ''' Only the table name is required; with psFieldName left empty the call receives "", and the
    ''' caption is returned through the optional ByRef argument.
    ''' </summary>
    Function ProjectTableFieldExistsFnB(psTableName As String, Optional psFieldName As String = "", Optional ByRef psCaption As String = "") As Boolean
    Sub RunScript(psScript As String, pbDeleteScript As Boolean)
    ''' <summary>
    ''' The value comes back as text in psValue and optionally as a number in pdValue, both by
    ''' reference, with success or failure in the Boolean result.
    ''' </summary>
    Function ProjectTableDataGetFnB(psFieldName As String, ByRef psValue As String, Optional ByRef pdValue As Double = 0) As Boolean
    ''' <summary>
    ''' Adds a library table name and a key to the ProjectTableDataGetFnB pattern, and returns its
    ''' outputs the same way.
    ''' </summary>
    Function LibraryTableDataGetFnB(psLibTable As String, psKey As String, psFieldName As String, ByRef psValue As String, Optional ByRef pdValue As Double = 0) As Boolean
    ''' <summary>
    ''' Both arrays are ByRef, so the call can fill them in place.
    ''' </summary>
    Function LookupListGetDataFnB(pvsLookupName As String, ByRef prsLookupValueV As String(), ByRef prsLookupDescriptionV As String()) As Boolean
    Sub SurfaceUnload(psSurfaceName As String)
    Function UUID() As String
    ''' <summary>
    ''' Has exactly the same signature as ReportVariableValues; grReportVarbDlgErrors names the
    ''' codes for a canceled dialog, a bad report type, a bad report name and a report with no
    ''' variables.
    ''' </summary>
    Sub ReportVariableDialog(piReportType As grReportTypes, psReportName As String, psInitialValues As String, ByRef psReportVarString As String, ByRef psMissingInitialValues As String)
    Sub ReportVariableValues(piReportType As grReportTypes, psReportName As String, psInitialValues As String, ByRef psReportVarString As String, ByRef psMissingInitialValues As String)

    ''' <summary>
    ''' Each value is a single distinct bit, so flags combine with Or without colliding; for example
    ''' cdlOFNAllowMultiselect Or cdlOFNFileMustExist gives &amp;H200 Or &amp;H1000 = &amp;H1200,
    ''' which is 4608.
    ''' </summary>
    Enum FileFlags
        ' --------------------------------------------------------------------------------
        'List of the flags for the file dialog box
        ' --------------------------------------------------------------------------------
        cdlOFNAllowMultiselect = &H200
        cdlOFNCreatePrompt = &H2000
        cdlOFNExtensionDifferent = &H400
        cdlOFNFileMustExist = &H1000
        cdlOFNHideReadOnly = &H4
        cdlOFNNoChangeDir = &H8
        cdlOFNNoReadOnlyReturn = &H8000
        cdlOFNNoValidate = &H100
        cdlOFNOverwritePrompt = &H2
        cdlOFNPathMustExist = &H800
        cdlOFNReadOnly = &H1
        cdlOFNShareAware = &H4000
        cdlOFNHelpButton = &H10
    End Enum
    ''' <summary>
    ''' Dim inside a Structure declares a Public field, so callers can read and write all three
    ''' Doubles directly.
    ''' </summary>
    Structure LatLongElevDecimalCoor
        Dim dLatitude As Double
        Dim dLongitude As Double
        Dim dElevation As Double
    End Structure
    ''' <summary>
    ''' The values do not follow declaration order: ClampToGround is 0, Relative is 1 and Absolute
    ''' is 2, so compare members by name and never by their position.
    ''' </summary>
    Enum grGoogleEarthElevationOptions
        gr_GE_ElevationAbsolute = 2
        gr_GE_ElevationClampToGround = 0
        gr_GE_ElevationRelative = 1
    End Enum
    ''' <summary>
    ''' Two values, 0 and 1; an uninitialized variable of this type therefore equals
    ''' gr_GE_ImageUnits_Fraction.
    ''' </summary>
    Enum grGoogleEarthImageUnits
        gr_GE_ImageUnits_Fraction = 0
        gr_GE_ImageUnits_Pixels = 1
    End Enum
    ''' <summary>
    ''' These values are explicit and not contiguous, ranging from 113 to 160, and are passed as
    ''' piReportType to ReportVariableDialog and ReportVariableValues.
    ''' </summary>
    Enum grReportTypes
        'Please leave these values the way they are.
        gr_ReportType_Log = 121
        gr_ReportType_Fence = 123
        gr_ReportType_Graph = 117
        gr_ReportType_Histogram = 119
        gr_ReportType_GraphicTable = 113
        gr_ReportType_TextTable = 125
        gr_ReportType_GraphicTextDoc = 115
        gr_ReportType_TextDoc = 126
        gr_ReportType_SiteMap = 160
    End Enum


#Region "ActiveDir Properties"

    ' --------------------------------------------------------------------------------
    ' Enumeration: grActiveDirProps
    ' List of the properties of Active Directory COM Objects
    ' --------------------------------------------------------------------------------
    Enum grActiveDirProps
        ''' <summary>
        ''' Members have no explicit values, so each takes its position from 0; inserting a member
        ''' shifts every later value and changes what ActiveDirPropertyByNumber receives.
        ''' </summary>
        gr_ACP_Domain                 '  0 = Full name of the domain
        gr_ACP_Computer               '  1 = Full name of the computer
        gr_ACP_Logon_Name             '  2 = New user logon name
        gr_ACP_Title                  '  3 = The job title of the user
        gr_ACP_Department             '  4 = The department in which the user works
        gr_ACP_Company                '  5 = The name of the company for which the user works
        gr_ACP_Manager                '  6 = The manager of the object
        gr_ACP_Office                 '  7 = The office location of the user
        gr_ACP_Addr_City              '  8 = The city in which the user works
        gr_ACP_Addr_State_Province    '  9 = The province or state for which the user works
        gr_ACP_Addr_Country           ' 10 = The country for which the user works
    End Enum

#End Region

#Region "gINT Common Commands"

    ''' <summary>
    ''' The values start at 1, so 0, the default of an unassigned variable of this type, matches no
    ''' member.
    ''' </summary>
    Enum gINTFileAction
        ' --------------------------------------------------------------------------------
        ' List of the properties for the file dialog box
        ' --------------------------------------------------------------------------------
        gINT_faShowOpen = 1
        gINT_faShowSave = 2
    End Enum

    ''' <summary>
    ''' Passed to FolderPath; the values run from 0 to 5 with no gaps.
    ''' </summary>
    Enum gINTFolderPath
        ' --------------------------------------------------------------------------------
        ' List of the properties for the folder path sent to the function
        ' --------------------------------------------------------------------------------
        gINT_fpProgram = 0
        gINT_fpProjects = 1
        gINT_fpDataTemplates = 2
        gINT_fpScripts = 3
        gINT_fpDrawings = 4
        gINT_fpTemp = 5
    End Enum

#End Region

    ''' <summary>
    ''' Numbering starts at 1, so an unassigned value of 0 names no batch mode.
    ''' </summary>
    Enum grBatchModeType
        gr_BatchMode_Convert = 1
        gr_BatchMode_Import = 2
        gr_BatchMode_Recalc = 3
    End Enum


    ''' <summary>
    ''' The implicit values are NoData = 0, NoExt = 1 and NoAssocApp = 2, and each later member is
    ''' one more than the last.
    ''' </summary>
    Enum grExePrgmErrors ' NOTE: MUST BE ZERO BASED

        gr_Error_ExePrgm_NoData
        gr_Error_ExePrgm_NoExt
        gr_Error_ExePrgm_NoAssocApp
    End Enum

#Region "AlignmentErrors"

    Enum grAlignmentErrors
        ''' <summary>
        ''' Only the first value is explicit, so the rest count up by one: NoSuchAlignment is
        ''' -2147221502, NoCoordinates is -2147221501 and OutsideAlignment is -2147221500.
        ''' </summary>
        gr_Error_Alignment_NoTable = -2147221503
        gr_Error_Alignment_NoSuchAlignment
        gr_Error_Alignment_NoCoordinates
        gr_Error_Alignment_OutsideAlignment
    End Enum

#End Region

#Region "AreaArrayErrors"

    Enum grAreaArrayErrors
        ''' <summary>
        ''' The members count up by one from this value: NotDimmed is -2147221502, LBound1NE0 is
        ''' -2147221501, UBound1NE1 is -2147221500, LBound2NE0 is -2147221499, NotClosed is
        ''' -2147221498 and RegionCreateFailed is -2147221497.
        ''' </summary>
        gr_Error_AreaArray_Min4Vertices = -2147221503
        ' indicates that the area index not dimmed sufficiently
        gr_Error_AreaArray_NotDimmed
        ' indicates that the area index's LBOUND(1) <> 0
        gr_Error_AreaArray_LBound1NE0
        ' indicates that the area index's UBOUND(1) <> 1
        gr_Error_AreaArray_UBound1NE1
        ' indicates that the area index's LBOUND(2) <> 0
        gr_Error_AreaArray_LBound2NE0
        ' indicates that the area's first and last vertices are not the same
        gr_Error_AreaArray_NotClosed
        ' indicates no handle for the region
        gr_Error_AreaArray_RegionCreateFailed
    End Enum

#End Region

    '
    'purpose: report variables dialog errors
    '
#Region "ReportVarbDlgErrors"

    Enum grReportVarbDlgErrors
        ''' <summary>
        ''' This enum starts one higher than the others, so Report_Type is -2147221501, Report_Name
        ''' is -2147221500 and No_ReportVarb is -2147221499; -2147221502 is also the value of
        ''' Alignment NoSuchAlignment, AreaArray NotDimmed and Surface XYOutside, so a raw error
        ''' number only makes sense if you know which call raised it.
        ''' </summary>
        gr_Error_ReportVarbDlg_Dialog_Canceled = -2147221502
        gr_Error_ReportVarbDlg_Report_Type
        gr_Error_ReportVarbDlg_Report_Name
        gr_Error_ReportVarbDlg_No_ReportVarb
    End Enum

#End Region

#Region "Surface Errors"

    Enum grSurfaceErrors
        ''' <summary>
        ''' Both values are explicit, and they match the first two values of grAlignmentErrors and
        ''' grAreaArrayErrors.
        ''' </summary>
        gr_Error_Surface_Unknown = -2147221503
        gr_Error_Surface_XYOutside = -2147221502
    End Enum

#End Region

    ''' <summary>
    ''' The IDs are explicit and declared in an order that is not numeric, with wide gaps between
    ''' them; match a value from CurrentCommand by member name and do not assume the numbers are in
    ''' order.
    ''' </summary>
    Enum gINTCommandIDs
        gr_Cmd_ABOUT_GINT = 116

        gr_Cmd_AddField = 807

        gr_Cmd_Add_Ins_Manager = 783

        gr_Cmd_GIDContextMenuAddl = 664

        ''' <summary>
        ''' The OutExp members fill the block from 721 to 734 with no gaps, but they are declared in
        ''' a scattered order.
        ''' </summary>
        gr_Cmd_OutExpPDF = 721

        gr_Cmd_OutExpAGS = 733

        gr_Cmd_TextAlign = 311

        gr_Cmd_Arc_Distance = 316

        gr_Cmd_Area = 795

        gr_Cmd_ArrangeBlocks = 619

        gr_Cmd_POLAR_ARRAY = 52

        gr_Cmd_RECT_ARRAY = 51

        gr_Cmd_AssignGDT = 533

        gr_Cmd_PointID_AssignCoor = 786

        gr_Cmd_OutExpDXF = 723

        gr_Cmd_BarChartVsDepth = 1209

        gr_Cmd_DataImportDBBatch = 693

        gr_Cmd_BatchLoadBitmaps = 631

        gr_Cmd_BMSymbol = 537

        gr_Cmd_BMPDepth = 779

        gr_Cmd_BlockList = 601

        gr_Cmd_Bold = 573

        gr_Cmd_BOUNDING_RECT = 29


        gr_Cmd_BREAK = 70

        gr_Cmd_BuildAssocText = 687

        ''' <summary>
        ''' The Build variants 737 to 743, together with 781, are separate IDs from the matching
        ''' Column commands at 686 to 704 and 780.
        ''' </summary>
        gr_Cmd_Column_BarChartVsDepthBuild = 743

        gr_Cmd_Column_BMPDepthBuild = 781

        gr_Cmd_Column_DGDepthBuild = 740

        gr_Cmd_Column_GraphicColumnBuild = 738

        gr_Cmd_Column_LinesWithDepthBuild = 741

        gr_Cmd_Column_Plot_vs_DepthBuild = 742

        gr_Cmd_Column_DepthTextBuild = 737

        gr_Cmd_Column_Vert_ScaleBuild = 739


        gr_Cmd_BuildGDTFromDataBases = 593

        gr_Cmd_BuildGDTFromReports = 524

        gr_Cmd_UNDOAll = 77

        gr_Cmd_Align_Center = 302

        gr_Cmd_ChangeFont = 627

        gr_Cmd_ChangeLib = 710

        gr_Cmd_ChangeXY = 201

        gr_Cmd_AGSChecker = 762

        gr_Cmd_gINTUpdate = 771

        ''' <summary>
        ''' The four circle commands take the consecutive values 30 to 33.
        ''' </summary>
        gr_Cmd_CIRCLE_3PTS = 30

        gr_Cmd_CIRCLE_CNT_CRC = 31

        gr_Cmd_CIRCLE_DIA_PTS = 32

        gr_Cmd_CIRCLE_ARC = 33

        ''' <summary>
        ''' Each clone direction has its own ID, and the values are spread out (394, 400, 503, 507,
        ''' 508, 509, 571, 835), so none can be derived from another.
        ''' </summary>
        gr_Cmd_ClonePJFromDT = 507

        gr_Cmd_CloneDTFromDT = 509

        gr_Cmd_ClonePJFromCurr = 394

        gr_Cmd_CloneDTFromCurr = 400

        gr_Cmd_ClonePJFromPJ = 503

        gr_Cmd_CloneDTFromPJ = 508

        gr_Cmd_CLOSEPL = 301


        gr_Cmd_ExitFenceSpec = 557

        gr_Cmd_Column_BarChartVsDepth = 704

        gr_Cmd_Column_BMPDepth = 780

        gr_Cmd_Column_DGDepth = 690

        gr_Cmd_Column_GRAPHIC_COL = 688

        gr_Cmd_Column_LinesWithDepth = 691

        gr_Cmd_Column_Plot_vs_Depth = 702

        gr_Cmd_Column_DepthText = 686

        gr_Cmd_Column_Vert_Scale = 689

        gr_Cmd_DB_DataCombinedCharacteristics = 813

        gr_Cmd_OutExpCSV = 731

        gr_Cmd_CommandLineAlias = 635

        gr_Cmd_CompInfo = 421

        gr_Cmd_DB_CompareData = 674

        gr_Cmd_ComparePages = 628

        gr_Cmd_ConsolBlocks = 618

        gr_Cmd_ConsolidateProject = 609

        gr_Cmd_HELP_CONTENTS = 112


        gr_Cmd_BL_CONTINUE = 552

        gr_Cmd_CONTINUE = 56

        gr_Cmd_PLineToZone = 824

        gr_Cmd_ConvertToPrivateBlock = 589

        gr_Cmd_PointID_Coor_Dec = 789

        gr_Cmd_COORDINATES = 94

        gr_Cmd_COPY = 41

        gr_Cmd_ED_COPY = 512

        gr_Cmd_CopyFile = 717

        gr_Cmd_PageCopy = 562

        gr_Cmd_PropPage_Copy = 777

        gr_Cmd_PointID_Copy = 766

        gr_Cmd_COPYPROJECT = 534

        gr_Cmd_PROP_COPY = 129

        gr_Cmd_SiteMapReportMerge = 800

        gr_Cmd_COPYTOBUFF = 44

        gr_Cmd_Lookup_to_LibTbl = 633

        gr_Cmd_BLK_CREATE = 127

        gr_Cmd_CULL_ALL = 59

        gr_Cmd_CULL_BY_HALF = 58

        gr_Cmd_CULL_BY_PROX = 60


        gr_Cmd_Prop_Curr_Entity = 679

        gr_Cmd_OpenPJCurrent = 637

        gr_Cmd_ED_CUT = 511

        gr_Cmd_CUTTOBUFF = 43

        gr_Cmd_OutExpDAT = 734

        gr_Cmd_DM = 317

        gr_Cmd_DELETE = 667

        gr_Cmd_PageDeleteCurr = 663

        gr_Cmd_FileDelete = 720

        gr_Cmd_DELETE_ROWS = 668

        gr_Cmd_PrjTblDelete = 396

        gr_Cmd_DepthTextTbl = 1208

        gr_Cmd_DG = 318


        ''' <summary>
        ''' Belongs to the block from 1201 to 1212, where each of the twelve values is used once by
        ''' a member declared somewhere in this enum.
        ''' </summary>
        gr_Cmd_DGDepth = 1207

        gr_Cmd_DISTANCE = 95

        gr_Cmd_BL_Draw = 550

        gr_Cmd_DRAWING_EXTENTS = 100

        gr_Cmd_SHIFT00 = 137

        gr_Cmd_PageComboDrop = 384

        gr_Cmd_DXF_OUT = 16

        gr_Cmd_PointID_DXFExport = 792

        gr_Cmd_DXF_IN = 15

        gr_Cmd_AGSEditInExcel = 763

        gr_Cmd_AGSEditInTextEditor = 764

        gr_Cmd_BLK_Edit = 342

        gr_Cmd_ScriptEdit = 701

        gr_Cmd_ELLIPSE = 34

        gr_Cmd_EMailFiles = 770

        gr_Cmd_ENTITY_EXTENTS = 99

        gr_Cmd_ENTITY_MARKERS = 109


        gr_Cmd_PROP_ONE_ENTITY = 73

        gr_Cmd_DrawEquation = 343

        gr_Cmd_ERASE = 39

        gr_Cmd_BL_Erase = 551

        gr_Cmd_BL_ERASE_POINTS = 553

        gr_Cmd_ERASE_POINTS = 57

        gr_Cmd_ScriptExecute = 84

        gr_Cmd_ExitGint = 19

        gr_Cmd_EXITPREVIEW = 23

        gr_Cmd_EXPLODE = 53

        gr_Cmd_ExportContourData = 614

        gr_Cmd_BitmapWrite = 536

        gr_Cmd_ExportWinCoreData = 812

        gr_Cmd_ExportAGS = 615

        gr_Cmd_ExportDB = 617

        gr_Cmd_ExportPGF = 613

        gr_Cmd_ExportExcel = 638

        gr_Cmd_MultiplePageXLSExport = 673

        gr_Cmd_ExportExcelFile = 672

        gr_Cmd_ExportGeoPakCSV = 788

        gr_Cmd_ExportRockWorks = 744

        gr_Cmd_ExportText = 81

        ''' <summary>
        ''' ExportCSV (540) and OutExpCSV (731) are different IDs even though the names look alike.
        ''' </summary>
        gr_Cmd_ExportCSV = 540

        gr_Cmd_MultiplePageCSVExport = 608

        gr_Cmd_ExportXML = 775

        gr_Cmd_Extend = 314

        gr_Cmd_FieldPropsEdit = 78

        gr_Cmd_PointSortFill = 833

        gr_Cmd_Fillet = 315

        gr_Cmd_Fills_Used = 582

        gr_Cmd_FIND = 122

        gr_Cmd_FIND_NEXT = 123

        gr_Cmd_FIND_PREVIOUS = 124

        ''' <summary>
        ''' Page navigation uses 320 to 323: PagePrev 320, PageNext 321, PageFirst 322, PageLast
        ''' 323.
        ''' </summary>
        gr_Cmd_PageFirst = 322

        gr_Cmd_Indent = 451

        gr_Cmd_GIDContextMenuDwgs = 665

        gr_Cmd_License_gINTLogs = 708

        gr_Cmd_License_LogsPlus = 707

        gr_Cmd_NetUsersInfo = 677

        gr_Cmd_License_gINT = 706

        gr_Cmd_GintRulesCode = 703

        gr_Cmd_OutExpGDW = 722

        gr_Cmd_Link_Home = 675

        gr_Cmd_Link_Update = 676

        gr_Cmd_GlueWord = 597

        gr_Cmd_PointID_Goto = 790

        gr_Cmd_Zone_Goto = 825

        ''' <summary>
        ''' GRAPHIC_COL is 1202, while Column_GRAPHIC_COL is 688; these are two separate commands.
        ''' </summary>
        gr_Cmd_GRAPHIC_COL = 1202

        gr_Cmd_GDI_Launch = 808

        gr_Cmd_GRID_ON_OFF = 108

        gr_Cmd_GDI_Exit = 819

        gr_Cmd_GRID_SPACING = 107

        gr_Cmd_DB_GroupDBStructures = 817

        gr_Cmd_Table_Group_Input_Sequence = 611

        gr_Cmd_Hatch_In = 350

        gr_Cmd_HPGL_IN = 17

        gr_Cmd_Iconize_FieldText = 74

        gr_Cmd_DataImportAGS = 616

        gr_Cmd_DataImportDB = 502

        gr_Cmd_DataImportExcel = 639

        gr_Cmd_DataImportLogPlot = 778

        gr_Cmd_DataImportText = 501

        gr_Cmd_DataImportXML = 774

        gr_Cmd_Surface_Grid_Import = 810

        gr_Cmd_Surface_TIN_Import = 841

        gr_Cmd_PrjTblImportMulti = 803

        gr_Cmd_BitmapLoad = 535

        gr_Cmd_PrjTblImport = 397

        gr_Cmd_BMSymbol_Insitu = 699

        gr_Cmd_HELP_INDEX = 684

        gr_Cmd_Table_Input_Sequence = 542

        gr_Cmd_BL_INSERT_POINTS = 556

        gr_Cmd_BLK_INSERT = 128

        gr_Cmd_INSERT_POINTS = 65

        gr_Cmd_INSERT_ON_LINE = 66

        gr_Cmd_INSERT_ROWS = 662

        gr_Cmd_DMKSpec = 625

        gr_Cmd_TabSpec = 681

        gr_Cmd_ED_Macro = 521

        gr_Cmd_Italic = 575

        gr_Cmd_JoinPLines = 69

        gr_Cmd_JoinText = 527

        gr_Cmd_OutExpJPG = 724

        gr_Cmd_Prj_LabTest = 354

        gr_Cmd_Label_Line = 587

        gr_Cmd_PageLast = 323

        gr_Cmd_LastUpdateField = 543

        gr_Cmd_LAYER_PROPS = 8

        gr_Cmd_Align_Left = 698

        gr_Cmd_LicenseInfo = 636

        gr_Cmd_Line = 312

        gr_Cmd_LineSeg_Distance = 319

        gr_Cmd_LinesAtValues = 602

        gr_Cmd_LinesWithDepth = 1210

        gr_Cmd_TableList_Input = 528

        gr_Cmd_PageList = 310

        gr_Cmd_LAYER_Lock = 9

        gr_Cmd_LCase = 578

        gr_Cmd_CloneDTFromInput = 571

        gr_Cmd_Manuals = 836

        gr_Cmd_PointID_Mark_Unmark = 549

        gr_Cmd_Data_Merge_LibTbl = 585

        gr_Cmd_CmpMerge = 566

        gr_Cmd_DwgMERGELyrs = 3

        gr_Cmd_DwgMERGENoLyrs = 370

        gr_Cmd_MergeDBStructures = 816

        gr_Cmd_MergeComponentDescFields = 736

        gr_Cmd_PrjTblMerge = 522

        gr_Cmd_PrjTblMergeOther = 393

        gr_Cmd_OutExpXLS = 732

        gr_Cmd_MIRROR = 50

        gr_Cmd_MOVE = 40

        gr_Cmd_BL_Move = 558

        gr_Cmd_BL_MOVE_POINTS = 554

        gr_Cmd_MOVE_ORIGIN = 101

        gr_Cmd_MOVE_POINTS = 61

        gr_Cmd_MoveFileRename = 718

        gr_Cmd_PointID_Move = 692

        gr_Cmd_DataRecordMove = 85

        gr_Cmd_MoveTextToMidPt = 591

        gr_Cmd_SnapTextToPerp = 592

        gr_Cmd_Move_Ent_CurrLayer = 10

        gr_Cmd_Move_Rename_PROJECT = 714

        gr_Cmd_MULTIPLE_COPY = 42

        gr_Cmd_PointID_Multiple_Copy = 768

        gr_Cmd_MultiPageText = 787

        gr_Cmd_PAGE_NEW = 7

        gr_Cmd_New_LibCompDesc = 801

        gr_Cmd_NewDataTemplate = 399

        gr_Cmd_NewProject = 398

        gr_Cmd_NewDrawingFile = 680

        gr_Cmd_NewFile = 1

        gr_Cmd_PointID_New = 711

        gr_Cmd_ClonePJFromDTFromMain = 835


        gr_Cmd_Zone = 823

        gr_Cmd_PageNext = 321

        gr_Cmd_CIRCLEPTS = 111


        gr_Cmd_NUM_DECIMALS = 110

        gr_Cmd_NUM_ENTITIES = 97


        gr_Cmd_TECH_SUPPORT = 114


        gr_Cmd_BL_OFFSET_POINTS = 555

        gr_Cmd_Offset_Copy = 313

        gr_Cmd_PointID_Offset_Copy = 767

        gr_Cmd_Offset_Move = 47

        gr_Cmd_PointID_Offset_Move = 713

        gr_Cmd_OffsetPLine = 361

        gr_Cmd_OFFSET_POINTS = 62

        gr_Cmd_OPEN = 2

        gr_Cmd_Open_CorrFile = 413

        gr_Cmd_OpenDT = 506

        gr_Cmd_OpenPJ = 504

        gr_Cmd_OpenPJPrjTbl = 678

        gr_Cmd_ORTHO_ON_OFF = 106

        gr_Cmd_OverstrikeSpec = 624

        gr_Cmd_PAN = 87

        ''' <summary>
        ''' The pan commands fill 324 to 335: the four Page moves are 324 to 327, the plain moves
        ''' 328 to 331 and the Min moves 332 to 335.
        ''' </summary>
        gr_Cmd_Pan_PageDown = 327

        gr_Cmd_Pan_DownMin = 335

        gr_Cmd_Pan_Down = 331

        gr_Cmd_Pan_PageLeft = 324

        gr_Cmd_Pan_LeftMin = 332

        gr_Cmd_Pan_Left = 328

        gr_Cmd_Pan_PageRight = 326

        gr_Cmd_Pan_RightMin = 334

        gr_Cmd_Pan_Right = 330

        gr_Cmd_Pan_PageUp = 325

        gr_Cmd_Pan_UpMin = 333

        gr_Cmd_Pan_Up = 329

        gr_Cmd_PageOutlineShow = 383

        gr_Cmd_ED_PASTE = 513

        gr_Cmd_PASTE = 45

        gr_Cmd_PASTE_ROWS = 640

        gr_Cmd_OutExpPCX = 725

        gr_Cmd_ExportToPDF = 761


        gr_Cmd_Plot_vs_Depth = 1206

        gr_Cmd_POINT = 24

        gr_Cmd_PointSortField = 832

        gr_Cmd_PointIDCircleHt = 547

        gr_Cmd_PointID_ProjectData = 772

        gr_Cmd_PointID_Properties = 712

        gr_Cmd_PointIDText = 548

        gr_Cmd_POLYGON = 35

        gr_Cmd_POLYLINE = 25

        gr_Cmd_PLineChar = 98

        gr_Cmd_PLineDisplay = 831

        gr_Cmd_INTERSECTION = 67

        gr_Cmd_OutExpPNG = 726

        gr_Cmd_OutExpPPM = 727

        gr_Cmd_PREVIEW_SaveRequired = 594

        gr_Cmd_PREVIEW = 12

        gr_Cmd_PreviewReport = 735

        gr_Cmd_PagePrev = 320

        gr_Cmd_PRINTGID = 14


        gr_Cmd_Print_Data = 539


        gr_Cmd_PRINT_SETUP = 13

        gr_Cmd_ProjectData = 719

        gr_Cmd_ProjectManager = 716


        gr_Cmd_PAGEProps = 6

        gr_Cmd_Queries = 670

        gr_Cmd_DRAW_QUICK_TEXT = 118

        gr_Cmd_QUICK_TEXT_EDIT = 120

        gr_Cmd_Zoom_Quick = 559

        gr_Cmd_BMP_Out = 538

        gr_Cmd_RecalcTable = 641

        gr_Cmd_RECTANGLE = 27

        gr_Cmd_BlockRef_All = 572

        gr_Cmd_RefToAllFields = 630

        gr_Cmd_RefToAllFieldsAllTbl = 623

        gr_Cmd_RefToAllFieldsCurrTbl = 622


        gr_Cmd_References = 596

        gr_Cmd_BlockRef = 565

        gr_Cmd_Lookup_Ref = 581

        gr_Cmd_Symbol_Ref = 584


        gr_Cmd_REFRESH = 86

        gr_Cmd_ProjList_Refresh = 747

        gr_Cmd_REMOVE_POINTS = 136

        gr_Cmd_RemoveDupEnts = 440

        gr_Cmd_REMOVE_EXTRA_PNTS = 96


        gr_Cmd_RenamePrivateBlock = 590

        gr_Cmd_REPEATING_LINE = 26

        gr_Cmd_TEXT_REPLACE = 125

        gr_Cmd_ReplaceBlockNames = 669

        gr_Cmd_FieldReplaceUSD = 605

        gr_Cmd_FieldReplace = 523

        gr_Cmd_REPLACE = 72

        gr_Cmd_ReplacePLinesWPts = 563

        gr_Cmd_ReplaceSymbols = 541

        gr_Cmd_ReplicatePoint = 82

        gr_Cmd_RestorePrvCmd = 782

        gr_Cmd_RCase = 580

        gr_Cmd_REVERSE_ORDER = 68

        gr_Cmd_Align_Right = 305

        gr_Cmd_ROTATE = 46

        gr_Cmd_RoundCoor = 405

        gr_Cmd_ROUNDED_RECT = 28

        gr_Cmd_SAVE = 4

        gr_Cmd_SAVE_AS = 5

        gr_Cmd_SCALE_MULT = 48

        gr_Cmd_SCALE_TEXT_HT = 121

        gr_Cmd_SCALE_TODIST = 138

        gr_Cmd_ScriptToGintRulesCode = 814

        gr_Cmd_HELP_SEARCH = 113

        gr_Cmd_ProjList_Search = 748

        gr_Cmd_SecureLibrary = 682


        gr_Cmd_ED_SelectAll = 300

        gr_Cmd_SELECT = 54

        gr_Cmd_ProjList_Select = 749

        gr_Cmd_GDI_ReportSelect = 818

        gr_Cmd_SetPrinter = 604

        gr_Cmd_SetResolution = 632

        gr_Cmd_ShowAllParentKeys = 802

        gr_Cmd_FieldShowHide_Input = 610

        gr_Cmd_SINEWAVE = 36

        gr_Cmd_SiteMap = 1211

        gr_Cmd_PointID_MarkerExpression = 793

        gr_Cmd_PointID_PositionExpression = 827

        gr_Cmd_Prj_SiteMap = 526

        gr_Cmd_PLineSmooth = 586

        ''' <summary>
        ''' The snap toggles are not contiguous: 102 to 105, 130, 131, 306 and 309.
        ''' </summary>
        gr_Cmd_SNAP_SPACING = 102

        gr_Cmd_SNAP_LOCK_ON_OFF = 309

        gr_Cmd_SNAP_CENTER_ON_OFF = 131

        gr_Cmd_SNAP_GRID_ON_OFF = 103

        gr_Cmd_SNAP_INTERSECT_ON_OFF = 306

        gr_Cmd_SNAP_MIDPOINT_ON_OFF = 130

        gr_Cmd_SNAP_PERPENDICULAR_ON_OFF = 105

        gr_Cmd_SNAP_POINT_ON_OFF = 104

        gr_Cmd_Sort = 79


        gr_Cmd_SpecialChar = 700

        gr_Cmd_SPELL_CHECK_ALL = 642

        gr_Cmd_SPELL_CHECK = 126

        gr_Cmd_SPELL_CHECK_OPTIONS = 643

        gr_Cmd_SubScript = 576

        gr_Cmd_SuperScript = 577


        gr_Cmd_SurfaceLegend = 811

        gr_Cmd_Prj_Surfaces = 806

        gr_Cmd_LegendPosition = 715


        gr_Cmd_gINTRulesOnSystemEvents = 820

        gr_Cmd_SysProps = 307

        gr_Cmd_TableLinesHorz = 560

        gr_Cmd_TableLinesVert = 561

        ''' <summary>
        ''' TableText at 1212 is the highest value in the enum.
        ''' </summary>
        gr_Cmd_TableText = 1212

        gr_Cmd_OutExpTGA = 728

        gr_Cmd_TEXT = 37

        gr_Cmd_OutExpTXT = 730

        gr_Cmd_ColorSpec = 773

        gr_Cmd_TextRectShow = 360

        gr_Cmd_DEPTH_TEXT = 1201

        gr_Cmd_TILT = 49

        gr_Cmd_TCase = 583


        ''' <summary>
        ''' The toolbox positions use 132 to 135, but Right is 93 and Floating is 826.
        ''' </summary>
        gr_Cmd_ToolboxBottom = 134

        gr_Cmd_ToolboxFloating = 826

        gr_Cmd_ToolboxHidden = 135

        gr_Cmd_ToolboxLeft = 133

        gr_Cmd_ToolboxRight = 93

        gr_Cmd_ToolboxTop = 132

        gr_Cmd_TRIM = 71

        gr_Cmd_True_Rectangle = 822

        gr_Cmd_ULine = 574

        gr_Cmd_UndoCmd = 363

        gr_Cmd_UCase = 579



        gr_Cmd_VariableLegend = 629

        gr_Cmd_VariableLine = 759

        gr_Cmd_Vert_Line_To_Depth = 1205

        gr_Cmd_Vert_Scale_Text = 1203

        gr_Cmd_Vert_Scale_Ticks = 1204

        gr_Cmd_ViewEntireTable = 705

        gr_Cmd_ViewReadMe = 685


        gr_Cmd_View_Text = 404

        gr_Cmd_OutExpBMP = 729

        gr_Cmd_AutoRedraw = 414


        gr_Cmd_ScriptWrite = 83

        gr_Cmd_Macro_Write = 595

        '
        ' zooming commands
        '

        gr_Cmd_ZOOM_EXTENT = 90

        ''' <summary>
        ''' The zoom IDs are grouped together in the source but not in value: 88 to 92, plus 369 for
        ''' PageOutline and 75 for Multiplier.
        ''' </summary>
        gr_Cmd_ZOOM_IN = 92

        gr_Cmd_ZOOM_OUT = 91

        gr_Cmd_ZOOM_PageOutline = 369

        gr_Cmd_ZOOM_PREVIOUS = 89

        gr_Cmd_Zoom_Multiplier = 75

        gr_Cmd_ZOOM_WINDOW = 88

        ''' <summary>
        ''' These last two members follow no order of name or value relative to the members above.
        ''' </summary>
        gr_Cmd_EnterpriseLicenseInfo = 850
        gr_Cmd_LibraryList = 838
    End Enum

End Interface
End Namespace
