' Abstract KFeature that owns a KFeatures collection, created empty by the constructor so Features
' is never Nothing unless a caller assigns Nothing.
Namespace KML
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public MustInherit Class KContainer
    Inherits dalnoNex.Xml.KML.KFeature
    Private _Features As KFeatures
    Public Property Features() As KFeatures
        Get
            Return _Features
        End Get
        Set(ByVal Value As KFeatures)
            _Features = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
        _Features = New KFeatures
    End Sub
End Class
End Namespace
