' Reads the screen's horizontal and vertical DPI once and scales pixel values from a 96-DPI base
' to those DPI values, one axis at a time.
Option Explicit On
Namespace dalnoNex.Library.Net

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class CDPI

    Friend ReadOnly Property DpiX() As Integer
        Get
            Return _dpiX
        End Get
    End Property
    Private _dpiX As Integer


    Friend ReadOnly Property DpiY() As Integer
        Get
            Return _dpiY
        End Get
    End Property
    Private _dpiY As Integer

    ''' <summary>
    ''' The DPI values are read only here, so this instance does not see later DPI changes.
    ''' </summary>
    Public Sub New()

        Try
            _dpiX = CNET.ScreenPixelsX()
            _dpiY = CNET.ScreenPixelsY()
        Catch theException As Exception
            Throw New Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + ":" & theException.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Scales x by DpiX/96 through MulDiv; at 144 DPI, 10 becomes 10*144/96 = 15, and at 96 DPI
    ''' values stay unchanged.
    ''' </summary>
    Public Function ScaleX(ByVal x As Integer) As Integer

        Try
            Return CNET.MulDiv(x, DpiX, 96)
        Catch theException As Exception
            Throw New Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + ":" & theException.Message)
        End Try

    End Function

    ''' <summary>
    ''' Does the same as ScaleX, using the vertical DPI.
    ''' </summary>
    Public Function ScaleY(ByVal y As Integer) As Integer

        Try
            Return CNET.MulDiv(y, DpiY, 96)
        Catch theException As Exception
            Throw New Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + ":" & theException.Message)
        End Try

    End Function

End Class

End Namespace
