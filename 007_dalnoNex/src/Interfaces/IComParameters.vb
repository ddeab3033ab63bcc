' Declares a dual COM contract, callable both early-bound and through IDispatch, that gathers
' output parameters: per-project dataset strings keyed by project name, alternate point-table and
' coordinate-field names, point coordinates and property values. IGintActiveX.ShowQueries takes it
' by reference.
Option Strict On
Option Explicit On

Namespace Interfaces
<Global.System.Runtime.InteropServices.InterfaceType(Global.System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
Public Interface IComParameters
    ReadOnly Property ProjectDatasetExists(ByVal psProjectName As String) As Boolean
    ''' <summary>
    ''' Default indexed property, so callers can write obj(projectName) to read or assign that
    ''' project's dataset string.
    ''' </summary>
    Default Property ProjectDataset(ByVal psProjectName As String) As String
    Sub AddProjectDataset(ByVal psProjectName As String, Optional ByVal psPointsList As String = "")
    Sub RemoveProjectDataset(ByVal psProjectName As String)
    Property AltPointTable() As String
    Property AltXCoorsField() As String
    Property AltYCoorsField() As String
    Property AltZCoorsField() As String
    Property ListDelimeter() As String
    ''' <summary>
    ''' X and Y are passed ByRef; Z is optional and defaults to 0, the same default RemovePointCoors
    ''' uses.
    ''' </summary>
    Sub AddPointCoors(ByRef pdXCoor As Double, ByRef pdYCoor As Double, Optional ByVal pdZCoor As Double = 0)
    Sub AddProperty(ByVal piPropID As IGintActiveX.enuGintPropertyID, ByVal psPropertyValue As String)
    Sub RemovePointCoors(ByVal pdXCoor As Double, ByVal pdYCoor As Double, Optional ByVal pdZCoor As Double = 0)
    Sub RemoveProperty(ByVal piPropID As IGintActiveX.enuGintPropertyID)
End Interface
End Namespace
