' Wraps a raw window handle number in an IWin32Window, so WinForms calls that take an owner
' window, such as MessageBox.Show, can be parented to a native window.
Option Strict On
Option Explicit On
Namespace DbSelect8
    Friend Class clsIWin32Window
        Implements System.Windows.Forms.IWin32Window

        Public Sub New(ByVal phWnd As Integer)
            _Handle = New System.IntPtr(phWnd)
        End Sub

        Public ReadOnly Property Handle() As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle
            Get
                Return _Handle
            End Get
        End Property
        Private _Handle As System.IntPtr = Nothing
    End Class
End Namespace
