Imports Bentley.GeoCoordinates
Imports Bentley.Geometry
Imports System.Diagnostics
Imports System.IO
Imports System.Xml
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.IO.FileStream
Imports System.Drawing

''' <summary>
''' AutoDual exposes the public members to COM clients through a dual class interface.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class evneMex

#Region "Constants and Enumerations"

    Public Const gs_Backslash As String = "\"
    Public Const gs_Space As String = " "
    Public Const gs_Pipe As String = "|"
    Public Const gs_Caret As String = "^"
    Public Const gs_2Q As String = """"
    Public Const gs_Empty As String = ""
    Public Const gs_EXT_Txt As String = ".txt"

    Private Const ms_Option_Dlg_Title As String = "/t"
    Private Const ms_Option_Coord_Data_Path As String = "/d"
    Private Const ms_Option_Favorites_File_Path As String = "/f"
    Private Const ms_Option_Current_Coord_System As String = "/c"
    Private Const ms_Option_Output_File_Path As String = "/o"
    Private Const ms_Option_Parent_WIndow_Handle As String = "/p"
    Private Const ms_Option_Working_Folder_Path As String = "/wd"
    Private Const ms_Option_CustomCoordinate_Folder_Path As String = "/ccd"

    Private Const ms_GeoCoord_Application As String = "GeoCoord.exe"

    ''' <summary>
    ''' This equals 1200/3937, the US survey foot, not the international 0.3048.
    ''' </summary>
    Private Const md_Feet_To_Meters As Double = 0.3048006096012192
    Private Const md_Meters_To_Meters As Double = 1
    Private Const md_Degrees_To_Degrees As Double = 1

    Public Enum enProjectUnits
        Meters = 0
        Feet = 1
        Degrees = 2
        ''' <summary>
        ''' These are aliases: FIRST_GEODETIC_UNITS has the same value as Degrees, and
        ''' FIRST_CARTESIAN_UNITS the same as Meters.
        ''' </summary>
        FIRST_GEODETIC_UNITS = Degrees
        FIRST_CARTESIAN_UNITS = Meters
    End Enum

    Public Enum enSystemType
        None = 0
        English = 1
        Metric = 2
    End Enum

    Public Enum enBaseType
        Unknown = -1
        None = 0
        Meter = 1
        Degree = 2
    End Enum

#End Region 'Constants and Enumerations

#Region "private Variables"

    Private msDialogTitle As String
    Private msFavoritesFilePath As String
    Private msCoordinateDataPath As String
    Private msBinFolderPath As String
    Private msCustomCoordinateFolderPath As String
    Private msDLLFolderPath As String
    Private msWorkingFolderPath As String

    ' module level variables for the conversions
    Private moSourceGCS As BaseGeoCoordinateSystem
    Private moDestinationGCS As BaseGeoCoordinateSystem
    Private moWgs84GCS As BaseGeoCoordinateSystem

    Private mlParentHwnd As Long
    Private mlDialogBackground As Long


    ' capture the source and destination user units for unit conversion
    Private mlSourceUnits As enProjectUnits
    Private mlDestinationUnits As enProjectUnits
    ' these conversion factors are the factors used in the coordinate system def files
    ' to convert user units to what should be base (SI) units for the system
    Private mdSourceSystemBaseConversionFactor As Double
    Private mdDestinationSystemBaseConversionFactor As Double

#End Region 'private Variables

#Region "Properties"

    ' return the ReadOnly constant for the base system
    Public ReadOnly Property BaseGeographicSystem() As String
        Get
            ' "LL84" is the key name also used for the internal WGS84 system in the conversion.
            Return "LL84"
        End Get
    End Property

    ' set or return the dialogs' viewing background ARGB color value, and form the VB color value.
    ' Color constant is in form: ARGB, 8 bits each
    Public Property DialogBackground() As Integer
        ' FORECOLOR constant is in form: ARGB, 8 bits each
        Get
            ' The getter returns the converted ARGB value, not the value given to the setter.
            ' Setting &H0000FF reads back as &HFFFF0000 (-65536).
            Dim lTempValue As Integer
            lTempValue = Me.mlDialogBackground
            DialogBackground = lTempValue
            Exit Property
        End Get
        Set(ByVal value As Integer)
            Dim lnewvalue As Integer

            ' The setter takes a colour with red in the low byte and swaps the red and blue bytes
            ' into ARGB. It also forces the alpha to &HFF, so the dialog background is always
            ' opaque. For example, setting &H0000FF stores &HFFFF0000, which is opaque red.
            lnewvalue = lnewvalue Or (value And &HFF0000) >> 16
            lnewvalue = lnewvalue Or (value And &HFF) << 16
            lnewvalue = lnewvalue Or (value And &HFF00)
            mlDialogBackground = lnewvalue Or &HFF000000
        End Set
    End Property

    ' set or return custom coordinate folder path for the coordsys.dty
    Public Property CustomCoordinateFolderPath() As String
        Get
            CustomCoordinateFolderPath = msCustomCoordinateFolderPath
        End Get
        Set(ByVal value As String)
            msCustomCoordinateFolderPath = value
        End Set
    End Property

    ' capture the input units to use to set the conversion factors between system and user units
    Public Property SourceUnits() As enProjectUnits
        Get
            SourceUnits = Me.mlSourceUnits
        End Get
        Set(ByVal mlSourceUnits As enProjectUnits)
            Me.mlSourceUnits = mlSourceUnits
        End Set
    End Property

    ' capture the destination units to use to set the conversion factors between system and user units
    Public Property DestinationUnits() As enProjectUnits
        Get
            DestinationUnits = Me.mlDestinationUnits
        End Get
        Set(ByVal mlDestinationUnits As enProjectUnits)
            Me.mlDestinationUnits = mlDestinationUnits
        End Set
    End Property

    ' Sets or returns the dialog title that will be used when the coordinate system browser is called.  
    Public Property DialogTitle() As String
        Get
            DialogTitle = msDialogTitle
        End Get
        Set(ByVal sValue As String)
            msDialogTitle = sValue
        End Set
    End Property

    ' Sets or returns the integer handle of the Parent window that will be used when the coordinate
    '   system browser is called.  This should be the VB CLIENT window of the application calling
    '   this class the Right way to get this is:
    '   longptr = FindWindowEx(0, 0, vbNullString, application.caption)
    Public Property ParentHwnd() As Integer
        Get
            ParentHwnd = Me.mlParentHwnd
        End Get
        Set(ByVal lValue As Integer)
            Me.mlParentHwnd = lValue
        End Set
    End Property

    ' Sets the name of the XML file containing the current favorites list
    Public Property FavoritesFilePath() As String
        Get
            FavoritesFilePath = msFavoritesFilePath
        End Get
        Set(ByVal sValue As String)
            msFavoritesFilePath = sValue
        End Set
    End Property

    ' Sets the name of the XML file containing the coordinate system data.  Set to LCM file if
    '   geocoordinate library is set to run from LCM file.
    Public Property CoordinateDataPath() As String
        Get
            CoordinateDataPath = msCoordinateDataPath
        End Get
        Set(ByVal sValue As String)
            ' set it
            msCoordinateDataPath = sValue

            ' set the current directory for geocoords to work
            Dim sOldDir As String
            ' msDLLFolderPath is only assigned here, from msBinFolderPath. BinFolderPath must
            ' therefore be set before this property, or the /wd argument is empty.
            msDLLFolderPath = msBinFolderPath

            sOldDir = CurDir()
            ' The current directory is switched to the bin folder only around Initialize and the
            ' custom library load, then restored.
            ChDir(msDLLFolderPath)
            Try
                Bentley.GeoCoordinates.GeoCoordinateManager.Initialize(msCoordinateDataPath)
                ' CustomCoordinateFolderPath must already be set. Directory.GetFiles raises on a null
                ' or missing folder, which aborts this setter.
                LoadCustomCoordinateSystems(CustomCoordinateFolderPath)
            Finally
                ChDir(sOldDir)
            End Try

        End Set
    End Property

    ' Sets the name of the path to the loction of the coordinate formatting data. This is redundant to
    '   CoordinateDataPath property
    Public Property BinFolderPath() As String
        Get
            BinFolderPath = msBinFolderPath
        End Get
        Set(ByVal sValue As String)
            msBinFolderPath = sValue
        End Set
    End Property

    ' Sets the path to a usable directory for the class to create its temporary files.
    Public Property WorkingFolderPath() As String
        Get
            WorkingFolderPath = msWorkingFolderPath
        End Get
        Set(ByVal sValue As String)
            ' A trailing backslash is removed so that joining with gs_Backslash does not produce a
            ' doubled separator.
            If Right(sValue, 1) = gs_Backslash Then
                sValue = Left(sValue, Len(sValue) - 1)
            End If
            msWorkingFolderPath = sValue
        End Set
    End Property

    ' Sets the name of the input coordinate system as used in the GEOCOORD.DTY file.  The root
    '   wording of the coordinate system definition will be used to form the long name of the
    '   coordinate system that is sent to the GEOCOORD.DLL for a reference system
    Public Property SourceCoordinateSystem() As String
        Get
            If IsNothing(moSourceGCS) Then
                SourceCoordinateSystem = gs_Empty
                Exit Property
            End If
            SourceCoordinateSystem = moSourceGCS.Name
        End Get
        Set(ByVal sValue As String)

            ' set the coord system and set the package variables if possible
            If Trim(sValue) = gs_Empty Then
                moSourceGCS = Nothing
                Me.mlSourceUnits = enProjectUnits.Meters
            Else
                Dim sTemp As String
                sTemp = sValue.ToString
                moSourceGCS = New BaseGeoCoordinateSystem(Trim(sTemp))
                ' Setting the system overwrites mlSourceUnits with Degrees or Meters, never Feet.
                ' Feet must be set through SourceUnits after this property.
                If Me.GetSystemUnitBaseUnitFnI(sTemp) = enBaseType.Degree Then
                    Me.mlSourceUnits = enProjectUnits.Degrees
                Else
                    Me.mlSourceUnits = enProjectUnits.Meters
                End If
                mdSourceSystemBaseConversionFactor = Me.GetSystemUnitBaseConversionFactorFnD(sTemp)
            End If
    
        End Set
    End Property

    ' Sets the name of the destination coordinate system as used in the GEOCOORD.DTY file.  The root
    '   wording of the coordinate system definition will be used to form the long name of the
    '   coordinate system that is sent to the GEOCOORD.DLL for a comparison system
    Public Property DestinationCoordinateSystem() As String
        Get
            If IsNothing(moDestinationGCS) Then
                DestinationCoordinateSystem = gs_Empty
                Exit Property
            End If
            DestinationCoordinateSystem = moDestinationGCS.Name
        End Get
        Set(ByVal sValue As String)

            ' set the coord system
            If Trim(sValue) = gs_Empty Then
                moDestinationGCS = Nothing
            Else
                Dim sTemp As String
                sTemp = sValue.ToString
                moDestinationGCS = New BaseGeoCoordinateSystem(sTemp)
                ' Setting the system overwrites mlDestinationUnits with Degrees or Meters. Set
                ' DestinationUnits afterwards to get Feet.
                If Me.GetSystemUnitBaseUnitFnI(sTemp) = enBaseType.Degree Then
                    Me.mlDestinationUnits = enProjectUnits.Degrees
                Else
                    Me.mlDestinationUnits = enProjectUnits.Meters
                End If
                mdDestinationSystemBaseConversionFactor = Me.GetSystemUnitBaseConversionFactorFnD(sTemp)
            End If


        End Set
    End Property

#End Region 'Properties

#Region "Methods"

    Public Function GetSystemUnitBaseUnitFnI(ByVal psCoordinateSystem As String) As enBaseType
        Try
            Dim myGCS As BaseGeoCoordinateSystem
            Dim myGeoUnit As GeoUnit
            myGCS = New BaseGeoCoordinateSystem(Trim(psCoordinateSystem))
            myGeoUnit = GeoUnit.FindUnit(myGCS.Units)
            Return myGeoUnit.Base
        Catch ex As Exception
            ' Any failure, such as an unknown key name, returns Unknown (-1).
            Return enBaseType.Unknown
        End Try
    End Function

    Public Function GetSystemUnitBaseConversionFactorFnD(ByVal psCoordinateSystem As String) As Double
        Try
            Dim myGCS As BaseGeoCoordinateSystem
            Dim myGeoUnit As GeoUnit
            myGCS = New BaseGeoCoordinateSystem(Trim(psCoordinateSystem))
            myGeoUnit = GeoUnit.FindUnit(myGCS.Units)
            Return myGeoUnit.ConversionFactor
        Catch ex As Exception
            ' Nothing for a Double is 0, so a failed lookup returns a factor of 0.
            Return Nothing
        End Try
    End Function

    ' This function returns the plural name of a coordinate system in the string return
    '   AND sets all the parameters with the name, conversion factor, EPSG number, etc, of
    '   a given coordinate system name
    Public Function GetSystemUnitsFnS(ByVal psCoordinateSystem As String, _
                                      ByRef psAbbreviation As String, _
                                      ByRef piBaseUnitType As enBaseType, _
                                      ByRef pdConversionFactor As Double, _
                                      ByRef piEPSGCode As Integer, _
                                      ByRef psSingleName As String, _
                                      ByRef psPluralName As String, _
                                      ByRef piSystemType As enSystemType) As String

        ' An empty name returns an empty string and leaves every ByRef argument unchanged.
        If Len(psCoordinateSystem) > 0 Then
            Dim myGCS As BaseGeoCoordinateSystem
            Dim myGeoUnit As GeoUnit

            myGCS = New BaseGeoCoordinateSystem(Trim(psCoordinateSystem))
            myGeoUnit = GeoUnit.FindUnit(myGCS.Units)

            psAbbreviation = myGeoUnit.Abbreviation
            piBaseUnitType = myGeoUnit.Base
            pdConversionFactor = myGeoUnit.ConversionFactor
            piEPSGCode = myGeoUnit.EPSGCode
            psSingleName = myGeoUnit.Name
            psPluralName = myGeoUnit.PluralName
            piSystemType = myGeoUnit.System
            GetSystemUnitsFnS = psPluralName
            Exit Function
        End If
        GetSystemUnitsFnS = gs_Empty
    End Function

    ' shows the converter form
    Public Sub ShowConverter()
        Dim FormObject As New frmgINTCoordConv
        ' The parent handle becomes the dialog owner. A zero handle gives IntPtr.Zero.
        Dim oHwnd As New hWndWindow(Me.mlParentHwnd)

        ' set the dialog viewing background color from the long background color
        FormObject.BackColor = Color.FromArgb(Me.mlDialogBackground)

        FormObject.evneMexObject = Me

        FormObject.ShowDialog(oHwnd)
        FormObject.Dispose()
       
    End Sub

    ' shows the locate projected coordination system form
    Public Sub ShowProjectedSystemLookup()
        Dim FormObject As New frmLocateProjectedSystem
        Dim oHwnd As New hWndWindow(Me.mlParentHwnd)

        ' set the dialog viewing background color from the long background color
        FormObject.BackColor = Color.FromArgb(Me.mlDialogBackground)

        FormObject.evneMexObject = Me

        FormObject.ShowDialog(oHwnd)
        FormObject.Dispose()

    End Sub

    ' This function accepts the source and destination coordinate system processing information and
    '   object and then converts that coordinate to the destination coordinates
    Public Function ConvertCoordinateSucceededFnB(ByRef pdXVal As Double, _
                                                  ByRef pdYVal As Double, _
                                                  ByRef pdZVal As Double) As Boolean

        Dim pdConversionFactor As Double

        ' If problems, get out
        If (IsNothing(moSourceGCS)) Or (IsNothing(moDestinationGCS)) Then
            Return False
        End If
        
        ' convert given (user) units to base units in the given system
        Select Case Me.mlSourceUnits
            Case enProjectUnits.Degrees
                pdConversionFactor = md_Degrees_To_Degrees
            Case enProjectUnits.Feet
                pdConversionFactor = md_Feet_To_Meters
            Case enProjectUnits.Meters
                pdConversionFactor = md_Meters_To_Meters
        End Select

        pdXVal = pdXVal * pdConversionFactor
        pdYVal = pdYVal * pdConversionFactor
        pdZVal = pdZVal * pdConversionFactor

        pdConversionFactor = mdSourceSystemBaseConversionFactor
        pdXVal = pdXVal / pdConversionFactor
        pdYVal = pdYVal / pdConversionFactor
        pdZVal = pdZVal / pdConversionFactor

        ' create the WGS84 system
        If IsNothing(moWgs84GCS) Then
            moWgs84GCS = New BaseGeoCoordinateSystem("LL84")
        End If

        ' get the lat/long of the given Cartesian coordinate in the source system
        Dim destXyz As DPoint3d
        Dim wgs84LLPoint As GeoPoint
        Dim sourceXyz As DPoint3d
        Dim sourceLLPoint As GeoPoint

        ' For a lat/long source, X is taken as longitude and Y as latitude.
        If moSourceGCS.ProjectionCode = BaseGeoCoordinateSystem.ProjectionCodeValue.LatLong Then
            sourceLLPoint.longitude = pdXVal
            sourceLLPoint.latitude = pdYVal
            sourceLLPoint.elevation = pdZVal

            ' no need to change to latlong
        Else
            ' convert source x, y, and z coordinates to lat, long, and elevation
            sourceXyz.XX = pdXVal
            sourceXyz.YY = pdYVal
            sourceXyz.ZZ = pdZVal
            moSourceGCS.LatLongFromCartesian(sourceLLPoint, sourceXyz)

        End If
        ' convert source lat/long to the destination datum
        moSourceGCS.LatLongFromLatLong(wgs84LLPoint, sourceLLPoint, moDestinationGCS)
        

        ' convert the resulting Latitude and Longitude to Cartesian coordinates in the
        '   destination system.
        If Not moDestinationGCS.ProjectionCode = BaseGeoCoordinateSystem.ProjectionCodeValue.LatLong Then
            moDestinationGCS.CartesianFromLatLong(destXyz, wgs84LLPoint)

            ' assign the point values 
            pdXVal = destXyz.XX
            pdYVal = destXyz.YY
            pdZVal = destXyz.ZZ

        Else
            ' assign the point values 
            pdXVal = wgs84LLPoint.longitude
            pdYVal = wgs84LLPoint.latitude
            pdZVal = wgs84LLPoint.elevation

        End If


        ' This is the inverse of the source step: multiply by the destination system factor, then
        ' divide by the user-unit factor.
        pdConversionFactor = mdDestinationSystemBaseConversionFactor
        pdXVal = pdXVal * pdConversionFactor
        pdYVal = pdYVal * pdConversionFactor
        pdZVal = pdZVal * pdConversionFactor

        ' convert given units to user units in the given system
        Select Case Me.mlDestinationUnits
            Case enProjectUnits.Degrees
                pdConversionFactor = md_Degrees_To_Degrees
            Case enProjectUnits.Feet
                pdConversionFactor = md_Feet_To_Meters
            Case enProjectUnits.Meters
                pdConversionFactor = md_Meters_To_Meters
        End Select

        pdXVal = pdXVal / pdConversionFactor
        pdYVal = pdYVal / pdConversionFactor
        pdZVal = pdZVal / pdConversionFactor

        Return True


    End Function

    Public Function ProjectedSystemsThatContainWGS84LongLatFnS(ByVal pdLongitude As Double, ByVal pdLatitude As Double) As String
        Dim oDTYDoc As New XmlDocument

        Dim oDTYRootNode As XmlNode
        Dim oDTYKeyNameNodes As XmlNodeList
        Dim oDTYKeyNameNode As XmlNode
        Dim oDTYChildNodeList As XmlNodeList = Nothing

        Dim nsmgr As XmlNamespaceManager
        Dim oGCS As BaseGeoCoordinateSystem
        Dim ssReturn As String = ""

        ' load the coordinate system dictionary
        oDTYDoc.XmlResolver = Nothing
        ' The dictionary is read from coordsys.dty.xml inside msCoordinateDataPath. Setting
        ' XmlResolver to Nothing stops external DTDs or entities from being fetched.
        oDTYDoc.Load(Me.msCoordinateDataPath & "\coordsys.dty.xml")
        nsmgr = New XmlNamespaceManager(oDTYDoc.NameTable)
        ' The URI must match the namespace used in the file, or the KeyName query returns no
        ' nodes.
        nsmgr.AddNamespace("geocoord", "GeoCoordinateSystem.01.00")

        ' get the coord sys keynames
        oDTYRootNode = oDTYDoc.FirstChild
        ' The "//" form selects every KeyName element in the document, at any depth.
        oDTYKeyNameNodes = oDTYRootNode.SelectNodes("//geocoord:KeyName", nsmgr)

        ' look in each system for the lat/long
        For Each oDTYKeyNameNode In oDTYKeyNameNodes
            ' An error on one key name does not stop the scan of the rest.
            On Error Resume Next
            oGCS = Nothing
            oGCS = New BaseGeoCoordinateSystem(oDTYKeyNameNode.InnerText.ToString)
            If Not IsNothing(oGCS) Then
                ' The bounds are inclusive, so a point exactly on a system's useful-range edge
                ' counts as covered.
                If (pdLatitude >= oGCS.MinimumUsefulLatitude And pdLatitude <= oGCS.MaximumUsefulLatitude) And _
                   (pdLongitude >= oGCS.MinimumUsefulLongitude And pdLongitude <= oGCS.MaximumUsefulLongitude) Then
                    ' Only metre-based projected systems are listed.
                    If Me.GetSystemUnitBaseUnitFnI((oGCS.Name)) = enBaseType.Meter Then
                        ' return existing descriptions with keys from this lat/long
                        If Len(ssReturn) > 0 Then ssReturn = ssReturn & gs_Pipe
                        ssReturn = ssReturn & oDTYKeyNameNode.InnerText
                        ssReturn = ssReturn & gs_Caret
                        ssReturn = ssReturn & oGCS.Description
                    End If
                End If
            End If
        Next

        Return ssReturn
    End Function

    ' gets the wgs84 UTM84 zone that contains the given lat/long in decimal degrees form
    Public Function WGS84UTMZoneFromWGS84LongLatFnS(ByVal pdLongitude As Double, ByVal pdLatitude As Double) As String

        Dim lTempVal As Long
        Dim sNSHemisphere As String

        ' get out if the given values cannot be on earth
        If pdLongitude < -180 Or pdLongitude > 180 Or pdLatitude < -90 Or pdLatitude > 90 Then
            Return ""
        End If

        ' get the zone number
        lTempVal = (Int((pdLongitude + 180) / 6) Mod 60) + 1

        ' Latitude 0 counts as south, because only values strictly above 0 give "N".
        If pdLatitude > 0 Then
            sNSHemisphere = "N"
        Else
            sNSHemisphere = "S"
        End If

        ' The result has the form "UTM84-31N".
        Return "UTM84-" & lTempVal & sNSHemisphere

    End Function

    ' psInitialCoordinateSystem is short descriptions of the systems to try to highlight when the
    ' converter comes up.


    ' set the name of the output temporary file
    ' shell the GEOCOORD application
    ' get the GEOCOORDs output and return it
    Public Function PromptUserForCoordSysFnS(Optional ByVal psInitialCoordinateSystem As String = "") As String

        Dim oProcess As Process
        
        Dim lsCoordSystem As String = ""
        Dim sargs As String
        Dim tx As System.IO.StreamReader


        ' outfile name is a new unique name in the working folder
        Dim guid As System.Guid
        guid = System.Guid.NewGuid
        ' A new GUID per call keeps each call's output file distinct within the working folder.
        Dim OutFile As String = msWorkingFolderPath & gs_Backslash & guid.ToString & gs_EXT_Txt

        ' build the parameters for the process call
        ' add the current dialog title
        sargs = ms_Option_Dlg_Title & gs_Space & gs_2Q & msDialogTitle & gs_2Q & gs_Space

        ' add the current favorites file path
        sargs = sargs & ms_Option_Favorites_File_Path & gs_Space & gs_2Q & msFavoritesFilePath & gs_2Q & gs_Space

        ' add the current coordinate system data file path
        sargs = sargs & ms_Option_Coord_Data_Path & gs_Space & gs_2Q & msCoordinateDataPath & gs_2Q & gs_Space

        ' add the current window handle path if the window handle is nonzero
        If Me.mlParentHwnd <> 0 Then
            ' The /p option is sent only for a nonzero handle.
            sargs = sargs & ms_Option_Parent_WIndow_Handle & gs_Space & gs_2Q & Me.mlParentHwnd.ToString & gs_2Q & gs_Space
        End If

        ' add the current pre-pick coordinate system if it is supplied as an argument to the primary function.
        If psInitialCoordinateSystem <> gs_Empty Then
            sargs = sargs & ms_Option_Current_Coord_System & gs_Space & gs_2Q & psInitialCoordinateSystem & gs_2Q & gs_Space
        End If

        ' add the current output file path
        sargs = sargs & ms_Option_Output_File_Path & gs_Space & gs_2Q & OutFile & gs_2Q & gs_Space

        ' add the working folder path
        If Right(msDLLFolderPath, 1) = gs_Backslash Then msDLLFolderPath = Left(msDLLFolderPath, Len(msDLLFolderPath) - 1)
        sargs = sargs & ms_Option_Working_Folder_Path & gs_Space & gs_2Q & msDLLFolderPath & gs_2Q & gs_Space

        ' add the custom coordinate folder path
        sargs = sargs & ms_Option_CustomCoordinate_Folder_Path & gs_Space & gs_2Q & msCustomCoordinateFolderPath & gs_2Q

        ' trim the args 
        sargs = Trim(sargs)

        ' start the process..
        oProcess = Process.Start(msBinFolderPath & gs_Backslash & ms_GeoCoord_Application, sargs)

        ' hang around waiting for the process to finish
        Do Until oProcess.HasExited
            System.Threading.Thread.Sleep(500)
        Loop
        oProcess = Nothing

        ' retrieve the coordinate system from the designated output file
        Try
            tx = New System.IO.StreamReader(OutFile)
            ' Only the first line of the output file is read. A missing file, or an empty one
            ' whose ReadLine returns Nothing, lands in the Catch block.
            lsCoordSystem = tx.ReadLine.ToString
            tx.Close()

            ' trim it
            lsCoordSystem = Trim(lsCoordSystem)

            ' delete the file 
            IO.File.Delete(OutFile)
            tx = Nothing
            Return lsCoordSystem
        Catch ex As Exception
            ' clean up and split
            Try
                If Not IsNothing(tx) Then tx.Close()
                IO.File.Delete(OutFile)
            Catch e As Exception
            End Try

            ' A cancelled or failed pick returns an empty string, and the output file is deleted
            ' where possible.
            Return gs_Empty
        End Try
    End Function

    Private Sub LoadCustomCoordinateSystems(ByVal FolderPath As String)
        Dim sFiles() As String
        Dim fileLoop As String
        sFiles = Directory.GetFiles(FolderPath)
       
        For Each fileLoop In sFiles
          
            Try
                ' The Finally block is empty, so an exception from one file still propagates. The
                ' remaining files in the folder are not loaded, and the error leaves the
                ' CoordinateDataPath setter.
                Bentley.GeoCoordinates.GeoCoordinateManager.AddUserLibrary(fileLoop, Nothing)
            Finally
        
            End Try
       
        Next

    End Sub

#End Region 'Methods

End Class 'evneMex



''' <summary>
''' ToString returns the description, so list controls show the description while Key keeps the
''' system key name. This fits the key^description pairs built above.
''' </summary>
Public Class gINTGeoSystemListItem

    Private msKey As String
    Private msDescription As String

    Public Property Key() As String
        Get
            Return msKey
            
        End Get
        Set(ByVal Value As String)
            msKey = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return msDescription
            
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return Me.msDescription
        
    End Function

    Public Sub New(ByVal psKey As String, ByVal psDescription As String)
        msKey = psKey
        msDescription = psDescription
        
    End Sub

End Class 'gINTGeoSystemListItem

Public Class hWndWindow
    Implements System.Windows.Forms.IWin32Window
    Private mHandle As IntPtr
    Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return mHandle
        End Get
    End Property

    ''' <summary>
    ''' In a 32-bit process, a handle value outside the Int32 range makes the IntPtr constructor
    ''' raise OverflowException.
    ''' </summary>
    Public Sub New(ByVal lngHwnd As Long)
        mHandle = New IntPtr(lngHwnd)
    End Sub
End Class
