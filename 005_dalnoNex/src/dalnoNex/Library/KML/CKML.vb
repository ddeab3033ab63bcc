' Writes a KML file through a CXmlTextWriter held in one private field. A constructor taking a
' file name opens the document and the root kml element, and the two-argument one also opens a
' named Folder. Most Add methods build KML objects that write themselves through that writer,
' StyleUrlAdd writes directly, and Close ends the document. Calls must follow document order,
' because each write goes into whatever element is open at that moment. CDATA is a shared helper
' for HTML text.
Imports System.Runtime.InteropServices
Imports System.Text
Namespace dalnoNex.Library.KML
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CKML

    ''' <summary>
    ''' Only the constructors taking a file name create the writer. After the parameterless one it
    ''' stays Nothing, and every member that uses it fails with a null reference.
    ''' </summary>
    Private oXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter
    Public ReadOnly Property XmlFileName() As String
        Get
            Return oXmlTextWriter.XmlFileName
        End Get
    End Property

    Public Sub New()

        Try
            ' Nothing needed
        Catch ex As Exception
            Throw New Exception("Error in CKML constructor() :" & ex.Message)
        End Try

    End Sub
    Public Sub New(ByVal pvsXmlFileName As String)
        MyClass.New()

        Try
            ' Opens the file, starts the document and opens the root kml element in its namespace;
            ' Close later ends it.
            oXmlTextWriter = New dalnoNex.Xml.TextWriter.CXmlTextWriter(pvsXmlFileName)
            oXmlTextWriter.DocumentStart()
            oXmlTextWriter.ElementStartNS("kml", "http://earth.google.com/kml/2.2")
        Catch ex As Exception
            Throw New Exception("Error in CKML constructor(file) :" & ex.Message)
        End Try

    End Sub
    Public Sub New(ByVal pvsXmlFileName As String, ByVal pvsFolderName As String)
        MyClass.New()

        Try
            oXmlTextWriter = New dalnoNex.Xml.TextWriter.CXmlTextWriter(pvsXmlFileName)
            oXmlTextWriter.DocumentStart()
            oXmlTextWriter.ElementStartNS("kml", "http://earth.google.com/kml/2.2")
            ' Also opens a named Folder element right away, so content added afterwards lands
            ' inside it.
            oXmlTextWriter.ElementStart("Folder")
            oXmlTextWriter.ElementString("name", pvsFolderName)
        Catch ex As Exception
            Throw New Exception("Error in CKML constructor(file,folder) :" & ex.Message)
        End Try

    End Sub

    Public Enum AltitudeModeEnum
        clampToGround
        relativeToGround
        absolute
    End Enum
    ''' <summary>
    ''' Maps each enum member to its name. A value outside the three members, possible by casting an
    ''' integer, throws ArgumentException, which the Catch rewraps as a plain Exception.
    ''' </summary>
    Friend Shared Function AltitudeModeToString(ByVal pveAltitudeMode As AltitudeModeEnum) As String
        Try
            Dim lsReturn As String
            Select Case pveAltitudeMode
                Case AltitudeModeEnum.absolute
                    lsReturn = "absolute"
                Case AltitudeModeEnum.clampToGround
                    lsReturn = "clampToGround"
                Case AltitudeModeEnum.relativeToGround
                    lsReturn = "relativeToGround"
                Case Else
                    Throw New ArgumentException("Unknown Altitude Mode", "pveAltitudeMode")
            End Select
            Return lsReturn
        Catch ex As Exception
            Throw New Exception("Error in AltitudeModeToString :" & ex.Message)
        End Try
    End Function
    Public Shared Function CDATA(ByVal pvsString As String) As String
        ' XML Meta-characters are not legal in XML value or attribute strings.
        ' However, they are necessary in HTML content used for balloons, etc.
        ' This function wraps a string in a CDATA section so that an XML parser
        ' will not try to process the contained XML meta characters.

        Try
            ' Capacity is the input length plus 12, the nine characters of the opening marker and
            ' the three of the closing one, so the builder never grows. A Nothing input fails on
            ' Length and is rewrapped.
            Dim lvsb As New System.Text.StringBuilder(pvsString.Length + 12)
            lvsb.Append("<![CDATA[")
            lvsb.Append(pvsString)
            lvsb.Append("]]>")
            Return lvsb.ToString()
        Catch ex As Exception
            Throw New Exception("Error in CDATA :" & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' FolderEnd ends one element without naming it, so calls must nest: each FolderStart needs one
    ''' matching FolderEnd before Close.
    ''' </summary>
    Public Sub FolderStart(ByVal pvsFolderName As String)

        Try
            ' Opens up "folder" element and sets name element
            ' This will later be closed with FolderEnd() method call
            oXmlTextWriter.ElementStart("Folder")
            oXmlTextWriter.ElementString("name", pvsFolderName)
        Catch ex As Exception
            Throw New Exception("Error in FolderStart :" & ex.Message)
        End Try

    End Sub
    Public Sub FolderEnd()

        Try
            ' Closes the folder element
            oXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in FolderEnd :" & ex.Message)
        End Try

    End Sub
    Public Sub LookAtAdd(ByVal pvdLongitude As Double, ByVal pvdLatitude As Double, Optional ByVal pvlAltitudeMeters As Long = 0, Optional ByVal pvlRange As Long = 0, Optional ByVal pvdTilt As Double = 0, Optional ByVal pvdHeading As Double = 0, Optional ByVal pveAltitudeMode As String = "clampToGround")

        Try

            ' The altitude mode arrives as a string and goes to KLookAt unchanged, so it is not
            ' checked against AltitudeModeEnum here. Altitude and range are Long, while tilt and
            ' heading are Double.
            Dim pvoXmlLookAt As New dalnoNex.Xml.KML.KLookAt(pvdLongitude, pvdLatitude, pvlAltitudeMeters, pvlRange, pvdTilt, pvdHeading, pveAltitudeMode)
            pvoXmlLookAt.ToKml(oXmlTextWriter)

        Catch ex As Exception
            Throw New Exception("Error in LookAtAdd :" & ex.Message)
        End Try

    End Sub


    Public Sub PlacemarkAdd(ByVal pvsPointName As String, ByVal pvdLongitude As Double, ByVal pvdLatitude As Double, Optional ByVal pvdAltitudeMeters As Double = 0, Optional ByVal pvsDescription As String = "")

        Try

            Dim lvsPointName As String = pvsPointName
            ' Builds a point from the coordinates with fixed "E" and "N" arguments, wraps it in a
            ' placemark with the name and description, and writes it at the writer's current
            ' position.
            Dim lvoPlacemarkGeometry As dalnoNex.Xml.KML.KGeometry = New dalnoNex.Xml.KML.KPoint(New dalnoNex.Xml.KML.KCoordinates(pvdLongitude, pvdLatitude, pvdAltitudeMeters, "E", "N"))
            Dim lvoPlacemark As New dalnoNex.Xml.KML.KPlacemark(lvsPointName, lvoPlacemarkGeometry, pvsDescription, "")
            lvoPlacemark.ToKml(oXmlTextWriter)
        Catch ex As Exception
            Throw New Exception("Error in PlacemarkAdd :" & ex.Message)
        End Try


    End Sub
    Public Sub PointAdd(ByVal pvdLongitude As Double, ByVal pvdLatitude As Double, Optional ByVal pvlAltitudeMeters As Long = 0)

        Try

            ' Writes a bare point with no placemark around it; here the altitude is a Long, unlike
            ' PlacemarkAdd's Double.
            Dim pvoXmlKmlPoint As New dalnoNex.Xml.KML.KPoint(New dalnoNex.Xml.KML.KCoordinates(pvdLongitude, pvdLatitude, pvlAltitudeMeters, "E", "N"))
            pvoXmlKmlPoint.ToKml(oXmlTextWriter)

        Catch ex As Exception
            Throw New Exception("Error in PointAdd :" & ex.Message)
        End Try

    End Sub
    Public Sub StyleUrlAdd(ByVal pvsStyleUrl As String)

        Try
            ' Adds style url element
            oXmlTextWriter.ElementString("styleUrl", pvsStyleUrl)
        Catch ex As Exception
            Throw New Exception("Error in StyleUrlAdd :" & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Ends one open element, then the document, then closes the writer. Folders opened with
    ''' FolderStart must already be closed so that the element ended here is the one left open by
    ''' the constructor.
    ''' </summary>
    Public Sub Close()

        Try
            ' Close Document
            oXmlTextWriter.ElementEnd()
            oXmlTextWriter.DocumentEnd()
            oXmlTextWriter.Close()
        Catch ex As Exception
            Throw New Exception("Error in Close :" & ex.Message)
        End Try

    End Sub

End Class
End Namespace
