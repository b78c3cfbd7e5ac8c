Imports System.IO
Imports System.IO.Ports
Imports System.Xml.Serialization

''' <summary>
''' The serial port settings kept in Port.xml.
''' </summary>
Public Class MySerialPort
    Public Property PortName As String = "COM1"
    Public Property BaudRate As Integer = 19200
    Public Property Parity As Parity = Parity.None
    Public Property StopBits As StopBits = StopBits.One
    Public Property DataBits As Integer = 8
    Public Property HandShake As Handshake = Handshake.XOnXOff
    Public Property RTSEnable As Boolean = True
    Public Property ReceivedBytesThreshold As Integer = 1
    ''' <summary>
    ''' Milliseconds a read waits for the instrument before it gives up.
    ''' </summary>
    Public Property ReadTimeout As Integer = 1000

    ''' <summary>
    ''' False when the file is missing or unreadable; the settings then stay as they were.
    ''' </summary>
    Public Function LoadXML(ByVal FullPathFileName As String) As Boolean
        Dim s As MySerialPort
        Try
            Using fs As New FileStream(FullPathFileName, FileMode.Open, FileAccess.Read)
                s = CType(New XmlSerializer(GetType(MySerialPort)).Deserialize(fs), MySerialPort)
            End Using
        Catch ex As Exception
            Return False
        End Try
        PortName = s.PortName : BaudRate = s.BaudRate : Parity = s.Parity : StopBits = s.StopBits
        DataBits = s.DataBits : HandShake = s.HandShake : RTSEnable = s.RTSEnable
        ReceivedBytesThreshold = s.ReceivedBytesThreshold : ReadTimeout = s.ReadTimeout
        Return True
    End Function
    Public Function SaveXML(ByVal FullPathFileName As String) As Boolean
        Return SaveObjectAsXML(Me, FullPathFileName)
    End Function
End Class
