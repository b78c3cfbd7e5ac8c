''' <summary>
''' The field job, its readers and files, and the network observations built from it.
''' </summary>
Public Class SurveyTests

    ''' <summary>
    ''' A at 1000,1000 and B due north of it; a setup on A oriented to B reads B and point 1 in
    ''' both faces.
    ''' </summary>
    Private Shared Function SmallJob() As FieldJob
        Dim job As New FieldJob
        job.AddKnownPoint("A", 1000, 1000, 100)
        job.AddKnownPoint("B", 1000, 1100, 102)
        Dim s As New InstrumentSetup(1.5, job.GetKnownPoint("A"), job.GetKnownPoint("B"))
        s.AddMeasurements(New Measurement("B", 100, 0, 100, 1.5, ""))
        s.AddMeasurements(New Measurement("B", 100, 200, 300, 1.5, ""))
        s.AddMeasurements(New Measurement("1", 50, 100, 99, 1.5, "fence"))
        s.AddMeasurements(New Measurement("1", 50, 300, 301, 1.5, "fence"))
        job.AddInstrumentSetup(s)
        Return job
    End Function

    <Fact>
    Public Sub SolveApproximateComputesTheObservedPoint()
        Dim job As FieldJob = SmallJob()
        job.SolveApproximate()

        Dim p As SCords = job.GetKnownPoint("1")
        Dim expectedZ As Double = 100 + 50 * Math.Cos(99 * Math.PI / 200)
        ' Point 1 is read at 100 gon on the right and at 300 gon on the left (300 − 200 = 100),
        ' and at zenith 99 gon on the right and 301 gon on the left (400 − 301 = 99). With the
        ' orientation on B at azimuth 0, point 1 lies due east of A at a horizontal distance of
        ' 50·sin(99 gon) ≈ 49.9938. That puts X near 1049.9938 and leaves Y at A's 1000.
        Assert.Equal(1050 - 50 + 50 * Math.Sin(99 * Math.PI / 200), p.X, 6)
        Assert.Equal(1000.0, p.Y, 6)
        ' The instrument and target heights are both 1.5 and cancel, so the height is A's 100 plus
        ' 50·cos(99 gon) ≈ 0.785.
        Assert.Equal(expectedZ, p.Z, 6)
        Assert.False(p.Fixed)
        ' All four readings are solved, including the two on the orientation point B.
        Assert.Equal(4, job.Setup(0).SolvedCount)

        ' Point 1 was added by SolveApproximate and is not fixed, so it is removed here. A and B
        ' came from AddKnownPoint and stay.
        job.RemoveNonFixedPoints()
        Assert.Null(job.GetKnownPoint("1"))
        Assert.Equal(2, job.KnownPointsCount)

        ' A given bearing stands in for the orientation point.
        Dim given As New InstrumentSetup(1.5, job.GetKnownPoint("A"), Nothing) With {.BaseAzimuth = 100}
        ' With BaseAzimuth 100 and a reading of 0, the target lies at azimuth 100 (east). A zenith
        ' of 100 makes the ground distance the full 10, so the expected result is X = 1010 and Y =
        ' 1000.
        given.AddMeasurements(New Measurement("7", 10, 0, 100, 1.5, ""))
        given.Solve()
        Assert.Equal({1010.0, 1000.0}, {Math.Round(given.GetMeasurement("7").Pnt.X, 6), Math.Round(given.GetMeasurement("7").Pnt.Y, 6)})
    End Sub

    <Fact>
    Public Sub NikonRawLinesBuildSetupsKnownPointsAndBacksight()
        ' Under el-GR the comma is the decimal separator, so this case checks that decimal points
        ' in the raw file are not read through the current culture.
        InGreek(AddressOf NikonRawLinesBuildSetupsKnownPointsAndBacksightInGreek)
    End Sub
    Private Shared Sub NikonRawLinesBuildSetupsKnownPointsAndBacksightInGreek()
        ' The text is split on CR alone, so any LF that follows a CR stays at the start of the
        ' next line.
        Dim lines As New List(Of String)(File.ReadAllText(Data("survey.raw")).Split(ControlChars.Cr))
        Dim job As FieldJob = New NikonRawFormat2().Convert(lines)

        Assert.Equal(2, job.KnownPointsCount)
        Assert.True(job.GetKnownPoint("B").Fixed)
        Assert.Equal(2, job.SetupCount)
        Dim s1 As InstrumentSetup = job.Setup(0)
        ' Assert.Same requires the setup to hold the very object kept as a known point, not a copy
        ' with the same code.
        Assert.Same(job.GetKnownPoint("A"), s1.Station)
        Assert.Same(job.GetKnownPoint("B"), s1.Orientation)
        Assert.Equal(1.5, s1.InstrumentHeight)
        ' The F2 line, the later of the two on the orientation, is the backsight.
        Assert.Equal("B", s1.BackSightMeasurement.Code)
        Assert.Equal(200.0, s1.BackSightMeasurement.HorizontalReading)
        ' The backsight reading is left out of this list, while both readings on point 1 are kept
        ' as separate entries.
        Assert.Equal({"1", "1", "2", "3"}, s1.Measurements.Select(Function(m) m.Code))
        Assert.Equal("CORNER", s1.Measurements(3).Description)
        Assert.Equal(70.0, s1.Measurements(2).SlopeDistance)
        Assert.Equal({"4"}, job.Setup(1).Measurements.Select(Function(m) m.Code))
        Assert.Equal(1.6, job.Setup(1).InstrumentHeight)

        ' The file overload reads the same records but keeps code-only stations.
        Dim fromFile As FieldJob = New NikonRawFormat2().Convert(Data("survey.raw"))
        Assert.Equal(2, fromFile.SetupCount)
        Assert.Equal("A", fromFile.Setup(0).Station.Code)
        ' From the file overload the station only carries the code "A" and is a different object
        ' from the known point A.
        Assert.NotSame(fromFile.GetKnownPoint("A"), fromFile.Setup(0).Station)
        Assert.Equal(1.6, fromFile.Setup(1).InstrumentHeight)
        ' The file is closed again once read.
        File.Open(Data("survey.raw"), FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
        ' A path that does not exist gives back an empty job rather than an exception.
        Assert.Equal(0, New NikonRawFormat2().Convert(Path.Combine(NewFolder(), "missing.raw")).SetupCount)
    End Sub

    <Fact>
    Public Sub SaveXRTCWritesTheStationsAndPointsFiles()
        InGreek(AddressOf SaveXRTCWritesTheStationsAndPointsFilesInGreek)
    End Sub
    Private Shared Sub SaveXRTCWritesTheStationsAndPointsFilesInGreek()
        Dim lines As New List(Of String)(File.ReadAllText(Data("survey.raw")).Split(ControlChars.Cr))
        Dim job As FieldJob = New NikonRawFormat2().Convert(lines)
        Dim folder As String = NewFolder()

        ' The path given is used as a base: "_Stations" and "_Points" are placed before its
        ' extension to form the two files that are read below.
        Assert.True(job.SaveXRTC(Path.Combine(folder, "job.txm")))

        ' Each row reads: code, station, orientation, target height, horizontal reading, zenith,
        ' distance, and instrument height last. The last column is 1.6 for the second setup. That
        ' setup has no backsight, so its row carries no code and zeros.
        Assert.Equal({"B, A, B, 1.5000, 0.00000, 100.00000, 100.0000, 1.5000",
                      ", B, A, 0.0000, 0.00000, 0.00000, 0.0000, 1.6000"},
                     File.ReadAllLines(Path.Combine(folder, "job_Stations.txm")))
        ' Readings are written with four decimals for lengths and five for angles. The backsight
        ' rows stay in the stations file, and only the other readings appear here.
        Assert.Equal({"1, A, B, 1.5000, 100.00000, 100.00000, 50.0000, 1.5000",
                      "2, A, B, 1.5000, 150.00000, 100.00000, 70.0000, 1.5000",
                      "3, A, B, 1.5000, 50.00000, 100.00000, 30.0000, 1.5000",
                      "4, B, A, 1.5000, 100.00000, 100.00000, 20.0000, 1.6000"},
                     File.ReadAllLines(Path.Combine(folder, "job_Points.txm")))
        ' SaveXRTC returns False rather than throwing when the target folder does not exist.
        Assert.False(job.SaveXRTC(Path.Combine(folder, "no-such-folder", "job.txm")))
        ' A bare root path, which names no file, also gives False.
        Assert.False(job.SaveXRTC(Path.GetPathRoot(folder)))

        ' Setups read from a .txm with no known points keep their codes. The second has no
        ' backsight reading, so its readings are written as they were taken.
        Dim txm As String = Path.Combine(folder, "two.txm")
        ' The first setup reads its backsight B at 50 and point 1 at 150. The second setup, on B,
        ' has no row for its orientation A.
        File.WriteAllText(txm, "B, A, B, 1.5, 50, 100, 100, 1.5" & vbCrLf & "1, A, B, 1.5, 150, 100, 50, 1.5" & vbCrLf & "4, B, A, 1.5, 100, 100, 20, 1.6" & vbCrLf)
        Dim codesOnly As New FieldJob
        For Each s As InstrumentSetup In Read.MeasurementsFromXRTCRaw(txm)
            codesOnly.AddInstrumentSetup(s)
        Next
        ' The missing backsight row of the second setup is enough to make this flag True.
        Assert.True(codesOnly.BackSightMeasurementsMissing)
        Assert.True(codesOnly.SaveXRTC(Path.Combine(folder, "again.txm")))
        ' Point 1 is written as 150 − 50 = 100, reduced by its setup's backsight reading. Point 4
        ' keeps its 100 as taken.
        Assert.Equal({"1, A, B, 1.5000, 100.00000, 100.00000, 50.0000, 1.5000",
                      "4, B, A, 1.5000, 100.00000, 100.00000, 20.0000, 1.6000"},
                     File.ReadAllLines(Path.Combine(folder, "again_Points.txm")))
    End Sub

    <Fact>
    Public Sub XmlAndBinaryFilesGiveBackTheSameJob()
        ' SolveApproximate is run before saving, so the solved point 1 is saved along with A and
        ' B.
        Dim job As FieldJob = SmallJob()
        job.JobTitle = "Test job"
        job.SolveApproximate()
        Dim folder As String = NewFolder()
        job.SaveAsXML(Path.Combine(folder, "job.xml"))
        job.SaveAsBinary(Path.Combine(folder, "job.bin"))

        Dim fromXml As New FieldJob, fromBinary As New FieldJob
        fromXml.LoadFromXML(Path.Combine(folder, "job.xml"))
        fromBinary.LoadFromBinary(Path.Combine(folder, "job.bin"))

        For Each loaded As FieldJob In {fromXml, fromBinary}
            Assert.Equal("Test job", loaded.JobTitle)
            ' Fixed is compared along with ToString, so a point that changed from fixed to free on
            ' reload would fail the test.
            Assert.Equal(job.Points.Select(Function(p) p.ToString & p.Fixed), loaded.Points.Select(Function(p) p.ToString & p.Fixed))
            Assert.Equal(1, loaded.SetupCount)
            Dim s As InstrumentSetup = loaded.Setup(0)
            Assert.Equal("A", s.Station.Code)
            Assert.Equal("B", s.Orientation.Code)
            Assert.Equal(job.Setup(0).Measurements.Select(Function(m) m.ToString), s.Measurements.Select(Function(m) m.ToString))
            ' The reloaded setup's measurements must still give point 1 at the coordinates
            ' SolveApproximate gave the original job.
            Dim solved As List(Of SCords) = s.GetResultPoints()
            Assert.Equal(job.GetKnownPoint("1").ToString, solved.First(Function(p) p.Code = "1").ToString)
        Next
    End Sub

    ''' <summary>
    ''' Setups from net.txm: A to B and 1; 1 to A and B; B to 1 with no reading on its orientation A.
    ''' </summary>
    Private Shared Function NetJob() As FieldJob
        Dim job As New FieldJob
        job.AddKnownPoint("A", 1000, 1000, 100)
        job.AddKnownPoint("B", 1000, 1100, 102)
        ' The stations of these setups are given only by code. A and B are added beforehand as
        ' known points, while point 1 is left for the net to place.
        For Each s As InstrumentSetup In Read.MeasurementsFromXRTCRaw(Data("net.txm"))
            job.AddInstrumentSetup(s)
        Next
        If job.BackSightMeasurementsMissing Then job.CreateZeroBackSightMeasurementsWhenMissing()
        Return job
    End Function

    <Fact>
    Public Sub CollectMeasurementsMergesRepeatedObservations()
        Dim job As FieldJob = NetJob()
        Assert.Equal(-999.0, job.Setup(2).Measurements.Single(Function(m) m.Code = "A").HorizontalDistance)

        ' Setups whose station or orientation is not yet known can only be used once point 1 is
        ' placed. The later assertions show that this placing works on the Net's own copy, not on
        ' the job.
        Dim n As New Net(job, EnumNetMeasurement.Distance, EnumNetMeasurement.Direction, EnumNetMeasurement.Angle, EnumNetMeasurement.Dh)

        ' The two codes are sorted before comparing, so a pair matches whichever way it was
        ' observed.
        Dim between = Function(m As NetMeasurement, p As String, q As String) {m.FromPoint, m.ToPoint}.OrderBy(Function(c) c).SequenceEqual({p, q})
        Dim d As List(Of NetMeasurement) = n.GetNetMeasurementsList(EnumNetMeasurement.Distance)
        ' Repeated observations of a pair, including A–B read from both ends, collapse into one
        ' distance per pair.
        Assert.Equal(3, d.Count)
        Assert.Equal(100.0, d.Single(Function(m) between(m, "A", "B")).ObservationValue, 6)
        Assert.Equal(50.01, d.Single(Function(m) between(m, "1", "A")).ObservationValue, 6)
        ' Point 1 sits 50 east and 100 south of B, so sqrt(50² + 100²) ≈ 111.8034.
        Assert.Equal(111.8034, d.Single(Function(m) between(m, "1", "B")).ObservationValue, 6)

        Dim dh As List(Of NetMeasurement) = n.GetNetMeasurementsList(EnumNetMeasurement.Dh)
        Assert.Equal(3, dh.Count)
        Dim ab As NetMeasurement = dh.Single(Function(m) between(m, "A", "B"))
        ' B is 2 higher than A, so the sign of the height difference follows the direction in
        ' which the pair was stored.
        Assert.Equal(If(ab.FromPoint = "A", 2.0, -2.0), ab.ObservationValue, 6)

        Dim a As List(Of NetMeasurement) = n.GetNetMeasurementsList(EnumNetMeasurement.Angle)
        ' At A the angle from B to point 1 is 100 − 0 = 100. The other two angles are expected as
        ' listed, in this order.
        Assert.Equal({100.0, 70.48328, 370.48328}, a.Select(Function(m) Math.Round(m.ObservationValue, 5)))
        ' Three setups with two targets each give six directions.
        Assert.Equal(6, n.GetNetMeasurementsList(EnumNetMeasurement.Direction).Count)

        Assert.Equal({"A", "B"}, n.FixedPoints.Select(Function(p) p.Code))
        Assert.Equal({"1"}, n.NonFixedPoints.Select(Function(p) p.Code))
        ' Building the Net leaves the job's own point list without point 1.
        Assert.Null(job.GetKnownPoint("1"))
        ' The setup on point 1 still has no station object in the job.
        Assert.Null(job.Setup(1).Station)

        ' A setup oriented to Z, which is no known point, is never solved; collecting still ends.
        Dim stuck As FieldJob = NetJob()
        Dim txm As String = Path.Combine(NewFolder(), "stuck.txm")
        File.WriteAllText(txm, "Z, A, Z, 1.5, 0, 100, 40, 1.5" & vbCrLf & "5, A, Z, 1.5, 100, 100, 30, 1.5" & vbCrLf)
        stuck.AddInstrumentSetup(Read.MeasurementsFromXRTCRaw(txm)(0))
        ' Run on a worker with a time limit, so that a collecting loop which never ends fails the
        ' test instead of hanging it.
        Dim collecting = Threading.Tasks.Task.Run(Function() New Net(stuck, EnumNetMeasurement.Distance, EnumNetMeasurement.Dh))
        Assert.True(collecting.Wait(20000))
        ' The distance from A to point 5 is still collected, even though its setup is never
        ' solved.
        Assert.Contains(collecting.Result.Measurements, Function(m) m.Type = EnumNetMeasurement.Distance AndAlso m.ToPoint = "5")
        ' No height difference is collected for point 5.
        Assert.DoesNotContain(collecting.Result.Measurements, Function(m) m.Type = EnumNetMeasurement.Dh AndAlso m.ToPoint = "5")
    End Sub

    <Fact>
    Public Sub NetVariancesSortingAndRemoval()
        Dim n As New Net(NetJob(), EnumNetMeasurement.Distance, EnumNetMeasurement.Direction, EnumNetMeasurement.Angle)

        ' The variance is 0.3² plus (2·D/1000/10)². For A–B, with D = 100, that is 0.09 + 0.02² =
        ' 0.0904.
        n.ApplyGlobalDistanceVariance(0.3, 2)
        Dim ab As NetMeasurement = n.GetNetMeasurementsList(EnumNetMeasurement.Distance)(0)
        Assert.Equal(0.09 + (2 * ab.ObservationValue / 1000 / 10) ^ 2, ab.Variance, 9)
        ' Angles and directions take the value given exactly as it is, not squared.
        n.ApplyGlobalAngleDirectionVariance(1.5)
        Assert.All(n.GetNetMeasurementsList(EnumNetMeasurement.Angle, EnumNetMeasurement.Direction), Sub(m) Assert.Equal(1.5, m.Variance))

        ' Afterwards the measurements must run in ascending order of their type's integer value.
        n.SortType()
        Dim types = Enumerable.Range(0, n.Measurements.Count).Select(Function(i) CInt(n(i).Type)).ToList
        Assert.Equal(types.OrderBy(Function(t) t), types)

        Dim before As Integer = n.Measurements.Count
        ' "b" matches station B, so codes are compared without regard to case. B is the station
        ' for two directions: its created backsight on A and its reading on 1.
        n.RemoveNetMeasurements(EnumPointUse.Station, "b", EnumNetMeasurement.Direction)
        Assert.Equal(before - 2, n.Measurements.Count)
        Assert.DoesNotContain(n.Measurements, Function(m) m.Type = EnumNetMeasurement.Direction AndAlso m.FromPoint = "B")
        ' Removing directions leaves the angles untouched.
        Assert.Equal(3, n.GetNetMeasurements(EnumNetMeasurement.Angle).Measurements.Count)
        ' Once every type present is removed, the list becomes Nothing rather than an empty list.
        n.RemoveNetMeasurements(EnumNetMeasurement.Distance, EnumNetMeasurement.Direction, EnumNetMeasurement.Angle)
        Assert.Null(n.Measurements)
        ' A removal on the emptied net does not throw, and asking for a type then gives an empty
        ' list.
        n.RemoveNetMeasurements(EnumPointUse.Target, "1", EnumNetMeasurement.Distance)
        Assert.Empty(n.GetNetMeasurementsList(EnumNetMeasurement.Distance))
    End Sub

    <Fact>
    Public Sub RepeatedReadingsAreCombinedAndTheirSpreadChecked()
        Dim s As New InstrumentSetup
        s.AddMeasurements(New Measurement("P", 50, 120, 100, 1.5, ""))
        ' "p " is combined with "P", so codes are trimmed and compared without regard to case.
        s.AddMeasurements(New Measurement("p ", 50.004, 320.002, 300, 1.5, ""))
        s.AddMeasurements(New Measurement("Q", 30, 10, 100, 1.5, ""))

        ' Only P has more than one reading at this point, so there is a single detail. Its two
        ' distances differ by 0.004 and it passes.
        Dim report As ICheckReport = s.CheckDistribution()
        Assert.True(report.Result)
        Assert.Single(report.Details)

        ' Two distances on Q that differ by 0.3 make Q fail, and with it the whole report.
        s.AddMeasurements(New Measurement("Q", 30.3, 10, 100, 1.5, ""))
        report = s.CheckDistribution()
        Assert.False(report.Result)
        Assert.Contains(report.Details, Function(t) t.StartsWith("Code: Q") AndAlso t.Contains("Passes Test: False"))

        ' Readings on both sides of zero are averaged through their sines.
        s.AddMeasurements(New Measurement("R", 10, 399, 100, 1.5, ""))
        s.AddMeasurements(New Measurement("R", 10, 1, 100, 1.5, ""))
        ' These straddle zero only once face two is moved to face one.
        s.AddMeasurements(New Measurement("S", 50, 0.0005, 100, 1.5, ""))
        ' On face one this is 399.9997, that is −0.0003, so the mean with 0.0005 is 0.0001.
        s.AddMeasurements(New Measurement("S", 50, 199.9997, 300, 1.5, ""))
        s.CombineMeasurements(False)
        ' One measurement is left per code, in first-read order, under the first reading's
        ' spelling.
        Assert.Equal({"P", "Q", "R", "S"}, s.Measurements.Select(Function(m) m.Code))
        Dim p As Measurement = s.GetMeasurement("P")
        Assert.Equal(EnumInstrumentPosition.First, p.InstrumentPosition)
        ' The face-two reading 320.002 becomes 120.002 on face one, and the mean with 120 is
        ' 120.001. The distance is (50 + 50.004) / 2.
        Assert.Equal(120.001, p.HorizontalReading, 6)
        Assert.Equal(50.002, p.SlopeDistance, 6)
        ' Q's two distances, 30 and 30.3, are simply averaged.
        Assert.Equal(30.15, s.GetMeasurement("Q").SlopeDistance, 6)
        Assert.Equal(0.0, s.GetMeasurement("R").HorizontalReading, 6)
        Assert.Equal(0.0001, s.GetMeasurement("S").HorizontalReading, 6)

        ' The list handed out can be given back, and a setup with no orientation reports.
        s.Measurements = s.Measurements
        Assert.Equal(4, s.Count)
        Assert.Contains("Code: S", s.ToString)
        s.ClearMeasurements()
        ' With no orientation and no measurements, ToString still produces a report that starts
        ' with the station.
        Assert.StartsWith("Station: ", s.ToString)
    End Sub

    <Fact>
    Public Sub ReadersLoadTxmRowsAndSeqPoints()
        Dim setups As List(Of InstrumentSetup) = Nothing, points As List(Of SCords) = Nothing
        ' Both readers run under el-GR, so the numbers in these files must not be parsed through
        ' the culture.
        InGreek(Sub()
                    setups = Read.MeasurementsFromXRTCRaw(Data("net.txm"))
                    points = Read.CordsFromSEQ(Data("points.seq"))
                End Sub)
        ' Setups from a .txm keep only the station code that they need.
        Assert.Equal({"A", "1", "B"}, setups.Select(Function(s) s.NeededStationCode))
        Dim m As Measurement = setups(1).Measurements(1)
        ' This is the second reading of the setup on point 1, aimed at B.
        Assert.Equal({"B", "111.8034", "70.48328", "100", "1.5"}, {m.Code, CStr(m.SlopeDistance), CStr(m.HorizontalReading), CStr(m.VerticalAngle), CStr(m.TargetHeight)})

        Assert.Equal({"S1,1000,1000,100", "1,1050,1000,100", "2,1049.497,950.503,99.8"}, points.Select(Function(p) p.ToString))
        ' Only the first point is checked as fixed.
        Assert.True(points(0).Fixed)

        Dim folder As String = NewFolder()
        ' Both readers give Nothing for a file that does not exist, not an exception.
        Assert.Null(Read.CordsFromSEQ(Path.Combine(folder, "missing.seq")))
        Assert.Null(Read.MeasurementsFromXRTCRaw(Path.Combine(folder, "missing.txm")))
        Dim badSeq As String = Path.Combine(folder, "bad.seq"), badTxm As String = Path.Combine(folder, "bad.txm")
        ' A quoted field followed by more text fails the parse. The error surfaces as a plain
        ' Exception with the message checked below.
        File.WriteAllText(badSeq, "1,1000,2000,3" & vbCrLf & "2,""1000""x,2000,3" & vbCrLf)
        File.WriteAllText(badTxm, "1, A, B, 1.5, 100, 100, 50, 1.5" & vbCrLf & "2, A, B, ""1.5""x, 100, 100, 50, 1.5" & vbCrLf)
        Assert.Equal("Invalid File Format.", Assert.Throws(Of Exception)(Function() Read.CordsFromSEQ(badSeq)).Message)
        Assert.Equal("Invalid File Format.", Assert.Throws(Of Exception)(Function() Read.MeasurementsFromXRTCRaw(badTxm)).Message)
    End Sub

    <Fact>
    Public Sub FaceTwoReadingsAreTransposedToFaceOne()
        ' A zenith above 200 makes this a face-two reading.
        Dim m2 As New Measurement("P", 50, 350, 301, 1.5, "")
        Assert.Equal(EnumInstrumentPosition.Second, m2.InstrumentPosition)
        ' Face one is found as 350 − 200 = 150 and 400 − 301 = 99.
        Assert.Equal(150.0, m2.FirstPosHorizontalReading, 9)
        Assert.Equal(99.0, m2.FirstPosVerticalAngle, 9)
        ' The horizontal distance uses the face-one zenith: 50·sin(99 gon).
        Assert.Equal(50 * Math.Sin(99 * Math.PI / 200), m2.HorizontalDistance, 9)

        Dim m1 As Measurement = Func.GetNewMeasurementTransposedToFirst(m2)
        Assert.NotSame(m2, m1)
        Assert.Equal(350.0, m2.HorizontalReading)
        Assert.Equal(EnumInstrumentPosition.First, m1.InstrumentPosition)
        Assert.Equal({150.0, 99.0}, {m1.HorizontalReading, Math.Round(m1.VerticalAngle, 9)})
        ' A reading already on face one is returned as is, not copied.
        Assert.Same(m1, Func.GetNewMeasurementTransposedToFirst(m1))
        Dim p1 As Cords = Func.CheckPoint(m1), p2 As Cords = Func.CheckPoint(m2)
        ' Both faces must place the point identically to nine decimals.
        Assert.Equal({p1.X, p1.Y, p1.Z}.Select(Function(v) Math.Round(v, 9)), {p2.X, p2.Y, p2.Z}.Select(Function(v) Math.Round(v, 9)))

        ' Unlike the transposing function above, this changes m1 itself, taking 150 back to 350.
        Func.MeasurementTransposeToSecond(m1)
        Assert.Equal(EnumInstrumentPosition.Second, m1.InstrumentPosition)
        Assert.Equal(350.0, m1.HorizontalReading, 9)
    End Sub

    <Fact>
    Public Sub AzimuthsAndAnglesFallInTheRightQuadrant()
        ' Azimuths run clockwise from north (+Y) in gon. So (1, 1) gives 50, due east gives 100,
        ' and due south gives 200.
        Assert.Equal({50.0, 150.0, 250.0, 350.0, 0.0, 100.0, 200.0, 300.0},
                     {Func.Azimuth(0, 0, 1, 1), Func.Azimuth(0, 0, 1, -1), Func.Azimuth(0, 0, -1, -1), Func.Azimuth(0, 0, -1, 1),
                      Func.Azimuth(0, 0, 0, 1), Func.Azimuth(0, 0, 1, 0), Func.Azimuth(0, 0, 0, -1), Func.Azimuth(0, 0, -1, 0)}.Select(Function(v) Math.Round(v, 9)))
        ' Going from (5, 5) to (4, 4) heads south-west, so the azimuth is 250.
        Assert.Equal(250.0, Func.Azimuth(New SCords("A", 5, 5, 0), New SCords("B", 4, 4, 0)), 9)
        ' Two points with the same X and Y have no azimuth, even though their heights differ.
        Assert.Throws(Of Exception)(Function() Func.Azimuth(New Cords(1, 1, 0), New Cords(1, 1, 5)))

        ' The angle from 390 to 10 wraps through zero: 10 − 390 + 400 = 20.
        Assert.Equal(20.0, Func.Angle(New Measurement("A", 1, 390, 100, 0, ""), New Measurement("B", 1, 10, 100, 0, "")), 9)
        ' The face-two 190 is taken on face one as 390, which gives the same 20.
        Assert.Equal(20.0, Func.Angle(New Measurement("A", 1, 190, 300, 0, ""), New Measurement("B", 1, 10, 100, 0, "")), 9)
        ' Only X and Y count, so the height difference of 7 is ignored.
        Assert.Equal(Math.Sqrt(2), Func.Distance(New SCords("A", 0, 0, 0), New SCords("B", 1, 1, 7)), 9)
    End Sub

    <Fact>
    Public Sub NetMeasurementDerivativesAndVariance()
        Dim pts As New Dictionary(Of String, SCords) From {
            {"S", New SCords("S", 0, 0, 0)}, {"T", New SCords("T", 30, 40, 0)}, {"B", New SCords("B", 0, 100, 0)}}
        ' " s" and "t " match the dictionary keys "S" and "T", as does the lowercase "s" used
        ' below.
        Dim dist As New NetMeasurement(EnumNetMeasurement.Distance, 50, 0, " s", "t ")
        ' The distance S–T is 50. The x-derivative at S is −30/50 = −0.6 and comes out scaled by
        ' 100, giving −60. At T the signs flip, and B, which the measurement does not use, gets 0.
        Assert.Equal({-60.0, -80.0, 60.0, 80.0, 0.0}, {dist.Der(EnumDerivatives.x, "S", pts), dist.Der(EnumDerivatives.y, "s", pts),
                      dist.Der(EnumDerivatives.x, "T", pts), dist.Der(EnumDerivatives.y, "T", pts), dist.Der(EnumDerivatives.x, "B", pts)}.Select(Function(v) Math.Round(v, 9)))

        Dim dir As New NetMeasurement(EnumNetMeasurement.Direction, 40, 0, "S", "T")
        ' Δy = 40 and D² = 2500, so the x-derivative at S is −40/2500, multiplied by the given
        ' constant.
        Assert.Equal(-40 / 2500 * 6366.197723675814, dir.Der(EnumDerivatives.x, "S", pts), 9)
        ' The orientation unknown belongs to the station only, so it gives −1 at S and 0 at T.
        Assert.Equal({-1.0, 0.0}, {dir.Der(EnumDerivatives.theta, "S", pts), dir.Der(EnumDerivatives.theta, "T", pts)})

        Dim ang As New NetMeasurement(EnumNetMeasurement.Angle, 40, 0, "S", "T") With {.BackPoint = "B"}
        ' Moving all three points together leaves the angle unchanged, so their x-derivatives sum
        ' to zero.
        Dim sumX As Double = {"S", "T", "B"}.Sum(Function(c) ang.Der(EnumDerivatives.x, c, pts))
        Assert.Equal(0.0, sumX, 9)
        ' An angle has no orientation term.
        Assert.Equal(0.0, ang.Der(EnumDerivatives.theta, "S", pts))

        Dim far As New NetMeasurement(EnumNetMeasurement.Distance, 1500, 0, "S", "T")
        far.ComputeVariance(0.3, 2)
        ' For D = 1500: 0.3² + (2·1500/1000/10)² = 0.09 + 0.09 = 0.18.
        Assert.Equal(0.18, far.Variance, 9)
        ang.ComputeVariance(0.3, 2)
        ' An angle takes 0.3 as it is, neither squared nor scaled by distance.
        Assert.Equal(0.3, ang.Variance, 9)
        ' For an angle built with 40 and 0, DeltaValue comes out as 40.
        Assert.Equal(40.0, ang.DeltaValue)
    End Sub
End Class
