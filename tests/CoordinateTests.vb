Imports System.IO.Ports
Imports System.Xml.Serialization

''' <summary>
''' The coordinate save formats as the download job reaches them, and the port settings file.
''' </summary>
Public Class CoordinateTests

    ''' <summary>
    ''' The second line has a leading space, no height and a trailing CR, so it tests how Cord trims
    ''' and fills in missing fields.
    ''' </summary>
    Private Shared Function StationAndPoint() As CordList
        Return New CordList From {New Cord("S1,1000.000,2000.000,100.500"), New Cord(" 7,1010.25,2020.5" & vbCr)}
    End Function

    <Fact>
    Public Sub CordListIsSavedAsCodeXYHTextAndXml()
        Dim folder As String = NewFolder()
        Dim points As CordList = StationAndPoint()

        Assert.True(points.SaveSeq(Path.Combine(folder, "p.seq")))
        ' Saving trims the code, drops trailing zeros ("1000.000" becomes "1000") and writes the
        ' missing height as 0.
        Assert.Equal({"S1,1000,2000,100.5", "7,1010.25,2020.5,0"}, File.ReadAllLines(Path.Combine(folder, "p.seq")))
        ' Reading the file back must give the same points as the list that was saved.
        Assert.Equal(points.Select(Function(p) p.ToString), Read.CordsFromSEQ(Path.Combine(folder, "p.seq")).Select(Function(p) p.ToString))

        Assert.True(points.SaveXML(Path.Combine(folder, "p.xml")))
        Using fs As New FileStream(Path.Combine(folder, "p.xml"), FileMode.Open)
            ' The XML is read with a plain XmlSerializer for CordList, so the saved file must
            ' match that shape.
            Dim back As CordList = CType(New XmlSerializer(GetType(CordList)).Deserialize(fs), CordList)
            Assert.Equal(points.Select(Function(p) p.ToString), back.Select(Function(p) p.ToString))
        End Using

        ' A folder that does not exist makes both savers return False instead of throwing.
        Assert.False(points.SaveSeq(Path.Combine(folder, "missing", "p.seq")))
        Assert.False(points.SaveXML(Path.Combine(folder, "missing", "p.xml")))
    End Sub

    <Fact>
    Public Sub DxfHasPointsTextsAndStationCirclesOnTheirLayers()
        Dim file As String = Path.Combine(NewFolder(), "p.dxf")
        Dim dxf As New DXFmaker(file)
        Assert.True(dxf.OpenWrite())
        Assert.True(dxf.Write(StationAndPoint()))
        dxf.Close()

        Dim lines As String() = IO.File.ReadAllLines(file)
        ' An entity's layer follows its name as group code 8.
        Dim entities = Enumerable.Range(0, lines.Length - 2).Where(Function(i) lines(i + 1) = "  8") _
                                 .Select(Function(i) lines(i) & ":" & lines(i + 2)).ToList
        ' Only S1 gets a CIRCLE, and each point's height text goes on a separate "_H" layer.
        Assert.Equal({"POINT:Stations", "TEXT:Stations", "TEXT:Stations_H", "CIRCLE:Stations",
                      "POINT:Points", "TEXT:Points", "TEXT:Points_H"}, entities)
        ' There is no header section: the file opens straight into ENTITIES.
        Assert.Equal({"  0", "SECTION", "  2", "ENTITIES", "  0"}, lines.Take(5))
        Assert.Equal({"ENDSEC", "  0", "EOF"}, lines.Skip(lines.Length - 3))
        Assert.Contains("S1", lines)
        ' The height is written here as "100.500", with three decimals, unlike the trimmed text
        ' file.
        Assert.Contains("100.500", lines)

        ' Opened again under a comma-decimal culture, and closed by Dispose alone.
        InGreek(Sub()
                    ' Reopening the same file overwrites it, and the End Using must still write
                    ' the ENDSEC and EOF tail.
                    Using dxf
                        Assert.True(dxf.OpenWrite())
                        dxf.Write(StationAndPoint())
                    End Using
                End Sub)
        lines = IO.File.ReadAllLines(file)
        ' Even under the Greek culture, the value is written with a period.
        Assert.Contains("1010.25", lines)
        Assert.Equal({"ENDSEC", "  0", "EOF"}, lines.Skip(lines.Length - 3))
    End Sub

    <Fact>
    Public Sub PortSettingsAreSavedAndLoadedBack()
        Dim file As String = Path.Combine(NewFolder(), "Port.xml")
        Dim saved As New MySerialPort With {.PortName = "COM3", .BaudRate = 9600, .Parity = Parity.Even, .StopBits = StopBits.Two,
                                            .DataBits = 7, .HandShake = Handshake.None, .ReadTimeout = 2500}
        Assert.True(saved.SaveXML(file))

        Dim loaded As New MySerialPort
        Assert.True(loaded.LoadXML(file))
        ' RTSEnable True and threshold 1 are expected back, though the saved object never set
        ' them.
        Assert.Equal({"COM3", "9600", "Even", "Two", "7", "None", "True", "1", "2500"},
                     {loaded.PortName, CStr(loaded.BaudRate), loaded.Parity.ToString, loaded.StopBits.ToString, CStr(loaded.DataBits),
                      loaded.HandShake.ToString, CStr(loaded.RTSEnable), CStr(loaded.ReceivedBytesThreshold), CStr(loaded.ReadTimeout)})

        Dim untouched As New MySerialPort
        Assert.False(untouched.LoadXML(Path.Combine(NewFolder(), "missing.xml")))
        ' A failed load leaves the object's defaults, such as "COM1", in place.
        Assert.Equal("COM1", untouched.PortName)
        Assert.False(saved.SaveXML(Path.Combine(NewFolder(), "missing", "Port.xml")))
    End Sub
End Class
