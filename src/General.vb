Module General
    Public AppPath As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' The concatenation relies on BaseDirectory ending with a directory separator.
    ''' </summary>
    Public PortSettingsFile As String = AppPath & "Port.xml"
    Public ComSettings As MySerialPort
    Public ALLOW_RECEIVING As Boolean = False
    ''' <summary>
    ''' Check that the file is safe for manipulation
    ''' </summary>
    ''' <returns>True, if the file is safe for manipulation</returns>
    Public Function FilenameIsOK(ByVal fileNameAndPath As String) As Boolean
        ' Name and folder are checked against separate character sets, because separators are
        ' legal in the folder but not in the name.
        Dim badFilenameChars() As Char = System.IO.Path.GetInvalidFileNameChars()
        Dim badPathChars() As Char = System.IO.Path.GetInvalidPathChars()
        Dim fileName As String = System.IO.Path.GetFileName(fileNameAndPath)
        Dim path As String = If(System.IO.Path.GetDirectoryName(fileNameAndPath), "")
        For Each c As Char In badFilenameChars
            If fileName.Contains(c) Then
                Return False
            End If
        Next
        For Each c As Char In badPathChars
            If path.Contains(c) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Check that directory exist, and that complete filename contains valid characters
    ''' </summary>
    ''' <param name="fpn">Full Path Name</param>
    ''' <returns>True if directory name exist and valid characters</returns>
    Public Function ValidateFullPathName(ByVal fpn As String) As Boolean
        If fpn Is Nothing Then Return False
        If fpn.Trim = "" Then Return False
        If Not FilenameIsOK(fpn) Then Return False
        Dim directory As String
        directory = IO.Path.GetDirectoryName(fpn)
        If Not My.Computer.FileSystem.DirectoryExists(directory) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Writes the object as XML (CordList, MySerialPort).
    ''' </summary>
    ''' <returns>False when the file cannot be written</returns>
    Public Function SaveObjectAsXML(ByVal o As Object, ByVal FullPathFileName As String) As Boolean
        Try
            Using fs As New IO.FileStream(FullPathFileName, IO.FileMode.Create)
                Dim ser As New Xml.Serialization.XmlSerializer(o.GetType)
                ser.Serialize(fs, o)
            End Using
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

End Module
