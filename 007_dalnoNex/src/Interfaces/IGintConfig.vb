' Declares a configuration contract with read-only identity, contact, library-file and version
' strings, two write-only web-browser settings, and a per-file version string indexed by file
' name. HideApplication hides one item named by gr_ApplicationCode, and HideAppGroup hides a whole
' group named by gr_ApplicationGroupCode. Both enumerations are nested here, so callers qualify
' them through IGintConfig. Each enum member carries an explicit numeric code, and a call passes
' that number, not the member's name or position.
Option Strict On
Option Compare Binary

Namespace Interfaces
    Public Interface IGintConfig
        ReadOnly Property ClientID() As String
        ReadOnly Property CompanyAddress() As String
        ReadOnly Property CompanyEMail() As String
        ReadOnly Property CompanyFax() As String
        ReadOnly Property CompanyLocation() As String
        ReadOnly Property CompanyName() As String
        ReadOnly Property CompanyPhone() As String
        ReadOnly Property LibraryFile() As String
        ReadOnly Property ProgramVersion() As String
        ReadOnly Property UserName() As String
        ''' <summary>
        ''' Write-only: callers can set the browser state but have no getter to read it back.
        ''' </summary>
        WriteOnly Property WebBrowserControlsEnabled() As Boolean
        WriteOnly Property WebBrowserURL() As String
        ''' <summary>
        ''' Default indexed property, so callers can write config(fileName) to read or assign that
        ''' file's version string.
        ''' </summary>
        Default Property UserFileVersion(ByVal psFileName As String) As String

        ''' <summary>
        ''' Under Option Strict an Integer converts to this enum only through an explicit cast, so
        ''' callers normally pass one of the named members below.
        ''' </summary>
        Sub HideApplication(ByVal pviCode As gr_ApplicationCode)
        Sub HideAppGroup(ByVal pviCode As gr_ApplicationGroupCode)
#Region "Enumerations"
        ''' <summary>
        ''' Group names match the prefixes used in gr_ApplicationCode: Input, Output, DataDesign,
        ''' ReportDesign, SymbolDesign, Drawings and Utilities. Members are listed out of numeric
        ''' order, which does no harm because every value is explicit.
        ''' </summary>
        Enum gr_ApplicationGroupCode
            gr_AppGroup_Input = &H150
            gr_AppGroup_Output = &H151
            gr_AppGroup_DataDesign = &H170
            gr_AppGroup_ReportDesign = &H153
            gr_AppGroup_SymbolDesign = &H152
            gr_AppGroup_Drawings = &H154
            gr_AppGroup_Utilities = &H155
        End Enum

        ''' <summary>
        ''' Blank lines only group the entries by prefix, and every value is an explicit hex
        ''' literal, so moving or regrouping lines leaves each member's code unchanged.
        ''' </summary>
        Enum gr_ApplicationCode
            gr_App_DataDesign_ProjectDatabase = &H175
            gr_App_DataDesign_LibraryTables = &H186
            gr_App_DataDesign_LibraryData = &H187
            gr_App_DataDesign_LookupLists = &H174
            gr_App_DataDesign_UserSystemData = &H18B
            gr_App_DataDesign_ReadingsLists = &H163
            gr_App_DataDesign_CorrespondenceFiles = &HA9

            gr_App_ReportDesign_Log = &HA0
            gr_App_ReportDesign_Fence = &HA2
            gr_App_ReportDesign_Graph = &H9C
            gr_App_ReportDesign_Histogram = &H9E
            gr_App_ReportDesign_GraphicTable = &H98
            gr_App_ReportDesign_TextTable = &HA4
            gr_App_ReportDesign_GraphicTextDoc = &H9A
            gr_App_ReportDesign_TextDoc = &HA5
            gr_App_ReportDesign_SiteMap = &H31C

            gr_App_SymbolDesign_Material = &H93
            gr_App_SymbolDesign_Sampler = &H95
            gr_App_SymbolDesign_Well = &H94
            gr_App_SymbolDesign_General = &H92
            gr_App_SymbolDesign_Tile = &H8E
            gr_App_SymbolDesign_Hatch = &H8F
            gr_App_SymbolDesign_DiscreteGraphic = &HA6
            gr_App_SymbolDesign_DataMarker = &H90
            gr_App_SymbolDesign_BitmapSymbol = &H12B
            gr_App_SymbolDesign_BitmapFill = &H91
            gr_App_SymbolDesign_FixedCurve = &HA8
            gr_App_SymbolDesign_GradSpec = &H37C
            gr_App_SymbolDesign_Color = &H27A

            gr_App_Drawings_DrawingLibrary = &H8D
            gr_App_Drawings_GeneralDrawings = &H8C


            gr_App_Utilities_RepairCompact = &HBE
            gr_App_Utilities_MergeCopy = &HC0
            gr_App_Utilities_PrintObjectLists = &HBF
            gr_App_Utilities_ConvertProjects = &HC1
            gr_App_Utilities_ExtractZIP = &H2AB

            ''' <summary>
            ''' No gr_ApplicationGroupCode member carries the ReportBlock or DrawingBlock prefix, so
            ''' these entries and the DrawingBlock ones below have no group of the same name.
            ''' </summary>
            gr_App_ReportBlock_Log = &HA1
            gr_App_ReportBlock_Fence = &HA3
            gr_App_ReportBlock_Graph = &H9D
            gr_App_ReportBlock_Histogram = &H9F
            gr_App_ReportBlock_GraphicTable = &H99
            gr_App_ReportBlock_GraphicTextDoc = &H9B
            gr_App_ReportBlock_SiteMap = &H31D

            gr_App_DrawingBlock_DrawingLibrary = &H97
            gr_App_DrawingBlock_GeneralDrawings = &H96

            gr_App_Input_Tables = &H7D1
            gr_App_Input_SiteMap = &HA7
            gr_App_Input_Surfaces = &H324
            gr_App_Input_FenceDrapes = &H364

            gr_App_Output_Log = &HAA
            gr_App_Output_Fence = &HAB
            gr_App_Output_Graph = &HAC
            gr_App_Output_Histogram = &HAD
            gr_App_Output_GraphicTable = &HAE
            gr_App_Output_TextTable = &HAF
            gr_App_Output_GraphicTextDoc = &HB0
            gr_App_Output_TextDoc = &HB1
            gr_App_Output_SiteMap = &H31F
            gr_App_Output_DataExport = &H372
        End Enum
#End Region
    End Interface
End Namespace
