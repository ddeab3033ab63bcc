''' <summary>
''' Declares a contract for reporting elevation at a given station, plus the start and end stations
''' and elevations.
''' </summary>
Public Interface IVertGeom

    Function ElevationAtStation(ByVal Station As Double) As Double

    ReadOnly Property ElevationStart() As Double
    ReadOnly Property ElevationEnd() As Double
    ReadOnly Property StationStart() As Double
    ReadOnly Property StationEnd() As Double

End Interface
