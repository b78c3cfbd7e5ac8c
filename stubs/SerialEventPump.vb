' Stand-in for a part of .NET that Mono lacks, not part of the program: Mono never raises
' SerialPort.DataReceived, on which the download waits. This starts the program (Spectra.exe beside
' it) as its own start does and raises the event, on a worker thread as .NET does, whenever new
' bytes wait on the main window's open port.
Imports System.IO.Ports
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

Module SerialEventPump
    <STAThread()>
    Sub Main(ByVal args As String())
        Dim program As Assembly = Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Spectra.exe"))
        Dim watcher As New Thread(AddressOf Watch) With {.IsBackground = True}
        watcher.Start()
        program.EntryPoint.Invoke(Nothing, {args})
    End Sub

    Private Sub Watch()
        Dim raise As MethodInfo = GetType(SerialPort).GetMethod("OnDataReceived", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(SerialDataReceivedEventArgs)}, Nothing)
        Dim waitingBefore As Integer = 0
        Do
            Thread.Sleep(100)
            Dim main As Form = Application.OpenForms.Cast(Of Form).ToList.FirstOrDefault(Function(f) f.GetType.Name = "frmMain")
            If main Is Nothing Then Continue Do
            Dim port As SerialPort = CType(main.GetType.GetProperty("SP", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(main), SerialPort)
            Dim waiting As Integer = 0
            Try
                If port.IsOpen Then waiting = port.BytesToRead
            Catch ex As Exception
                ' The port closed between the two calls.
            End Try
            If waiting > waitingBefore Then
                Dim e As Object = Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Object() {SerialData.Chars}, Nothing)
                ThreadPool.QueueUserWorkItem(Sub() raise.Invoke(port, {e}))
            End If
            waitingBefore = waiting
        Loop
    End Sub
End Module
