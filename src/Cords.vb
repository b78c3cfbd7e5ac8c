Imports System.Globalization

''' <summary>
''' A point in grid coordinates: X east, Y north, Z height.
''' </summary>
<Serializable()> Public Class Cords
    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double

    Public Sub New()
    End Sub
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Me.X = x : Me.Y = y : Me.Z = z
    End Sub
End Class

''' <summary>
''' A coded point. Codes are kept upper-cased and trimmed, the way every caller looks them up.
''' A new point is Fixed (a known control point); points computed from measurements are not.
''' </summary>
<Serializable()> Public Class SCords
    Inherits Cords
    Private _Code As String = ""
    Public Property Description As String = ""
    Public Property Fixed As Boolean = True

    Public Sub New()
    End Sub
    Public Sub New(ByVal code As String, ByVal x As Double, ByVal y As Double, ByVal z As Double)
        MyBase.New(x, y, z)
        Me.Code = code
    End Sub
    Public Sub New(ByVal code As String, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal description As String)
        Me.New(code, x, y, z)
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
    ''' <summary>
    ''' One "Code,X,Y,Z" line, with a point as decimal separator whatever the culture.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Join(",", _Code, X.ToString(CultureInfo.InvariantCulture), Y.ToString(CultureInfo.InvariantCulture), Z.ToString(CultureInfo.InvariantCulture))
    End Function
End Class
