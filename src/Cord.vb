Imports System.Globalization
Imports System.IO

''' <summary>
''' One point as the instrument sends it and the "Code,X,Y,H" files hold it: comma-separated
''' code, X and Y, with an optional height.
''' </summary>
<Serializable()> Public Class Cord
    Inherits SCords

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Throws when the line has fewer than three fields or a coordinate is not a number.
    ''' </summary>
    Public Sub New(ByVal line As String)
        Dim f() As String = line.Trim.Split(","c)
        If f.Length < 3 Then Throw New FormatException("Expected Code,X,Y[,H]: " & line)
        Code = f(0)
        X = Double.Parse(f(1), CultureInfo.InvariantCulture)
        Y = Double.Parse(f(2), CultureInfo.InvariantCulture)
        If f.Length > 3 AndAlso f(3).Trim <> "" Then Z = Double.Parse(f(3), CultureInfo.InvariantCulture)
    End Sub
End Class

Public Class CordList
    Inherits List(Of Cord)

    ''' <summary>
    ''' Writes one "Code,X,Y,H" line a point. False when the file cannot be written.
    ''' </summary>
    Public Function SaveSeq(ByVal FullPathFileName As String) As Boolean
        Try
            File.WriteAllLines(FullPathFileName, ConvertAll(Function(p) p.ToString))
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    Public Function SaveXML(ByVal FullPathFileName As String) As Boolean
        Return SaveObjectAsXML(Me, FullPathFileName)
    End Function
End Class

''' <summary>
''' A text to draw at a point (DXFmaker).
''' </summary>
Public Class SimText
    Public Property InsertionP As Cord
    Public Property Caption As String
    Public Property TextHeight As Double
    Public Property RotationAngle As Double
End Class
