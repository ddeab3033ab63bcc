' Ordered collection of GPoint2D objects kept in an ArrayList, which Add appends to and Items
' exposes.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
<ClassInterface(ClassInterfaceType.AutoDual)> _
<GuidAttribute("296A2CB8-42CA-4606-B886-BBEC8AE4FE06")> _
Public Class GPoint2Ds

    ''' <summary>
    ''' Only the reference is read-only: the returned ArrayList is the live list, so callers can add
    ''' or remove entries in it directly.
    ''' </summary>
    Public ReadOnly Property Items() As ArrayList
        Get
            Return _Items
        End Get
    End Property
    Private _Items As New ArrayList

#Region "Constructors"

    Sub New()
    End Sub

#End Region

#Region "Methods"

    Public Sub Add(ByVal pvoPoint As GPoint2D)
        Try
            _Items.Add(pvoPoint)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

#End Region

End Class
