' Declares a dual COM interface for building a Google Earth document. Initialize takes an output
' file name, a top folder name and a default elevation option. Folders, lines, points and screen
' overlays are then added, and Execute takes a flag whose default is True. The three point methods
' differ only in how they take latitude and longitude: as degree, minute and second parts, as
' decimal doubles, or as strings. All three share the same optional elevation, label, colour,
' description and icon parameters, with the same defaults.
Namespace Interfaces


''' <summary>
''' InterfaceIsDual lets COM clients call these members both late bound through IDispatch and
''' directly through the vtable. Member order and signatures therefore form a binary contract, and
''' reordering or changing them breaks compiled clients.
''' </summary>
<System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
Public Interface IGoogleEarth

   Sub AddFolder(ByVal psNewFolderName As String, Optional ByVal psParentFolderName As String = "")
   ''' <summary>
   ''' The coordinates come as an array of structures passed ByRef. The elevation option has the
   ''' same clamp-to-ground default as Initialize's parameter.
   ''' </summary>
   Sub AddLineDecimalCoor(ByVal psName As String, ByVal psDescription As String, _
             ByVal plColor As Integer, ByVal piWidthPixels As Short, _
             ByRef ptLatLongElevV() As IGintRulesData.LatLongElevDecimalCoor, _
             Optional ByVal piElevationOption As IGintRulesData.grGoogleEarthElevationOptions = IGintRulesData.grGoogleEarthElevationOptions.gr_GE_ElevationClampToGround)

   ''' <summary>
   ''' Degrees and minutes are Short, while seconds are Double, so only the seconds part can hold a
   ''' fraction.
   ''' </summary>
   Sub AddPointComponentCoor(ByVal piLatDeg As Short, ByVal piLatMin As Short, ByVal pdLatSec As Double, _
                 ByVal piLongDeg As Short, ByVal piLongMin As Short, ByVal pdLongSec As Double, _
                 Optional ByVal pdElevation As Double = 0, _
                 Optional ByVal psLabel As String = "", Optional ByVal plLabelColor As Integer = -1, Optional ByVal psDescription As String = "", _
                 Optional ByVal psIcon As String = "", Optional ByVal plIconColor As Integer = -1)

   Sub AddPointSingleFieldDecimalCoor(ByVal pdLatitude As Double, ByVal pdLongitude As Double, _
                 Optional ByVal pdElevation As Double = 0, _
                 Optional ByVal psLabel As String = "", Optional ByVal plLabelColor As Integer = -1, Optional ByVal psDescription As String = "", _
                 Optional ByVal psIcon As String = "", Optional ByVal plIconColor As Integer = -1)

   Sub AddPointSingleFieldTextCoor(ByVal psLatitude As String, ByVal psLongitude As String, _
                 Optional ByVal pdElevation As Double = 0, _
                 Optional ByVal psLabel As String = "", Optional ByVal plLabelColor As Integer = -1, Optional ByVal psDescription As String = "", _
                 Optional ByVal psIcon As String = "", Optional ByVal plIconColor As Integer = -1)

   ''' <summary>
   ''' Each of the four position values has its own units argument, so the X and Y of the image
   ''' handle point and of the screen point can each use different units.
   ''' </summary>
   Sub AddScreenOverlay(ByVal psName As String, ByVal psDescription As String, ByVal psImageFile As String, _
                        ByVal pdImageHandlePointX As Double, _
                        ByVal piImageHandlePointXUnits As IGintRulesData.grGoogleEarthImageUnits _
                        , ByVal pdImageHandlePointY As Double, _
                        ByVal piImageHandlePointYUnits As IGintRulesData.grGoogleEarthImageUnits, _
                        ByVal pdScreenX As Double, ByVal piScreenXUnits As IGintRulesData.grGoogleEarthImageUnits, _
                        ByVal pdScreenY As Double, ByVal piScreenYUnits As IGintRulesData.grGoogleEarthImageUnits)
   Sub Execute(Optional ByVal pbLaunchGoogleEarth As Boolean = True)

   Sub Initialize(ByVal psKMLFileName As String, ByVal psGoogleFolderName As String, _
                 Optional ByVal piElevationOption As IGintRulesData.grGoogleEarthElevationOptions = IGintRulesData.grGoogleEarthElevationOptions.gr_GE_ElevationClampToGround)

   ''' <summary>
   ''' Read-only, so clients can only query it.
   ''' </summary>
   ReadOnly Property ProgramExists() As Boolean

End Interface
End Namespace
