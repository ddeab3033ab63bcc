' Builds a vertical profile as an ordered list of straight grades and parabolic curves from a
' profile alignment, and answers station queries against it. The constructor hands the alignment's
' PVIs and curves to ProcessProfAlign, which checks their order, gives each curve its neighbouring
' PVIs and collects everything into a temporary GProfile. ProcessProfile then walks that list and
' fills Items with a grade between each pair of adjacent positions and with the curves themselves.
' ProfileAtStation, StationInProfile and ProfileOverlap search Items linearly, treating every
' entry as an IVertGeom with StationStart and StationEnd. Each method rethrows failures with its
' own type and name prefixed, so nested calls produce chained prefixes.
Imports System.Collections.generic
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class GVerticalProfile
    Private _StationEnd As Double
    Public Property StationEnd() As Double
        Get
            Return _StationEnd
        End Get
        Set(ByVal Value As Double)
            _StationEnd = Value
        End Set
    End Property

    Private _StationStart As Double
    Public Property StationStart() As Double
        Get
            Return _StationStart
        End Get
        Set(ByVal Value As Double)
            _StationStart = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds GGrade and GParaCurve objects in station order once ProcessProfile has run. Because it
    ''' is an untyped ArrayList, entries are cast to IVertGeom when searched, so anything placed
    ''' here through the setter must implement that interface.
    ''' </summary>
    Private _Items As System.Collections.ArrayList
    Public Property Items() As System.Collections.ArrayList
        Get
            Return _Items
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _Items = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves Items empty and both stations at 0, so the queries below return Nothing, False and
    ''' False until items exist.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _Items = New System.Collections.ArrayList()
        _StationEnd = 0
        _StationStart = 0
    End Sub

    ''' <summary>
    ''' An empty alignment leaves Items empty; any error from the processing steps reaches the
    ''' caller with this constructor's prefix added in front of theirs.
    ''' </summary>
    Public Sub New(ByRef ProfAlign As GProfAlign)
        Me.New()
        Try
            ProcessProfAlign(ProfAlign)
        Catch ex As Exception
            Throw New Exception("Error in " _
                     & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString _
                     & "." _
                     & System.Reflection.MethodInfo.GetCurrentMethod.Name _
                     & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every branch of the loop either advances voCounter or throws, so the loop makes a single
    ''' pass; an entry that is neither GPVI nor GParaCurve stops processing.
    ''' </summary>
    Private Sub ProcessProfAlign(ByRef ProfAlign As GProfAlign)
        Try
            Dim voCounter As Integer = 0
            Dim voProfile As New GProfile
            If ProfAlign.Items.Count > 0 Then
                While voCounter <= ProfAlign.Items.Count - 1
                    If TypeOf (ProfAlign.Items(voCounter)) Is GPVI Then
                        Dim voPVI As GPVI = DirectCast(ProfAlign.Items(voCounter), GPVI)
                        ' Only the first and last PVIs set the temporary profile's station range;
                        ' a curve can hold neither position, because the branch below rejects it
                        ' there.
                        If voCounter = 0 Then
                            voProfile.StationStart = voPVI.station
                        ElseIf voCounter = ProfAlign.Items.Count - 1 Then
                            voProfile.StationEnd = voPVI.station
                        End If
                        voProfile.Items.Add(voPVI)
                        voCounter += 1
                    ElseIf TypeOf (ProfAlign.Items(voCounter)) Is GParaCurve Then
                        ' A curve needs a neighbour on each side to obtain its start and end
                        ' points, so it may be neither first nor last.
                        If (voCounter = 0) Then
                            Throw New Exception("Error in ProcessProfAlign: ParaCurve is first entry in ProfAlign")
                        ElseIf (voCounter = ProfAlign.Items.Count - 1) Then
                            Throw New Exception("Error in ProcessProfAlign: ParaCurve is last entry in ProfAlign")
                        Else
                            Dim voStartPVI As GPVI
                            Dim voEndPVI As GPVI
                            Dim voPC As GParaCurve = DirectCast(ProfAlign.Items(voCounter), GParaCurve)
                            If TypeOf (ProfAlign.Items(voCounter - 1)) Is GPVI Then
                                voStartPVI = DirectCast(ProfAlign.Items(voCounter - 1), GPVI)
                            ElseIf TypeOf (ProfAlign.Items(voCounter - 1)) Is GParaCurve Then
                                Dim voTANGENTpC As GParaCurve = DirectCast(ProfAlign.Items(voCounter - 1), GParaCurve)
                                voStartPVI = New GPVI(voTANGENTpC.Station, voTANGENTpC.Elevation)
                            Else
                                Throw New Exception("Error in ProcessProfAlign: Previous entry in ProfAlign is not PVI or ParaCurve.")
                            End If
                            If TypeOf (ProfAlign.Items(voCounter + 1)) Is GPVI Then
                                voEndPVI = DirectCast(ProfAlign.Items(voCounter + 1), GPVI)
                            ElseIf TypeOf (ProfAlign.Items(voCounter + 1)) Is GParaCurve Then
                                Dim voTANGENTpC As GParaCurve = DirectCast(ProfAlign.Items(voCounter + 1), GParaCurve)
                                voEndPVI = New GPVI(voTANGENTpC.Station, voTANGENTpC.Elevation)
                            Else
                                Throw New Exception("Error in ProcessProfAlign: Last entry in ProfAlign is not PVI or ParaCurve.")
                            End If
                            ' The curve receives its neighbours before it goes into the profile,
                            ' because ProcessProfile reads its StationStart, ElevationStart,
                            ' StationEnd and ElevationEnd to join grades to it.
                            voPC.StartPVI(voStartPVI.station, voStartPVI.elevation)
                            voPC.EndPVI(voEndPVI.station, voEndPVI.elevation)
                            voProfile.Items.Add(voPC)
                            voCounter += 1
                        End If
                    Else
                        Throw New Exception("Error in ProcessProfAlign: Entry in ProfAlign is not PVI or ParaCurve.")
                    End If
                End While

                ProcessProfile(voProfile)
            End If
        Catch ex As Exception
            Throw New Exception("Error in " _
                     & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString _
                     & "." _
                     & System.Reflection.MethodInfo.GetCurrentMethod.Name _
                     & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one grade for each adjacent pair of positions: PVI to PVI, PVI to a curve's start, a
    ''' curve's end to a PVI, or one curve's end to the next curve's start. For PVI A, PVI B, curve
    ''' C, PVI D the result is Grade(A,B), Grade(B, C start), C, Grade(C end, D).
    ''' </summary>
    Private Sub ProcessProfile(ByRef Profile As GProfile)
        Try
            Dim voCounter As Integer = 0
            If Profile.Items.Count > 0 Then
                While voCounter <= Profile.Items.Count - 1
                    If TypeOf (Profile.Items(voCounter)) Is GPVI Then
                        Dim voPVI As GPVI = DirectCast(Profile.Items(voCounter), GPVI)
                        If voCounter = 0 Then
                            ' The first PVI only looks forward, since there is nothing before it
                            ' to join.
                            If TypeOf (Profile.Items(voCounter + 1)) Is GPVI Then
                                Dim voPVI2 As GPVI = DirectCast(Profile.Items(voCounter + 1), GPVI)
                                Dim voGrade As New GGrade(voPVI.station, voPVI.elevation, _
                                                          voPVI2.station, voPVI2.elevation)
                                Me.Items.Add(voGrade)
                            ElseIf TypeOf (Profile.Items(voCounter + 1)) Is GParaCurve Then
                                Dim voPC As GParaCurve = DirectCast(Profile.Items(voCounter + 1), GParaCurve)
                                Dim voGrade As New GGrade(voPVI.station, voPVI.elevation, _
                                                         voPC.StationStart, voPC.ElevationStart)
                                Me.Items.Add(voGrade)
                            End If
                        Else
                            ' At the last PVI, a preceding PVI has already produced the joining
                            ' grade when it looked forward, so the loop stops. After a curve, the
                            ' closing grade is added here.
                            If voCounter = Profile.Items.Count - 1 Then
                                If TypeOf (Profile.Items(voCounter - 1)) Is GPVI Then
                                    Exit While
                                ElseIf TypeOf (Profile.Items(voCounter - 1)) Is GParaCurve Then
                                    Dim voPC As GParaCurve = DirectCast(Profile.Items(voCounter - 1), GParaCurve)
                                    Dim voGrade As New GGrade(voPC.StationEnd, voPC.ElevationEnd, _
                                                              voPVI.station, voPVI.elevation)
                                    Me.Items.Add(voGrade)
                                End If
                            Else
                                ' A middle PVI adds a grade behind it only when a curve precedes
                                ' it, because a preceding PVI has already added that grade while
                                ' looking forward.
                                If TypeOf (Profile.Items(voCounter - 1)) Is GParaCurve Then
                                    Dim voPC As GParaCurve = DirectCast(Profile.Items(voCounter - 1), GParaCurve)
                                    Dim voGrade As New GGrade(voPC.StationEnd, voPC.ElevationEnd, _
                                                              voPVI.station, voPVI.elevation)
                                    Me.Items.Add(voGrade)
                                End If
                                If TypeOf (Profile.Items(voCounter + 1)) Is GPVI Then
                                    Dim voPVI2 As GPVI = DirectCast(Profile.Items(voCounter + 1), GPVI)
                                    Dim voGrade As New GGrade(voPVI.station, voPVI.elevation, _
                                                         voPVI2.station, voPVI2.elevation)
                                    Me.Items.Add(voGrade)
                                ElseIf TypeOf (Profile.Items(voCounter + 1)) Is GParaCurve Then
                                    Dim voPC As GParaCurve = DirectCast(Profile.Items(voCounter + 1), GParaCurve)
                                    Dim voGrade As New GGrade(voPVI.station, voPVI.elevation, _
                                                              voPC.StationStart, voPC.ElevationStart)
                                    Me.Items.Add(voGrade)
                                End If
                            End If
                        End If
                    ElseIf TypeOf (Profile.Items(voCounter)) Is GParaCurve Then
                        If (voCounter = 0) Then
                            Throw New Exception("Error in ProcessProfile: ParaCurve is first entry in Profile")
                        ElseIf (voCounter = Profile.Items.Count - 1) Then
                            Throw New Exception("Error in ProcessProfile: ParaCurve is last entry in Profile")
                        Else
                            Dim voPC As GParaCurve = DirectCast(Profile.Items(voCounter), GParaCurve)
                            Items.Add(voPC)
                            ' A following PVI adds the curve-to-PVI grade itself when it is
                            ' reached, so no grade is added here.
                            If TypeOf (Profile.Items(voCounter + 1)) Is GPVI Then 'don't do anything
                            ElseIf TypeOf (Profile.Items(voCounter + 1)) Is GParaCurve Then
                                Dim voPC2 As GParaCurve = DirectCast(Profile.Items(voCounter + 1), GParaCurve)
                                Dim voGrade As New GGrade(voPC.StationEnd, voPC.ElevationEnd, _
                                                          voPC2.StationStart, voPC2.ElevationStart)
                                Me.Items.Add(voGrade)
                            Else
                                Throw New Exception("Error in ProcessProfile: Next entry in Profile is not PVI or ParaCurve.")
                            End If
                        End If
                    End If
                    voCounter += 1
                End While
            End If
        Catch ex As Exception
            Throw New Exception("Error in " _
                     & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString _
                     & "." _
                     & System.Reflection.MethodInfo.GetCurrentMethod.Name _
                     & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first item whose station range contains Station, as found by StationInProfile,
    ''' or Nothing when the station lies outside every item.
    ''' </summary>
    Public Function ProfileAtStation(ByVal Station As Double) As IVertGeom
        Try
            Dim voItemIndex As Integer = -1
            If StationInProfile(Station, voItemIndex) Then
                Return _Items(voItemIndex)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception("Error in " _
                      & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString _
                      & "." _
                      & System.Reflection.MethodInfo.GetCurrentMethod.Name _
                      & ":" & ex.Message)
        End Try
    End Function

    Public Function StationInProfile(ByVal Station As Double, ByRef ItemIndex As Integer) As Boolean
        Try
            ' The tolerance applies only at the end of a range: for an item ending at 100, station
            ' 100.0000000005 still matches, while a station just below StationStart does not.
            Dim voStationEpsilon As Double = Station - 0.000000001
            Dim voCounter As Integer
            ' ItemIndex stays -1 whenever the result is False.
            ItemIndex = -1
            ' Items are scanned in order and the first match wins, so at a station shared by one
            ' item's end and the next item's start, the earlier item's index is returned.
            For voCounter = 0 To _Items.Count - 1
                If Station >= DirectCast(_Items(voCounter), IVertGeom).StationStart _
                And voStationEpsilon <= DirectCast(_Items(voCounter), IVertGeom).StationEnd Then
                    ItemIndex = voCounter
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Throw New Exception("Error in " _
                      & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString _
                      & "." _
                      & System.Reflection.MethodInfo.GetCurrentMethod.Name _
                      & ":" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Treats both ranges as closed, so touching at a single station counts; an item spanning 100
    ''' to 200 overlaps the query 200 to 300.
    ''' </summary>
    Public Function ProfileOverlap(ByVal StartStation As Double, ByVal EndStation As Double) As Boolean
        Try
            For Each vertgeom As IVertGeom In _Items
                ' The first two tests catch an item endpoint lying inside the query range, and the
                ' last two catch a query endpoint lying inside the item. Together they cover
                ' partial overlap and containment in either direction.
                If vertgeom.StationStart >= StartStation _
                And vertgeom.StationStart <= EndStation Then
                    Return True
                End If
                If vertgeom.StationEnd >= StartStation _
                And vertgeom.StationEnd <= EndStation Then
                    Return True
                End If
                If StartStation >= vertgeom.StationStart _
                And StartStation <= vertgeom.StationEnd Then
                    Return True
                End If
                If EndStation >= vertgeom.StationStart _
                And EndStation <= vertgeom.StationEnd Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Throw New Exception("Error in " _
                      & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString _
                      & "." _
                      & System.Reflection.MethodInfo.GetCurrentMethod.Name _
                      & ":" & ex.Message)
        End Try
    End Function

End Class
