' Stores an entity as a numeric type plus raw byte arrays for coordinates and properties, and
' writes it as an Entity element through the shared XML writer. XmlRootAttribute names the element
' "entity" when the class is serialized with XmlSerializer.
Imports System
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

#Region "<GEntity>"
<XmlRootAttribute(ElementName:="entity")> Public Class GEntity
    Inherits GBase

    Private _Coor As Byte() = Nothing
    Private _Properties As Byte() = Nothing
    Private _Type As Integer = 0

    Public Property Coor As Byte()
        Get
            Return Me._Coor
        End Get
        Set(ByVal value As Byte())
            Me._Coor = value
        End Set
    End Property

    Public Property [Properties]() As Byte()
        Get
            Return Me._Properties
        End Get
        Set(ByVal value As Byte())
            Me._Properties = value
        End Set
    End Property

    Public Property Type() As Integer
        Get
            Return Me._Type
        End Get
        Set(ByVal value As Integer)
            Me._Type = value
        End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Optional parts are left out, not written empty: the ID attribute appears only when id is not
    ''' empty, EntityType only when Type is non-zero, and Properties only when the array exists.
    ''' ElementEnd closes Entity, so the writer is back at its starting depth.
    ''' </summary>
    Public Sub ToKml(ByRef proXmlTextWriter As TextWriter.CXmlTextWriter)
        Try
            With proXmlTextWriter
                .ElementStart("Entity")
                If id <> "" Then .AttributeString("ID", id)
                If Me.Type <> 0 Then .ElementString("EntityType", Me.Type.ToString)
                If Not (Me.Properties Is Nothing) Then .ElementByte("Properties", Me.Properties)
                .ElementEnd()
            End With
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class
#End Region
