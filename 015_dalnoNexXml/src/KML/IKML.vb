' Holds the shared vocabulary for writing KML: element and attribute names, altitude modes, unit
' names, hemisphere letters, default values and colour constants, plus KmlColorString overloads.
' These overloads build colour text from separate components, a System.Drawing.Color or a packed
' VB6 colour integer. Most names are Friend and so reachable only inside this assembly; the Public
' ones form the part callers outside it can use. KCoordinates relies on NoElevation and the
' hemisphere letters to decide what it stores and writes.
Namespace KML
<System.Runtime.InteropServices.GuidAttribute("285FE59C-500C-468b-B6AF-3C34EDCA7BDB")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class IKML
    ''' <summary>
    ''' The three altitudeMode values KML accepts; DV_altitudeMode below repeats the clamp-to-ground
    ''' one.
    ''' </summary>
    Public Const AltitudeMode_absolute As String = "absolute"
    Public Const AltitudeMode_clampToGround As String = "clampToGround"
    Public Const AltitudeMode_relativeToGround As String = "relativeToGround"

    ''' <summary>
    ''' Default values used where a KML element is left unset.
    ''' </summary>
    Public Const DV_altitudeMode As String = "clampToGround"
    Public Const DV_color As String = "#ffffffff"
    Public Const DV_colorMode As String = "normal"
    Public Const DV_fill As Boolean = True
    Public Const DV_heading As Double = 0
    Public Const DV_open As Boolean = True
    Public Const DV_outline As Boolean = True
    Public Const DV_scale As Double = 1
    Public Const DV_visibility As Boolean = True
    Public Const DV_width As Double = 1

    ''' <summary>
    ''' XML attribute names, as opposed to the element names further down.
    ''' </summary>
    Friend Const attribute_id As String = "id"
    Friend Const attribute_x As String = "x"
    Friend Const attribute_xunits As String = "xunits"
    Friend Const attribute_y As String = "y"
    Friend Const attribute_yunits As String = "yunits"

    ''' <summary>
    ''' Direction letters compared by the KCoordinates constructor to decide whether a positive
    ''' latitude or longitude is negated.
    ''' </summary>
    Friend Const HEMI_NORTH As String = "N"
    Friend Const HEMI_SOUTH As String = "S"
    Friend Const EOW_EAST As String = "E"
    Friend Const EOW_WEST As String = "W"

    ''' <summary>
    ''' KML element names; XML names are case-sensitive, so the casing here must match KML exactly.
    ''' </summary>
    Friend Const element_address As String = "address"
    Friend Const element_altitude As String = "altitude"
    Friend Const element_altitudeMode As String = "altitudeMode"
    Friend Const element_color As String = "color"
    Friend Const element_colorMode As String = "colorMode"
    Friend Const element_coordinates As String = "coordinates"
    Friend Const element_description As String = "description"
    Friend Const element_Document As String = "Document"
    Friend Const element_east As String = "east"
    Friend Const element_extrude As String = "extrude"
    Friend Const element_fill As String = "fill"
    Public Const element_Folder As String = "Folder"
    Friend Const element_GroundOverlay As String = "GroundOverlay"
    Friend Const element_heading As String = "heading"
    Friend Const element_href As String = "href"
    Friend Const element_Icon As String = "Icon"
    Friend Const element_IconStyle As String = "IconStyle"
    Friend Const element_key As String = "key"
    Public Const element_kml As String = "kml"
    Friend Const element_LabelStyle As String = "LabelStyle"
    Friend Const element_latitude As String = "latitude"
    Friend Const element_LatLonBox As String = "LatLonBox"
    Friend Const element_LinearRing As String = "LinearRing"
    Friend Const element_LineString As String = "LineString"
    Friend Const element_LineStyle As String = "LineStyle"
    Friend Const element_Link As String = "Link"
    Friend Const element_Location As String = "Location"
    Friend Const element_LookAt As String = "LookAt"
    Friend Const element_longitude As String = "longitude"
    Friend Const element_model As String = "model"
    Public Const element_name As String = "name"
    Friend Const element_north As String = "north"
    Friend Const element_open As String = "open"
    Friend Const element_Orientation As String = "Orientation"
    Friend Const element_outline As String = "outline"
    Friend Const element_overlayXY As String = "overlayXY"
    Friend Const element_Pair As String = "Pair"
    Friend Const element_phoneNumber As String = "phoneNumber"
    Friend Const element_Placemark As String = "Placemark"
    Friend Const element_Point As String = "Point"
    Friend Const element_PolyStyle As String = "PolyStyle"
    ''' <summary>
    ''' Prefix for a reference to a style by id inside the same document.
    ''' </summary>
    Friend Const element_pound As String = "#"
    Friend Const element_range As String = "range"
    Friend Const element_roll As String = "roll"
    Friend Const element_rotation As String = "rotation"
    Friend Const element_rotationXY As String = "rotationXY"
    Friend Const element_scale As String = "scale"
    ''' <summary>
    ''' Differs from element_scale only by case; being case-sensitive, XML treats "Scale" and
    ''' "scale" as two separate elements.
    ''' </summary>
    Friend Const element_ScaleTag As String = "Scale"
    Friend Const element_ScreenOverlay As String = "ScreenOverlay"
    Friend Const element_screenXY As String = "screenXY"
    Friend Const element_size As String = "size"
    Friend Const element_south As String = "south"
    Friend Const element_Style As String = "Style"
    Friend Const element_StyleMap As String = "StyleMap"
    Public Const element_styleURL As String = "styleUrl"
    Friend Const element_tessellate As String = "tessellate"
    Friend Const element_tilt As String = "tilt"
    Friend Const element_visibility As String = "visibility"
    Friend Const element_west As String = "west"
    Friend Const element_width As String = "width"
    Friend Const element_x As String = "x"
    Friend Const element_y As String = "y"
    Friend Const element_z As String = "z"

    ''' <summary>
    ''' KML colours are written alpha, blue, green, red, so RED ends in ff and BLUE has ff right
    ''' after the alpha.
    ''' </summary>
    Public Const element_color_value_BLACK As String = "#ff000000"
    Public Const element_color_value_BLUE As String = "#ffff0000"
    Public Const element_color_value_GREEN As String = "#ff00ff00"
    Public Const element_color_value_RED As String = "#ff0000ff"
    Public Const element_color_value_WHITE As String = "#ffffffff"

    ''' <summary>
    ''' KML booleans are written as 1 and 0 rather than true and false.
    ''' </summary>
    Friend Const element_boolean_value_TRUE As String = "1"
    Friend Const element_boolean_value_FALSE As String = "0"

    ''' <summary>
    ''' Sentinel meaning no altitude; an altitude equal to this exactly is treated as absent by
    ''' KCoordinates.
    ''' </summary>
    Public Const NoElevation As Double = -909090

    ''' <summary>
    ''' Values for the xunits and yunits attributes of overlay positions.
    ''' </summary>
    Public Const Units_pixels As String = "pixels"
    Public Const Units_fraction As String = "fraction"
    Public Const Units_insetPixels As String = "insetPixels"

    Public Const xml_ns_Google_Earth As String = "http://earth.google.com/kml/2.2"
    ''' <summary>
    ''' Builds a colour in KML order from separate components, opaque unless an alpha is given.
    ''' </summary>
    Public Shared Function KmlColorString(ByVal pviRed As System.Int16, ByVal pviGreen As System.Int16, ByVal pviBlue As System.Int16, Optional ByVal pviAlpha As System.Int16 = 255) As String
        Dim lsBuilder As System.Text.StringBuilder = New System.Text.StringBuilder
        Try

            If pviRed > 255 Then Throw New ArgumentOutOfRangeException("Red")
            If pviGreen > 255 Then Throw New ArgumentOutOfRangeException("Green")
            If pviBlue > 255 Then Throw New ArgumentOutOfRangeException("Blue")
            If pviAlpha > 255 Then Throw New ArgumentOutOfRangeException("Alpha")

            ' Appended alpha, blue, green, red, the reverse of the red, green, blue argument
            ' order.
            lsBuilder.Append(dalnoNex.Utilities.Conversion.Convert.ToHexString(pviAlpha))
            lsBuilder.Append(dalnoNex.Utilities.Conversion.Convert.ToHexString(pviBlue))
            lsBuilder.Append(dalnoNex.Utilities.Conversion.Convert.ToHexString(pviGreen))
            lsBuilder.Append(dalnoNex.Utilities.Conversion.Convert.ToHexString(pviRed))

            Return lsBuilder.ToString

        Catch oEx As Exception
            Throw New Exception("Error in KmlColorString:" & oEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes red, green and blue from a System.Drawing.Color; the Color's own alpha is ignored in
    ''' favour of pviAlpha.
    ''' </summary>
    Public Shared Function KmlColorString(ByVal pvoColor As System.Drawing.Color, Optional ByVal pviAlpha As System.Int16 = 255) As String

        Try
            Dim lsBuilder As System.Text.StringBuilder = New System.Text.StringBuilder

            If pviAlpha > 255 Then Throw New ArgumentOutOfRangeException("Alpha")

            lsBuilder.Append(dalnoNex.Utilities.Conversion.Convert.ToHexString(pviAlpha))
            lsBuilder.Append(dalnoNex.Utilities.Conversion.Convert.ToHexString(pvoColor.B))
            lsBuilder.Append(dalnoNex.Utilities.Conversion.Convert.ToHexString(pvoColor.G))
            lsBuilder.Append(dalnoNex.Utilities.Conversion.Convert.ToHexString(pvoColor.R))

            Return lsBuilder.ToString

        Catch oEx As Exception
            Throw New Exception("Error in KmlColorString:" & oEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accepts a packed VB6 colour integer and always produces a fully opaque colour.
    ''' </summary>
    Public Shared Function KmlColorString(ByVal pviVB6Color As Integer) As String
        Dim liBlue As System.Int16
        Dim liGreen As System.Int16
        Dim liRed As System.Int16

        Try
            Dim lsBuilder As New System.Text.StringBuilder

            ' Fills liRed, liGreen and liBlue from the packed integer before they are written.
            dalnoNex.Utilities.Conversion.Convert.RGBColor(pviVB6Color, liRed, liGreen, liBlue)

            lsBuilder.Append(dalnoNex.Utilities.Conversion.Convert.ToHexString(CShort(255)))
            lsBuilder.Append(dalnoNex.Utilities.Conversion.Convert.ToHexString(liBlue))
            lsBuilder.Append(dalnoNex.Utilities.Conversion.Convert.ToHexString(liGreen))
            lsBuilder.Append(dalnoNex.Utilities.Conversion.Convert.ToHexString(liRed))

            Return lsBuilder.ToString

        Catch oEx As Exception
            Throw New Exception("Error in KmlColorString:" & oEx.Message)
        End Try
    End Function

End Class
End Namespace
