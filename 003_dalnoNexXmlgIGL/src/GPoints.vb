' Keeps a list of GPoint objects together with the coordinate reference system and linear units
' recorded for them. Add is the typed way to insert a point, while Items hands out the list
' itself.
Option Strict Off
Option Explicit On

<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class GPoints

#Region "Private Data"
  Private _CRS As CGIGL.CoordinateReferenceSystemEnum
  Private _Items As New ArrayList
  Private _LinearUnits As CGIGL.LinearUnitsEnum
#End Region

#Region "Public Properties"
  Public Property CoordinateReferenceSystem() As CGIGL.CoordinateReferenceSystemEnum
    Get
      CoordinateReferenceSystem = _CRS
    End Get
    Set(ByVal Value As CGIGL.CoordinateReferenceSystemEnum)
      _CRS = Value
    End Set
  End Property

  ''' <summary>
  ''' Read-only only in that the list cannot be replaced. Callers get the live ArrayList and can add
  ''' or remove any object through it, bypassing the GPoint-only Add.
  ''' </summary>
  Public ReadOnly Property Items() As ArrayList
    Get
      Items = _Items
    End Get
  End Property

  Public Property LinearUnits() As CGIGL.LinearUnitsEnum
    Get
      LinearUnits = _LinearUnits
    End Get
    Set(ByVal Value As CGIGL.LinearUnitsEnum)
      _LinearUnits = Value
    End Set
  End Property
#End Region

#Region "Constructors"
  Public Sub New()
    MyBase.New()
  End Sub
#End Region

#Region "Public Methods"
  Public Sub Add(ByVal pvoPoint As GPoint)
    Try
      ' Appends the point as given: Nothing and duplicates are accepted, and the point's own
      ' system is not compared with this collection's.
      _Items.Add(pvoPoint)
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & _
                          Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Sub
#End Region

End Class
