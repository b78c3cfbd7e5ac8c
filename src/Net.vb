' Holds a survey network's observations between point codes (distances, directions, height
' differences and angles), plus the network's points keyed by code. CollectMeasurements is the
' main entry point. It reads every setup of a field job and builds one NetMeasurement per
' requested type for each network or station target. CleanAndMerge then averages repeated
' observations of the same line or angle, and the point dictionary is filled from the job. The
' list M is shared by all members and is Nothing when there are no measurements, so most methods
' check it first and AddNetMeasurement re-creates it. Filtering, sorting and merging pass the same
' NetMeasurement objects around rather than copies of them.
Imports System.Text

<Serializable()> Public Class Net 'represent general measurements taken in a field

    ''' <summary>
    ''' Measurement list shared by every member; Nothing stands for "no measurements", which is why
    ''' Clear and the Remove methods set it to Nothing instead of leaving it empty.
    ''' </summary>
    Private M As List(Of NetMeasurement)
    Private _GlobalDistVar As Double
    Private _GlobalAnglVar As Double
    Private _GlobalDHVar As Double
    ''' <summary>
    ''' Network points keyed by their code upper-cased and trimmed, filled at the end of
    ''' CollectMeasurements or through NetWorkPoints.
    ''' </summary>
    Private NetNodes As Dictionary(Of String, SCords)
    ''' <summary>
    ''' Marker value that a horizontal distance holds when no distance was measured; taken from the
    ''' field job, and used both to skip distances when collecting and to leave them out of averages
    ''' when merging.
    ''' </summary>
    Private _InvalidDistance As Double
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Collects the requested measurement types from the job. With no types given, no measurements
    ''' are collected, but the job is still combined, solved and its points are read.
    ''' </summary>
    Public Sub New(ByVal FromFieldJob As Spectra.FieldJob, ByVal ParamArray CollectTypes As Spectra.EnumNetMeasurement())
        CollectMeasurements(FromFieldJob, CollectTypes)
        ' CollectMeasurements copies the marker only after its early returns, so it is set again
        ' here to cover a job that has no setups.
        _InvalidDistance = FromFieldJob.InvalidDistanceValue
    End Sub
    Public Property InvalidDistance As Double
        Set(value As Double)
            _InvalidDistance = value
        End Set
        Get
            Return _InvalidDistance
        End Get
    End Property
    ''' <summary>
    ''' Replaces the dictionary reference itself; FixedPoints and NonFixedPoints read whatever
    ''' dictionary is assigned here.
    ''' </summary>
    Public Property NetWorkPoints As Dictionary(Of String, SCords)
        Set(value As Dictionary(Of String, SCords))
            NetNodes = value
        End Set
        Get
            Return NetNodes
        End Get
    End Property
    ''' <summary>
    ''' Splits the point dictionary by each point's Fixed flag; gives Nothing, not an empty list,
    ''' when no dictionary has been set. NonFixedPoints below returns the complement.
    ''' </summary>
    Public ReadOnly Property FixedPoints As List(Of SCords)
        Get
            If NetNodes Is Nothing Then Return Nothing
            Dim coll As List(Of SCords)
            coll = New List(Of SCords)
            Dim sc As KeyValuePair(Of String, SCords)
            For Each sc In NetNodes
                If sc.Value.Fixed Then
                    coll.Add(sc.Value)
                End If
            Next
            Return coll
        End Get
    End Property
    Public ReadOnly Property NonFixedPoints() As List(Of SCords)
        Get
            If NetNodes Is Nothing Then Return Nothing
            Dim coll As List(Of SCords)
            coll = New List(Of SCords)
            Dim sc As KeyValuePair(Of String, SCords)
            For Each sc In NetNodes
                If sc.Value.Fixed = False Then
                    coll.Add(sc.Value)
                End If
            Next
            Return coll
        End Get
    End Property
    ''' <summary>
    ''' The setter builds a new list but holds the same measurement objects as the caller's list;
    ''' the getter hands out the live list, so changes through it affect this network.
    ''' </summary>
    Public Property Measurements As List(Of Spectra.NetMeasurement)
        Set(ByVal value As List(Of Spectra.NetMeasurement))
            M = New List(Of Spectra.NetMeasurement)
            Dim i As Integer
            For i = 0 To value.Count - 1
                M.Add(value(i))
            Next
        End Set
        Get
            Return M
        End Get
    End Property
    ''' <summary>
    ''' These three values are only stored; the Apply methods below take their value as an argument
    ''' and do not read them.
    ''' </summary>
    Public Property GlobalDistanceVariance() As Double
        Set(ByVal value As Double)
            _GlobalDistVar = value
        End Set
        Get
            Return _GlobalDistVar
        End Get
    End Property
    Public Property GlobalAngleDirectionVariance() As Double
        Set(ByVal value As Double)
            _GlobalAnglVar = value
        End Set
        Get
            Return _GlobalAnglVar
        End Get
    End Property
    Public Property GlobalDHVariance() As Double
        Set(ByVal value As Double)
            _GlobalDHVar = value
        End Set
        Get
            Return _GlobalDHVar
        End Get
    End Property
    ''' <summary>
    ''' An index outside 0 to Count-1 gives Nothing on get and is ignored on set, so the indexer can
    ''' replace an item but never append one.
    ''' </summary>
    Default Public Property Measurement(ByVal Index As Integer) As Spectra.NetMeasurement
        Get
            If (M Is Nothing OrElse Index < 0 Or Index > M.Count - 1) Then Return Nothing
            Return M(Index)
        End Get
        Set(ByVal value As Spectra.NetMeasurement)
            If (M Is Nothing OrElse Index < 0 Or Index > M.Count - 1) Then Return
            M(Index) = Nothing
            M(Index) = value
        End Set
    End Property
    ''' <summary>
    ''' Overwrites Variance directly on every Distance measurement and leaves other types unchanged.
    ''' </summary>
    Public Sub ApplyGlobalDistanceVariance(ByVal Value As Double)
        If (M Is Nothing) Then Return
        Dim i As Integer
        For i = 0 To M.Count - 1
            If (M(i).Type = EnumNetMeasurement.Distance) Then M(i).Variance = Value
        Next
    End Sub

    ''' <summary>
    ''' Lets each Distance measurement compute its own variance from a constant part and a part
    ''' proportional to distance.
    ''' </summary>
    Public Sub ApplyGlobalDistanceVariance(ByVal Value_cm As Double, ByVal Value_ppm As Double)
        If (M Is Nothing) Then Return
        Dim i As Integer
        For i = 0 To M.Count - 1
            If (M(i).Type = EnumNetMeasurement.Distance) Then M(i).ComputeVariance(Value_cm, Value_ppm)
        Next
    End Sub
    ''' <summary>
    ''' Angles and directions share one value, and 0 is passed as the proportional part.
    ''' </summary>
    Public Sub ApplyGlobalAngleDirectionVariance(ByVal Value As Double)
        If (M Is Nothing) Then Return
        Dim i As Integer
        For i = 0 To M.Count - 1
            If (M(i).Type = EnumNetMeasurement.Angle OrElse M(i).Type = EnumNetMeasurement.Direction) Then M(i).ComputeVariance(Value, 0)
        Next
    End Sub
    ''' <summary>
    ''' Leaves M as Nothing, not empty. AddNetMeasurement re-creates the list, and the other
    ''' members take Nothing as no measurements.
    ''' </summary>
    Public Sub Clear()
        If (M Is Nothing) Then Return
        M.Clear()
        M = Nothing
        GC.Collect()
        GC.Collect()
    End Sub
    Public Sub AddNetMeasurement(ByVal nm As Spectra.NetMeasurement)
        If (M Is Nothing) Then M = New List(Of Spectra.NetMeasurement)
        M.Add(nm)
    End Sub
    ''' <summary>
    ''' PointUse selects which end is compared with the normalised code: Orientation matches
    ''' BackPoint, Station matches FromPoint, Target matches ToPoint. Only measurements whose Type
    ''' is also listed are removed.
    ''' </summary>
    Public Sub RemoveNetMeasurements(PointUse As Spectra.EnumPointUse, PointCode As String, ParamArray Types As Spectra.EnumNetMeasurement())
        If (M Is Nothing) Then Return
        Dim i As Integer
        ' Walks backwards so that RemoveAt shifts only items that have already been visited.
        For i = M.Count - 1 To 0 Step -1
            If (Types.Contains(M(i).Type)) Then
                If (PointUse = EnumPointUse.Orientation) Then
                    If (PointCode.ToUpper.Trim = M(i).BackPoint) Then
                        M.RemoveAt(i)
                    End If
                ElseIf (PointUse = EnumPointUse.Station) Then
                    If (PointCode.ToUpper.Trim = M(i).FromPoint) Then
                        M.RemoveAt(i)
                    End If
                ElseIf (PointUse = EnumPointUse.Target) Then
                    ' ToPoint values collected from a field job keep the measurement's code as it
                    ' was recorded, so a Target match needs that code to be upper-case and trimmed
                    ' already.
                    If (PointCode.ToUpper.Trim = M(i).ToPoint) Then
                        M.RemoveAt(i)
                    End If
                End If
            End If
        Next
        ' An emptied list is turned back into Nothing through Clear, keeping the rule that no
        ' measurements means M is Nothing.
        If (M.Count = 0) Then Clear()
    End Sub
    Public Sub RemoveNetMeasurements(ParamArray Types As Spectra.EnumNetMeasurement())
        If (M Is Nothing) Then Return
        Dim i As Integer
        For i = M.Count - 1 To 0 Step -1
            If (Types.Contains(M(i).Type)) Then
                M.RemoveAt(i)
            End If
        Next
        If (M.Count = 0) Then Clear()
    End Sub
    ''' <summary>
    ''' Returns a new list holding the same objects; when there are no measurements it returns an
    ''' empty list, not Nothing.
    ''' </summary>
    Public Function GetNetMeasurementsList(ParamArray Types As EnumNetMeasurement()) As List(Of NetMeasurement)
        Dim l As List(Of NetMeasurement)
        l = New List(Of NetMeasurement)
        If (M Is Nothing) Then Return l
        Dim i As Integer
        For i = 0 To M.Count - 1
            If (Types.Contains(M(i).Type)) Then l.Add(M(i))
        Next
        Return l
    End Function
    ''' <summary>
    ''' The new Net gets only the matching measurements. Its points, invalid-distance marker and
    ''' global variances stay at their defaults, and its list stays Nothing if nothing matches.
    ''' </summary>
    Public Function GetNetMeasurements(ParamArray Types As Spectra.EnumNetMeasurement()) As Net
        Dim n As Net
        n = New Net
        If (M Is Nothing) Then Return n
        Dim i As Integer
        For i = 0 To M.Count - 1
            If (Types.Contains(M(i).Type)) Then n.AddNetMeasurement(M(i))
        Next
        Return n
    End Function
    ''' <summary>
    ''' Appends to any existing measurements rather than replacing them. The steps run in order:
    ''' combine each setup, solve the approximate solution, read the setups, merge duplicates, then
    ''' load the points and strip non-fixed points from the job. The job is changed along the way.
    ''' </summary>
    Public Sub CollectMeasurements(ByVal FromFieldJob As Spectra.FieldJob, ByVal ParamArray CollectTypes As Spectra.EnumNetMeasurement())
        If (M Is Nothing) Then M = New List(Of Spectra.NetMeasurement)
        Dim StationCode, BackSightCode As String
        Dim SightCollected As Boolean = False
        If (FromFieldJob Is Nothing) Then Return
        If (FromFieldJob.SetupCount = 0) Then Return
        Dim i As Integer
        For i = 0 To FromFieldJob.SetupCount - 1
            ' Only setups that report themselves combinable are combined, before any readings are
            ' taken from them.
            If (FromFieldJob.Setup(i).CheckCombinability) Then FromFieldJob.Setup(i).CombineMeasurements(True)
        Next
        FromFieldJob.SolveApproximate()
        _InvalidDistance = FromFieldJob.InvalidDistanceValue
        Dim x As Integer, y As Integer
        For x = 0 To FromFieldJob.Setups.Count - 1
            ' The station code comes from the Station object, else from _NeededStationCode, else
            ' it is empty. Codes are upper-cased and trimmed so that the merge comparisons match.
            If (Not FromFieldJob.Setups(x).Station Is Nothing) Then
                StationCode = FromFieldJob.Setups(x).Station.Code.ToUpper.Trim
            Else
                If (FromFieldJob.Setups(x)._NeededStationCode.Trim <> "") Then StationCode = FromFieldJob.Setups(x)._NeededStationCode.ToUpper.Trim Else StationCode = ""
            End If
            ' Backsight fallback order: the Orientation object, then _NeededOrientationCode, then
            ' _GenuineOrientationCode, else empty, which suppresses angles for this setup.
            If (Not FromFieldJob.Setups(x).Orientation Is Nothing) Then
                BackSightCode = FromFieldJob.Setups(x).Orientation.Code.ToUpper.Trim
            Else
                If (FromFieldJob.Setups(x)._NeededOrientationCode.Trim <> "") Then
                    BackSightCode = FromFieldJob.Setups(x)._NeededOrientationCode.ToUpper.Trim
                ElseIf (FromFieldJob.Setups(x)._GenuineOrientationCode.Trim <> "") Then
                    BackSightCode = FromFieldJob.Setups(x)._GenuineOrientationCode.ToUpper.Trim
                Else
                    BackSightCode = ""
                End If
            End If
            ' A setup without any station code contributes nothing.
            If (StationCode.Trim = "") Then Continue For
            For y = 0 To FromFieldJob.Setups(x).Measurements.Count - 1
                ' Only targets typed NetWork or Station become observations; other target types in
                ' the setup are ignored.
                If (FromFieldJob.Setups(x).Measurements(y).Type = EnumPointType.NetWork Or FromFieldJob.Setups(x).Measurements(y).Type = EnumPointType.Station) Then
                    Dim Msr As Spectra.NetMeasurement
                    Msr = New Spectra.NetMeasurement
                    ' A target whose horizontal distance equals the invalid marker gets no
                    ' Distance entry, but it can still yield a direction, height difference or
                    ' angle.
                    If (CollectTypes.Contains(EnumNetMeasurement.Distance) AndAlso FromFieldJob.Setups(x).Measurements(y).HorizontalDistance <> _InvalidDistance) Then
                        Msr.FromPoint = StationCode
                        Msr.BackPoint = BackSightCode
                        Msr.Type = EnumNetMeasurement.Distance
                        Msr.ObservationValue = FromFieldJob.Setups(x).Measurements(y).HorizontalDistance
                        Msr.ToPoint = FromFieldJob.Setups(x).Measurements(y).Code
                        Msr._Team = FromFieldJob.Setups(x).Team
                        M.Add(Msr)
                        Msr = Nothing
                    End If
                    ' A direction is the raw first-position horizontal reading to the target,
                    ' stored without reference to the backsight.
                    If CollectTypes.Contains(EnumNetMeasurement.Direction) Then
                        Msr = New Spectra.NetMeasurement
                        Msr.FromPoint = StationCode
                        Msr.BackPoint = BackSightCode
                        Msr.Type = EnumNetMeasurement.Direction
                        Msr.ObservationValue = FromFieldJob.Setups(x).Measurements(y).FirstPosHorizontalReading
                        Msr.ToPoint = FromFieldJob.Setups(x).Measurements(y).Code
                        Msr._Team = FromFieldJob.Setups(x).Team
                        M.Add(Msr)
                        Msr = Nothing
                    End If
                    ' A height difference needs a Station object and a known target for their Z. It
                    ' is the target's known Z minus the station Z.
                    If (CollectTypes.Contains(EnumNetMeasurement.Dh) AndAlso FromFieldJob.Setups(x).Station IsNot Nothing AndAlso FromFieldJob.GetKnownPoint(FromFieldJob.Setups(x).Measurements(y).Code) IsNot Nothing) Then
                        Msr = New Spectra.NetMeasurement
                        Msr.FromPoint = StationCode
                        Msr.BackPoint = BackSightCode
                        Msr.Type = EnumNetMeasurement.Dh
                        Msr.ToPoint = FromFieldJob.Setups(x).Measurements(y).Code
                        Msr.ObservationValue = FromFieldJob.GetKnownPoint(Msr.ToPoint).Z - FromFieldJob.Setups(x).Station.Z
                        Msr._Team = FromFieldJob.Setups(x).Team
                        M.Add(Msr)
                        Msr = Nothing
                    End If
                    ' An angle is the reading to the target minus the reading to the backsight
                    ' within the same setup. For example, target 50 and backsight 380 give -330,
                    ' which becomes 70 after the 400 is added to wrap it into one full circle.
                    If (CollectTypes.Contains(EnumNetMeasurement.Angle) AndAlso BackSightCode.Trim <> "") Then
                        Msr = New Spectra.NetMeasurement
                        Msr.FromPoint = StationCode
                        Msr.BackPoint = BackSightCode
                        Msr.Type = EnumNetMeasurement.Angle
                        SightCollected = False
                        Dim k As Integer
                        ' Uses the first measurement in the setup whose normalised code equals the
                        ' backsight code; if none is found, no angle is added for this target.
                        For k = 0 To FromFieldJob.Setups(x).Measurements.Count - 1
                            If (FromFieldJob.Setups(x).Measurements(k).Code.ToUpper.Trim = BackSightCode) Then
                                Msr.ObservationValue = FromFieldJob.Setups(x).Measurements(y).FirstPosHorizontalReading - FromFieldJob.Setups(x).Measurements(k).FirstPosHorizontalReading
                                If (Msr.ObservationValue < 0) Then Msr.ObservationValue += 400
                                SightCollected = True
                                Exit For
                            End If
                        Next
                        Msr.ToPoint = FromFieldJob.Setups(x).Measurements(y).Code
                        If (SightCollected) Then
                            ' Skips the backsight's own observation, which would give an angle of
                            ' 0. The test compares the raw target code with the normalised
                            ' backsight code.
                            If (Msr.ToPoint <> Msr.BackPoint) Then
                                Msr._Team = FromFieldJob.Setups(x).Team
                                M.Add(Msr)
                                Msr = Nothing
                            End If
                        End If
                    End If
                End If
            Next
        Next
        ' Merging runs before the points are loaded, and it assumes every measurement's Flag is
        ' still unset.
        CleanAndMerge()
        NetNodes = New Dictionary(Of String, SCords)

        ' Dictionary.Add throws if two job points have codes that are equal after upper-casing and
        ' trimming.
        For i = 0 To FromFieldJob.Points.Count - 1
            NetNodes.Add(FromFieldJob.Points(i).Code.ToUpper.Trim, FromFieldJob.Points(i))
        Next
        ' The dictionary is filled before the job removes its non-fixed points, so those points
        ' stay available through NetNodes.
        FromFieldJob.RemoveNonFixedPoints(True)
    End Sub
    ''' <summary>
    ''' Reorders the measurements by Type by sorting a key array together with the measurement
    ''' array, then rebuilding M from the sorted measurements.
    ''' </summary>
    Public Sub SortType()
        If (M Is Nothing) Then Return
        Dim Values(M.Count - 1) As EnumNetMeasurement
        Dim c As Integer
        Dim MBackup(M.Count - 1) As NetMeasurement
        For i = 0 To M.Count - 1
            Values(i) = M(i).Type
            MBackup(i) = M(i)
        Next
        ' Array.Sort with a keys array is not stable, so measurements of the same type may not
        ' keep their previous relative order.
        Array.Sort(Values, MBackup)
        c = M.Count
        M.Clear()
        M = Nothing
        For i = 0 To (c - 1)
            Me.AddNetMeasurement(MBackup(i))
        Next
        Array.Clear(Values, 0, Values.Count)
        Values = Nothing
        Array.Clear(MBackup, 0, MBackup.Count)
        MBackup = Nothing
    End Sub
    ''' <summary>
    ''' Same procedure as SortType, keyed by the integer Team instead of Type.
    ''' </summary>
    Public Sub SortTeam()
        If (M Is Nothing) Then Return
        Dim Values(M.Count - 1) As Integer
        Dim c As Integer
        Dim MBackup(M.Count - 1) As NetMeasurement
        For i = 0 To M.Count - 1
            Values(i) = M(i).Team
            MBackup(i) = M(i)
        Next
        Array.Sort(Values, MBackup)
        c = M.Count
        M.Clear()
        M = Nothing
        For i = 0 To (c - 1)
            Me.AddNetMeasurement(MBackup(i))
        Next
        Array.Clear(Values, 0, Values.Count)
        Values = Nothing
        Array.Clear(MBackup, 0, MBackup.Count)
        MBackup = Nothing
    End Sub
    ''' <summary>
    ''' Splits M by type, merges duplicates within each group and rebuilds M in the order distances,
    ''' height differences, angles, directions. Directions are carried over unmerged, and a
    ''' measurement of any other type is not put back.
    ''' </summary>
    Private Sub CleanAndMerge()
        If M Is Nothing Then Return
        If M.Count = 0 Then Return
        Dim Distances As List(Of NetMeasurement)
        Distances = New List(Of NetMeasurement)
        Dim Angles, HeightDifferences, Directions As List(Of NetMeasurement)
        Angles = New List(Of NetMeasurement)
        HeightDifferences = New List(Of NetMeasurement)
        Directions = New List(Of NetMeasurement)
        Dim Merged As List(Of NetMeasurement)
        Dim i As Integer
        For i = 0 To M.Count - 1
            If (M(i).Type = EnumNetMeasurement.Angle) Then Angles.Add(M(i))
            If (M(i).Type = EnumNetMeasurement.Dh) Then HeightDifferences.Add(M(i))
            If (M(i).Type = EnumNetMeasurement.Distance) Then Distances.Add(M(i))
            If (M(i).Type = EnumNetMeasurement.Direction) Then Directions.Add(M(i))
        Next
        ' M is rebuilt from the four type lists, so nothing from the old list survives except
        ' through them.
        M.Clear()
        M = Nothing
        M = New List(Of NetMeasurement)
        Merged = MergeDistances(Distances)
        For i = 0 To Merged.Count - 1
            Me.AddNetMeasurement(Merged(i))
        Next
        Distances.Clear()
        Distances = Nothing
        Merged.Clear()
        Merged = Nothing
        Merged = MergeDH(HeightDifferences)
        For i = 0 To Merged.Count - 1
            Me.AddNetMeasurement(Merged(i))
        Next
        HeightDifferences.Clear()
        HeightDifferences = Nothing
        Merged.Clear()
        Merged = Nothing
        Merged = MergeAngles(Angles)
        For i = 0 To Merged.Count - 1
            Me.AddNetMeasurement(Merged(i))
        Next
        Angles.Clear()
        Angles = Nothing
        Merged.Clear()
        Merged = Nothing
        For i = 0 To Directions.Count - 1
            Me.AddNetMeasurement(Directions(i))
        Next
        Directions.Clear()
        Directions = Nothing
    End Sub
    ''' <summary>
    ''' Groups distances that join the same two points in either direction and replaces each group
    ''' with one averaged distance. Worked case: A-B 100.02, B-A 100.04 and A-B 100.00 at indices 0,
    ''' 1 and 2 form one group, whose mean is 100.02 with the ends taken from index 2 (A to B).
    ''' </summary>
    Private Function MergeDistances(ByVal Mdist As List(Of NetMeasurement)) As List(Of NetMeasurement)
        Dim i, j As Integer
        Dim _Mlist As List(Of Integer)
        Dim _M As List(Of NetMeasurement)
        _M = New List(Of NetMeasurement)
        ' With fewer than two items, the input list itself is returned and no Flag is touched.
        If (Mdist.Count < 2) Then Return Mdist
        For i = 0 To Mdist.Count - 2
            _Mlist = New List(Of Integer)
            Dim AlreadyGrouped As Boolean = False
            ' Flag marks an item already taken into an earlier group. Flags are never cleared
            ' here, so a later merge over the same objects would treat them as already grouped.
            If (Mdist(i).Flag) Then
                AlreadyGrouped = True
            Else
                For j = i + 1 To Mdist.Count - 1
                    If (Mdist(j).Flag) Then Continue For
                    ' The empty branches accept a same-direction or reversed pair; anything else
                    ' moves on to the next j.
                    If (Mdist(i).FromPoint = Mdist(j).FromPoint AndAlso Mdist(i).ToPoint = Mdist(j).ToPoint) Then
                    ElseIf (Mdist(i).FromPoint = Mdist(j).ToPoint AndAlso Mdist(i).ToPoint = Mdist(j).FromPoint) Then
                    Else
                        Continue For
                    End If
                    ' Index i is added once, with its first partner, so the group holds i plus
                    ' every later match.
                    If (Not Mdist(i).Flag) Then
                        _Mlist.Add(i)
                        Mdist(i).Flag = True
                    End If
                    If (Not Mdist(j).Flag) Then
                        _Mlist.Add(j)
                        Mdist(j).Flag = True
                    End If
                Next
            End If
            ' An item with no partner is kept as the original object; a grouped item is replaced
            ' by a new one.
            If (Not _Mlist Is Nothing AndAlso AlreadyGrouped = False) Then
                If (_Mlist.Count = 0) Then
                    _M.Add(Mdist(i))
                    _Mlist = Nothing
                ElseIf (_Mlist.Count > 0) Then
                    ' Sorting and then reversing puts the highest index first, so the merged
                    ' result takes its ends, backsight, variance and team from the last duplicate
                    ' in the list.
                    _Mlist.Sort()
                    _Mlist.Reverse()
                    Dim Md As Double = 0
                    Dim TotalMsr As Integer = 0
                    Dim NM As NetMeasurement
                    Dim c As Integer
                    Md = 0
                    TotalMsr = _Mlist.Count
                    For c = 0 To _Mlist.Count - 1
                        ' Values equal to the invalid marker are left out of both the sum and the
                        ' count.
                        If (Mdist(_Mlist(c)).ObservationValue <> Me._InvalidDistance) Then
                            Md += Mdist(_Mlist(c)).ObservationValue
                        Else
                            TotalMsr -= 1
                        End If
                    Next
                    ' If every member of a group equals the invalid marker, TotalMsr is 0 and the
                    ' Double division yields NaN rather than an exception.
                    Md = Md / TotalMsr
                    NM = New NetMeasurement(EnumNetMeasurement.Distance, Md, Mdist(_Mlist(0)).Variance, Mdist(_Mlist(0)).FromPoint, Mdist(_Mlist(0)).ToPoint)
                    NM.BackPoint = Mdist(_Mlist(0)).BackPoint
                    NM._Team = Mdist(_Mlist(0)).Team
                    _M.Add(NM)
                    NM = Nothing
                    _Mlist.Clear()
                    _Mlist = Nothing
                End If
            End If
            _Mlist = Nothing
        Next
        ' The outer loop stops one short of the end, so the last item can only be grouped as a
        ' partner; if it never was, it is added here unchanged.
        If (Not Mdist(Mdist.Count - 1).Flag) Then _M.Add(Mdist(Mdist.Count - 1))
        Return _M
    End Function
    ''' <summary>
    ''' Uses the same grouping as MergeDistances for height differences, but the average keeps the
    ''' sign of the reference item and the size of each value.
    ''' </summary>
    Private Function MergeDH(ByVal Mdist As List(Of NetMeasurement)) As List(Of NetMeasurement)
        Dim i, j As Integer
        Dim _Mlist As List(Of Integer)
        Dim _M As List(Of NetMeasurement)
        _M = New List(Of NetMeasurement)
        If (Mdist.Count < 2) Then Return Mdist
        For i = 0 To Mdist.Count - 2
            _Mlist = New List(Of Integer)
            Dim AlreadyGrouped As Boolean = False
            If (Mdist(i).Flag) Then
                AlreadyGrouped = True
            Else
                For j = i + 1 To Mdist.Count - 1
                    If (Mdist(j).Flag) Then Continue For
                    If (Mdist(i).FromPoint = Mdist(j).FromPoint AndAlso Mdist(i).ToPoint = Mdist(j).ToPoint) Then
                    ElseIf (Mdist(i).FromPoint = Mdist(j).ToPoint AndAlso Mdist(i).ToPoint = Mdist(j).FromPoint) Then
                    Else
                        Continue For
                    End If
                    If (Not Mdist(i).Flag) Then
                        _Mlist.Add(i)
                        Mdist(i).Flag = True
                    End If
                    If (Not Mdist(j).Flag) Then
                        _Mlist.Add(j)
                        Mdist(j).Flag = True
                    End If
                Next
            End If
            If (Not _Mlist Is Nothing AndAlso AlreadyGrouped = False) Then
                Dim SameDirection As Boolean = False
                If (_Mlist.Count = 0) Then
                    _M.Add(Mdist(i))
                    _Mlist = Nothing
                ElseIf (_Mlist.Count > 0) Then
                    _Mlist.Sort()
                    _Mlist.Reverse()
                    Dim Md As Double = 0
                    Dim NM As NetMeasurement
                    Dim c As Integer
                    Md = 0
                    ' The reference is the highest-indexed member of the group; its sign decides
                    ' the sign of the merged value.
                    If (Mdist(_Mlist(0)).ObservationValue > 0) Then SameDirection = True Else SameDirection = False
                    ' Every member contributes its absolute value with the reference's sign. For
                    ' example, a reference of +1.20 with -1.24 and +1.22 gives (1.20 + 1.24 +
                    ' 1.22) / 3 = 1.22. A zero value adds nothing but still counts in the divisor.
                    For c = 0 To _Mlist.Count - 1
                        If (Mdist(_Mlist(c)).ObservationValue > 0 AndAlso SameDirection <> False) Then
                            Md += Mdist(_Mlist(c)).ObservationValue
                        ElseIf (Mdist(_Mlist(c)).ObservationValue < 0 AndAlso SameDirection <> False) Then
                            Md += -Mdist(_Mlist(c)).ObservationValue
                        ElseIf (Mdist(_Mlist(c)).ObservationValue > 0 AndAlso SameDirection = False) Then
                            Md += -Mdist(_Mlist(c)).ObservationValue
                        ElseIf (Mdist(_Mlist(c)).ObservationValue < 0 AndAlso SameDirection = False) Then
                            Md += Mdist(_Mlist(c)).ObservationValue
                        End If
                    Next
                    Md = Md / _Mlist.Count
                    NM = New NetMeasurement(EnumNetMeasurement.Dh, Md, Mdist(_Mlist(0)).Variance, Mdist(_Mlist(0)).FromPoint, Mdist(_Mlist(0)).ToPoint)
                    NM.BackPoint = Mdist(_Mlist(0)).BackPoint
                    NM._Team = Mdist(_Mlist(0)).Team
                    _M.Add(NM)
                    NM = Nothing
                    _Mlist.Clear()
                    _Mlist = Nothing
                End If
            End If
            _Mlist = Nothing
        Next
        If (Not Mdist(Mdist.Count - 1).Flag) Then _M.Add(Mdist(Mdist.Count - 1))
        Return _M
    End Function
    ''' <summary>
    ''' Groups angles at the same station whose target and backsight are either equal or swapped,
    ''' and averages them into one angle oriented like the highest-indexed member.
    ''' </summary>
    Private Function MergeAngles(ByVal Mdist As List(Of NetMeasurement)) As List(Of NetMeasurement)
        Dim i, j As Integer
        Dim _Mlist As List(Of Integer)
        Dim _M As List(Of NetMeasurement)
        _M = New List(Of NetMeasurement)
        If (Mdist.Count < 2) Then Return Mdist
        For i = 0 To Mdist.Count - 2
            _Mlist = New List(Of Integer)
            Dim AlreadyGrouped As Boolean = False
            If (Mdist(i).Flag) Then
                AlreadyGrouped = True
            Else
                For j = i + 1 To Mdist.Count - 1
                    If (Mdist(j).Flag) Then Continue For
                    ' The second form is the same pair of lines seen in reverse order, measured
                    ' the other way round the circle.
                    If (Mdist(i).FromPoint = Mdist(j).FromPoint AndAlso Mdist(i).ToPoint = Mdist(j).ToPoint AndAlso Mdist(i).BackPoint = Mdist(j).BackPoint) Then
                    ElseIf (Mdist(i).FromPoint = Mdist(j).FromPoint AndAlso Mdist(i).ToPoint = Mdist(j).BackPoint AndAlso Mdist(i).BackPoint = Mdist(j).ToPoint) Then
                    Else
                        Continue For
                    End If
                    If (Not Mdist(i).Flag) Then
                        _Mlist.Add(i)
                        Mdist(i).Flag = True
                    End If
                    If (Not Mdist(j).Flag) Then
                        _Mlist.Add(j)
                        Mdist(j).Flag = True
                    End If
                Next
            End If
            If (Not _Mlist Is Nothing AndAlso AlreadyGrouped = False) Then
                Dim SameDirection As Boolean = False
                If (_Mlist.Count = 0) Then
                    _M.Add(Mdist(i))
                    _Mlist = Nothing
                ElseIf (_Mlist.Count > 0) Then
                    _Mlist.Sort()
                    _Mlist.Reverse()
                    Dim Md As Double = 0
                    Dim NM As NetMeasurement
                    Dim c As Integer
                    Md = 0
                    If (Mdist(_Mlist(0)).ObservationValue > 0) Then SameDirection = True Else SameDirection = False
                    ' A member with the reference's orientation adds its value; a swapped one adds
                    ' 400 minus its value. For example, reference 70.00 with a swapped 330.02
                    ' gives 69.98, and the mean is 69.99.
                    For c = 0 To _Mlist.Count - 1
                        If (Mdist(_Mlist(c)).ToPoint = Mdist(_Mlist(0)).ToPoint) Then
                            Md += Mdist(_Mlist(c)).ObservationValue
                        ElseIf (Mdist(_Mlist(c)).ToPoint = Mdist(_Mlist(0)).BackPoint) Then
                            Md += 400 - Mdist(_Mlist(c)).ObservationValue
                        End If
                    Next
                    Md = Md / _Mlist.Count
                    NM = New NetMeasurement(EnumNetMeasurement.Angle, Md, Mdist(_Mlist(0)).Variance, Mdist(_Mlist(0)).FromPoint, Mdist(_Mlist(0)).ToPoint)
                    NM.BackPoint = Mdist(_Mlist(0)).BackPoint
                    NM._Team = Mdist(_Mlist(0)).Team
                    _M.Add(NM)
                    NM = Nothing
                    _Mlist.Clear()
                    _Mlist = Nothing
                End If
            End If
            _Mlist = Nothing
        Next
        If (Not Mdist(Mdist.Count - 1).Flag) Then _M.Add(Mdist(Mdist.Count - 1))
        Return _M
    End Function
    ''' <summary>
    ''' Gives Nothing when there are no measurements; otherwise one line per measurement, prefixed
    ''' with its index in the list.
    ''' </summary>
    Public Overrides Function ToString() As String
        If M Is Nothing Then Return Nothing
        Dim s As StringBuilder
        s = New StringBuilder()
        Dim i As Integer
        For i = 0 To M.Count - 1
            s.AppendLine(i.ToString + " > " + M(i).ToString)
        Next
        Return s.ToString
    End Function
    ''' <summary>
    ''' Returns the first measurement in list order that matches both ends and the type, or Nothing.
    ''' Only the arguments are normalised; the stored codes are compared as they are.
    ''' </summary>
    Private Function GetM(ByVal FromP As String, ByVal ToP As String, ByVal mType As Spectra.EnumNetMeasurement) As Spectra.NetMeasurement
        If M Is Nothing Then Return Nothing
        Dim i As Integer
        For i = 0 To M.Count - 1
            If (M(i).FromPoint = FromP.ToUpper.Trim AndAlso M(i).ToPoint = ToP.ToUpper.Trim AndAlso M(i).Type = mType) Then Return M(i)
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Same lookup as above, with the backsight code added to the match.
    ''' </summary>
    Private Function GetM(ByVal FromP As String, ByVal ToP As String, ByVal BackP As String, ByVal mType As Spectra.EnumNetMeasurement) As Spectra.NetMeasurement
        If M Is Nothing Then Return Nothing
        Dim i As Integer
        For i = 0 To M.Count - 1
            If (M(i).FromPoint = FromP.ToUpper.Trim AndAlso M(i).ToPoint = ToP.ToUpper.Trim AndAlso M(i).BackPoint = BackP.ToUpper.Trim AndAlso M(i).Type = mType) Then Return M(i)
        Next
        Return Nothing
    End Function
End Class
