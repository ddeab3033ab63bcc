Namespace Interfaces


<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
Public Interface IZones
   ''' <summary>
   ''' All three are ByRef, so the callee returns the count and replaces both arrays.
   ''' </summary>
   Sub [List]( _
       ByRef [plNumZones] As Integer, _
       ByRef [psNamesV]() As [String], _
       ByRef [psDescV]() As [String] _
                   )  'Fill psNames & psDescV arrays w/zone nms & dscrs

End Interface
End Namespace
