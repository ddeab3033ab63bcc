Option Strict On
Option Explicit On

Imports Scripting

Namespace Interfaces
''' <summary>
''' Dual: late-bound callers find members by name, early-bound ones by slot order, so add members
''' only at the end.
''' </summary>
<Global.System.Runtime.InteropServices.InterfaceType(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
Public Interface IGintActiveX
#Region "Enumerations"
    ''' <summary>
    ''' gc_CommandNone is 0, the value an unset variable of this enum holds. The other values are
    ''' not sequential; callers pass the numbers, so keep each one fixed.
    ''' </summary>
    Enum gINTCommandID
        ''' <summary>
        ''' Indicates that no command has been set.
        ''' </summary>
        gc_CommandNone = 0

        gc_ShowMessage = 1

        gc_GetLibName = 710

        ''' <summary>
        ''' Retrieves the version of the target application.
        ''' </summary>
        gc_GintVersion = 696
    End Enum

    ''' <summary>
    ''' Each option is its own bit (1, 2, 4), so levels combine with Or: gINTPro Or gINTScript is 6.
    ''' gINTLogs is 0 and sets no bit.
    ''' </summary>
    Enum enuGintProgramLevel
        gINTLogs = &H0

        ' /** Log data comparison option is included.**/
        gINTLogsPlus = &H1

        'Production option is included.
        gINTPro = &H2

        'Scripting mode.
        gINTScript = &H4
    End Enum


    ''' <summary>
    ''' Lists the properties that can be queried for.
    ''' </summary>
    Enum enuGintPropertyID
        gp_File = &H122
        gp_Name = &H6E
        gp_BMPColordepth = &H208
        gp_BMPResolution = &H209
        gp_BMPCrop = &H210
        gp_PDFResolution = &H2EE
        gp_PDFBookmark = &H2EF
        gp_PDFBookmarkChild = &H2F0
        gp_PDFPassword = &H2F1
        gp_LogToPrinter = 633
        gp_LogToPreview = 634
        gp_LogToExport = 635
        gp_BMPScalePercent = 826
        gp_PDFIndividualDataSets = 825
    End Enum

    ''' <summary>
    ''' gr_Log is 0, so an unset report-type variable means a log report.
    ''' </summary>
    Enum enuGintReportTypes
        gr_Log = 0
        gr_Fence = 1
    End Enum

    ''' <summary>
    ''' Values start at 1; an unset variable holds 0, which names no operation.
    ''' </summary>
    Enum gINTSpatialQueryOperations
        ''' <summary>
        ''' Sets the boreholes in this logical result to selected in the map layer. Any previously selected boreholes remain selected.
        ''' </summary>
        gsqo_Select = 1

        ''' <summary>
        ''' Clear any selected boreholes, then select only those boreholes in this logical result.
        ''' </summary>
        gsqo_Clear_Selection_Then_Select = 2

        ''' <summary>
        ''' De-select any boreholes in this logical result. Any selected boreholes not in the logical boreholes remain selected.
        ''' </summary>
        gsqo_Deselect = 3

        ''' <summary>
        ''' Do nothing - just capture the result list from the spatial query
        ''' </summary>
        gsqo_Non_Operation = 4
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so an export type left at 0 matches no member.
    ''' </summary>
    Enum EnuExportTypes
        et_Text = 1
        et_Excel = 2
        et_Database = 3
        et_XML = 4
        et_ContouringData = 5
        et_Rockworks = 6
        et_Geopak = 7
        et_TexasDotWinCore = 8
        et_EVSPGF = 9
        et_AGS = 10
    End Enum

#End Region

    ''' <summary>
    ''' pdicAdditionalSpecs is a Scripting.Dictionary from the COM scripting runtime, not a .NET
    ''' dictionary, so callers must create that type.
    ''' </summary>
    Sub Export(ByVal piExportType As EnuExportTypes, ByVal psProjectFile As String, ByVal psDataTemplate As String, ByVal psOutputPath As String, ByVal psCorrespondenceFile As String, ByVal psTableList As String, ByVal psPointList As String, ByRef pdicAdditionalSpecs As Scripting.Dictionary)
    Sub ExecuteDialog(ByVal DialogID As gINTDialogID, ByRef psParameters As String)

    Sub ScriptExecute(ByVal pvsScriptFile As String)
    Sub ScriptExecuteFromString(ByVal pvsScript As String)


    WriteOnly Property SpatialQueryActivate() As Boolean
    ''' <summary>
    ''' psQueryResultList is ByRef, so the result list can be returned through it alongside the
    ''' operation returned by the function.
    ''' </summary>
    Function SpatialQueryOperationFnL(ByRef psQueryResultList As String) As gINTSpatialQueryOperations
    Function IntegrateProjectsGeoDataFnS(ByRef psGPJList As String, ByVal psCoordTable As String, ByVal psEastField As String, ByVal psNorthField As String) As String

    Sub ShowQueries(ByRef pobjgINTOutputClass As IComParameters)

    ''' <summary>
    ''' Starts the application.
    ''' </summary>
    ''' <remarks></remarks>
    Sub StartProgram()

    ReadOnly Property gINTVersion() As String
    ReadOnly Property gINTProIsLicensed() As Boolean
    ReadOnly Property gINTEnterpriseIsLicensed() As Boolean
    ReadOnly Property SelectProductId() As Integer
    Property Library() As String
    Sub ShowProjectDetails(ByRef psProjectName As String)
    Sub ShowProjectTables(ByVal psProjectName As String)
    Sub ShowPointDetails(ByVal psProjectName As String, ByVal psPointID As String)
    ReadOnly Property gINTIsReady() As Boolean
    ''' <summary>
    ''' Default member, so callers can index the object directly with these three arguments; a type
    ''' may have only one default member.
    ''' </summary>
    Default ReadOnly Property BoreholeHasAssocFiles(ByVal psDatabase As String, ByVal plEntProjectID As Integer, ByVal psPointID As String) As Boolean
    WriteOnly Property gINTDialogOwnerHwnd() As Integer

    Function SelectProjectsFnB(ByRef psGPJList As String, ByRef psCoordTable As String, ByRef psEastField As String, ByRef psNorthField As String) As Boolean
    Function PromptUserForEnterpriseDBFnB(ByVal plHwndParent As Integer, ByRef psEntServer As String, ByRef psEntDatabase As String, ByRef psEntAuthenticationType As String, ByRef psEntUserName As String, ByRef psEntPassword As String, ByRef psEntProviderType As String, ByRef psEntConnStr As String) As Boolean
    ReadOnly Property FolderPath(ByVal piPathIndex As IGintRulesData.gINTFolderPath) As String
    ReadOnly Property AppPath() As String
    ReadOnly Property AppExePath() As String

    Sub AboutArcGISToolbar(ByVal psAppPath As String, ByVal psAppVersion As String, ByVal psProgramInfo As String, ByVal psCopyright As String)

    Enum gINTResourceStrings
        dalnoNex_Contact_Info = 53
        dalnoNex_Web_Address = 319
    End Enum

    ''' <summary>
    ''' Values are not in ascending order and callers pass the numbers; members can be reordered,
    ''' but no value may change.
    ''' </summary>
    Enum gINTDialogID
        gd_ShowSingleColRecord = 281
        gd_PickProjectTable = 287
        gd_EditEstNorth = 160
        gd_EditQuery = 255
        gd_OutputLogs = 280
        gd_OutputFences = 286
        gd_ChangeLibrary = 105
    End Enum

End Interface
End Namespace
