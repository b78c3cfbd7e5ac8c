' Holds one instrument setup: a station point, an orientation point, an instrument height and a
' base azimuth, plus the list of measurements taken from that station. Setting the station or
' orientation recomputes the azimuth unless a given azimuth has been forced. Setting the
' orientation, solving and ToString all pick a back-sight measurement from the list by matching
' the orientation code. The Solve overloads turn horizontal readings, distances and vertical
' angles into coordinates; angles are in gradians (400 per circle). Helpers group measurements by
' code to check their spread, merge repeated ones, filter, look up and remove them.
Imports System.Text
<Serializable()>
Public Class InstrumentSetup
    ''' <summary>
    ''' _GB is the base azimuth in gradians; _Force, when True, stops station or orientation changes
    ''' from overwriting it with a computed azimuth.
    ''' </summary>
    Private _GB As Double : Private _IH As Double : Private _Force As Boolean
    Friend _iTeam As Integer : Private _Descr As String : Private _Name As String
    ''' <summary>
    ''' Multiplies only the horizontal X and Y offsets in Solve; Z is never scaled.
    ''' </summary>
    Friend _Scale As Double = 1
    ''' <summary>
    ''' Codes used by SetBackMeasurement and ToString when the orientation or station point itself
    ''' is not set.
    ''' </summary>
    Friend _NeededStationCode As String = "", _NeededOrientationCode As String = ""
    Friend _OrientationChanged As Boolean, _GenuineOrientationCode As String = ""
    ''' <summary>
    ''' The setup's measurements. ClearMeasurements can set it to Nothing, so members that read it
    ''' check for Nothing first; AddMeasurements recreates it.
    ''' </summary>
    Friend M As New List(Of Measurement)
    Private _Station As SCords, _Orientation As SCords, _BSM As Measurement
    '____________________________________________________________________________
    Public Sub New()

    End Sub
    Public Sub New(ByVal InstrHeight As Double, ByVal StationPoint As SCords, ByVal OrientationPoint As SCords)
        _IH = InstrHeight
        _Station = StationPoint : _Orientation = OrientationPoint
        ' _Force still holds its default False inside a constructor, so the azimuth is always
        ' computed here; if Azimuth throws, GetAzimuth falls back to the current _GB, which is 0.
        If Not _Force Then _GB = GetAzimuth()
        ' M is still empty at this point, so this cannot find a back-sight yet.
        SetBackMeasurement()
    End Sub
    Public Sub New(ByVal InstrHeight As Double, ByVal StationPoint As Cords, ByVal OrientationPoint As Cords)
        _IH = InstrHeight
        _Station = StationPoint : _Orientation = OrientationPoint
        If Not _Force Then _GB = GetAzimuth()
        SetBackMeasurement()
    End Sub
    Public ReadOnly Property Count() As Integer
        Get
            ' A cleared setup has M set to Nothing and counts as zero measurements.
            If M Is Nothing Then Return 0
            Return M.Count

        End Get
    End Property
    Public ReadOnly Property NeededStationCode() As String
        Get
            Return _NeededStationCode
        End Get
    End Property
    Public ReadOnly Property NeededOrientationCode() As String
        Get
            Return _NeededOrientationCode
        End Get
    End Property
    '____________________________________________________________________________
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            ' Stored upper-cased and trimmed, matching how codes are normalised elsewhere in this
            ' class.
            _Name = value.ToUpper.Trim
        End Set
    End Property
    Public Property Description() As String
        Get
            Return _Descr
        End Get
        Set(ByVal value As String)
            _Descr = value.ToUpper.Trim
        End Set
    End Property
    Public Property InstrumentHeight() As Double
        Get
            Return _IH
        End Get
        Set(ByVal value As Double)
            Try : value *= 1
            Catch ex As Exception : Throw New Exception("Value must be arithmetic.") : End Try
            _IH = value
        End Set
    End Property
    Public Property UseGivenAzimuth() As Boolean
        Get
            Return _Force
        End Get
        Set(ByVal value As Boolean)
            _Force = value
        End Set
    End Property
    Public WriteOnly Property SetBackSightMeasurement() As Measurement
        Set(ByVal value As Measurement)
            ' Same effect as the BackSightMeasurement setter. Any back-sight set here is replaced
            ' whenever SetBackMeasurement finds a measurement matching the orientation code.
            _BSM = Nothing : _BSM = value
        End Set
    End Property
    Public ReadOnly Property GetBackSightMeasurement() As Measurement
        Get
            Return _BSM
        End Get
    End Property
    Public Property BackSightMeasurement() As Measurement
        Get
            Return _BSM
        End Get
        Set(ByVal value As Measurement)
            _BSM = Nothing : _BSM = value
        End Set
    End Property
    Public WriteOnly Property SetStation() As SCords
        Set(ByVal value As SCords)
            ' Unlike SetOrientation, this does not rerun SetBackMeasurement, because the
            ' back-sight depends only on the orientation code.
            _Station = Nothing : _Station = value
            If _Station Is Nothing Then Exit Property
            ' The azimuth is recomputed only when both points exist and no azimuth was forced
            ' through BaseAzimuth.
            If _Orientation IsNot Nothing AndAlso Not _Force Then _GB = GetAzimuth()
        End Set
    End Property
    Public ReadOnly Property GetStation() As SCords
        Get
            Return _Station
        End Get
    End Property
    Public WriteOnly Property SetOrientation() As SCords
        Set(ByVal value As SCords)
            _Orientation = Nothing : _Orientation = value
            If _Orientation Is Nothing Then Exit Property
            If _Station IsNot Nothing AndAlso Not _Force Then _GB = GetAzimuth()
            ' Reruns the back-sight search against the new orientation code; if no measurement
            ' matches, the previous _BSM is kept.
            SetBackMeasurement()
        End Set
    End Property
    Public ReadOnly Property GetOrientation() As SCords
        Get
            Return _Orientation
        End Get
    End Property
    Public Property Station() As SCords
        Get
            Return _Station
        End Get
        Set(ByVal value As SCords)
            ' Identical in effect to SetStation.
            _Station = Nothing : _Station = value
            If _Station Is Nothing Then Exit Property
            If _Orientation IsNot Nothing AndAlso Not _Force Then _GB = GetAzimuth()
        End Set
    End Property
    Public Property Orientation() As SCords
        Get
            Return _Orientation
        End Get
        Set(ByVal value As SCords)
            ' Identical in effect to SetOrientation.
            _Orientation = Nothing : _Orientation = value
            If _Orientation Is Nothing Then Exit Property
            If _Station IsNot Nothing AndAlso Not _Force Then _GB = GetAzimuth()
            SetBackMeasurement()
        End Set
    End Property
    Public Property BaseAzimuth() As Double
        Get
            Return _GB
        End Get
        Set(ByVal value As Double)
            Try : value *= 1
            Catch ex As Exception : Throw New Exception("Value must be arithmetic.") : End Try
            _GB = value
            ' Assigning an azimuth forces it. Later station or orientation changes keep this value
            ' until UseGivenAzimuth is set back to False.
            _Force = True
        End Set
    End Property
    Public ReadOnly Property BaseDistance() As Double
        Get
            Try
                ' Any failure, such as a missing point, is reported as a generic exception.
                Return Distance(_Station, _Orientation)
            Catch ex As Exception : Throw New Exception("Station Or/And Orientation Not Defined.")
            End Try
        End Get
    End Property
    Public ReadOnly Property BackSightMeasurementExists() As Boolean
        Get
            If _BSM Is Nothing Then Return False
            Return True
        End Get
    End Property
    Public ReadOnly Property SolvedCount() As Integer
        Get
            If M Is Nothing Then Return 0
            Dim c As Integer = 0
            For i As Integer = 0 To M.Count - 1
                ' Counts only measurements whose Solved flag is set; Solve sets or clears this
                ' flag on each measurement.
                If M(i).Solved = True Then c += 1
            Next

            Return c
        End Get
    End Property
    Public ReadOnly Property UnSolvedCount() As Integer
        Get
            ' Derived from the other two counts, so a Nothing list gives 0.
            Return Count - SolvedCount
        End Get
    End Property
    Public ReadOnly Property Team() As Integer
        Get
            Return _iTeam
        End Get
    End Property
    Public Property Measurements() As List(Of Measurement)
        Get
            Return M
        End Get
        Set(ByVal value As List(Of Measurement))
            ' Copies the items into a new list, so adding to or removing from the caller's
            ' list later does not change M. The measurement objects themselves are shared.
            ' M's own list, given back, is copied before it is let go.
            If Not M Is Nothing AndAlso M IsNot value Then M.Clear() : M = Nothing
            ' A fresh list is always created, including when value is the current list, so the
            ' loop below copies from the old list object.
            M = New List(Of Measurement)
            For i As Integer = 0 To value.Count - 1 : M.Add(value(i)) : Next
        End Set
    End Property
    '____________________________________________________________________________
    Private Function CheckSolveability() As Boolean
        If _Station Is Nothing Then Return False
        If _Orientation Is Nothing AndAlso UseGivenAzimuth = False AndAlso _BSM Is Nothing Then Return False
        If _BSM IsNot Nothing AndAlso _Orientation Is Nothing Then Return False
        If _Orientation IsNot Nothing AndAlso _Station.Code = _Orientation.Code Then Return False
        If _BSM IsNot Nothing AndAlso _Orientation IsNot Nothing AndAlso Not _BSM.Code = _Orientation.Code Then Return False
        Return True
    End Function
    Private Function GetAzimuth() As Double
        Dim AZ As Double
        Try
            ' Azimuth throws when a point is missing; the current _GB is kept in that case, so an
            ' earlier or forced value survives.
            AZ = Azimuth(_Station, _Orientation)
        Catch ex As Exception
            Err.Clear() : AZ = _GB
        End Try
        Return AZ
    End Function
    '____________________________________________________________________________
    Friend Sub SetBackMeasurement()
        If M Is Nothing Then Exit Sub
        ' Without an orientation point or a needed code there is nothing to match against.
        If _Orientation Is Nothing AndAlso _NeededOrientationCode.Trim = "" Then Exit Sub
        For i As Integer = 0 To M.Count - 1
            If _Orientation Is Nothing Then
                If Not _NeededOrientationCode.ToUpper.Trim = M(i).Code.ToUpper.Trim Then Continue For
                _BSM = Nothing : _BSM = M(i) : Exit For
            Else
                If Not _Orientation.Code.ToUpper.Trim = M(i).Code.ToUpper.Trim Then Continue For
                _BSM = Nothing : _BSM = M(i) : Exit For
            End If

        Next
    End Sub
    ''' <summary>
    ''' Groups measurements by exact code and, for each code seen more than once, converts each
    ''' measurement with CheckPoint and measures the spread around their mean. Each axis uses the
    ''' population standard deviation, which divides by n. Example: X values 10.00 and 10.04 give a
    ''' centre of 10.02, squared deviations 0.0004 each, and sqrt(0.0008/2) = 0.02. That passes
    ''' against the default 0.02, because only a strictly greater value fails.
    ''' </summary>
    Public Function CheckDistribution(Optional ByVal MaxDevX As Double = 0.02, Optional ByVal MaxDevY As Double = 0.02, Optional ByVal MaxDevZ As Double = 0.02) As ICheckReport
        Dim Dc As New Dictionary(Of String, List(Of Measurement))
        Dim R As ICheckReport = Nothing : R.Details = New List(Of String) : R.Result = True
        For i As Integer = 0 To M.Count - 1
            If Not Dc.ContainsKey(M(i).Code) Then Dc.Add(M(i).Code, New List(Of Measurement))
            Dc(M(i).Code).Add(M(i))
        Next

        For Each kv As KeyValuePair(Of String, List(Of Measurement)) In Dc
            ' A single measurement has no spread to check and adds no detail line.
            If Not kv.Value.Count > 1 Then Continue For
            Dim lc As New List(Of Cords), cen As New Cords
            For i As Integer = 0 To kv.Value.Count - 1
                lc.Add(CheckPoint(kv.Value(i))) : cen.X += lc(i).X : cen.Y += lc(i).Y : cen.Z += lc(i).Z
            Next : cen.X /= lc.Count : cen.Y /= lc.Count : cen.Z /= lc.Count
            Dim sumx2 As Double = 0, sumy2 As Double = 0, sumz2 As Double = 0, sd As Double, dx As Double, dy As Double, dz As Double
            For i As Integer = 0 To lc.Count - 1
                sumx2 += (lc(i).X - cen.X) ^ 2 : sumy2 += (lc(i).Y - cen.Y) ^ 2 : sumz2 += (lc(i).Z - cen.Z) ^ 2
            Next
            dx = Math.Sqrt(sumx2 / lc.Count) : dy = Math.Sqrt(sumy2 / lc.Count) : dz = Math.Sqrt(sumz2 / lc.Count)
            ' Combines the three axis deviations into one vector length for the report only; the
            ' pass test uses the per-axis values.
            sd = Math.Sqrt((dx ^ 2) + (dy ^ 2) + (dz ^ 2))

            Dim Passes As Boolean
            If dx > MaxDevX Or dy > MaxDevY Or dz > MaxDevZ Then Passes = False Else Passes = True
            ' One failing code makes the whole report fail; Result starts True and is never set
            ' back.
            If Passes = False Then R.Result = False
            R.ResultMessage = "Check Variance and standard deviation"
            R.Details.Add("Code: " & kv.Value(0).Code & ControlChars.NewLine & "Passes Test: " & Passes & ControlChars.NewLine & "sd(x) = " & dx & ControlChars.NewLine & "sd(y) = " & dy & ControlChars.NewLine & "sd(z) = " & dz & ControlChars.NewLine & "sd(vector) = " & sd)
            lc.Clear() : lc = Nothing : cen = Nothing
        Next
        Return R
    End Function
    ''' <summary>
    ''' True as soon as two measurements share exactly the same code (case-sensitive), which is when
    ''' CombineMeasurements has work to do. An empty list gives False.
    ''' </summary>
    Public Function CheckCombinability() As Boolean
        Dim Dc As New Dictionary(Of String, Byte)
        For i As Integer = 0 To M.Count - 1
            If Not Dc.ContainsKey(M(i).Code) Then Dc.Add(M(i).Code, 0) Else Return True
        Next
        Dc.Clear() : Dc = Nothing
        Return False
    End Function
    ''' <summary>
    ''' Rebuilds M with one measurement per code. A code that appears once keeps its original
    ''' object. Repeated codes are replaced by one combined measurement, built either by
    ''' CombineMeasurementsFull or by Func.CombineMeasurements depending on UseResultPoint.
    ''' </summary>
    Public Sub CombineMeasurements(Optional ByVal UseResultPoint As Boolean = True)
        Dim Dc As New Dictionary(Of String, List(Of Measurement))
        For i As Integer = 0 To M.Count - 1
            If Not Dc.ContainsKey(M(i).Code) Then Dc.Add(M(i).Code, New List(Of Measurement))
            Dc(M(i).Code).Add(M(i))
        Next
        ' The groups in Dc still hold every original measurement, so M can be replaced before the
        ' combined list is built.
        M.Clear() : M = Nothing : M = New List(Of Measurement)

        For Each kv As KeyValuePair(Of String, List(Of Measurement)) In Dc
            If kv.Value.Count = 1 Then M.Add(kv.Value(0)) : Continue For
            If UseResultPoint Then
                M.Add(CombineMeasurementsFull(kv.Value))
            Else
                M.Add(Func.CombineMeasurements(kv.Value))
            End If
        Next
        Dc.Clear() : Dc = Nothing
    End Sub
    '____________________________________________________________________________
    Public Sub Solve()
        If M Is Nothing Then Exit Sub
        ' Refreshes _BSM first, so the back-sight reading used below matches the current
        ' orientation.
        SetBackMeasurement()
        If Not CheckSolveability() Then
            For i As Integer = 0 To M.Count - 1 : M(i)._Solved = False : Next
            Exit Sub
        End If
        Dim Ang0 As Double, AngFinal As Double, Pi_Init As Double
        ' The back-sight's horizontal reading is the zero direction. With only a forced azimuth
        ' and no back-sight, readings are used as they are.
        If _BSM IsNot Nothing Then Ang0 = _BSM.FirstPosHorizontalReading Else Ang0 = 0
        ' Converts gradians to radians: 200 gon equals pi.
        Pi_Init = Math.PI / 200
        For i As Integer = 0 To M.Count - 1
            ' The orientation's own measurement is flagged solved but gets no computed point.
            If _Orientation IsNot Nothing AndAlso M(i).Code = _Orientation.Code Then M(i)._Solved = True : Continue For
            With M(i)
                AngFinal = .FirstPosHorizontalReading - Ang0
                ' A single +400 brings a negative difference back into 0..400 when both readings
                ' lie in that range. Example: back-sight 350 and reading 50 give -300 + 400 = 100
                ' gon. With BaseAzimuth 100 the direction is 200 gon, so sin is 0 and cos is -1.
                ' The point then lies HorizontalDistance times _Scale due south of the station
                ' (smaller Y).
                If AngFinal < 0 Then AngFinal += 400
                .Pnt = Nothing : .Pnt = New Cords
                .Pnt.X = _Station.X + (.HorizontalDistance * (Math.Sin((BaseAzimuth + AngFinal) * Pi_Init))) * _Scale
                .Pnt.Y = _Station.Y + (.HorizontalDistance * (Math.Cos((BaseAzimuth + AngFinal) * Pi_Init))) * _Scale
                ' Height is the station height plus the slope distance times the cosine of the
                ' zenith-style vertical angle, plus instrument height, minus target height. At a
                ' vertical angle of 100 gon, the cosine term is 0.
                .Pnt.Z = (_Station.Z + (.SlopeDistance * Math.Cos((.FirstPosVerticalAngle) * Pi_Init))) + _IH - .TargetHeight
                ._Solved = True
            End With
        Next
    End Sub
    ''' <summary>
    ''' Solves only measurements whose code equals the upper-cased, trimmed argument, using the same
    ''' formulas as Solve(). A stored code with different case never matches.
    ''' </summary>
    Public Sub Solve(ByVal Code As String)
        If M Is Nothing Then Exit Sub
        SetBackMeasurement()
        If Not CheckSolveability() Then
            For i As Integer = 0 To M.Count - 1
                If M(i).Code = Code.ToUpper.Trim Then M(i)._Solved = False : Continue For
            Next : Exit Sub
        End If
        Dim Ang0 As Double, AngFinal As Double, Pi_Init As Double
        If _BSM IsNot Nothing Then Ang0 = _BSM.FirstPosHorizontalReading Else Ang0 = 0
        Pi_Init = Math.PI / 200
        For i As Integer = 0 To M.Count - 1
            If Not M(i).Code = Code.ToUpper.Trim Then Continue For
            With M(i)
                ' As in Solve(), the orientation measurement is skipped, but unlike there it is
                ' not flagged solved.
                If _Orientation IsNot Nothing AndAlso .Code = _Orientation.Code Then Continue For
                AngFinal = .FirstPosHorizontalReading - Ang0
                If AngFinal < 0 Then AngFinal += 400
                .Pnt = Nothing : .Pnt = New Cords
                .Pnt.X = _Station.X + (.HorizontalDistance * (Math.Sin((BaseAzimuth + AngFinal) * Pi_Init))) * _Scale
                .Pnt.Y = _Station.Y + (.HorizontalDistance * (Math.Cos((BaseAzimuth + AngFinal) * Pi_Init))) * _Scale
                .Pnt.Z = (_Station.Z + (.SlopeDistance * Math.Cos((.FirstPosVerticalAngle) * Pi_Init))) + _IH - .TargetHeight
                ._Solved = True
            End With
        Next
    End Sub
    ''' <summary>
    ''' Solves measurements that need not belong to M, using this setup's station, azimuth and
    ''' back-sight. The back-sight itself is still chosen from M.
    ''' </summary>
    Public Sub Solve(ByRef ML As List(Of Measurement))
        If ML Is Nothing Then Exit Sub
        If ML.Count = 0 Then Exit Sub
        SetBackMeasurement()
        If Not CheckSolveability() Then
            For i As Integer = 0 To ML.Count - 1 : ML(i)._Solved = False : Next : Exit Sub
        End If

        Dim Ang0 As Double, AngFinal As Double, Pi_Init As Double
        If _BSM IsNot Nothing Then Ang0 = _BSM.FirstPosHorizontalReading Else Ang0 = 0
        Pi_Init = Math.PI / 200
        For i As Integer = 0 To ML.Count - 1
            With ML(i)
                ' Orientation measurements in the given list are skipped and keep their previous
                ' Solved flag.
                If _Orientation IsNot Nothing AndAlso .Code = _Orientation.Code Then Continue For
                AngFinal = .FirstPosHorizontalReading - Ang0
                If AngFinal < 0 Then AngFinal += 400
                .Pnt = Nothing : .Pnt = New Cords
                .Pnt.X = _Station.X + (.HorizontalDistance * (Math.Sin((BaseAzimuth + AngFinal) * Pi_Init))) * _Scale
                .Pnt.Y = _Station.Y + (.HorizontalDistance * (Math.Cos((BaseAzimuth + AngFinal) * Pi_Init))) * _Scale
                .Pnt.Z = (_Station.Z + (.SlopeDistance * Math.Cos((.FirstPosVerticalAngle) * Pi_Init))) + _IH - .TargetHeight
                ._Solved = True
            End With
        Next
    End Sub
    ''' <summary>
    ''' Unlike the list overloads, this computes a point even when the measurement's code is the
    ''' orientation's.
    ''' </summary>
    Public Sub Solve(ByVal m1 As Measurement)
        If m1 Is Nothing Then Exit Sub
        SetBackMeasurement()
        Dim Ang0 As Double, AngFinal As Double, Pi_Init As Double
        If Not CheckSolveability() Then m1._Solved = False : Exit Sub
        If _BSM IsNot Nothing Then Ang0 = _BSM.FirstPosHorizontalReading Else Ang0 = 0
        Pi_Init = Math.PI / 200
        With m1
            AngFinal = .FirstPosHorizontalReading - Ang0
            If AngFinal < 0 Then AngFinal += 400
            .Pnt = Nothing : .Pnt = New Cords
            .Pnt.X = _Station.X + (.HorizontalDistance * (Math.Sin((BaseAzimuth + AngFinal) * Pi_Init))) * _Scale
            .Pnt.Y = _Station.Y + (.HorizontalDistance * (Math.Cos((BaseAzimuth + AngFinal) * Pi_Init))) * _Scale
            .Pnt.Z = (_Station.Z + (.SlopeDistance * Math.Cos((.FirstPosVerticalAngle) * Pi_Init))) + _IH - .TargetHeight
            ._Solved = True
        End With
    End Sub
    ''' <summary>
    ''' Re-solves the whole setup first, so calling this overwrites every measurement's point and
    ''' Solved flag. Solved measurements without a point, such as the orientation measurement, are
    ''' left out.
    ''' </summary>
    Public Function GetResultPoints() As List(Of SCords)
        If M Is Nothing Then Return Nothing
        Dim ls As New List(Of SCords), i As Integer
        Solve()
        For i = 0 To M.Count - 1
            If M(i).Solved = True AndAlso Not M(i).Pnt Is Nothing Then ls.Add(M(i).SPoint)
        Next
        Return ls
    End Function
    '____________________________________________________________________________
    Public Sub ClearMeasurements()
        If M Is Nothing Then Exit Sub
        ' Leaves M as Nothing rather than an empty list; the Add methods recreate it.
        M.Clear() : M = Nothing : GC.Collect() : GC.Collect()
    End Sub
    Public Sub ClearAll()
        ClearMeasurements()
        ' Also drops the forced azimuth, so later point changes compute the azimuth again.
        _Station = Nothing : _Orientation = Nothing : _BSM = Nothing : _Force = False
        _GB = 0 : _IH = 0
        GC.Collect() : GC.Collect()
    End Sub
    Public Sub AddMeasurements(ByRef m1 As Measurement)
        If M Is Nothing Then M = New List(Of Measurement)
        ' Duplicates are allowed; repeated codes are what CheckCombinability and
        ' CombineMeasurements look for.
        M.Add(m1)
    End Sub
    Public Sub AddMeasurements(ByRef ml As List(Of Measurement))
        If ml Is Nothing Then Exit Sub
        If ml.Count = 0 Then Exit Sub
        If M Is Nothing Then M = New List(Of Measurement)
        For i As Integer = 0 To ml.Count - 1
            M.Add(ml(i))
        Next
    End Sub
    Public Function GetMeasurement(ByVal [Index] As Integer) As Measurement
        If M Is Nothing Then Return Nothing
        ' An out-of-range index returns Nothing instead of throwing.
        If Index < 0 Or Index > M.Count - 1 Then Return Nothing
        Return M(Index)
    End Function
    Public Function GetMeasurement(ByVal Code As String) As Measurement
        If M Is Nothing Then Return Nothing
        For i As Integer = 0 To M.Count - 1
            ' The argument is normalised but the stored code is compared as stored; the first
            ' match wins.
            If Code.ToUpper.Trim = M(i).Code Then Return M(i)
        Next : Return Nothing
    End Function
    Public Sub RemoveMeasurements(ByVal Code As String)
        If M Is Nothing Then Exit Sub
        ' Iterates backwards so RemoveAt does not shift indices that have not been visited yet.
        For i As Integer = M.Count - 1 To 0 Step -1
            If M(i).Code = Code.ToUpper.Trim Then M.RemoveAt(i)
        Next
        ' An emptied list becomes Nothing through ClearMeasurements.
        If M.Count = 0 Then ClearMeasurements()
    End Sub
    Public Sub RemoveMeasurements(ByVal lc As List(Of String))
        If M Is Nothing Then Exit Sub
        If lc Is Nothing Then Exit Sub
        For i As Integer = M.Count - 1 To 0 Step -1
            For cc As Integer = 0 To lc.Count - 1
                ' Exit For stops the inner loop after a removal, so the removed index is not read
                ' again.
                If M(i).Code = lc(cc).ToUpper.Trim Then M.RemoveAt(i) : Exit For
            Next
        Next
        If M.Count = 0 Then ClearMeasurements()
    End Sub
    ''' <summary>
    ''' Returns measurements whose Type is in Types. The scan runs from the end, so the result lists
    ''' them in reverse order of M.
    ''' </summary>
    Public Function FilterMeasurements(ByVal Types As List(Of EnumPointType)) As List(Of Measurement)
        If M Is Nothing Then Return Nothing
        Dim lm As New List(Of Measurement)
        For i As Integer = M.Count - 1 To 0 Step -1
            For c As Integer = 0 To Types.Count - 1
                If Not M(i).Type = Types(c) Then Continue For
                lm.Add(M(i)) : Exit For
            Next
        Next
        Return lm
    End Function
    ''' <summary>
    ''' Each branch scans M from the end, so results are in reverse order. Description and Code
    ''' compare the filter strings exactly, without trimming or case change. An unrecognised filter
    ''' type returns an empty list.
    ''' </summary>
    Public Function FilterMeasurements(ByVal Filters As List(Of String), ByVal Filter As EnumFilterType) As List(Of Measurement)
        If M Is Nothing Then Return Nothing
        Dim lm As New List(Of Measurement), i As Integer, c As Integer
        If Filter = EnumFilterType.Description Then
            For i = M.Count - 1 To 0 Step -1
                For c = 0 To Filters.Count - 1
                    If Not M(i).Description = Filters(c) Then Continue For
                    lm.Add(M(i)) : Exit For
                Next
            Next

        ElseIf Filter = EnumFilterType.Code Then
            For i = M.Count - 1 To 0 Step -1
                For c = 0 To Filters.Count - 1
                    If Not M(i).Code = Filters(c) Then Continue For
                    lm.Add(M(i)) : Exit For
                Next
            Next

        ElseIf Filter = EnumFilterType.Team Then
            For i = M.Count - 1 To 0 Step -1
                For c = 0 To Filters.Count - 1
                    ' Val reads the leading number of each filter string, so "3" matches team 3. A
                    ' non-numeric string gives 0.
                    If Not M(i).Team = CInt(Val(Filters(c))) Then Continue For
                    lm.Add(M(i)) : Exit For
                Next
            Next

        ElseIf Filter = EnumFilterType.TargetHeight Then
            For i = M.Count - 1 To 0 Step -1
                For c = 0 To Filters.Count - 1
                    If Not M(i).TargetHeight = Val(Filters(c)) Then Continue For
                    lm.Add(M(i)) : Exit For
                Next
            Next
        ElseIf Filter = EnumFilterType.NormalInstrumentPosition Then
            ' The position filters ignore Filters and test only the instrument position.
            For i = M.Count - 1 To 0 Step -1
                If Not M(i).InstrumentPosition = EnumInstrumentPosition.First Then Continue For
                lm.Add(M(i))
            Next
        ElseIf Filter = EnumFilterType.InverseInstrumentPosition Then
            For i = M.Count - 1 To 0 Step -1
                If Not M(i).InstrumentPosition = EnumInstrumentPosition.Second Then Continue For
                lm.Add(M(i))
            Next
        End If
        Return lm
    End Function
    ''' <summary>
    ''' Builds a text report of station, orientation, back-sight, height, azimuth and each
    ''' measurement.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s As New StringBuilder
        ' Calling ToString can change _BSM, since the back-sight search runs first.
        SetBackMeasurement()
        ' When a point is missing, the needed code is reported in its place, or "Not Found" if no
        ' code is needed.
        If Not _Station Is Nothing Then s.AppendLine("Station: ".PadRight(25) & _Station.ToString) Else s.AppendLine("Station: ".PadRight(25) & "Not Found" & " / / / Code Requested: " & IIf(_NeededStationCode.Trim = "", "Not Found", _NeededStationCode.ToUpper.Trim))
        If Not _Orientation Is Nothing Then s.AppendLine("Orientation: ".PadRight(25) & _Orientation.ToString) Else s.AppendLine("Orientation: ".PadRight(25) & "Not Found" & " / / / Code Requested: " & IIf(_NeededOrientationCode.Trim = "", "Not Found", _NeededOrientationCode.ToUpper.Trim))
        If _BSM Is Nothing Then s.AppendLine("BackSightMeasurement: ".PadRight(25) & " Not Found") Else s.AppendLine("BackSightMeasurement: ".PadRight(25) & _BSM.ToString)
        s.AppendLine("IH= " & Format(_IH, "0.000") & " Azimuth= " & Format(BaseAzimuth, "0.00000"))
        For i As Integer = 0 To Count - 1
            s.AppendLine(M(i).ToString())
        Next
        Return s.ToString
    End Function

End Class
