' Holds six colors as read-write properties that callers can share and change; there is no other
' logic.
Namespace dalnoNex.Library
Public Class CColorsSet

    Private _Dark As System.Drawing.Color
    Private _Light As System.Drawing.Color
    Private _Medium As System.Drawing.Color
    Private _TabBack As System.Drawing.Color
    Private _TabFace As System.Drawing.Color
    Private _TabSelection As System.Drawing.Color

    ''' <summary>
    ''' A Win32 color integer offered as a shared constant; no member of this class reads it.
    ''' </summary>
    Public Const gl_Color_Required As Integer = &H80FFFF
    ''' <summary>
    ''' FromWin32 reads each integer as a Win32 COLORREF, low byte red and high byte blue, so the
    ''' hex digits run blue-green-red. Only Dark, Medium and Light are set here; the three Tab
    ''' colors keep the Color structure's default until assigned.
    ''' </summary>
    Public Sub New()
        '--- Define the Default Colors

        _Dark = System.Drawing.ColorTranslator.FromWin32(CInt(&HD99064)) 'dark blue
        _Medium = System.Drawing.ColorTranslator.FromWin32(CInt(&HEBCFBE)) 'medium blue
        _Light = System.Drawing.ColorTranslator.FromWin32(CInt(&HF9F1ED)) 'bright blue

    End Sub

    Public Property Dark() As System.Drawing.Color
        Get
            Return _Dark
        End Get
        Set(ByVal value As System.Drawing.Color)
            _Dark = value
        End Set
    End Property

    Public Property Light() As System.Drawing.Color
        Get
            Return _Light
        End Get
        Set(ByVal value As System.Drawing.Color)
            _Light = value
        End Set
    End Property

    Public Property Medium() As System.Drawing.Color
        Get
            Return _Medium
        End Get
        Set(ByVal value As System.Drawing.Color)
            _Medium = value
        End Set
    End Property

    Public Property TabBack() As System.Drawing.Color
        Get
            Return _TabBack
        End Get
        Set(ByVal value As System.Drawing.Color)
            _TabBack = value
        End Set
    End Property

    Public Property TabFace() As System.Drawing.Color
        Get
            Return _TabFace
        End Get
        Set(ByVal value As System.Drawing.Color)
            _TabFace = value
        End Set
    End Property

    Public Property TabSelection() As System.Drawing.Color
        Get
            Return _TabSelection
        End Get
        Set(ByVal value As System.Drawing.Color)
            _TabSelection = value
        End Set
    End Property

End Class
End Namespace
