' Ordered list of GPoint5D objects in a replaceable ArrayList. Add appends to it; there is no
' string parsing or output here.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports dalnoNex.Xml.TextWriter


<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GPointList5D

    ''' <summary>
    ''' The setter installs the caller's ArrayList itself, so later calls to Add append to that same
    ''' list.
    ''' </summary>
    Public Property Items() As ArrayList
        Set(ByVal Value As ArrayList)
            _Items = Value
        End Set
        Get
            Return _Items
        End Get
    End Property
    Private _Items As New ArrayList

#Region "Constructors"

    Sub New()
        'do nothing
    End Sub

#End Region

#Region "Methods"

    Public Sub Add(ByVal pvoPoint5D As GPoint5D)
        Try
            _Items.Add(pvoPoint5D)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

#End Region

End Class
