' Writes survey coordinates to a minimal DXF text file that contains only an ENTITIES section. The
' caller sets a file name, optionally changes layers, colours and TextScale, then calls OpenWrite,
' which creates the StreamWriter and writes the section header. One or more Write calls follow,
' and finally Close or Dispose appends ENDSEC and EOF. Write turns each coordinate into a POINT
' and two TEXT labels, adding a CIRCLE for non-numeric codes, and every entity goes through the
' single shared StreamWriter guarded by the open flags.
Imports System.IO
Imports System.Globalization

''' <summary>
''' Implements IDisposable so a Using block finishes the file through Close.
''' </summary>
Public Class DXFmaker

    Implements IDisposable
    Public Sub New()

    End Sub

#Region "Main"

    ''' <summary>
    ''' Only stores the path; nothing is created on disk until OpenWrite.
    ''' </summary>
    Public Sub New(FullPathFileName As String)
        _FileName = FullPathFileName
    End Sub
    Private _FileName As String
    ''' <summary>
    ''' Drives label heights in Write, where text height is 0.9 or 0.75 times _Scale / 500, so the
    ''' default 250 gives 0.45 and 0.375 drawing units.
    ''' </summary>
    Private _Scale As Double = 250
    ''' <summary>
    ''' OpenWrite sets _IsOpen together with _IsOpenWrite, and Close clears both; OKFileWrite
    ''' refuses to write while _IsOpenRead is set.
    ''' </summary>
    Private _IsOpen As Boolean
    Private _IsOpenWrite As Boolean
    Private _IsOpenRead As Boolean

    ''' <summary>
    ''' Colour values go straight after group code 62 as DXF colour numbers; the setters do no range
    ''' check.
    ''' </summary>
    Public Property ColorPointHeight() As Integer
        Get
            Return _ColorPnHeight
        End Get
        Set(ByVal Value As Integer)
            _ColorPnHeight = Value
        End Set
    End Property
    Public Property ColorStationHeight() As Integer
        Get
            Return _ColorStHeight
        End Get
        Set(ByVal Value As Integer)
            _ColorStHeight = Value
        End Set
    End Property
    Public Property ColorPoint() As Integer
        Get
            Return _ColorPoint
        End Get
        Set(ByVal Value As Integer)
            _ColorPoint = Value
        End Set
    End Property
    Public Property ColorStation() As Integer
        Get
            Return _ColorStation
        End Get
        Set(ByVal Value As Integer)
            _ColorStation = Value
        End Set
    End Property
    ''' <summary>
    ''' Layer names are written verbatim after group code 8.
    ''' </summary>
    Public Property LayerPointHeight() As String
        Get
            Return _LayerPnHeight
        End Get
        Set(ByVal Value As String)
            _LayerPnHeight = Value
        End Set
    End Property
    Public Property LayerStationHeight() As String
        Get
            Return _LayerStHeight
        End Get
        Set(ByVal Value As String)
            _LayerStHeight = Value
        End Set
    End Property
    Public Property LayerPoint() As String
        Get
            Return _LayerPoint
        End Get
        Set(ByVal Value As String)
            _LayerPoint = Value
        End Set
    End Property
    Public Property LayerStation() As String
        Get
            Return _LayerStation
        End Get
        Set(ByVal Value As String)
            _LayerStation = Value
        End Set
    End Property
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property

    ''' <summary>
    ''' Affects only Write calls made after the change, because each Write computes its heights once
    ''' at its start.
    ''' </summary>
    Public Property TextScale() As Double
        Get
            Return _Scale
        End Get
        Set(ByVal value As Double)
            _Scale = value
        End Set
    End Property
    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return _IsOpen
        End Get
    End Property
    ''' <summary>
    ''' Checks the path passed in, not _FileName.
    ''' </summary>
    Public ReadOnly Property FileExists(ByVal FileName As String) As Boolean
        Get
            Return My.Computer.FileSystem.FileExists(FileName)
        End Get
    End Property

#End Region

#Region "Writing"
    Private SR As StreamReader
    Private SW As StreamWriter
    Private EntCount As Integer
    Private NodeCount As Integer
    Private VRE() As String
    ''' <summary>
    ''' Fixed radius of the circle drawn around each station, in drawing units; no property exposes
    ''' it.
    ''' </summary>
    Private _Radius As Double = 0.12
    Private _LayerStation As String = "Stations"
    Private _LayerPoint As String = "Points"
    Private _LayerStHeight As String = "Stations_H"
    Private _LayerPnHeight As String = "Points_H"
    Private _ColorStation As Integer = 20
    Private _ColorPoint As Integer = 100
    Private _ColorStHeight As Integer = 40
    Private _ColorPnHeight As Integer = 140

    ''' <summary>
    ''' Returns False and opens nothing when no file name is set or a write is already open;
    ''' StreamWriter(path) creates the file or overwrites an existing one.
    ''' </summary>
    Public Function OpenWrite() As Boolean
        If OKFileWrite() = False Then Return False
        If _IsOpenWrite Then Return False
        SW = New StreamWriter(_FileName)
        ' _IsOpenRead is forced to False so read and write modes can never both be set.
        _IsOpenWrite = True : _IsOpenRead = Not _IsOpenWrite : _IsOpen = True
        ' The header must come before any entity, because entities are valid only inside the
        ' ENTITIES section.
        WriteOpening()
        Return True
    End Function
    ''' <summary>
    ''' Writes the trailer and releases the writer only in write mode; if nothing is open it does
    ''' nothing and returns False.
    ''' </summary>
    Public Function Close() As Boolean
        If _IsOpen Then
            If _IsOpenWrite Then
                SW.Flush()
                ' The trailer follows the last entity's "  0" line, so ENDSEC is preceded by group
                ' code 0; the Dispose call then flushes it to disk.
                WriteClosing()
                SW.Dispose() : SW = Nothing
                _IsOpenWrite = False
            End If
            _IsOpen = False
            Return True
        End If

    End Function
    ''' <summary>
    ''' Requires a prior OpenWrite, otherwise returns False without writing; it may be called
    ''' several times to append more lists before Close.
    ''' </summary>
    Public Function Write(ByVal CL As CordList) As Boolean

        If OKFileWrite() = False Then Return False
        If _IsOpenWrite = False Then Return False

        Dim CodeLabel As SimText
        ' At the default scale of 250 this is 0.9 * 250 / 500 = 0.45, and the height label below
        ' gets 0.375.
        Dim CodeTextHeight As Double = 0.9 * _Scale / 500
        Dim HeightLabel As SimText
        Dim HeightTextHeight As Double = 0.75 * _Scale / 500

        For Each CC As Cord In CL
            ' Codes that parse as numbers are written as points; anything else is a station, which
            ' also gets a circle.
            If IsNumeric(CC.Code) Then
                WriteNodes(CC, _LayerPoint, _ColorPoint)
                CodeLabel = New SimText : CodeLabel.InsertionP = New Cord
                ' Shifts the code label up and right by a quarter of its height, e.g. 0.1125 units
                ' in X and Y at scale 250.
                CodeLabel.InsertionP.X = CC.X + CodeTextHeight / 4
                CodeLabel.InsertionP.Y = CC.Y + CodeTextHeight / 4
                CodeLabel.Caption = CC.Code : CodeLabel.TextHeight = CodeTextHeight
                WriteTexts(CodeLabel, _LayerPoint, _ColorPoint) : CodeLabel = Nothing

                HeightLabel = New SimText
                HeightLabel.InsertionP = New Cord
                HeightLabel.InsertionP.X = CC.X + CodeTextHeight / 4
                ' Places the height label 1.2 of its own heights below the point, e.g. CC.Y - 0.45
                ' at scale 250, so it stays clear of the code label above.
                HeightLabel.InsertionP.Y = CC.Y - HeightTextHeight * 6 / 5
                ' Z is shown with three decimals using the current culture, unlike the coordinate
                ' groups, which use the invariant culture.
                HeightLabel.Caption = CC.Z.ToString("0.000") : HeightLabel.TextHeight = HeightTextHeight
                WriteTexts(HeightLabel, _LayerPnHeight, _ColorPnHeight)
                HeightLabel = Nothing


            Else
                WriteNodes(CC, _LayerStation, _ColorStation)

                CodeLabel = New SimText : CodeLabel.InsertionP = New Cord
                CodeLabel.InsertionP.X = CC.X + CodeTextHeight / 4
                CodeLabel.InsertionP.Y = CC.Y + CodeTextHeight / 4
                CodeLabel.Caption = CC.Code : CodeLabel.TextHeight = CodeTextHeight
                WriteTexts(CodeLabel, _LayerStation, _ColorStation) : CodeLabel = Nothing

                HeightLabel = New SimText
                HeightLabel.InsertionP = New Cord
                HeightLabel.InsertionP.X = CC.X + CodeTextHeight / 4
                HeightLabel.InsertionP.Y = CC.Y - HeightTextHeight * 6 / 5
                HeightLabel.Caption = CC.Z.ToString("0.000") : HeightLabel.TextHeight = HeightTextHeight
                WriteTexts(HeightLabel, _LayerStHeight, _ColorStHeight)
                HeightLabel = Nothing

                ' Circle is centred on the station with radius _Radius.
                WriteICircles(CC, _LayerStation, _ColorStation)

            End If
        Next CC
        Return True
    End Function
    ''' <summary>
    ''' Each entity writer emits the entity name, then group code/value pairs (8 layer, 62 colour,
    ''' 10/20/30 X/Y/Z), and ends with "  0" so the next entity name or ENDSEC is preceded by a
    ''' group code 0.
    ''' </summary>
    Private Sub WriteNodes(ByRef P As Cord, ByVal L As String, ByVal c As Integer)
        SW.WriteLine("POINT")
        SW.WriteLine("  8") : SW.WriteLine(L)
        SW.WriteLine(" 62") : SW.WriteLine(c)
        SW.WriteLine(" 10") : SW.WriteLine(P.X.ToString(CultureInfo.InvariantCulture))
        SW.WriteLine(" 20") : SW.WriteLine(P.Y.ToString(CultureInfo.InvariantCulture))
        SW.WriteLine(" 30") : SW.WriteLine(P.Z.ToString(CultureInfo.InvariantCulture))
        SW.WriteLine("  0")
    End Sub
    Private Sub WriteICircles(ByRef P As Cord, ByVal L As String, ByVal c As Integer)
        SW.WriteLine("CIRCLE")
        SW.WriteLine("  8") : SW.WriteLine(L)
        SW.WriteLine(" 62") : SW.WriteLine(c)
        SW.WriteLine(" 10") : SW.WriteLine(P.X.ToString(CultureInfo.InvariantCulture))
        SW.WriteLine(" 20") : SW.WriteLine(P.Y.ToString(CultureInfo.InvariantCulture))
        SW.WriteLine(" 30") : SW.WriteLine(P.Z.ToString(CultureInfo.InvariantCulture))
        ' For a circle, group 40 is the radius.
        SW.WriteLine(" 40") : SW.WriteLine(_Radius.ToString(CultureInfo.InvariantCulture))
        SW.WriteLine("  0")
    End Sub
    ''' <summary>
    ''' For text, group 40 is the height, 1 the caption string and 50 the rotation angle in degrees.
    ''' </summary>
    Private Sub WriteTexts(ByRef P As SimText, ByVal L As String, ByVal c As Integer)
        SW.WriteLine("TEXT")
        SW.WriteLine("  8") : SW.WriteLine(L)
        SW.WriteLine(" 62") : SW.WriteLine(c)
        SW.WriteLine(" 10") : SW.WriteLine(P.InsertionP.X.ToString(CultureInfo.InvariantCulture))
        SW.WriteLine(" 20") : SW.WriteLine(P.InsertionP.Y.ToString(CultureInfo.InvariantCulture))
        SW.WriteLine(" 30") : SW.WriteLine(P.InsertionP.Z.ToString(CultureInfo.InvariantCulture))
        SW.WriteLine(" 40") : SW.WriteLine(P.TextHeight.ToString(CultureInfo.InvariantCulture))
        SW.WriteLine("  1") : SW.WriteLine(P.Caption)
        SW.WriteLine(" 50") : SW.WriteLine(P.RotationAngle.ToString(CultureInfo.InvariantCulture))
        SW.WriteLine("  0")
    End Sub
    Private Sub ValidateLayer(ByRef L As String)
        If L Is Nothing OrElse L.Trim = "" Then L = "0"
        If L.Contains(",") Then L = L.Replace(",", "_")
        L = L.ToUpper.Trim
    End Sub
    Private Sub ValidateColor(ByRef C As Integer)
        If C < 0 OrElse C > 255 Then C = 255
    End Sub
    Private Function OKFileRead() As Boolean
        If _FileName Is Nothing Then Return False
        If _FileName.Trim = "" Then Return False
        If _IsOpenWrite Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Checks only the name and the read flag; OpenWrite and Write test the write flag separately.
    ''' </summary>
    Private Function OKFileWrite() As Boolean
        If _FileName Is Nothing Then Return False
        If _FileName.Trim = "" Then Return False
        If _IsOpenRead Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Ends with "  0" so the first entity name written by Write is preceded by its group code; the
    ''' flush puts the header on disk immediately.
    ''' </summary>
    Private Sub WriteOpening()
        If _IsOpenWrite = False Then Exit Sub
        SW.WriteLine("  0")
        SW.WriteLine("SECTION")
        SW.WriteLine("  2")
        SW.WriteLine("ENTITIES")
        SW.WriteLine("  0")
        SW.Flush()
    End Sub
    Private Sub WriteClosing()
        ' Relies on the preceding "  0" line, written by the last entity or by the header when no
        ' entity was written.
        SW.WriteLine("ENDSEC")
        SW.WriteLine("  0")
        SW.WriteLine("EOF")
    End Sub
#End Region

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Close runs at most once, and only when Dispose is called explicitly with disposing True;
        ' a call with False closes nothing.
        If Not Me.disposedValue Then
            If disposing Then Close()
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
