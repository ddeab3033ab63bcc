''' <summary>
''' The contract for one station-bounded geometry element. It exposes start and end points and can
''' produce 3D or station-carrying 4D polylines, KML, LandXML, a single point at a station, or an
''' endpoint inside a station window.
''' </summary>
Public Interface ICoordGeom

    Function ToPolyLine3D() As GPolyLine3D

    Function ToPolyLine4D(ByRef prdStation As Double, ByVal InVerticalProfile As Boolean) As GPolyLine4D

    Function ToKml(ByRef proFolder As KML.KFolder, ByVal pvoDocumentProperties As GDocumentProperties) As KML.KLineString

    Sub ToLandXml(ByRef proXmlTextWriter As TextWriter.CXmlTextWriter)

    Function ToPoint4D(ByVal Station As Double, ByRef VerticalProfile As GVerticalProfile) As GPoint4D

    Function IncludesEndpoint(ByVal Station As Double, ByVal NextStation As Double, ByRef EndPointStation As Double) As Boolean

    Property Start() As GPoint4D
    Property [End]() As GPoint4D

End Interface
