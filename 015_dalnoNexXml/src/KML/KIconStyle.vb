' Describes how icons are drawn and writes an IconStyle element: an optional id attribute, the
' color fields from the base style, then the icon href, scale and heading. Scale and heading are
' written only when they differ from 1 and 0, using invariant culture so that 1.5 prints with a
' dot in every locale.
Imports System
Imports System.Runtime.InteropServices

Namespace KML
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KIconStyle
    Inherits KColorStyle

#Region "Member Variables"
    Public Property heading As Double = 0
    Public Property Icon As KIcon = Nothing
    Public Property scale As Double = 1
#End Region

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal pvsKmlColor As String, Optional ByVal pvdScale As Double = 1)
        MyBase.New()
        color = pvsKmlColor
        ' Only a scale other than 1 is stored; otherwise the default of 1 stays.
        If pvdScale <> 1 Then scale = pvdScale
    End Sub
    Public Sub New(ByVal pviIconColor As Integer, Optional ByVal pvdScale As Double = 1)
        Try
            ' The integer color is turned into the color string by IKML.KmlColorString; if that
            ' fails, the error is rethrown as a constructor error.
            Dim lsColor As String = IKML.KmlColorString(pviIconColor)
            color = lsColor
            If pvdScale <> 1 Then scale = pvdScale
        Catch axExcept As Exception
            Throw New Exception("Error in KIconStyle.New():" & axExcept.Message)
        End Try
    End Sub
    Public Overloads Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("IconStyle")
            ' The id attribute must be written before the base writes any child element.
            If id <> "" Then proXmlTextWriter.AttributeString("id", id)
            MyBase.ToKml(proXmlTextWriter)
            ' Icon is used with StyleMap
            If Not Icon Is Nothing Then
                ' Written inline from Icon.href, so an icon with an empty href still yields an
                ' Icon element with an empty href, unlike KIcon.ToKml.
                proXmlTextWriter.ElementStart("Icon")
                proXmlTextWriter.ElementString("href", Icon.href)
                proXmlTextWriter.ElementEnd()
            End If
            If scale <> 1 Then proXmlTextWriter.ElementString("scale", scale.ToString(System.Globalization.CultureInfo.InvariantCulture))
            If heading <> 0 Then proXmlTextWriter.ElementString("heading", heading.ToString(System.Globalization.CultureInfo.InvariantCulture))
            proXmlTextWriter.ElementEnd()
        Catch axExcept As Exception
            Throw New Exception("Error in KIconStyle.ToKml():" & axExcept.Message)
        End Try
    End Sub
End Class
End Namespace
