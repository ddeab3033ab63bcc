' Holds a parcel's class string, a center point and a GCoordGeom, on top of the id and name from
' GBase, with no behavior of its own.
Option Strict Off
Option Explicit On

<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class GParcel
  Inherits GBase

#Region "Private data"
  Dim _class As String = ""
  ''' <summary>
  ''' Center and CoordGeom start as Nothing, so readers must check them before use.
  ''' </summary>
  Dim _Center As GPoint3D = Nothing
  Dim _CoordGeom As GCoordGeom = Nothing
#End Region

#Region "Public Properties"
  Public Property [class]() As String
    Get
      [class] = _class
    End Get
    Set(ByVal Value As String)
      _class = Value
    End Set
  End Property

  Public Property Center() As GPoint3D
    Get
      Center = _Center
    End Get
    Set(ByVal Value As GPoint3D)
      _Center = Value
    End Set
  End Property

  Public Property CoordGeom() As GCoordGeom
    Get
      CoordGeom = _CoordGeom
    End Get
    Set(ByVal Value As GCoordGeom)
      _CoordGeom = Value
    End Set
  End Property
#End Region

#Region "Constructors"
  Public Sub New()
    MyBase.New()
  End Sub
#End Region

End Class
