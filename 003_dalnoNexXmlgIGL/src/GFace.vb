' Represents one surface face as up to four integer point indices and writes it to LandXML as a
' single F element whose text comes from ToString. A value of 0 doubles as "unset": the default
' constructor leaves every index at 0, and a zero Point4 is left out of the text, so three-index
' and four-index faces share one format.
Option Strict Off
Option Explicit On

#Region "<GFace>"
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class GFace
    Inherits GBase

    Private _Point1 As Integer = 0
    Private _Point2 As Integer = 0
    Private _Point3 As Integer = 0
    Private _Point4 As Integer = 0

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Leaves Point4 at 0, which ToString treats as absent, so the face is written with three
    ''' indices.
    ''' </summary>
    Public Sub New(ByVal pviPoint1 As Integer, ByVal pviPoint2 As Integer, ByVal pviPoint3 As Integer)
        Me.New()
        Me._Point1 = pviPoint1
        Me._Point2 = pviPoint2
        Me._Point3 = pviPoint3
    End Sub

    ''' <summary>
    ''' A Point4 of 0 passed here is stored but not written, giving the same output as the
    ''' three-index constructor.
    ''' </summary>
    Public Sub New(ByVal pviPoint1 As Integer, ByVal pviPoint2 As Integer, ByVal pviPoint3 As Integer, ByVal pviPoint4 As Integer)
        Me.New()
        Me._Point1 = pviPoint1
        Me._Point2 = pviPoint2
        Me._Point3 = pviPoint3
        Me._Point4 = pviPoint4
    End Sub

    Public Overloads Property Point1() As Integer
        Get
            Return Me._Point1
        End Get
        Set(ByVal Value As Integer)
            Me._Point1 = Value
        End Set
    End Property

    Public Overloads Property Point2() As Integer
        Get
            Return Me._Point2
        End Get
        Set(ByVal Value As Integer)
            Me._Point2 = Value
        End Set
    End Property

    Public Overloads Property Point3() As Integer
        Get
            Return Me._Point3
        End Get
        Set(ByVal Value As Integer)
            Me._Point3 = Value
        End Set
    End Property

    Public Overloads Property Point4() As Integer
        Get
            Return Me._Point4
        End Get
        Set(ByVal Value As Integer)
            Me._Point4 = Value
        End Set
    End Property

    Public Sub ToLandXml(ByRef proXmlTextWriter As TextWriter.CXmlTextWriter)
        Try
            ' For example, Point1 4, Point2 7, Point3 9 and Point4 12 produce an F element
            ' containing "4 7 9 12".
            proXmlTextWriter.ElementString("F", Me.ToString)

        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Written as three indices separated by single spaces. For example, Point1 4, Point2 7 and
    ''' Point3 9 give "4 7 9". Zero values are written as "0", not left out; Point4 follows as a
    ''' fourth index when it is set, as by the four-point constructor.
    ''' </summary>
    Public Overrides Function ToString() As String
        Try
            Return Me.Point1.ToString & " " & Me.Point2.ToString & " " & Me.Point3.ToString & If(Me.Point4 <> 0, " " & Me.Point4.ToString, "")

        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

End Class
#End Region
