' Keeps an ordered list of faces. Add appends a GFace and rethrows any failure with the type and
' method name put before the message. Items returns the live list, so callers can read or change
' it directly.
Option Strict Off
Option Explicit On

#Region "<GFaces>"
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class GFaces
    Private _Items As ArrayList = New Collections.ArrayList

    Public Sub New()

    End Sub

    Public ReadOnly Property Items() As ArrayList
        Get
            Return Me._Items
        End Get
    End Property

    Public Sub Add(ByVal pvoFace As GFace)
        Try
            Me._Items.Add(pvoFace)
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class
#End Region
