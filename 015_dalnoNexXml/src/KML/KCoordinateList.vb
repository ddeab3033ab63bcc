Namespace KML
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class KCoordinateList
    ''' <summary>
    ''' Untyped ArrayList created empty in the constructor, so Items is never Nothing after New.
    ''' </summary>
    Private _Items As System.Collections.ArrayList
    ''' <summary>
    ''' Returns the list itself, so items added or removed through it bypass Add.
    ''' </summary>
    Public ReadOnly Property Items() As System.Collections.ArrayList
        Get
            Return _Items
        End Get
    End Property

    Public Sub Add(ByVal pvoCoordinate As dalnoNex.Xml.KML.KCoordinates)
        Try

            ' Appends at the end, keeping insertion order; the ArrayList accepts duplicates and
            ' Nothing as well.
            _Items.Add(pvoCoordinate)

        Catch oEx As Exception
            ' Rethrows as a plain Exception that keeps only the message text.
            Throw New Exception("Error in KCoordinateList.Add:" & oEx.Message)
        End Try

    End Sub

    Public Sub New()
        MyBase.New()
        _Items = New System.Collections.ArrayList
    End Sub
End Class
End Namespace
