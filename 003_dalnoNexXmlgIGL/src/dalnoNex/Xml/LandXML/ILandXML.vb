' Gathers the LandXML 1.1 vocabulary as string constants: element names, attribute names,
' enumerated attribute values and ready-made XPath expressions. Two shared helpers turn a rotation
' direction and a radius into their LandXML attribute text. The XPath constants only match once
' the prefix lx is bound to the LandXML namespace in an XmlNamespaceManager. All members are
' Friend, so they serve only code in the same assembly.
Option Explicit On

Imports dalnoNex.Xml.gIGL
Namespace Global.dalnoNex.Xml.LandXML
    ''' <summary>
    ''' Acts only as a container: every member is a constant or a Shared function, so no instance is
    ''' ever needed.
    ''' </summary>
    Friend Class ILandXML

        ''' <summary>
        ''' Attribute text for a rotation direction; RotationToString is the mapping that produces
        ''' these two values.
        ''' </summary>
        Friend Const CLOCKWISE As String = "cw"
        Friend Const COUNTER_CLOCKWISE As String = "ccw"

        ''' <summary>
        ''' Namespace URI that the lx prefix has to be mapped to; elements in any other namespace
        ''' will not match the XPath constants below.
        ''' </summary>
        Friend Const NS_LandXML_1_1 As String = "http://www.landxml.org/schema/LandXML-1.1"
        ''' <summary>
        ''' URL of the schema document, distinct from the namespace URI above; this one is not the
        ''' value to bind the prefix to.
        ''' </summary>
        Friend Const XSD_LandXML_1_1 As String = "http://www.landxml.org/schema/LandXML-1.1/LandXML-1.1.xsd"
        ''' <summary>
        ''' The XE_ expressions below spell lx literally instead of using this constant, so changing
        ''' it means changing them as well.
        ''' </summary>
        Friend Const NS_Prefix As String = "lx"

        Private Const NS_Separator As String = ":"

        ' Element names
        Friend Const EN_Alignment As String = "Alignment"
        Friend Const EN_Alignments As String = "Alignments"
        Friend Const EN_Amendment As String = "Amendment"
        Friend Const EN_Application As String = "Application"
        Friend Const EN_Author As String = "Author"
        Friend Const EN_Boundary As String = "Boundary"
        Friend Const EN_Boundaries As String = "Boundaries"
        Friend Const EN_Breakline As String = "Breakline"
        Friend Const EN_Breaklines As String = "Breaklines"
        Friend Const EN_Center As String = "Center"
        Friend Const EN_Chain As String = "Chain"
        Friend Const EN_CgPoint As String = "CgPoint"
        Friend Const EN_CgPoints As String = "CgPoints"
        Friend Const EN_CoordGeom As String = "CoordGeom"
        Friend Const EN_Contour As String = "Contour"
        Friend Const EN_Contours As String = "Contours"
        Friend Const EN_CoordinateSystem As String = "CoordinateSystem"
        Friend Const EN_Curve As String = "Curve"
        Friend Const EN_DataPoints As String = "DataPoints"
        Friend Const EN_Definition As String = "Definition"
        Friend Const EN_End As String = "End"
        ''' <summary>
        ''' Some LandXML element names are single letters or short forms: a face is F, a point is P
        ''' and a point list is Pnts.
        ''' </summary>
        Friend Const EN_Face As String = "F"
        Friend Const EN_Faces As String = "Faces"
        Friend Const EN_Feature As String = "Feature"
        Friend Const EN_FeatureDictionary As String = "FeatureDictionary"
        Friend Const EN_GradeModel As String = "GradeModel"
        Friend Const EN_LandXML As String = "LandXML"
        Friend Const EN_Line As String = "Line"
        Friend Const EN_Metric As String = "Metric"
        Friend Const EN_Monuments As String = "Monuments"
        Friend Const EN_ParaCurve As String = "ParaCurve"
        Friend Const EN_Parcels As String = "Parcels"
        Friend Const EN_PI As String = "PI"
        Friend Const EN_PipeNetworks As String = "PipeNetworks"
        Friend Const EN_PlanFeatures As String = "PlanFeatures"
        Friend Const EN_PntList2D As String = "PntList2D"
        Friend Const EN_PntList3D As String = "PntList3D"
        Friend Const EN_Point As String = "P"
        Friend Const EN_Points As String = "Pnts"
        Friend Const EN_PointFiles As String = "PointFiles"
        Friend Const EN_Profile As String = "Profile"
        Friend Const EN_ProfAlign As String = "ProfAlign"
        Friend Const EN_ProfSurf As String = "ProfSurf"
        Friend Const EN_Property As String = "Property"
        Friend Const EN_Project As String = "Project"
        Friend Const EN_PVI As String = "PVI"
        Friend Const EN_Roadways As String = "Roadways"
        Friend Const EN_SourceData As String = "SourceData"
        Friend Const EN_Spiral As String = "Spiral"
        Friend Const EN_Start As String = "Start"
        Friend Const EN_Surface As String = "Surface"
        Friend Const EN_Surfaces As String = "Surfaces"
        Friend Const EN_Survey As String = "Survey"
        Friend Const EN_Units As String = "Units"
        Friend Const EN_Watersheds As String = "Watersheds"

        ' XPath expressions
        Friend Const XE_Alignment As String = "//lx:" & EN_Alignment
        Friend Const XE_Application As String = "//lx:" & EN_Application
        Friend Const XE_Definition As String = "//lx:" & EN_Definition
        ''' <summary>
        ''' The leading // searches the whole document at any depth, so XE_Faces selects every F
        ''' that is a direct child of any Faces element, across all surfaces at once.
        ''' </summary>
        Friend Const XE_Faces As String = "//lx:" & EN_Faces & "/lx:" & EN_Face
        Friend Const XE_Points As String = "//lx:" & EN_Points & "/lx:" & EN_Point
        Friend Const XE_Project As String = "//lx:" & EN_Project
        Friend Const XE_Surface As String = "//lx:" & EN_Surface
        Friend Const XE_Surfaces As String = "//lx:" & EN_Surfaces
        Friend Const XE_Units As String = "//lx:" & EN_Units

        ' Attribute names
        Friend Const XA_angularUnit As String = "angularUnit"
        Friend Const XA_areaUnit As String = "areaUnit"
        Friend Const XA_bearing As String = "bearing"
        Friend Const XA_bndType As String = "bndType"
        Friend Const XA_brkType As String = "brkType"
        Friend Const XA_chord As String = "chord"
        Friend Const XA_code As String = "code"
        Friend Const XA_company As String = "company"
        Friend Const XA_createdBy As String = "createdBy"
        Friend Const XA_crvType As String = "crvType"
        Friend Const XA_desc As String = "desc"
        Friend Const XA_dir As String = "dir"
        Friend Const XA_directionUnit As String = "directionUnit"
        Friend Const XA_edgeTrim As String = "edgeTrim"
        Friend Const XA_elev As String = "elev"
        Friend Const XA_height As String = "height"
        Friend Const XA_id As String = "id"
        Friend Const XA_label As String = "label"
        Friend Const XA_length As String = "length"
        ''' <summary>
        ''' Unlike its neighbours, this constant's name starts with a capital L, but the attribute
        ''' text it holds is linearUnit.
        ''' </summary>
        Friend Const XA_LinearUnit As String = "linearUnit"
        Friend Const XA_manufacturer As String = "manufacturer"
        Friend Const XA_manufacturerURL As String = "manufacturerURL"
        Friend Const XA_name As String = "name"
        Friend Const XA_pointGeometry As String = "pointGeometry"
        Friend Const XA_pressureUnit As String = "pressureUnit"
        Friend Const XA_radius As String = "radius"
        Friend Const XA_radiusEnd As String = "radiusEnd"
        Friend Const XA_radiusStart As String = "radiusStart"
        Friend Const XA_rot As String = "rot"
        Friend Const XA_spiType As String = "spiType"
        Friend Const XA_staStart As String = "staStart"
        Friend Const XA_state As String = "state"
        Friend Const XA_surfType As String = "surfType"
        Friend Const XA_temperatureUnit As String = "temperatureUnit"
        Friend Const XA_value As String = "value"
        Friend Const XA_version As String = "version"
        Friend Const XA_volumeUnit As String = "volumeUnit"

        ' Enumerated values
        Friend Const XV_stateType_abandoned As String = "abandoned"
        Friend Const XV_stateType_destroyed As String = "destroyed"
        Friend Const XV_stateType_existing As String = "existing"
        Friend Const XV_stateType_proposed As String = "proposed"

        ''' <summary>
        ''' INF is the radius text for a straight element and is produced by RadiusToString; TIN and
        ''' grid are surfType values, and comparisons against them are case-sensitive.
        ''' </summary>
        Friend Const XV_INF As String = "INF"
        Friend Const XV_TIN As String = "TIN"
        Friend Const XV_grid As String = "grid"

#Region " Method  -  RotationToString()"
        ''' <summary>
        ''' Maps the clockwise and counter-clockwise enum members to cw and ccw; any other value
        ''' yields an empty string instead of an error.
        ''' </summary>
        Friend Shared Function RotationToString(ByVal pveRotation As CGIGL.RotationDirectionEnum) As String
            Try

                Select Case pveRotation
                    Case CGIGL.RotationDirectionEnum.CLOCKWISE
                        Return CLOCKWISE
                    Case CGIGL.RotationDirectionEnum.COUNTER_CLOCKWISE
                        Return COUNTER_CLOCKWISE
                    Case Else
                        Return ""
                End Select

            Catch ex As Exception

                ' A Select over an enum value does not normally throw here; the wrapper keeps the
                ' same message format as the other methods in these files.
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." _
                       & Reflection.MethodBase.GetCurrentMethod.Name() _
                       & ":" & ex.Message)
            End Try
        End Function
#End Region

#Region " Method  -  RadiusToString()"
        ''' <summary>
        ''' Turns a radius into attribute text, treating exactly -1 as the marker for an infinite
        ''' radius: -1 gives INF, 250 gives 250, and any other negative value such as -2 is written
        ''' unchanged as -2.
        ''' </summary>
        Friend Shared Function RadiusToString(ByVal pvdRadius As Double) As String

            Try
                ' INF means that the radius value is infinite, 
                ' because the element represents a straight line.

                If pvdRadius = -1 Then
                    Return XV_INF
                Else
                    ' Formatted with the invariant culture, so 12.5 always prints as "12.5"
                    ' whatever the current culture's decimal separator is.
                    Return pvdRadius.ToString(System.Globalization.CultureInfo.InvariantCulture)
                End If

            Catch ex As Exception

                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." _
                      & Reflection.MethodBase.GetCurrentMethod.Name() _
                      & ":" & ex.Message)
            End Try

        End Function
#End Region

    End Class
End Namespace
