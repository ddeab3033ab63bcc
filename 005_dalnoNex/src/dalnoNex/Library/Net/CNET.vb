Option Explicit On
Namespace dalnoNex.Library.Net

''' <summary>
''' Screen measures and the integer scaling that CDPI uses.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class CNET

    ''' <summary>
    ''' Pixels per logical inch across the screen.
    ''' </summary>
    Public Shared Function ScreenPixelsX() As Integer
        Using loGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
            Return CInt(loGraphics.DpiX)
        End Using
    End Function

    ''' <summary>
    ''' Pixels per logical inch down the screen.
    ''' </summary>
    Public Shared Function ScreenPixelsY() As Integer
        Using loGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
            Return CInt(loGraphics.DpiY)
        End Using
    End Function

    ''' <summary>
    ''' pviNumber * pviNumerator / pviDenominator with a 64-bit product, rounded half away from zero;
    ''' -1 when the denominator is 0 or the result does not fit an Integer.
    ''' </summary>
    Public Shared Function MulDiv(ByVal pviNumber As Integer, ByVal pviNumerator As Integer, ByVal pviDenominator As Integer) As Integer
        If pviDenominator = 0 Then Return -1
        Dim llResult As Long = CLng(Math.Round(CDec(CLng(pviNumber) * pviNumerator) / pviDenominator, MidpointRounding.AwayFromZero))
        If llResult > Integer.MaxValue Or llResult < Integer.MinValue Then Return -1
        Return CInt(llResult)
    End Function

End Class

End Namespace
