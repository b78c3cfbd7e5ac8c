Imports System
Imports System.IO
Imports System.Xml.Serialization
Imports System.Text
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Globalization

''' <summary>
''' Holds one survey job: the descriptive fields, a table of known points and an ordered list of
''' instrument setups. Adding a point or a setup matches each setup's pending station and
''' orientation codes against the point table.
''' </summary>
<Serializable()> Public Class FieldJob
    Private _JobName As String
    Private _jobDate As DateTime
    Private _User As String
    Private _Descr As String
    Private _Place As String
    ''' <summary>
    ''' Starts at 1.0 from the parameterless constructor. The Scale setter and AddInstrumentSetup
    ''' copy it into every setup, so all setups carry the job's value.
    ''' </summary>
    Private _Scale As Double ' round scale to accounts for EDM systematic error 
    ''' <summary>
    ''' Keyed by the point code upper-cased and trimmed, so "a1 " and "A1" are one point. Set to
    ''' Nothing, not left empty, once the last point is removed or the table is cleared, so every
    ''' reader checks for Nothing first.
    ''' </summary>
    Private KnownPoints As New Dictionary(Of String, SCords)
    ''' <summary>
    ''' Order is significant: AddInstrumentSetup numbers each setup from the one before it. Like
    ''' KnownPoints, it becomes Nothing after ClearSetups or after the last setup is removed.
    ''' </summary>
    Private ISetup As New List(Of InstrumentSetup)
    ''' <summary>
    ''' Written as the slope distance of the placeholder measurements made by
    ''' CreateZeroBackSightMeasurementsWhenMissing, so later code can tell them from real distances;
    ''' it defaults to -999.
    ''' </summary>
    Private _InvalidDistance As Double

    Public Sub New()
        _Scale = 1.0#
        _InvalidDistance = -999.0#
    End Sub
    ''' <summary>
    ''' Copy constructor: it rebuilds both containers through AddKnownPoint and AddInstrumentSetup
    ''' rather than assigning them, so this job gets fresh containers holding the same point and
    ''' setup objects. The setups are renumbered and restamped with the copied scale.
    ''' </summary>
    Public Sub New(ByVal FromLoad As FieldJob)
        _Descr = FromLoad.Description
        _Place = FromLoad.Location
        _User = FromLoad.User
        _jobDate = FromLoad.JobDate
        _JobName = FromLoad.JobTitle
        ' Scale is copied before the setups are added, because AddInstrumentSetup stamps each
        ' setup with the current _Scale.
        _Scale = FromLoad.Scale
        _InvalidDistance = FromLoad.InvalidDistanceValue
        KnownPoints.Clear()
        KnownPoints = Nothing
        ' Points go in before setups, so each AddInstrumentSetup call can already resolve that
        ' setup's pending station and orientation codes against the full table.
        If FromLoad.KnownPoints IsNot Nothing AndAlso FromLoad.KnownPoints.Count > 0 Then
            KnownPoints = New Dictionary(Of String, SCords)
            For Each pp As KeyValuePair(Of String, SCords) In FromLoad.KnownPoints
                AddKnownPoint(pp.Value)
            Next
        End If
        ISetup.Clear()
        ISetup = Nothing
        If FromLoad.ISetup IsNot Nothing AndAlso FromLoad.ISetup.Count > 0 Then
            ISetup = New List(Of InstrumentSetup)
            For z As Integer = 0 To FromLoad.ISetup.Count - 1
                AddInstrumentSetup(FromLoad.ISetup(z))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same copy as the copy constructor, but it can run on a live job whose containers may already
    ''' be Nothing, hence the guards. The load routines use it to move a deserialized job into this
    ''' instance.
    ''' </summary>
    Public Sub CopyFrom(ByVal FromLoad As FieldJob)
        _Descr = FromLoad.Description
        _Place = FromLoad.Location
        _User = FromLoad.User
        _jobDate = FromLoad.JobDate
        _JobName = FromLoad.JobTitle
        _Scale = FromLoad.Scale
        _InvalidDistance = FromLoad.InvalidDistanceValue
        ' The old containers are dropped and new ones built, so clearing the source's containers
        ' afterwards does not empty this job.
        If KnownPoints IsNot Nothing Then
            KnownPoints.Clear()
            KnownPoints = Nothing
        End If
        ' An empty or missing point table in the source leaves KnownPoints as Nothing here,
        ' matching the "Nothing when empty" convention.
        If FromLoad.KnownPoints IsNot Nothing AndAlso FromLoad.KnownPoints.Count > 0 Then
            KnownPoints = New Dictionary(Of String, SCords)
            For Each pp As KeyValuePair(Of String, SCords) In FromLoad.KnownPoints
                AddKnownPoint(pp.Value)
            Next
        End If
        If ISetup IsNot Nothing Then
            ISetup.Clear()
            ISetup = Nothing
        End If
        If FromLoad.ISetup IsNot Nothing AndAlso FromLoad.ISetup.Count > 0 Then
            ISetup = New List(Of InstrumentSetup)
            For z As Integer = 0 To FromLoad.ISetup.Count - 1
                AddInstrumentSetup(FromLoad.ISetup(z))
            Next
        End If
    End Sub
    
#Region " FieldJob properties "

    Public Property JobTitle() As String
        Get
            Return _JobName
        End Get
        Set(ByVal value As String)
            _JobName = value
        End Set
    End Property

    Public Property JobDate() As DateTime
        Get
            Return _jobDate
        End Get
        Set(ByVal value As DateTime)
            _jobDate = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Descr
        End Get
        Set(ByVal value As String)
            _Descr = value
        End Set
    End Property

    Public Property User() As String
        Get
            Return _User
        End Get
        Set(ByVal value As String)
            _User = value
        End Set
    End Property

    Public Property Location() As String
        Get
            Return _Place
        End Get
        Set(ByVal value As String)
            _Place = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the scale pushes the value into every existing setup. Setups added later get it from
    ''' AddInstrumentSetup, so the two always agree.
    ''' </summary>
    Public Property Scale() As Double
        Get
            Return _Scale
        End Get
        Set(ByVal value As Double)
            _Scale = value
            If ISetup Is Nothing Then Exit Property
            For t As Integer = 0 To ISetup.Count - 1
                ISetup(t)._Scale = _Scale
            Next
        End Set
    End Property

    Public Property InvalidDistanceValue() As Double
        Get
            Return _InvalidDistance
        End Get
        Set(ByVal value As Double)
            _InvalidDistance = value
        End Set
    End Property

    Public ReadOnly Property SetupCount() As Integer
        Get
            If ISetup Is Nothing Then Return 0
            Return ISetup.Count
        End Get
    End Property

    Public ReadOnly Property KnownPointsCount() As Integer
        Get
            If KnownPoints Is Nothing Then Return 0
            Return KnownPoints.Count
        End Get
    End Property

    ''' <summary>
    ''' Reads return Nothing for any index outside 0..Count-1. Writes outside that range, or while
    ''' there are no setups, are silently ignored.
    ''' </summary>
    Public Property Setup(ByVal Index As Integer) As InstrumentSetup
        Get
            If ISetup Is Nothing Then Return Nothing
            If Index < 0 OrElse Index > ISetup.Count - 1 Then Return Nothing
            Return ISetup(Index)
        End Get
        Set(ByVal value As InstrumentSetup)
            If ISetup Is Nothing Then Exit Property
            If Index >= 0 Then
                If Index > ISetup.Count - 1 Then Exit Property
                ' The outgoing setup is cleared before its slot is overwritten, so anything else
                ' still holding that object sees it emptied.
                ISetup(Index).ClearAll()

                ISetup(Index) = Nothing
                ' The new setup is stored as given: its scale, team number and pending codes are
                ' not refreshed, unlike AddInstrumentSetup.
                ISetup(Index) = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Not a pure read: each setup re-derives its backsight measurement before being tested. The
    ''' loop stops at the first setup without one, so setups after it are not refreshed.
    ''' </summary>
    Public ReadOnly Property BackSightMeasurementsMissing() As Boolean
        Get
            If ISetup Is Nothing Then Return False
            For z As Integer = 0 To ISetup.Count - 1
                ISetup(z).SetBackMeasurement()
                If ISetup(z).BackSightMeasurementExists = False Then Return True
            Next
            Return False
        End Get
    End Property
    ''' <summary>
    ''' The getter hands out the live list, so callers that change it change the job directly. The
    ''' setter rebuilds through AddInstrumentSetup, so team numbers and scale are reassigned; an
    ''' empty list leaves the job with no setups (Nothing).
    ''' </summary>
    Public Property Setups() As List(Of InstrumentSetup)
        Get
            If ISetup Is Nothing Then Return Nothing
            Return ISetup
        End Get
        Set(ByVal value As List(Of InstrumentSetup))
            If ISetup IsNot Nothing Then ISetup.Clear()
            ISetup = Nothing
            For z As Integer = 0 To value.Count - 1
                AddInstrumentSetup(value(z))
            Next
        End Set
    End Property
    ''' <summary>
    ''' The getter builds a new list on every call, so adding to the returned list does not touch
    ''' the job. The setter replaces the table through AddKnownPoint, where a repeated code keeps
    ''' only its first point.
    ''' </summary>
    Public Property Points() As List(Of SCords)
        Get
            If KnownPoints Is Nothing Then Return Nothing
            Dim PL As New List(Of SCords)
            For Each ppi As KeyValuePair(Of String, SCords) In KnownPoints
                PL.Add(ppi.Value)
            Next
            Return PL
        End Get
        Set(ByVal value As List(Of SCords))
            If KnownPoints IsNot Nothing Then KnownPoints.Clear()
            KnownPoints = Nothing
            For z As Integer = 0 To value.Count - 1
                AddKnownPoint(value(z))
            Next
        End Set
    End Property
    Public Sub ChangeBackSightMeasurementsWhenMissing()
        If ISetup Is Nothing Then Exit Sub
        For i As Integer = 0 To ISetup.Count - 1
            If ISetup(i).BackSightMeasurementExists = False Then
            End If
        Next
    End Sub
    ''' <summary>
    ''' Gives each setup lacking a backsight measurement a placeholder: horizontal reading 0,
    ''' vertical angle 100, slope distance set to the invalid-distance marker, and type Station. It
    ''' uses the resolved orientation's code, or else the still-pending orientation code; with
    ''' neither, the setup is left unchanged.
    ''' </summary>
    Public Sub CreateZeroBackSightMeasurementsWhenMissing()
        If ISetup Is Nothing Then Exit Sub
        For i As Integer = 0 To ISetup.Count - 1
            If ISetup(i).BackSightMeasurementExists = False Then
                ' create a dummy zero measurement instance
                If ISetup(i).Orientation IsNot Nothing Then
                    Dim M As New Measurement
                    ' make a measurement for orientation and the station
                    M.Code = ISetup(i).Orientation.Code
                    M.HorizontalReading = 0
                    M.VerticalAngle = 100.0#
                    M.SlopeDistance = _InvalidDistance
                    M.TargetHeight = 0
                    M.Type = EnumPointType.Station
                    ISetup(i).AddMeasurements(M)
                    M = Nothing
                Else
                    If ISetup(i)._NeededOrientationCode.Trim <> "" Then
                        Dim M As New Measurement
                        ' make a measurement for orientation and the station
                        M.Code = ISetup(i)._NeededOrientationCode.Trim
                        M.HorizontalReading = 0
                        M.VerticalAngle = 100.0#
                        M.SlopeDistance = _InvalidDistance
                        M.TargetHeight = 0
                        M.Type = EnumPointType.Station
                        ISetup(i).AddMeasurements(M)
                        M = Nothing
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Removes every point whose Fixed flag is false, then detaches any station or orientation
    ''' whose code matches a removed point, ignoring case and surrounding spaces.
    ''' </summary>
    Public Sub RemoveNonFixedPoints(Optional ByVal RemoveStationsOrientationsFromMeasurements As Boolean = True)
        If KnownPoints Is Nothing Then Exit Sub
        Dim PNF As New List(Of String)
        For Each pp As KeyValuePair(Of String, SCords) In KnownPoints
            ' Codes are gathered first and removed in a second loop, because removing entries from
            ' a Dictionary while enumerating it throws.
            If pp.Value.Fixed = False Then PNF.Add(pp.Key)
        Next
        For i As Integer = 0 To PNF.Count - 1
            KnownPoints.Remove(PNF(i))
        Next
        'set names to null if needed
        If ISetup IsNot Nothing Then
            For i As Integer = 0 To ISetup.Count - 1
                If ISetup(i).Station IsNot Nothing Then
                    For k As Integer = 0 To PNF.Count - 1
                        If ISetup(i).Station.Code.ToUpper.Trim = PNF(k).ToUpper.Trim Then
                            ' The station reference is dropped but no pending code is written, so
                            ' AfterAddKnownPointOrSetup will not re-resolve this station on its
                            ' own later.
                            ISetup(i).Station = Nothing
                            Exit For
                        End If
                    Next
                End If
                If ISetup(i).Orientation IsNot Nothing Then
                    For k As Integer = 0 To PNF.Count - 1
                        If ISetup(i).Orientation.Code.ToUpper.Trim = PNF(k).ToUpper.Trim Then
                            ISetup(i).Orientation = Nothing
                            Exit For
                        End If
                    Next
                End If
            Next
        End If
        PNF.Clear()
        PNF = Nothing
    End Sub
#End Region

#Region " Instrument setup "
    ''' <summary>
    ''' Appends the setup, gives it the job's scale and a team number one above the previous last
    ''' setup, then tries to resolve pending codes. Example: with setups numbered 1, 2, 3, removing
    ''' the last and adding a new one gives the new setup 3 again, since numbering follows the
    ''' current last entry.
    ''' </summary>
    Public Sub AddInstrumentSetup(ByRef inS As InstrumentSetup)
        If ISetup Is Nothing Then ISetup = New List(Of InstrumentSetup)
        ISetup.Add(inS)
        ISetup(ISetup.Count - 1)._Scale = _Scale
        If ISetup.Count = 1 Then ISetup(ISetup.Count - 1)._iTeam = 1 Else ISetup(ISetup.Count - 1)._iTeam = ISetup(ISetup.Count - 2)._iTeam + 1
        AfterAddKnownPointOrSetup()
    End Sub
    ''' <summary>
    ''' Indexes outside the list are ignored. Removing the only setup switches the list to Nothing
    ''' through ClearSetups.
    ''' </summary>
    Public Sub RemoveInstrumentSetup(ByVal Index As Integer)
        If ISetup Is Nothing Then Exit Sub
        If Index < 0 Or Index > ISetup.Count - 1 Then Exit Sub
        ISetup.RemoveAt(Index)
        If ISetup.Count = 0 Then
            ClearSetups()
        End If
    End Sub
    Public Sub ClearSetups()
        If ISetup Is Nothing Then Exit Sub

        ISetup.Clear()
        ISetup = Nothing
        GC.Collect()
        GC.Collect()
    End Sub
    Public Function GetInstrumentSetup(ByVal Index As Integer) As InstrumentSetup
        If ISetup Is Nothing Then Return Nothing
        If Index < 0 Or Index > ISetup.Count - 1 Then Return Nothing
        Return ISetup(Index)
    End Function

    ''' <summary>
    ''' The argument is upper-cased and trimmed, but the setup's Name is compared as stored, so the
    ''' match depends on how Name is kept.
    ''' </summary>
    Public Function GetInstrumentSetup(ByVal Name As String) As InstrumentSetup
        If ISetup Is Nothing Then Return Nothing
        For t As Integer = 0 To ISetup.Count - 1
            If Name.ToUpper.Trim = ISetup(t).Name Then Return ISetup(t)
        Next
        Return Nothing
    End Function

#End Region

#Region " Known Points "
    ''' <summary>
    ''' Adds each point under its upper-cased, trimmed code, skipping codes already present,
    ''' including codes repeated within PL itself. An empty PL still creates the table but triggers
    ''' no resolution.
    ''' </summary>
    Public Sub AddKnownPoint(ByRef PL As List(Of SCords))
        If KnownPoints Is Nothing Then KnownPoints = New Dictionary(Of String, SCords)
        If PL.Count = 0 Then Exit Sub
        For i As Integer = 0 To PL.Count - 1
            If Not KnownPoints.ContainsKey(PL(i).Code.ToUpper.Trim) Then KnownPoints.Add(PL(i).Code.ToUpper.Trim, PL(i))
        Next
        AfterAddKnownPointOrSetup()
    End Sub

    Public Sub AddKnownPoint(ByRef P As SCords)
        If KnownPoints Is Nothing Then KnownPoints = New Dictionary(Of String, SCords)
        If KnownPoints.ContainsKey(P.Code.ToUpper.Trim) Then Exit Sub
        KnownPoints.Add(P.Code.ToUpper.Trim, P)
        AfterAddKnownPointOrSetup()
    End Sub

    ''' <summary>
    ''' The duplicate check uses the upper-cased, trimmed argument, but the key is whatever code the
    ''' new SCords object reports.
    ''' </summary>
    Public Sub AddKnownPoint(ByVal Code As String, ByRef P As Cords)
        If KnownPoints Is Nothing Then KnownPoints = New Dictionary(Of String, SCords)
        If KnownPoints.ContainsKey(Code.ToUpper.Trim) Then Exit Sub
        Dim pp As New SCords(Code, P.X, P.Y, P.Z)
        KnownPoints.Add(pp.Code, pp)
        pp = Nothing
        AfterAddKnownPointOrSetup()
    End Sub

    Public Sub AddKnownPoint(ByVal Code As String, ByRef P As Cords, ByVal Description As String)
        If KnownPoints Is Nothing Then KnownPoints = New Dictionary(Of String, SCords)
        If KnownPoints.ContainsKey(Code.ToUpper.Trim) Then Exit Sub
        Dim pp As New SCords(Code, P.X, P.Y, P.Z, Description)
        KnownPoints.Add(pp.Code, pp)
        pp = Nothing
        AfterAddKnownPointOrSetup()
    End Sub

    Public Sub AddKnownPoint(ByVal Code As String, ByVal xp As Double, ByVal yp As Double, ByVal zp As Double, ByVal description As String)
        If KnownPoints Is Nothing Then KnownPoints = New Dictionary(Of String, SCords)
        If KnownPoints.ContainsKey(Code.ToUpper.Trim) Then Exit Sub
        Dim pp As New SCords(Code, xp, yp, zp, description)
        KnownPoints.Add(pp.Code, pp)
        pp = Nothing
        AfterAddKnownPointOrSetup()
    End Sub

    Public Sub AddKnownPoint(ByVal Code As String, ByVal xp As Double, ByVal yp As Double, ByVal zp As Double)
        If KnownPoints Is Nothing Then KnownPoints = New Dictionary(Of String, SCords)
        If KnownPoints.ContainsKey(Code.ToUpper.Trim) Then Exit Sub
        Dim pp As New SCords(Code, xp, yp, zp)
        KnownPoints.Add(pp.Code, pp)
        pp = Nothing
        AfterAddKnownPointOrSetup()
    End Sub

    ''' <summary>
    ''' Resolves pending codes: any setup with no station or no orientation, but with a pending code
    ''' that is now a key, gets that point. The pending code is then blanked, so a resolved setup is
    ''' not looked up again. Setups whose codes are still unknown keep them for the next call.
    ''' </summary>
    Private Sub AfterAddKnownPointOrSetup()
        If ISetup Is Nothing Then Exit Sub

        If KnownPoints Is Nothing Then Exit Sub
        For i As Integer = 0 To ISetup.Count - 1
            If ISetup(i).Station Is Nothing Then
                If ISetup(i)._NeededStationCode.ToUpper.Trim <> "" Then
                    If KnownPoints.ContainsKey(ISetup(i)._NeededStationCode.ToUpper.Trim) Then
                        ISetup(i).Station = KnownPoints(ISetup(i)._NeededStationCode.ToUpper.Trim)
                        ISetup(i)._NeededStationCode = ""
                    End If
                End If
            End If
            If ISetup(i).Orientation Is Nothing Then
                If ISetup(i)._NeededOrientationCode.ToUpper.Trim <> "" Then
                    If KnownPoints.ContainsKey(ISetup(i)._NeededOrientationCode.ToUpper.Trim) Then
                        ISetup(i).Orientation = KnownPoints(ISetup(i)._NeededOrientationCode.ToUpper.Trim)
                        ISetup(i)._NeededOrientationCode = ""
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lookup ignores case and surrounding spaces, and returns Nothing when there is no table or no
    ''' match.
    ''' </summary>
    Public Function GetKnownPoint(ByVal Code As String) As SCords
        If KnownPoints Is Nothing Then Return Nothing
        If KnownPoints.ContainsKey(Code.ToUpper.Trim) Then Return KnownPoints(Code.ToUpper.Trim) Else Return Nothing
    End Function
    Public Function GetKnownPoints() As List(Of SCords)
        If KnownPoints Is Nothing Then Return Nothing
        Dim PL As New List(Of SCords)
        For Each ppi As KeyValuePair(Of String, SCords) In KnownPoints
            PL.Add(ppi.Value)
        Next
        Return PL
    End Function
    ''' <summary>
    ''' Emptying the table this way also sets it to Nothing, like ClearKnownPoints.
    ''' </summary>
    Public Sub RemoveKnownPoint(ByVal Code As String)
        If KnownPoints Is Nothing Then Exit Sub
        If KnownPoints.ContainsKey(Code.ToUpper.Trim) Then KnownPoints.Remove(Code.ToUpper.Trim)
        If KnownPoints.Count = 0 Then ClearKnownPoints()
    End Sub

    Public Sub ClearKnownPoints()
        If KnownPoints Is Nothing Then Exit Sub
        KnownPoints.Clear()
        KnownPoints = Nothing
    End Sub

#End Region

#Region " Allocation "

    ''' <summary>
    ''' Gives each measurement the type of the first prefix its code starts with. Example: with "ST"
    ''' listed under Station, a measurement coded "ST12" becomes a Station. The comparison is
    ''' case-sensitive on the measurement side.
    ''' </summary>
    Public Sub AllocateTypes(ByVal Codes As Dictionary(Of EnumPointType, List(Of String)))
        If ISetup Is Nothing Then Exit Sub
        Dim cL As Integer
        For ins As Integer = 0 To ISetup.Count - 1
            For t As Integer = 0 To ISetup(ins).M.Count - 1
                For Each kvp As KeyValuePair(Of EnumPointType, List(Of String)) In Codes
                    For s As Integer = 0 To kvp.Value.Count - 1
                        ' The length is taken from the untrimmed prefix, while the comparison uses
                        ' the trimmed, upper-cased prefix, so a prefix with surrounding spaces
                        ' cannot match.
                        cL = kvp.Value(s).Length
                        If Mid(ISetup(ins).M(t).Code, 1, cL) = kvp.Value(s).ToUpper.Trim Then
                            ISetup(ins).M(t).Type = kvp.Key
                            ' Leaves both inner loops at the first match, so later prefixes,
                            ' including those of other types, never override it.
                            GoTo NextMeasurement
                        End If
                    Next
                Next
NextMeasurement:
            Next
        Next
    End Sub

    ''' <summary>
    ''' Repeatedly solves every setup and feeds its result points back in as known points, so a
    ''' point fixed by one setup can serve as station or orientation for another on the next pass.
    ''' It ends when the solved count reaches the total number of measurements, or after a second
    ''' pass in a row with no progress.
    ''' </summary>
    Public Sub SolveApproximate()
        If ISetup Is Nothing Then Exit Sub
        If KnownPoints Is Nothing Then Exit Sub
        Dim i As Integer
        Dim in2 As Integer = 0
        Dim TotalMeasurements As Integer = 0
        Dim SolvedNow As Integer = 0
        Dim SolvedBefore As Integer = -1
        Dim bChange As Boolean = False
        Dim bStalled As Boolean = False
        Dim tempL As List(Of SCords)
        For i = 0 To ISetup.Count - 1
            TotalMeasurements = TotalMeasurements + ISetup(i).Count
        Next
        While SolvedNow < TotalMeasurements
            For in1 As Integer = 0 To ISetup.Count - 1
                ISetup(in1).Solve()
                tempL = ISetup(in1).GetResultPoints()
                ' Points whose codes are already known are skipped by AddKnownPoint, so later
                ' passes cannot overwrite coordinates found earlier.
                AddKnownPoint(tempL)
                tempL.Clear()
                tempL = Nothing
            Next
            SolvedBefore = SolvedNow
            SolvedNow = 0
            For in1 As Integer = 0 To ISetup.Count - 1
                SolvedNow = SolvedNow + ISetup(in1).SolvedCount
            Next
            If SolvedBefore = SolvedNow Then
                ' A second pass in a row with nothing new solved ends the search: the rest can't be.
                If bStalled Then Exit While
                bStalled = True
                ' Merge known codes to particular measurements for orientation if their code differ
                For in1 As Integer = 0 To ISetup.Count - 1
                    If ISetup(in1).SolvedCount = 0 Then
                        If ISetup(in1).Count > 0 Then
                            For in2 = 0 To ISetup(in1).Count - 1
                                ' The measurement code is used as a key unchanged, so only codes
                                ' already in upper-cased, trimmed form can match here.
                                If KnownPoints.ContainsKey(ISetup(in1).GetMeasurement(in2).Code) Then
                                    ' known orientation issues
                                    If ISetup(in1)._NeededOrientationCode.Trim <> "" Then
                                        ISetup(in1)._GenuineOrientationCode = ISetup(in1)._NeededOrientationCode
                                    ElseIf ISetup(in1).Orientation IsNot Nothing Then
                                        ISetup(in1)._GenuineOrientationCode = ISetup(in1).Orientation.Code
                                    End If
                                    If ISetup(in1)._GenuineOrientationCode <> ISetup(in1).GetMeasurement(in2).Code Then
                                        ' Only the first measured known point of the setup is
                                        ' considered. If it is already the genuine orientation,
                                        ' nothing changes for this setup.
                                        ISetup(in1).SetOrientation = KnownPoints(ISetup(in1).GetMeasurement(in2).Code)
                                        ISetup(in1)._OrientationChanged = True
                                        bChange = True
                                        Exit For
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Next
                ' Gives setups whose codes became resolvable this pass their station and
                ' orientation before the next round of solving.
                Call AfterAddKnownPointOrSetup()
            Else
                bStalled = False
            End If
        End While
        ' Restores each swapped setup's genuine orientation, which must by now be a key of
        ' KnownPoints, and re-derives its backsight measurement against it.
        If bChange Then
            ' correct the orientation stations
            For i = 0 To ISetup.Count - 1
                If ISetup(i)._OrientationChanged Then
                    ISetup(i).SetOrientation = KnownPoints(ISetup(i)._GenuineOrientationCode)
                    ISetup(i)._OrientationChanged = False
                    ISetup(i).SetBackMeasurement()
                End If
            Next
            Call AfterAddKnownPointOrSetup()
        End If
    End Sub

#End Region

#Region " Save and Load "

    ''' <summary>
    ''' Writes the job as two comma-separated text files in the target folder, named
    ''' "&lt;name&gt;_Stations.txm" and "&lt;name&gt;_Points.txm". Measurements with numeric codes
    ''' go to the points file; the others, plus one backsight line per setup, go to the stations
    ''' file. Returns False only when the path fails validation.
    ''' </summary>
    Public Function SaveXRTC(ByVal FullPathFileName As String) As Boolean
        If General.ValidateFullPathName(FullPathFileName) = False Then Return False
        Dim firstRX As Double
        Dim stxt As String
        Dim ptxt As String
        Dim strPath As String
        Dim strName As String
        Dim ss As New StringBuilder
        Dim sb As New StringBuilder
        For Each IS1 As InstrumentSetup In If(Setups, New List(Of InstrumentSetup))
            ' Each setup that passes CheckCombinability has its measurements combined first, so
            ' only the combined measurements are written.
            If IS1.CheckCombinability Then IS1.CombineMeasurements(True)
        Next
        For Each IS1 As InstrumentSetup In If(Setups, New List(Of InstrumentSetup))
            ' An unresolved station or orientation is written under the code it asks for.
            Dim stname As String = If(IS1.Station IsNot Nothing, IS1.Station.Code, IS1._NeededStationCode)
            Dim orname As String = If(IS1.Orientation IsNot Nothing, IS1.Orientation.Code, IS1._NeededOrientationCode)
            Dim orH As Double = IS1.InstrumentHeight
            firstRX = 0
            If IS1.BackSightMeasurement IsNot Nothing Then
                ' Every horizontal reading of the setup is reduced by this first-position
                ' backsight reading. A setup without a backsight keeps its readings unreduced,
                ' with firstRX at 0.
                firstRX = IS1.BackSightMeasurement.FirstPosHorizontalReading
                ' The backsight's own reduced reading is always zero, so it is written as the
                ' literal "0.00000".
                sb.AppendLine(IS1.BackSightMeasurement.Code & ", " & stname & ", " & orname & ", " & IS1.BackSightMeasurement.TargetHeight.ToString("0.0000", CultureInfo.InvariantCulture) & ", " & "0.00000" & ", " & IS1.BackSightMeasurement.FirstPosVerticalAngle.ToString("0.00000", CultureInfo.InvariantCulture) & ", " & IS1.BackSightMeasurement.SlopeDistance.ToString("0.0000", CultureInfo.InvariantCulture) & ", " & orH.ToString("0.0000", CultureInfo.InvariantCulture))
            End If
            For Each m As Measurement In IS1.M
                Dim firstR As Double = m.FirstPosHorizontalReading - firstRX
                ' Wraps the difference into 0..400. Example: a reading of 10.0 against a backsight
                ' of 350.0 gives -340.0, which becomes 60.0.
                If firstR < 0.0# Then firstR += 400.0#
                If IsNumeric(m.Code) Then
                    ' Fields are station-file and points-file alike: code, station, orientation,
                    ' target height, reduced horizontal reading, vertical angle, slope distance
                    ' and instrument height. The invariant culture keeps "." as the decimal
                    ' separator on any locale.
                    ss.AppendLine(m.Code & ", " & stname & ", " & orname & ", " & m.TargetHeight.ToString("0.0000", CultureInfo.InvariantCulture) & ", " & firstR.ToString("0.00000", CultureInfo.InvariantCulture) & ", " & m.FirstPosVerticalAngle.ToString("0.00000", CultureInfo.InvariantCulture) & ", " & m.SlopeDistance.ToString("0.0000", CultureInfo.InvariantCulture) & ", " & orH.ToString("0.0000", CultureInfo.InvariantCulture))
                Else
                    sb.AppendLine(m.Code & ", " & stname & ", " & orname & ", " & m.TargetHeight.ToString("0.0000", CultureInfo.InvariantCulture) & ", " & firstR.ToString("0.00000", CultureInfo.InvariantCulture) & ", " & m.FirstPosVerticalAngle.ToString("0.00000", CultureInfo.InvariantCulture) & ", " & m.SlopeDistance.ToString("0.0000", CultureInfo.InvariantCulture) & ", " & orH.ToString("0.0000", CultureInfo.InvariantCulture))
                End If
            Next
        Next
        strPath = System.IO.Path.GetDirectoryName(FullPathFileName)
        strName = System.IO.Path.GetFileNameWithoutExtension(FullPathFileName)
        stxt = strPath + "\" + strName + "_Stations.txm"
        ptxt = strPath + "\" + strName + "_Points.txm"
        ' Both files are overwritten, not appended, and written as ASCII, so characters outside
        ' that range in codes are not kept.
        My.Computer.FileSystem.WriteAllText(stxt, sb.ToString, False, System.Text.Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText(ptxt, ss.ToString, False, System.Text.Encoding.ASCII)
        ss = Nothing
        sb = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Serializes this job as XML with the XmlSerializer for its runtime type. FileMode.Create
    ''' replaces any existing file.
    ''' </summary>
    Public Sub SaveAsXML(ByVal FullPathFileName As String)
        Dim fs As FileStream
        Dim ser As New XmlSerializer(Me.GetType())

        Try
            fs = New FileStream(FullPathFileName, FileMode.Create)
        Catch ex As Exception
            Throw ex
        End Try
        Try
            ser.Serialize(fs, Me)
        Finally
            fs.Dispose()
        End Try
        fs.Close()
        fs = Nothing
        ser = Nothing
    End Sub
    ''' <summary>
    ''' Writes the whole object graph with BinaryFormatter, which relies on the Serializable
    ''' attribute on this class and on every type it holds. LoadFromBinary reads the file back.
    ''' </summary>
    Public Sub SaveAsBinary(ByVal FullPathFileName As String)
        Dim stream As FileStream
        Dim binaryFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Try
            stream = File.Create(FullPathFileName)
        Catch ex As Exception
            Throw ex
        End Try
        Try
            binaryFormatter.Serialize(stream, Me)
        Finally
            stream.Dispose()
        End Try
        stream.Close()
        stream = Nothing
        binaryFormatter = Nothing
    End Sub

    ''' <summary>
    ''' Reads the file into a temporary job, then copies it into this instance through CopyFrom, so
    ''' the caller's reference to this job stays valid.
    ''' </summary>
    Public Sub LoadFromXML(ByVal FullPathFileName As String)
        Dim reader As System.IO.FileStream
        Dim ser As New XmlSerializer(Me.GetType())
        Dim fcpy As FieldJob
        Try
            reader = New System.IO.FileStream(FullPathFileName, System.IO.FileMode.Open)
        Catch ex As Exception
            Throw ex
        End Try
        Try
            fcpy = CType(ser.Deserialize(reader), FieldJob)
        Finally
            reader.Dispose()
        End Try
        reader.Close()
        reader = Nothing
        ser = Nothing
        ' The serializer adds the known points to the copy that the Points getter hands out, so
        ' they are read from the file and given to the Points setter here.
        Dim doc As New Xml.XmlDocument : doc.Load(FullPathFileName)
        Dim pts As Xml.XmlNode = doc.DocumentElement("Points")
        If pts IsNot Nothing Then fcpy.Points = CType(New XmlSerializer(GetType(List(Of SCords)), New XmlRootAttribute("Points")).Deserialize(New Xml.XmlNodeReader(pts)), List(Of SCords))
        ' CopyFrom builds new containers here, so clearing the temporary job's containers
        ' afterwards leaves this job's points and setups in place.
        CopyFrom(fcpy)
        fcpy.ClearSetups()
        fcpy.ClearKnownPoints()
        fcpy = Nothing
        GC.Collect()
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Reads a job written by SaveAsBinary into a temporary object and copies it into this
    ''' instance. The JobBinder rejects any type outside its list, which aborts the read with a
    ''' SerializationException.
    ''' </summary>
    Public Sub LoadFromBinary(ByVal FullPathFileName As String)
        Dim binaryFormatter As Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim stream As FileStream
        Dim fcpy As FieldJob
        Try
            stream = File.OpenRead(FullPathFileName)
        Catch ex As Exception
            Throw ex
        End Try
        binaryFormatter = New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        binaryFormatter.Binder = New JobBinder
        Try
            fcpy = CType(binaryFormatter.Deserialize(stream), FieldJob)
        Finally
            stream.Close()
        End Try
        binaryFormatter = Nothing
        CopyFrom(fcpy)
        fcpy.ClearSetups()
        fcpy.ClearKnownPoints()
        fcpy = Nothing
        GC.Collect()
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Lets LoadFromBinary build only the types that a saved job is made of.
    ''' </summary>
    Private Class JobBinder
        Inherits Runtime.Serialization.SerializationBinder
        Private Shared ReadOnly Allowed As Type() = {GetType(FieldJob), GetType(InstrumentSetup), GetType(Measurement), GetType(SCords), GetType(Cords),
            GetType(EnumPointType), GetType(List(Of InstrumentSetup)), GetType(List(Of Measurement)), GetType(Dictionary(Of String, SCords)),
            GetType(KeyValuePair(Of String, SCords)), EqualityComparer(Of String).Default.GetType}
        ''' <summary>
        ''' If the name does not resolve, Type.GetType gives Nothing, IndexOf returns -1, and the
        ''' type is rejected like any type missing from the list.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim t As Type = Type.GetType(typeName & ", " & assemblyName)
            If Array.IndexOf(Allowed, t) < 0 Then Throw New Runtime.Serialization.SerializationException("Not a part of a field job: " & typeName)
            Return t
        End Function
    End Class

#End Region

End Class
