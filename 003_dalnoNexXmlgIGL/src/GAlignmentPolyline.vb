Imports System.Reflection

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
<System.Runtime.InteropServices.Guid("2271E952-2617-47ec-9609-94591EC68313")> _
Public Class GAlignmentPolyline
    Inherits GAlignment

#Region " Variables "
    Private _Items As ArrayList = Nothing
    Private _Profile As GProfile = Nothing
    Private _VerticalProfile As GVerticalProfile = Nothing
#End Region

#Region " Properties "
    Public Property Items() As ArrayList
        Get
            Return _Items
        End Get
        Set(ByVal Value As ArrayList)
            _Items = Value
        End Set
    End Property
    ''' <summary>
    ''' False for a missing or empty profile, in which case points are added unchanged.
    ''' </summary>
    Private ReadOnly Property HasVerticalProfile() As Boolean
        Get
            If VerticalProfile Is Nothing OrElse VerticalProfile.Items.Count <= 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    Private Property Profile() As GProfile
        Get
            Return _Profile
        End Get
        Set(ByVal Value As GProfile)
            _Profile = Value
        End Set
    End Property
    Private Property VerticalProfile() As GVerticalProfile
        Get
            Return _VerticalProfile
        End Get
        Set(ByVal Value As GVerticalProfile)
            _VerticalProfile = Value
        End Set
    End Property
#End Region 'Properties

#Region " Methods "
    Public Sub New()
        Try
            ' Items is never Nothing after construction, even when the other constructor exits
            ' early.
            Me._Items = New ArrayList
            Me._Profile = Nothing
            Me._VerticalProfile = Nothing
        Catch ex As Exception
            Dim strMsg As String = "Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod().Name & ":" & ex.Message
            Throw New System.Exception(strMsg)
        End Try 'GAlignmentPolyline.New()
    End Sub 'New()


    Public Sub New(ByVal pvoAlignment As GAlignment, ByVal pvoProfile As GProfAlign)
        Me.New()
        Try
            Dim intProfileItemIndex As Integer
            Dim dblGradedStation As Double
            Dim oGradeProfileItem As GGrade
            Dim oParaCurveProfileItem As GParaCurve
            Dim oAlignmentPolyline As GPolyLine4D
            Dim oPoint4D As GPoint4D

            ' An alignment named Error copies only its name and desc. Items stays empty and no
            ' geometry is built.
            If pvoAlignment.name = "Error" Then
                Me.name = pvoAlignment.name
                Me.desc = pvoAlignment.desc
                Exit Sub
            End If 'pvoAlignment.name = "Error"
            '-----------------------------------------------
            'Copy the Alignment to this Alignment Polyline.
            '-----------------------------------------------
            Me.CoordGeom = pvoAlignment.CoordGeom
            Me.desc = pvoAlignment.desc
            Me.id = pvoAlignment.id
            Me.length = pvoAlignment.length
            Me.name = pvoAlignment.name
            Me.staStart = pvoAlignment.staStart

            '-----------------------------------------------
            'Add our Profile to the Alignment polyline
            '-----------------------------------------------
            If Not pvoProfile Is Nothing AndAlso pvoProfile.Items.Count > 0 Then
                ' Only a non-empty profile is converted. Otherwise VerticalProfile stays Nothing
                ' and HasVerticalProfile is false.
                Me.VerticalProfile = New GVerticalProfile(pvoProfile)
            End If 'Not pvoProfile Is Nothing
            ' staStart must already be set above, since it is passed in as the polyline's starting
            ' station.
            oAlignmentPolyline = Me.CoordGeom.ToPolyLine4D(staStart, Me.VerticalProfile)
            ' A missing or empty polyline leaves Items empty without raising an error.
            If Not oAlignmentPolyline Is Nothing AndAlso oAlignmentPolyline.PointList4D.Items.Count > 0 Then
                'The added points for the alignment polyline are shape points
                'i.e., They are not all deflection.  In areas where there are no deviaitions,
                'circular curves, or spirals, there is nothing that defines the line other than
                'the starting and ending points.  Add these points to our points and set the stations
                'and elevations if necessary
                For Each oPoint4D In oAlignmentPolyline.PointList4D.Items
                    ' Every point is added exactly once and in polyline order. The branches below
                    ' only decide whether its elevation is filled in first.
                    If HasVerticalProfile Then
                        '================================================================
                        'Modify the station and elevation if we have a vertical profile
                        '================================================================
                        'Try to find a Grade that matches the point being checked
                        If InProfile(oPoint4D.Station, intProfileItemIndex) Then
                            'If the point is already graded then add it to the alignmentpolyline
                            If oPoint4D.HasElevation Then
                                ' An elevation already on the point is kept, not recomputed from
                                ' the profile.
                                Me.Items.Add(oPoint4D)
                            Else
                                If Not VerticalProfile Is Nothing Then
                                    ' InProfile only matches GGrade and GParaCurve items, so one
                                    ' of these two branches always applies here.
                                    If TypeOf Me.VerticalProfile.Items(intProfileItemIndex) Is GGrade Then
                                        'Grade is a linear transition
                                        'Calculate the elevation with the grade and add the point to the alignmentpolyline
                                        oGradeProfileItem = CType(Me.VerticalProfile.Items.Item(intProfileItemIndex), GGrade)
                                        ' Grade and parabola elevations take the offset from the
                                        ' item's start station, not the absolute station: station
                                        ' 1250 on a grade starting at 1200 passes 50.
                                        dblGradedStation = oPoint4D.Station - oGradeProfileItem.StationStart
                                        oPoint4D.Elevation = oGradeProfileItem.GradeElevation(dblGradedStation)
                                    ElseIf TypeOf Me.VerticalProfile.Items(intProfileItemIndex) Is GParaCurve Then
                                        'ParaCurve is a parabolic transition
                                        'Calculate the elevation with the parabola and add the point to the alignmentpolyline
                                        oParaCurveProfileItem = CType(Me.VerticalProfile.Items(intProfileItemIndex), GParaCurve)
                                        dblGradedStation = oPoint4D.Station - oParaCurveProfileItem.StationStart
                                        oPoint4D.Elevation = oParaCurveProfileItem.ParabolicElevation(dblGradedStation)
                                    End If 'If TypeOf Me.VerticalProfile.Items(intProfileItemIndex) Is GGrade
                                End If 'Not VerticalProfile Is Nothing
                                Me.Items.Add(oPoint4D)
                            End If 'oPoint4D.HasElevation
                        Else
                            'If the point is not graded add it without modification
                            Me.Items.Add(oPoint4D)
                        End If 'InProfile(oPoint4D.Station, intProfileItemIndex)
                    Else
                        '========================================================
                        'Don't modify the station and elevation, leave as is.
                        '========================================================
                        Me.Items.Add(oPoint4D)
                    End If 'HasVerticalProfile
                Next oPoint4D
            Else
                oAlignmentPolyline = Nothing
            End If 'oAlignmentPolyline.Items.Count > 0

        Catch ex As Exception
            Dim strMsg As String = "Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod().Name & ":" & ex.Message
            Throw New System.Exception(strMsg)
        End Try 'GAlignmentPolyline.New()
    End Sub 'New()

    ''' <summary>
    ''' Returns a value of true or false telling of the station is equal or between the range
    ''' of the station start and end for a GGrade or a GParaCurve.  If the value is in the
    ''' range then the priItemIndex parameter will return the index within the profile
    ''' where the station is.
    ''' </summary>
    Private Function InProfile(ByVal pvdStation As Double, ByRef priItemIndex As Integer) As Boolean
        Try
            Dim intItemIndex As Integer
            Dim dblStation As Double
            Dim oGradeProfileItem As GGrade
            Dim oParaCurveProfileItem As GParaCurve
            Dim blnInProfile As Boolean

            ' The tolerance applies to the end test only, so a station up to 1e-9 past an item's
            ' end still matches.
            dblStation = pvdStation - CGIGL.DOUBLE_FUDGE_FACTOR
            ' Stays -1, returned with False, when no item contains the station.
            priItemIndex = -1
            If Not Me.VerticalProfile Is Nothing Then
                ' The first containing item in list order wins. With a grade from 0 to 100
                ' followed by a curve from 100 to 200, station 100 resolves to the grade.
                For intItemIndex = 0 To VerticalProfile.Items.Count - 1
                    If TypeOf Me.VerticalProfile.Items(intItemIndex) Is GGrade Then
                        oGradeProfileItem = CType(Me.VerticalProfile.Items.Item(intItemIndex), GGrade)
                        If pvdStation >= oGradeProfileItem.StationStart And dblStation <= oGradeProfileItem.StationEnd Then
                            priItemIndex = intItemIndex
                            blnInProfile = True
                            Return blnInProfile
                        End If 'pvdStation >= oGradeProfileItem.StationStart And dblStation <= oGradeProfileItem.StationEnd
                    ElseIf TypeOf Me.VerticalProfile.Items(intItemIndex) Is GParaCurve Then
                        oParaCurveProfileItem = CType(Me.VerticalProfile.Items(intItemIndex), GParaCurve)
                        If pvdStation >= oParaCurveProfileItem.StationStart And dblStation <= oParaCurveProfileItem.StationEnd Then
                            priItemIndex = intItemIndex
                            blnInProfile = True
                            Return blnInProfile
                        End If 'pvdStation >= oParaCurveProfileItem.StationStart And dblStation <= oParaCurveProfileItem.StationEnd
                    End If
                Next
            End If 'Not Me.VerticalProfile Is Nothing
            blnInProfile = False
            Return blnInProfile
        Catch ex As Exception
            Dim strMsg As String = "Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod().Name & ":" & ex.Message
            Throw New System.Exception(strMsg)
        End Try 'GAlignmentPolyline.InProfile()
    End Function

#End Region 'Methods

End Class
