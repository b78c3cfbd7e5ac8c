Imports System.IO.Ports
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Opens frmMain as the program does and answers its message boxes from a watcher thread, the
''' way a user would click them.
''' </summary>
Friend Class WindowDriver
    Implements IDisposable

    Public ReadOnly Form As frmMain
    ''' <summary>
    ''' The answer given to every message box; the boxes seen are kept in Messages.
    ''' </summary>
    Public Answer As DialogResult = DialogResult.No
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly watcher As Thread
    Private stopping As Boolean

    Public Sub New()
        Form = New frmMain
        Form.Show()
        Application.DoEvents()
        watcher = New Thread(AddressOf AnswerMessageBoxes) With {.IsBackground = True}
        watcher.Start()
    End Sub

    Private Sub AnswerMessageBoxes()
        Dim answered As New HashSet(Of Form)
        While Not stopping
            For Each box As Form In Application.OpenForms.Cast(Of Form).ToList
                If box.GetType.Name <> "MessageBoxForm" OrElse Not box.Visible OrElse answered.Contains(box) Then Continue For
                answered.Add(box)
                Dim text As Object = box.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                SyncLock Messages
                    Messages.Add(box.Text & ": " & CStr(text))
                End SyncLock
                Dim reply As DialogResult = Answer
                box.BeginInvoke(New MethodInvoker(Sub() box.DialogResult = reply))
            Next
            Thread.Sleep(50)
        End While
    End Sub

    Public Function Control(Of T As Control)(ByVal name As String) As T
        Return CType(Form.Controls.Find(name, True).Single, T)
    End Function

    Public Sub SetField(ByVal name As String, ByVal value As Object)
        GetType(frmMain).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Form, value)
    End Sub

    ''' <summary>
    ''' Mono never raises SerialPort.DataReceived; this raises it as .NET does, on the calling
    ''' worker thread.
    ''' </summary>
    Public Sub RaiseDataReceived()
        Dim args As Object = Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), BindingFlags.NonPublic Or BindingFlags.Instance,
                                                      Nothing, New Object() {SerialData.Chars}, Nothing)
        GetType(SerialPort).GetMethod("OnDataReceived", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(SerialDataReceivedEventArgs)}, Nothing).Invoke(Form.SP, {args})
    End Sub

    ''' <summary>
    ''' Button1 with the instrument as the source: once the waiting dialog shows, the instrument
    ''' sends the file; when its lines are counted, btnStopReceiving saves them.
    ''' </summary>
    Public Sub DownloadFromInstrument(ByVal instrument As Instrument, ByVal file As String)
        Dim count As Integer = IO.File.ReadAllLines(file).Count(Function(l) l.Trim <> "")
        Dim failure As Exception = Nothing
        Dim device As New Thread(Sub()
                                     Try
                                         WaitFor(Function() Application.OpenForms.OfType(Of frmCancel).Any(Function(d) d.Visible), "the waiting dialog")
                                         instrument.Send(file)
                                         WaitFor(Function() Form.SP.BytesToRead > 0, "the instrument's bytes")
                                         RaiseDataReceived()
                                         ' Reached at once when nothing handles the event.
                                         WaitFor(Function() Not Application.OpenForms.OfType(Of frmCancel).Any(Function(d) d.Visible), "the waiting dialog to close")
                                     Catch ex As Exception
                                         ' The dialog is cancelled so that Button1's handler returns and the test fails.
                                         failure = ex
                                         Form.BeginInvoke(New MethodInvoker(Sub() Application.OpenForms.OfType(Of frmCancel).First.Close()))
                                     End Try
                                 End Sub)
        device.Start()
        Form.Button1.PerformClick()
        If failure IsNot Nothing Then Throw New Exception("The instrument's side failed", failure)
        WaitFor(Function() Form.lblProccess.Text.Contains(" " & count & " "), count & " lines counted", pump:=True)
        Assert.True(Form.btnStopReceiving.Visible)
        Assert.False(Form.Button1.Enabled)
        Form.btnStopReceiving.PerformClick()
        WaitFor(Function() Not device.IsAlive, "the reading to end", pump:=True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        stopping = True
        watcher.Join()
        Form.SP.Close()
        If Not Form.IsDisposed Then Form.Hide() : Form.Dispose()
        Application.DoEvents()
    End Sub
End Class

''' <summary>
''' The instrument stand-in (stubs/instrument.sh) on a virtual line whose program end is COM1 in
''' a scratch folder, made the working directory so that the program opens it.
''' </summary>
Friend Class Instrument
    Implements IDisposable

    Public ReadOnly Folder As String = NewFolder()
    Private ReadOnly previous As String = Environment.CurrentDirectory
    Private store As Process

    Public Sub New()
        Stub("line", Folder)
        Environment.CurrentDirectory = Folder
    End Sub

    Public Sub Send(ByVal file As String)
        Stub("send", Folder, file)
    End Sub

    ''' <summary>
    ''' Keeps what the program sends in the file, until Received is asked for.
    ''' </summary>
    Public Sub StartStoring(ByVal file As String)
        store = Process.Start(New ProcessStartInfo("bash", String.Join(" ", Script, "store", Folder, file)) With {.UseShellExecute = False})
    End Sub

    Public Function Received(ByVal file As String) As String()
        Thread.Sleep(300)
        store.Kill()
        store.WaitForExit()
        Return IO.File.ReadAllLines(file)
    End Function

    Private ReadOnly Property Script As String
        Get
            Return Path.Combine(RepoRoot(), "stubs", "instrument.sh")
        End Get
    End Property

    Private Sub Stub(ParamArray args As String())
        Using p As Process = Process.Start(New ProcessStartInfo("bash", Script & " " & String.Join(" ", args)) With {.UseShellExecute = False})
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = previous
        If store IsNot Nothing AndAlso Not store.HasExited Then store.Kill()
        Stub("stop", Folder)
    End Sub
End Class
