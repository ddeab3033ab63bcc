Namespace Conversion
''' <summary>
''' Number and colour conversions shared by the KML writers and the lat/long classes.
''' </summary>
Public Class Convert

    ''' <summary>
    ''' Two lower-case hex digits, as KML colours are written, e.g. 255 gives "ff" and 10 gives "0a".
    ''' </summary>
    Public Shared Function ToHexString(ByVal pviValue As Short) As String
        Try
            Return pviValue.ToString("x2")
        Catch oEx As Exception
            Throw New Exception("Error in ToHexString:" & oEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits a VB6 packed colour (&amp;HBBGGRR) into its red, green and blue bytes.
    ''' </summary>
    Public Shared Sub RGBColor(ByVal pviVB6Color As Integer, ByRef proRed As Short, ByRef proGreen As Short, ByRef proBlue As Short)
        Try
            proRed = CShort(pviVB6Color And &HFF)
            proGreen = CShort((pviVB6Color >> 8) And &HFF)
            proBlue = CShort((pviVB6Color >> 16) And &HFF)
        Catch oEx As Exception
            Throw New Exception("Error in RGBColor:" & oEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Degrees, minutes and seconds to decimal degrees. A negative degree value makes the whole
    ''' angle negative, e.g. -75 30 0 gives -75.5.
    ''' </summary>
    Public Shared Function LatLongFromComponents(ByVal pviDegrees As Short, ByVal pviMinutes As Short, ByVal pvdSeconds As Double) As Double
        Dim ldValue As Double
        Try
            ldValue = Math.Abs(pviDegrees) + pviMinutes / 60.0 + pvdSeconds / 3600.0
            If pviDegrees < 0 Then ldValue = -ldValue
            Return ldValue
        Catch oEx As Exception
            Throw New Exception("Error in LatLongFromComponents:" & oEx.Message)
        End Try
    End Function

End Class
End Namespace
