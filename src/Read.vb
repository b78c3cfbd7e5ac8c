''' <summary>
''' Imports survey data from comma-delimited text files through TextFieldParser.
''' MeasurementsFromXRTCRaw turns rows of observations into instrument setups, and CordsFromSEQ
''' reads rows of point code with X, Y and Z. Both return Nothing when the file does not exist and
''' turn a malformed line into a plain Exception with the message Invalid File Format. The
''' measurement import works in two passes: it parses every row into a TXMFormat value, then groups
''' rows by the key KeyCode builds and makes one setup per group.
''' </summary>
Public Class Read

#Region "Import XRTC-RAW"
    '.td file Note: does not contain measurments (use XRTC-RAW.raw to get Measurments)
    '.raw file Note: contains both Cordinates and Measurments
    Public Shared Function MeasurementsFromXRTCRaw(ByVal FileName As String) As List(Of Spectra.InstrumentSetup)

        ' Callers must tell a missing file, which gives Nothing, from a file with no rows, which
        ' gives an empty list.
        If My.Computer.FileSystem.FileExists(FileName) = False Then Return Nothing
        Dim ListOfInstrumentSetups As New List(Of Spectra.InstrumentSetup)
        Dim Delimiter As String = ","

        Dim TXMReadedValues As List(Of TXMFormat) = New List(Of TXMFormat)
        Using MyReader As New FileIO.TextFieldParser(FileName)
            MyReader.TextFieldType = FileIO.FieldType.Delimited
            MyReader.Delimiters = New String() {Delimiter}

            While Not MyReader.EndOfData
                Try
                    ' Each row needs at least eight fields, in the order CD, ST, BS, TH, HA, VA,
                    ' SD, IH. Numbers take a point as decimal separator whatever the culture, and
                    ' non-numeric text throws an error that is not caught here.
                    Dim currentRow As String() = MyReader.ReadFields()
                    Dim txm As New TXMFormat
                    ' Codes are upper-cased and trimmed, so rows that differ only in case or
                    ' padding land in the same group.
                    With txm
                        .CD = currentRow(0).ToUpper.Trim()
                        .ST = currentRow(1).ToUpper.Trim()
                        .BS = currentRow(2).ToUpper.Trim()
                        .TH = Double.Parse(currentRow(3).Trim, Globalization.CultureInfo.InvariantCulture)
                        .HA = Double.Parse(currentRow(4).Trim, Globalization.CultureInfo.InvariantCulture)
                        .VA = Double.Parse(currentRow(5).Trim, Globalization.CultureInfo.InvariantCulture)
                        .SD = Double.Parse(currentRow(6).Trim, Globalization.CultureInfo.InvariantCulture)
                        .IH = Double.Parse(currentRow(7).Trim, Globalization.CultureInfo.InvariantCulture)
                    End With
                    TXMReadedValues.Add(txm)
                    txm = Nothing
                Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                    ' The caller sees only this message; the details of the malformed line are
                    ' dropped.
                    Throw New Exception("Invalid File Format.")
                End Try
            End While
        End Using

        ' Rows sharing ST, BS and IH form one setup even when they are not next to each other in
        ' the file. Rows that differ in instrument height alone form separate setups.
        Dim Dic As New Dictionary(Of String, List(Of TXMFormat))
        Dim KeyCd As String

        For i As Integer = 0 To TXMReadedValues.Count - 1
            KeyCd = KeyCode(TXMReadedValues.Item(i))
            If Dic.ContainsKey(KeyCd) = False Then Dic.Add(KeyCd, New List(Of TXMFormat))
            Dic.Item(KeyCd).Add(TXMReadedValues.Item(i))
            KeyCd = Nothing
        Next

        For Each SetupObj As KeyValuePair(Of String, List(Of TXMFormat)) In Dic
            Dim InsSetup As New InstrumentSetup
            ' Station code, orientation code and instrument height come from the group's first
            ' row, and the key guarantees every row in the group has the same values.
            InsSetup._NeededStationCode = SetupObj.Value(0).ST
            InsSetup._NeededOrientationCode = SetupObj.Value(0).BS
            InsSetup.InstrumentHeight = SetupObj.Value(0).IH
            For i As Integer = 0 To SetupObj.Value.Count - 1
                ' Each row becomes one measurement built from CD, SD, HA, VA and TH, with an empty
                ' description.
                Dim m As New Measurement(SetupObj.Value(i).CD, SetupObj.Value(i).SD, SetupObj.Value(i).HA, SetupObj.Value(i).VA, SetupObj.Value(i).TH, "")
                InsSetup.AddMeasurements(m) : m = Nothing
            Next
            ListOfInstrumentSetups.Add(InsSetup)
            InsSetup = Nothing
        Next
        TXMReadedValues = Nothing
        Dic.Clear() : Dic = Nothing
        System.GC.Collect()
        System.GC.Collect()
        Return ListOfInstrumentSetups

    End Function

    ''' <summary>
    ''' Holds one parsed row until grouping. Being a structure, it is copied into the list on Add.
    ''' </summary>
    Private Structure TXMFormat
        Dim ST As String
        Dim CD As String
        Dim BS As String
        Dim VA As Double
        Dim HA As Double
        Dim SD As Double
        Dim TH As Double
        Dim IH As Double
    End Structure

    ''' <summary>
    ''' Joins ST, BS and IH with commas: P1, P2 and 1.5 give "P1,P2,1.5". The height is turned to
    ''' text in the current culture, so under a comma-decimal locale this gives "P1,P2,1,5". That
    ''' key is still the same for equal rows within one run.
    ''' </summary>
    Private Shared Function KeyCode(ByVal m As TXMFormat) As String
        Return m.ST & "," & m.BS & "," & m.IH
    End Function

#End Region

#Region "Import Seq-raw"
    ''' <summary>
    ''' Each row needs at least four fields: code, X, Y and Z, with invariant-culture numbers. Fewer
    ''' fields or non-numeric text throw uncaught errors. Points come back in file order with no
    ''' check for repeated codes.
    ''' </summary>
    Public Shared Function CordsFromSEQ(ByVal FileName As String) As List(Of SCords)
        If My.Computer.FileSystem.FileExists(FileName) = False Then Return Nothing
        Dim LSCoords As New List(Of SCords)

        Dim Delimiter As String = ","
        Using MyReader As New FileIO.TextFieldParser(FileName)
            MyReader.TextFieldType = FileIO.FieldType.Delimited
            MyReader.Delimiters = New String() {Delimiter}
            While Not MyReader.EndOfData
                Try
                    Dim s As New SCords
                    Dim currentRow As String() = MyReader.ReadFields()
                    s.Code = currentRow(0).ToUpper.Trim()
                    s.X = Double.Parse(currentRow(1).Trim(), Globalization.CultureInfo.InvariantCulture)
                    s.Y = Double.Parse(currentRow(2).Trim, Globalization.CultureInfo.InvariantCulture)
                    s.Z = Double.Parse(currentRow(3).Trim, Globalization.CultureInfo.InvariantCulture)
                    LSCoords.Add(s)
                    s = Nothing
                Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                    Throw New Exception("Invalid File Format.")
                End Try
            End While
        End Using

        Return LSCoords
    End Function


#End Region

End Class
