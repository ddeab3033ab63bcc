' The host program's part: creates the coordinate class and points it at its folders (GeoCoord.exe and the
' coordinate data sit beside this program; the bin folder keeps its trailing separator, so that the class's
' bin & "\GeoCoord.exe" stays a file of that folder under MONO_IOMAP), then converts the point given on the
' command line or, with a flag, shows a dialog or the coordinate system picker.
'   evneMexExample SOURCE DESTINATION X Y [Z] [/su meters|feet] [/du meters|feet]
'   evneMexExample /converter | /lookup | /prompt [INITIAL] | /zone LON LAT | /systems LON LAT
Imports System.IO

Module Program
    Function Main(ByVal args() As String) As Integer
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        Dim work As String = Path.Combine(Path.GetTempPath(), "evneMexExample")
        Directory.CreateDirectory(Path.Combine(work, "custom"))

        Dim geo As New evneMex.evneMex
        geo.DialogTitle = "Select a coordinate system"
        geo.DialogBackground = &HF0F0F0
        geo.BinFolderPath = bin
        geo.WorkingFolderPath = work
        geo.FavoritesFilePath = Path.Combine(work, "favorites.xml")
        geo.CustomCoordinateFolderPath = Path.Combine(work, "custom") & Path.DirectorySeparatorChar
        geo.CoordinateDataPath = Path.Combine(bin, "Data")

        Select Case If(args.Length > 0, args(0), "")
            Case "/converter"
                geo.ShowConverter()
            Case "/lookup"
                geo.ShowProjectedSystemLookup()
            Case "/prompt"
                Console.WriteLine("picked: [{0}]", geo.PromptUserForCoordSysFnS(If(args.Length > 1, args(1), "")))
            Case "/zone"
                Console.WriteLine(geo.WGS84UTMZoneFromWGS84LongLatFnS(Val(args(1)), Val(args(2))))
            Case "/systems"
                For Each item As String In Split(geo.ProjectedSystemsThatContainWGS84LongLatFnS(Val(args(1)), Val(args(2))), "|")
                    Console.WriteLine(item.Replace("^", "  "))
                Next
            Case ""
                Console.WriteLine("usage: evneMexExample SOURCE DESTINATION X Y [Z] [/su meters|feet] [/du meters|feet]")
                Console.WriteLine("       evneMexExample /converter | /lookup | /prompt [INITIAL] | /zone LON LAT | /systems LON LAT")
                Return 1
            Case Else
                geo.SourceCoordinateSystem = args(0)
                geo.DestinationCoordinateSystem = args(1)
                Dim x As Double = Val(args(2)), y As Double = Val(args(3)), z As Double = 0
                For i As Integer = 4 To args.Length - 1
                    Select Case args(i)
                        Case "/su" : geo.SourceUnits = If(args(i + 1) = "feet", evneMex.evneMex.enProjectUnits.Feet, evneMex.evneMex.enProjectUnits.Meters) : i += 1
                        Case "/du" : geo.DestinationUnits = If(args(i + 1) = "feet", evneMex.evneMex.enProjectUnits.Feet, evneMex.evneMex.enProjectUnits.Meters) : i += 1
                        Case Else : z = Val(args(i))
                    End Select
                Next
                Console.WriteLine("{0} ({1}): {2} {3} {4}", geo.SourceCoordinateSystem, geo.SourceUnits, x, y, z)
                If Not geo.ConvertCoordinateSucceededFnB(x, y, z) Then
                    Console.WriteLine("conversion failed")
                    Return 1
                End If
                Console.WriteLine("{0} ({1}): {2} {3} {4}", geo.DestinationCoordinateSystem, geo.DestinationUnits, x, y, z)
        End Select
        Return 0
    End Function
End Module
