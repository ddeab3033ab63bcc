' Describes how labels are drawn and writes a LabelStyle element with an optional id, the base
' color fields, and a scale only when it is not 1.
Imports System
Imports System.Runtime.InteropServices

Namespace KML
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KLabelStyle
    Inherits KColorStyle

#Region "Member Variables"
    Public Property scale As Double
#End Region

#Region "Constructors, initalize and dispose"
    Public Sub New()
        Try
            ' Sets the auto-property's backing field directly, giving a default scale of 1.
            _scale = 1
        Catch axExcept As Exception
            Throw New Exception("Error in KLabelStyle.New():" & axExcept.Message)
        End Try
    End Sub
    Public Sub New(ByVal pviLabelColor As Integer, Optional ByVal pvdScale As Double = 1)
        ' Runs the default constructor first, so scale starts at 1 before an explicit value
        ' replaces it.
        Me.New()
        Try
            Dim lsColor As String = IKML.KmlColorString(pviLabelColor)
            color = lsColor
            If pvdScale <> 1 Then scale = pvdScale
        Catch axExcept As Exception
            Throw New Exception("Error in KLabelStyle.New():" & axExcept.Message)
        End Try
    End Sub
#End Region

    Public Overloads Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("LabelStyle")
            If id <> "" Then proXmlTextWriter.AttributeString("id", id)
            MyBase.ToKml(proXmlTextWriter)
            ' Invariant culture keeps the decimal point, so 0.8 prints as 0.8 in any locale.
            If scale <> 1 Then proXmlTextWriter.ElementString("scale", scale.ToString(System.Globalization.CultureInfo.InvariantCulture))
            proXmlTextWriter.ElementEnd()
        Catch axExcept As Exception
            Throw New Exception("Error in KLabelStyle.ToKml():" & axExcept.Message)
        End Try
    End Sub
End Class
End Namespace
