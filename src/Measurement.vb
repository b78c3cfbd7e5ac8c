''' <summary>
''' One observation from a station: angles in grads (400 a turn), the vertical angle from the
''' zenith. A vertical reading past 200 grads is taken in the second instrument position.
''' </summary>
<Serializable()> Public Class Measurement
    Private _Code As String = ""
    Public Property Description As String = ""
    Public Property HorizontalReading As Double
    Public Property VerticalAngle As Double
    Public Property SlopeDistance As Double
    Public Property TargetHeight As Double
    Public Property Type As EnumPointType
    Public Property Team As Integer
    ''' <summary>
    ''' The point computed by InstrumentSetup.Solve.
    ''' </summary>
    Public Property Pnt As Cords
    Friend _Solved As Boolean

    Public Sub New()
    End Sub
    Public Sub New(ByVal code As String, ByVal slopeDistance As Double, ByVal horizontalReading As Double, ByVal verticalAngle As Double, ByVal targetHeight As Double, ByVal description As String)
        Me.Code = code
        Me.SlopeDistance = slopeDistance
        Me.HorizontalReading = horizontalReading
        Me.VerticalAngle = verticalAngle
        Me.TargetHeight = targetHeight
        Me.Description = description
    End Sub

    Public Property Code As String
        Get
            Return _Code
        End Get
        Set(ByVal value As String)
            _Code = value.ToUpper.Trim
        End Set
    End Property
    Public ReadOnly Property InstrumentPosition As EnumInstrumentPosition
        Get
            If VerticalAngle > 200 Then Return EnumInstrumentPosition.Second
            Return EnumInstrumentPosition.First
        End Get
    End Property
    Public ReadOnly Property FirstPosHorizontalReading As Double
        Get
            If InstrumentPosition = EnumInstrumentPosition.First Then Return HorizontalReading
            Dim hr As Double = HorizontalReading + 200
            While hr >= 400
                hr -= 400
            End While
            Return hr
        End Get
    End Property
    Public ReadOnly Property FirstPosVerticalAngle As Double
        Get
            If InstrumentPosition = EnumInstrumentPosition.First Then Return VerticalAngle
            Return 400 - VerticalAngle
        End Get
    End Property
    ''' <summary>
    ''' Slope distance times the sine of the face-one vertical angle. At V = 100 it equals the
    ''' slope distance, so an invalid-distance sentinel there stays as it is.
    ''' </summary>
    Public ReadOnly Property HorizontalDistance As Double
        Get
            Return SlopeDistance * Math.Sin(FirstPosVerticalAngle * Math.PI / 200)
        End Get
    End Property
    ''' <summary>
    ''' The computed point under this measurement's code; never Fixed.
    ''' </summary>
    Public ReadOnly Property SPoint As SCords
        Get
            If Pnt Is Nothing Then Return Nothing
            Return New SCords(Code, Pnt.X, Pnt.Y, Pnt.Z, Description) With {.Fixed = False}
        End Get
    End Property
    Public ReadOnly Property Solved As Boolean
        Get
            Return _Solved
        End Get
    End Property

    Public Function Clone() As Measurement
        Dim c As Measurement = CType(MemberwiseClone(), Measurement)
        If Pnt IsNot Nothing Then c.Pnt = New Cords(Pnt.X, Pnt.Y, Pnt.Z)
        Return c
    End Function
    Public Overrides Function ToString() As String
        Return "Code: " & _Code & " HR: " & Format(HorizontalReading, "0.00000") & " VA: " & Format(VerticalAngle, "0.00000") & _
               " SD: " & Format(SlopeDistance, "0.0000") & " TH: " & Format(TargetHeight, "0.000") & " " & Description
    End Function
End Class
