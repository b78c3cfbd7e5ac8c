Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test data, scratch folders and waiting.
''' </summary>
Friend Module TestFiles
    Public Function Data(ByVal name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
    End Function

    Public Function NewFolder() As String
        Dim d As String = Path.Combine(Path.GetTempPath, "spectra-tests", Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' The repository's root, where stubs/ lies.
    ''' </summary>
    Public Function RepoRoot() As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(d.FullName, "stubs", "instrument.sh"))
            d = d.Parent
        End While
        Return d.FullName
    End Function

    ''' <summary>
    ''' Runs the action under the Greek culture, whose decimal separator is a comma.
    ''' </summary>
    Public Sub InGreek(ByVal action As Action)
        Dim was As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("el-GR")
        Try
            action()
        Finally
            Thread.CurrentThread.CurrentCulture = was
        End Try
    End Sub

    ''' <summary>
    ''' Waits for a condition, keeping the calling thread's window messages going.
    ''' </summary>
    Public Sub WaitFor(ByVal condition As Func(Of Boolean), ByVal what As String, Optional ByVal pump As Boolean = False)
        Dim limit As Date = Now.AddSeconds(20)
        While Not condition()
            If Now > limit Then Throw New TimeoutException("Waited in vain for " & what)
            If pump Then Windows.Forms.Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub
End Module
