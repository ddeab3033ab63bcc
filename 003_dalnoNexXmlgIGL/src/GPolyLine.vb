' Keeps a polyline's vertices in two separate lists, one for 2D points and one for 3D points; the
' list used depends on which Add overload the caller's point type selects. Both overloads drop a
' point whose X and Y equal those of the last stored point. Consecutive duplicates therefore never
' enter a list, while a repeat of an earlier, non-adjacent point is kept.
Option Explicit On
Option Strict On

Imports System
Imports System.Runtime.InteropServices

<GuidAttribute("56B5773D-D5EA-455f-B0DE-EC326143DCC3")> _
<ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class GPolyLine
    Inherits GBase

#Region "Declarations"

    ''' <summary>
    ''' Replacing either list swaps the object; points added earlier through Add stay in the old
    ''' list.
    ''' </summary>
    Public Property PointList2D() As GPointList2D
        Set(ByVal Value As GPointList2D)
            _Items2D = Value
        End Set
        Get
            Return _Items2D
        End Get
    End Property
    Private _Items2D As New GPointList2D
    Public Property PointList3D() As GPointList3D
        Set(ByVal Value As GPointList3D)
            _Items3D = Value
        End Set
        Get
            Return _Items3D
        End Get
    End Property
    Private _Items3D As New GPointList3D

#End Region

#Region "Constructors"

    Sub New()
        'do nothing
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' A GPoint3D or GPoint4D argument binds to the 3D overload as the closer match. With last
    ''' point (1, 2), adding (1, 2) is skipped and adding (1, 3) is appended; an empty list always
    ''' takes the point.
    ''' </summary>
    Public Sub Add(ByVal pvoPoint As GPoint2D)
        Dim loPoint As GPoint2D
        Try
            If Me.PointList2D.Items.Count > 0 Then
                loPoint = CType(Me.PointList2D.Items.Item(PointList2D.Items.Count - 1), GPoint2D)
                If loPoint.X = pvoPoint.X And loPoint.Y = pvoPoint.Y Then
                    'do nothing, skip this point
                Else
                    Me.PointList2D.Add(pvoPoint)
                End If
            Else
                Me.PointList2D.Add(pvoPoint)
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only X and Y are compared. With last point (1, 2, 5), adding (1, 2, 9) is skipped even
    ''' though its height differs.
    ''' </summary>
    Public Sub Add(ByVal pvoPoint As GPoint3D)
        Dim loPoint As GPoint3D
        Try
            If Me.PointList3D.Items.Count > 0 Then
                loPoint = CType(Me.PointList3D.Items.Item(Me.PointList3D.Items.Count - 1), GPoint3D)
                If loPoint.X = pvoPoint.X And loPoint.Y = pvoPoint.Y Then
                    'do nothing, skip this point
                Else
                    Me.PointList3D.Add(pvoPoint)
                End If
            Else
                Me.PointList3D.Add(pvoPoint)
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

#End Region

End Class
