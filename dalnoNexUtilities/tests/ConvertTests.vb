Imports dalnoNex.Utilities.Conversion

Public Class ConvertTests

    <Test>
    Public Sub DegreesMinutesSecondsGiveDecimalDegreesWithTheSignOfTheDegrees()
        Assert.That(Convert.LatLongFromComponents(40, 10, 30), [Is].EqualTo(40.175).Within(0.0000001))
        ' 36 seconds is 0.01 degree, so 75 + 0.5 + 0.01 gives 75.51, made negative by the negative
        ' degrees.
        Assert.That(Convert.LatLongFromComponents(-75, 30, 36), [Is].EqualTo(-75.51).Within(0.0000001))
    End Sub

    <Test>
    Public Sub VB6ColourSplitsIntoRedGreenBlue()
        Dim r, g, b As Short
        Convert.RGBColor(&H102030, r, g, b)
        ' Red is the lowest byte, so &H102030 gives red &H30 and blue &H10.
        Assert.AreEqual({&H30S, &H20S, &H10S}, {r, g, b})
        Assert.AreEqual("0a", Convert.ToHexString(10))
    End Sub

End Class
