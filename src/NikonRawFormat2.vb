''' <summary>
''' Turns comma-separated instrument records into a Spectra.FieldJob by dispatching each line on its
''' trimmed first field. Point records become known points, an ST record opens a new instrument
''' setup, and CP, SS and SO records add measurements to the setup opened last. F1 and F2 records
''' can only replace that setup's backsight measurement. Both Convert overloads parse records the
''' same way: one takes lines already read, and the other reads a whole file itself, with Number
''' parsing every numeric field. Only the list overload fills in blank slope distances. Only it also
''' swaps each setup's station and orientation for the known points with the same codes once parsing
''' ends.
''' </summary>
Public Class NikonRawFormat2

    ''' <summary>
    ''' Each line is split on commas with no quote handling, so no field can hold a comma. A line
    ''' with fewer fields than its record type reads throws IndexOutOfRangeException. Lines whose
    ''' first field matches no case, blank ones included, are skipped.
    ''' </summary>
    Public Function Convert(ByVal Readed As List(Of String)) As Spectra.FieldJob

        Dim Prj As New Spectra.FieldJob
        Dim M As Spectra.Measurement
        Dim Pt As Spectra.SCords
        Dim Csp() As String

        Dim LinesArr() As String = Readed.ToArray
        ' Known points by code, used after the loop to resolve each setup's station and
        ' orientation. Dictionary.Add throws ArgumentException when two point records share a
        ' code.
        Dim KnownPoints As New Dictionary(Of String, Spectra.SCords)
        ' The setup now receiving records. It stays Nothing until the first ST line, so a CP, SS,
        ' SO, F1 or F2 line before that throws NullReferenceException.
        Dim Setup As Spectra.InstrumentSetup
        For i As Integer = 0 To LinesArr.Count - 1
            Dim CLine As String = LinesArr(i)
            Csp = CLine.Split(",")
            ' Lines split on a bare CR keep the LF of a CRLF pair at the start of the next line,
            ' and removing it from the record code lets the Select match.
            Csp(0) = Replace(Csp(0), vbLf, "")
            Select Case Trim(Csp(0))
                Case "CO"
                    Continue For
                Case "UP", "MP", "CC", "RE"
                    ' Point layout: code in field 1, X, Y and Z in fields 3 to 5, description in
                    ' field 6. Field 2 is not read.
                    Pt = New SCords
                    Pt.Code = Trim(Csp(1))
                    Pt.X = Number(Trim(Csp(3)))
                    Pt.Y = Number(Trim(Csp(4)))
                    ' A blank elevation is read as zero, so a point given only in plan still
                    ' parses.
                    If Csp(5).Trim = "" Then Csp(5) = "0.000"
                    Pt.Z = Number(Trim(Csp(5)))
                    Pt.Description = Trim(Csp(6))
                    Prj.AddKnownPoint(Pt)
                    KnownPoints.Add(Pt.Code, Pt)
                    Pt = Nothing

                Case "ST"
                    ' An ST line closes the previous setup by adding it to the job before starting
                    ' a fresh one, so setups keep file order.
                    If Setup IsNot Nothing Then
                        Prj.Setups.Add(Setup)
                        Setup = Nothing : Setup = New Spectra.InstrumentSetup
                    Else
                        Setup = New Spectra.InstrumentSetup
                    End If
                    ' ST layout: station code in field 1, orientation code in field 3, instrument
                    ' height in field 5 and backsight horizontal reading in field 7. The codes go
                    ' into placeholder SCords that the lookup after the loop may replace.
                    Setup.Orientation = New SCords : Setup.Station = New SCords
                    Setup.Station.Code = Trim(Csp(1))
                    Setup.Orientation.Code = Trim(Csp(3))
                    Setup.InstrumentHeight = Number(Trim(Csp(5)))
                    Setup.BackSightMeasurement = New Spectra.Measurement
                    Setup.BackSightMeasurement.HorizontalReading = Number(Trim(Csp(7)))


                ' CP reads target height from field 3 and description from field 8, one field
                ' further right than SS, whose values start at field 2.
                Case "CP"
                    M = New Spectra.Measurement
                    M.Code = Trim(Csp(1))
                    M.TargetHeight = Number(Trim(Csp(3)))
                    ' A blank slope distance becomes 999999.999 instead of failing to parse, so an
                    ' observation with angles only is kept.
                    If Csp(4).Trim = "" Then Csp(4) = "999999.999"
                    M.SlopeDistance = Number(Trim(Csp(4)))
                    M.HorizontalReading = Number(Trim(Csp(5)))
                    M.VerticalAngle = Number(Trim(Csp(6)))
                    M.Description = Trim(Csp(8))
                    Setup.M.Add(M)
                    M = Nothing

                Case "SS"
                    M = New Spectra.Measurement
                    M.Code = Trim(Csp(1))
                    M.TargetHeight = Number(Trim(Csp(2)))
                    If Csp(3).Trim = "" Then Csp(3) = "999999.999"
                    M.SlopeDistance = Number(Trim(Csp(3)))
                    M.HorizontalReading = Number(Trim(Csp(4)))
                    M.VerticalAngle = Number(Trim(Csp(5)))
                    M.Description = Trim(Csp(7))
                    Setup.M.Add(M)
                    M = Nothing

                ' SO uses the CP field positions but sets no description.
                Case "SO"
                    M = New Spectra.Measurement
                    M.Code = Trim(Csp(1))
                    M.TargetHeight = Number(Trim(Csp(3)))
                    If Csp(4).Trim = "" Then Csp(4) = "999999.999"
                    M.SlopeDistance = Number(Trim(Csp(4)))
                    M.HorizontalReading = Number(Trim(Csp(5)))
                    M.VerticalAngle = Number(Trim(Csp(6)))
                    Setup.M.Add(M)
                    M = Nothing

                ' F1 and F2 use the SS field positions and are never added to Setup.M. When the
                ' code matches the orientation code, their values replace the backsight; otherwise
                ' the record is dropped.
                Case "F1", "F2"
                    M = New Spectra.Measurement
                    M.Code = Trim(Csp(1))
                    M.TargetHeight = Number(Trim(Csp(2)))
                    If Csp(3).Trim = "" Then Csp(3) = "999999.999"
                    M.SlopeDistance = Number(Trim(Csp(3)))
                    M.HorizontalReading = Number(Trim(Csp(4)))
                    M.VerticalAngle = Number(Trim(Csp(5)))

                    ' An ST line always creates Orientation, so this guard only ensures the
                    ' comparison below never dereferences Nothing.
                    If Setup.Orientation Is Nothing Then Setup.Orientation = New Spectra.SCords
                    ' When several F1 or F2 lines carry the orientation code, the last one wins.
                    ' Each replacement also discards the horizontal reading the ST line set.
                    If M.Code = Setup.Orientation.Code Then
                        Setup.BackSightMeasurement = Nothing
                        Setup.BackSightMeasurement = New Spectra.Measurement
                        With Setup.BackSightMeasurement
                            .Code = M.Code
                            .Description = M.Description
                            .TargetHeight = M.TargetHeight
                            .SlopeDistance = M.SlopeDistance
                            .HorizontalReading = M.HorizontalReading
                            .VerticalAngle = M.VerticalAngle
                        End With
                        M = Nothing
                    End If
            End Select
        Next
        ' The last setup has no later ST line to close it, so it is added here.
        If Setup IsNot Nothing Then
            Prj.Setups.Add(Setup)
        End If

        Csp = Nothing : LinesArr = Nothing 'Pass the Garbage Collector
        With Prj
            ' Resolving only after the whole input is read lets a station or orientation refer to
            ' a point record that comes later. A code with no matching point keeps the
            ' placeholder, which holds only that code.
            For Each ISetup As Spectra.InstrumentSetup In .Setups
                If KnownPoints.ContainsKey(ISetup.Station.Code) Then
                    ISetup.Station = KnownPoints(ISetup.Station.Code)
                End If

                If KnownPoints.ContainsKey(ISetup.Orientation.Code) Then
                    ISetup.Orientation = KnownPoints(ISetup.Orientation.Code)
                End If
            Next
        End With
        KnownPoints = Nothing
        Return Prj
    End Function

    ''' <summary>
    ''' Parses records the same way as the list overload, but a missing file yields an empty job
    ''' instead of an error. A blank slope distance reaches Double.Parse and throws FormatException.
    ''' Station and orientation stay as the code-only placeholders from the ST line.
    ''' </summary>
    Public Function Convert(ByVal FullPathFileName As String) As Spectra.FieldJob

        Dim Prj As New Spectra.FieldJob, Setup As Spectra.InstrumentSetup, M As Spectra.Measurement, Pt As Spectra.SCords
        Dim Csp() As String

        If My.Computer.FileSystem.FileExists(FullPathFileName) = False Then Return Prj

        Dim Read As New IO.StreamReader(FullPathFileName)
        Dim Lines As String = Read.ReadToEnd
        Read.Close()
        ' With CRLF endings, splitting on CR alone leaves an LF at the start of each later piece,
        ' which the first-field cleanup removes. A trailing line break gives a last piece that
        ' matches no case.
        Dim LinesArr() As String = Lines.Split(CChar(vbCr))

        For i As Integer = 0 To LinesArr.Count - 1
            Dim CLine As String = LinesArr(i)
            Csp = CLine.Split(",")
            Csp(0) = Replace(Csp(0), vbLf, "")
            Select Case Trim(Csp(0))
                Case "CO"
                    Continue For
                Case "UP", "MP", "CC", "RE"
                    Pt = New SCords
                    Pt.Code = Trim(Csp(1))
                    Pt.X = Number(Trim(Csp(3)))
                    Pt.Y = Number(Trim(Csp(4)))
                    If Csp(5).Trim = "" Then Csp(5) = "0.000"
                    Pt.Z = Number(Trim(Csp(5)))
                    Pt.Description = Trim(Csp(6))
                    ' No local dictionary is kept here, so repeated point codes are not checked by
                    ' this method.
                    Prj.AddKnownPoint(Pt)
                    Pt = Nothing

                Case "ST"
                    If Setup IsNot Nothing Then
                        Prj.Setups.Add(Setup)
                        Setup = Nothing : Setup = New Spectra.InstrumentSetup
                    Else
                        Setup = New Spectra.InstrumentSetup
                    End If
                    Setup.Orientation = New SCords : Setup.Station = New SCords
                    Setup.Station.Code = Trim(Csp(1))
                    Setup.Orientation.Code = Trim(Csp(3))
                    Setup.InstrumentHeight = Number(Trim(Csp(5)))
                    Setup.BackSightMeasurement = New Spectra.Measurement
                    Setup.BackSightMeasurement.HorizontalReading = Number(Trim(Csp(7)))

                Case "CP"
                    M = New Spectra.Measurement
                    M.Code = Trim(Csp(1))
                    M.TargetHeight = Number(Trim(Csp(3)))
                    M.SlopeDistance = Number(Trim(Csp(4)))
                    M.HorizontalReading = Number(Trim(Csp(5)))
                    M.VerticalAngle = Number(Trim(Csp(6)))
                    M.Description = Trim(Csp(8))
                    Setup.M.Add(M)
                    M = Nothing

                Case "SS"
                    M = New Spectra.Measurement
                    M.Code = Trim(Csp(1))
                    M.TargetHeight = Number(Trim(Csp(2)))
                    M.SlopeDistance = Number(Trim(Csp(3)))
                    M.HorizontalReading = Number(Trim(Csp(4)))
                    M.VerticalAngle = Number(Trim(Csp(5)))
                    M.Description = Trim(Csp(7))
                    Setup.M.Add(M)
                    M = Nothing

                Case "SO"
                    M = New Spectra.Measurement
                    M.Code = Trim(Csp(1))
                    M.TargetHeight = Number(Trim(Csp(3)))
                    M.SlopeDistance = Number(Trim(Csp(4)))
                    M.HorizontalReading = Number(Trim(Csp(5)))
                    M.VerticalAngle = Number(Trim(Csp(6)))
                    Setup.M.Add(M)
                    M = Nothing

                Case "F1", "F2"
                    M = New Spectra.Measurement
                    M.Code = Trim(Csp(1))
                    M.TargetHeight = Number(Trim(Csp(2)))
                    M.SlopeDistance = Number(Trim(Csp(3)))
                    M.HorizontalReading = Number(Trim(Csp(4)))
                    M.VerticalAngle = Number(Trim(Csp(5)))

                    If Setup.Orientation Is Nothing Then Setup.Orientation = New Spectra.SCords
                    If M.Code = Setup.Orientation.Code Then
                        Setup.BackSightMeasurement = Nothing
                        Setup.BackSightMeasurement = New Spectra.Measurement
                        With Setup.BackSightMeasurement
                            .Code = M.Code
                            .Description = M.Description
                            .TargetHeight = M.TargetHeight
                            .SlopeDistance = M.SlopeDistance
                            .HorizontalReading = M.HorizontalReading
                            .VerticalAngle = M.VerticalAngle
                        End With
                        M = Nothing
                    End If
            End Select
        Next
        If Setup IsNot Nothing Then
            Prj.Setups.Add(Setup)
        End If

        Csp = Nothing : LinesArr = Nothing 'Pass the Garbage Collector
        Return Prj
    End Function

    ''' <summary>
    ''' A number as the instrument writes it, with a point as decimal separator.
    ''' </summary>
    Private Shared Function Number(ByVal text As String) As Double
        ' Parsing ignores the machine's locale, so "1.250" gives 1.25 even where a comma is the
        ' decimal separator. Blank or non-numeric text throws FormatException.
        Return Double.Parse(text, Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
