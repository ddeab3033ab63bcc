' Three polyline classes each keep an ordered list of points (2D, 3D or 4D) and convert it to a
' KML line string or a Well-Known Text string; the 4D class can also write its points to an XML
' file. Points enter through Add, which drops a point whose X and Y match the last stored point,
' so consecutive repeats collapse. Output follows the order in which points were added. ToKml
' passes the caller's document properties through to each point's own KML conversion. Every method
' except the constructors rethrows a failure as a new Exception whose message names the class and
' method.
Imports dalnoNex.Xml.KML
Imports dalnoNex.Xml.TextWriter

''' <summary>
''' AutoDual exposes the class to COM through a class interface, and the fixed Guid keeps its COM
''' identity stable across builds. Changing the GUID breaks COM clients that were registered against
''' it.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), System.Runtime.InteropServices.Guid("D482293F-38A7-4b32-9831-2E38270BA455")> Public Class GPolyLine2D
    Inherits GBase

#Region "Public Properties"

    ''' <summary>
    ''' Gets or sets the PointList2D
    ''' </summary>
    ''' <value>PointList2D as a PointList2D</value>
    ''' <returns>PointList2D as a PointList2D</returns>
    Public Property PointList2D() As GPointList2D

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' POLYGON Coordinates
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        ' The list is created here so that Add, ToKml and ToWKT can read Items without a null
        ' check. If the property is later set to Nothing, those methods fail with a wrapped
        ' exception.
        Me.PointList2D = New GPointList2D
    End Sub

    ''' <summary>
    ''' Add a Point to the PolyLine
    ''' </summary>
    ''' <param name="pvoPoint">POint to add</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal pvoPoint As GPoint2D)
        Try
            '
            If Me.PointList2D.Items.Count > 0 Then
                ' The last stored item is the only point a new one is compared with. Points
                ' repeated out of sequence are kept: (0,0), (1,1), (0,0) are all stored.
                Dim loPoint As GPoint2D = CType(Me.PointList2D.Items(Me.PointList2D.Items.Count - 1), GPoint2D)
                ' Both sides of And are evaluated. If last is (5,7), a new (5,7) returns without
                ' being stored, while (5,8) is added.
                If loPoint.X = pvoPoint.X And loPoint.Y = pvoPoint.Y Then Exit Sub
                Me.PointList2D.Add(pvoPoint)
            Else
                Me.PointList2D.Add(pvoPoint)
            End If
            '
        Catch ex As Exception
            ' The new exception's message is "Error in ", the full type name, a dot, the method
            ' name, a colon and the original message. Only the original message text is carried
            ' over, so callers can match on that text alone.
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Create a KLineString from a GPolyline
    ''' </summary>
    ''' <param name="pvoDocumentProperties"></param>
    ''' <returns>KLineString of the GPolyline</returns>
    ''' <remarks></remarks>
    Public Function ToKml(ByVal pvoDocumentProperties As DalnoNex.Xml.gIGL.GDocumentProperties) As KML.KLineString
        Try
            '
            Dim loKLine As KLineString = New KLineString()
            '
            For Each loPoint As GPoint2D In PointList2D.Items
                ' Each point builds its own KCoordinates from the document properties, which this
                ' method only passes along. Each result is wrapped in a KPoint and appended in
                ' list order, so an empty list returns a KLineString with no points.
                Dim loKc As KCoordinates = loPoint.ToKml(pvoDocumentProperties)
                Dim loKp As KPoint = New KPoint(loKc)
                loKLine.Add(loKp)
            Next
            '
            Return loKLine
            '
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Get Weln Known TEXT for the GPolyline
    ''' </summary>
    ''' <returns>WKT representaion of the GPolyline</returns>
    ''' <remarks></remarks>
    Public Function ToWKT() As String
        Try
            '
            Dim lbFirst As Boolean = True
            ' Numbers are written with the invariant culture, so the decimal separator is
            ' always a point, whatever the thread's culture.
            Dim loSB As New System.Text.StringBuilder()
            '
            If Me.PointList2D.Items.Count > 0 Then
                For Each loPoint As GPoint2D In PointList2D.Items
                    ' The first point opens the text with the tag and a parenthesis, and each
                    ' later point is prefixed by a comma with no space. For example, (1,2) and
                    ' (3.5,4) give "LINESTRING (1 2,3.5 4)".
                    If lbFirst Then
                        loSB.Append("LINESTRING (" & loPoint.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & loPoint.Y.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        lbFirst = False
                    Else
                        loSB.Append("," & loPoint.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & loPoint.Y.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    End If
                Next
                ' The parenthesis is closed once, after the loop, and only on this non-empty
                ' branch.
                loSB.Append(")")
            Else
                ' WKT writes a geometry without points as EMPTY, so an empty list never produces
                ' empty parentheses.
                loSB.Append("LINESTRING EMPTY")
            End If
            '
            Return loSB.ToString
            '
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

#End Region

End Class

''' <summary>
''' Works like GPolyLine2D but stores a GPointList3D and has an Add overload for 2D points as well
''' as 3D points. It is exposed to COM with its own fixed GUID.
''' </summary>
<System.Runtime.InteropServices.Guid("623A8B96-4B41-4606-B0C6-4B40C93B0485"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class GPolyLine3D
    Inherits GBase

#Region "Public Properties"

    ''' <summary>
    ''' Gets or sets the PointList3D
    ''' </summary>
    ''' <value>PointList3D as a PointList3D</value>
    ''' <returns>PointList3D as a PointList3D</returns>
    Public Property PointList3D() As GPointList3D

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' POLYGON Coordinates
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        ' Created empty for the same reason as in GPolyLine2D: every other member reads Items
        ' directly.
        Me.PointList3D = New GPointList3D
    End Sub

    ''' <summary>
    ''' Add a Point to the PolyLine
    ''' </summary>
    ''' <param name="pvoPoint">POint to add</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal pvoPoint As GPoint2D)
        Try
            '
            If Me.PointList3D.Items.Count > 0 Then
                ' The last stored item is converted as it is read; a failed conversion surfaces as
                ' the wrapped exception below. The comparison uses only X and Y, which both point
                ' types expose.
                Dim loPoint As GPoint2D = CType(Me.PointList3D.Items(Me.PointList3D.Items.Count - 1), GPoint3D)
                If loPoint.X = pvoPoint.X And loPoint.Y = pvoPoint.Y Then Exit Sub
                ' The 2D point is passed to the list's Add as given.
                Me.PointList3D.Add(pvoPoint)
            Else
                Me.PointList3D.Add(pvoPoint)
            End If
            '
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Add a Point to the PolyLine
    ''' </summary>
    ''' <param name="pvoPoint">POint to add</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal pvoPoint As GPoint3D)
        Try
            '
            If Me.PointList3D.Items.Count > 0 Then
                Dim loPoint As GPoint3D = Me.PointList3D.Items(Me.PointList3D.Items.Count - 1)
                ' Z is not compared, so a new point is skipped when only its Z differs from the
                ' last one. For example, last (5,7,1) and new (5,7,9) leaves the list unchanged.
                If loPoint.X = pvoPoint.X And loPoint.Y = pvoPoint.Y Then Exit Sub
                Me.PointList3D.Add(pvoPoint)
            Else
                Me.PointList3D.Add(pvoPoint)
            End If
            '
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Create a KLineString from a GPolyline
    ''' </summary>
    ''' <param name="pvoDocumentProperties"></param>
    ''' <returns>KLineString of the GPolyline</returns>
    ''' <remarks></remarks>
    Public Function ToKml(ByVal pvoDocumentProperties As DalnoNex.Xml.gIGL.GDocumentProperties) As KML.KLineString
        Try
            '
            Dim loKLine As KLineString = New KLineString()
            '
            For Each loPoint As GPoint3D In PointList3D.Items
                ' Each item is read as GPoint3D and produces its own KCoordinates. The KLineString
                ' receives points in stored order.
                Dim loKc As KCoordinates = loPoint.ToKml(pvoDocumentProperties)
                Dim loKp As KPoint = New KPoint(loKc)
                loKLine.Add(loKp)
            Next
            '
            Return loKLine
            '
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Get Weln Known TEXT for the GPolyline
    ''' </summary>
    ''' <returns>WKT representaion of the GPolyline</returns>
    ''' <remarks></remarks>
    Public Function ToWKT() As String
        Try
            '
            Dim lbFirst As Boolean = True
            Dim loSB As New System.Text.StringBuilder()
            '
            If Me.PointList3D.Items.Count > 0 Then
                For Each loPoint As GPoint3D In PointList3D.Items
                    If lbFirst Then
                        ' The Z tag tells WKT readers that each position has three ordinates. For
                        ' example, (1,2,3) and (4,5,6) give "LINESTRING Z (1 2 3,4 5 6)".
                        loSB.Append("LINESTRING Z (" & loPoint.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & loPoint.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & loPoint.Z.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        lbFirst = False
                    Else
                        loSB.Append("," & loPoint.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & loPoint.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & loPoint.Z.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    End If
                Next
                loSB.Append(")")
            Else
                ' The empty form has no Z tag, so it does not carry the dimension that the
                ' non-empty form states.
                loSB.Append("LINESTRING EMPTY")
            End If
            '
            Return loSB.ToString
            '
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

#End Region

End Class

''' <summary>
''' Stores a GPointList4D and shares the Add and ToKml pattern of GPolyLine3D. It adds WKT with an M
''' value and two XML file exports. It is exposed to COM with its own fixed GUID.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), System.Runtime.InteropServices.Guid("26AE1D63-D392-4ffc-817D-5A98AB04DFF7")> Public Class GPolyLine4D
    Inherits GBase

#Region "Public Properties"

    ''' <summary>
    ''' Gets or sets the PointList4D
    ''' </summary>
    ''' <value>PointList4D as a PointList4D</value>
    ''' <returns>PointList4D as a PointList4D</returns>
    Public Property PointList4D() As GPointList4D

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' POLYGON Coordinates
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        ' Created empty so that Add, both exports and ToWKT can read Items from the start.
        Me.PointList4D = New GPointList4D
    End Sub

    ''' <summary>
    ''' Add a Point to the PolyLine
    ''' </summary>
    ''' <param name="pvoPoint">POint to add</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal pvoPoint As GPoint2D)
        Try
            '
            If Me.PointList4D.Items.Count > 0 Then
                ' As in GPolyLine3D, the last item is converted as it is read, and only X and Y
                ' take part in the duplicate check.
                Dim loPoint As GPoint2D = CType(Me.PointList4D.Items(Me.PointList4D.Items.Count - 1), GPoint3D)
                If loPoint.X = pvoPoint.X And loPoint.Y = pvoPoint.Y Then Exit Sub
                Me.PointList4D.Add(pvoPoint)
            Else
                Me.PointList4D.Add(pvoPoint)
            End If
            '
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Add a Point to the PolyLine
    ''' </summary>
    ''' <param name="pvoPoint">POint to add</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal pvoPoint As GPoint3D)
        Try
            '
            If Me.PointList4D.Items.Count > 0 Then
                Dim loPoint As GPoint3D = Me.PointList4D.Items(Me.PointList4D.Items.Count - 1)
                ' The last stored item is compared only on X and Y, so neither Z nor Station
                ' affects whether the new point is dropped.
                If loPoint.X = pvoPoint.X And loPoint.Y = pvoPoint.Y Then Exit Sub
                Me.PointList4D.Add(pvoPoint)
            Else
                Me.PointList4D.Add(pvoPoint)
            End If
            '
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Create a KLineString from a GPolyline
    ''' </summary>
    ''' <param name="pvoDocumentProperties"></param>
    ''' <returns>KLineString of the GPolyline</returns>
    ''' <remarks></remarks>
    Public Function ToKml(ByVal pvoDocumentProperties As DalnoNex.Xml.gIGL.GDocumentProperties) As KML.KLineString
        Try
            '
            Dim loKLine As KLineString = New KLineString()
            '
            For Each loPoint As GPoint3D In Me.PointList4D.Items
                ' Items are read as GPoint3D here, and the KML coordinates come from that
                ' conversion with the caller's document properties.
                Dim loKc As KCoordinates = loPoint.ToKml(pvoDocumentProperties)
                Dim loKp As KPoint = New KPoint(loKc)
                loKLine.Add(loKp)
            Next
            '
            Return loKLine
            '
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Get Well Known TEXT for the GPolyline
    ''' </summary>
    ''' <returns>WKT representaion of the GPolyline</returns>
    ''' <remarks></remarks>
    Public Function ToWKT() As String
        Try
            '
            Dim lbFirst As Boolean = True
            Dim loSB As New System.Text.StringBuilder()
            '
            If Me.PointList4D.Items.Count > 0 Then
                ' Each item is converted to GPoint4D as the loop reads it. An item that cannot be
                ' converted raises an exception, which the catch below rewraps.
                For Each loPoint As GPoint4D In Me.PointList4D.Items
                    If lbFirst Then
                        ' The ZM tag marks four ordinates per position, and the fourth is the
                        ' point's Station. For example, X 100, Y 200, Z 12.5 and Station 0 open
                        ' the text as "LINESTRING ZM (100 200 12.5 0".
                        loSB.Append("LINESTRING ZM (" & loPoint.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & loPoint.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & loPoint.Z.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & loPoint.Station.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        lbFirst = False
                    Else
                        loSB.Append("," & loPoint.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & loPoint.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & loPoint.Z.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & loPoint.Station.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    End If
                Next
                loSB.Append(")")
            Else
                ' With no points the result is the same untagged "LINESTRING EMPTY" as the 2D and
                ' 3D classes give.
                loSB.Append("LINESTRING EMPTY")
            End If
            '
            Return loSB.ToString
            '
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Export the POintList4D to an XML file
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <remarks></remarks>
    Public Sub ToXml(ByVal FileName As String)
        Try
            '
            Dim loFileWriter As New CXmlTextWriter(FileName)
            ' The writer opens the named file when it is constructed, and all output goes through
            ' it in the order below.
            With loFileWriter
                ' The calls must keep this order: document start, root element, one element per
                ' point, then two ElementEnd calls matching the two ElementStart levels,
                ' DocumentEnd and Close.
                .DocumentStart()
                .ElementStart("PointList4D")
                ' Each point is read as GPoint4D and becomes a Point4D element with four children.
                ' An empty list still writes an empty PointList4D root.
                For Each loPoint As GPoint4D In Me.PointList4D.Items
                    .ElementStart("Point4D")
                    ' The children are written as North, East, Station, Elevation. The invariant
                    ' culture keeps a point as the decimal separator, so the file reads back the
                    ' same on any machine.
                    .ElementString("North", loPoint.North.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    .ElementString("East", loPoint.East.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    .ElementString("Station", loPoint.Station.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    .ElementString("Elevation", loPoint.Elevation.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    .ElementEnd()
                Next
                ' This ElementEnd closes the PointList4D root, because each Point4D element was
                ' already closed inside the loop.
                .ElementEnd()
                .DocumentEnd()
                ' Close is called last, after DocumentEnd has finished the document.
                .Close()
            End With
            '
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Export the POintList4D to an XML file
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <remarks></remarks>
    Public Sub ToXml3(ByVal FileName As String)
        Try
            '
            Dim loFileWriter As New CXmlTextWriter(FileName)
            With loFileWriter
                .DocumentStart()
                .ElementStart("PointList4D")
                ' Items are read as GPoint3D, so Station is never written. The root element keeps
                ' the name PointList4D even though the children are Point3D.
                For Each loPoint As GPoint3D In Me.PointList4D.Items
                    .ElementStart("Point3D")
                    .ElementString("North", loPoint.North.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    .ElementString("East", loPoint.East.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    ' The children are written as North, East, Elevation, using the invariant
                    ' culture as in ToXml.
                    .ElementString("Elevation", loPoint.Elevation.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    .ElementEnd()
                Next
                .ElementEnd()
                .DocumentEnd()
                ' The same closing order as ToXml applies: the root ElementEnd, then DocumentEnd,
                ' then Close.
                .Close()
            End With
            '
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

#End Region

End Class
