' Holds helpers for the main form: it fills the save-format and port combo boxes, turns the chosen
' serial settings into either ComSettings or SP, closes the program or the cancel dialog, and
' loads or saves point and measurement files. Port settings are read from the combo box texts.
' ApplyPortSettings copies only what ReadPortSettings2ComSettings last stored in ComSettings,
' while ReadPortSettings writes directly onto SP. Raw measurement lines pass through the shared
' TSReader list: PopulateRawMeasFromFile fills it, and SaveNikonRawDataFormat or SaveRaw write it
' out as ASCII. Most load and save functions report failure as False instead of throwing.
Imports System.Xml
Imports System.IO
Imports System.Text
Imports System.IO.Ports
Imports System.Threading.Thread
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The list is cleared before filling, so repeated calls do not stack items, and the first
    ''' entry is always selected afterwards.
    ''' </summary>
    Private Sub SetDownloadFormatMeas()
        cmbSaveFormat.Items.Clear()
        With cmbSaveFormat.Items
            .Add("Raw Data")
            .Add("ΕΞΑΡΤΗΣΗ 4 format")
            .Add("Raw Data Xml")
        End With
        cmbSaveFormat.SelectedIndex = 0
    End Sub
    Private Sub SetDownloadFormatCords()
        cmbSaveFormat.Items.Clear()
        With cmbSaveFormat.Items
            .Add("Αρχεία κειμένου (Code,X,Y,H)")
            .Add("Dxf")
            .Add("Xml")
        End With
        cmbSaveFormat.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' The port list always holds the fixed names COM0 to COM16, 17 entries, whatever is detected.
    ''' Detected ports are only used to pick the selection and build the suggestion label.
    ''' </summary>
    Private Sub AddComPorts()
        Dim port As String
        Dim Suggested As String = ""
        Dim i As Integer, j As Integer
        Dim Detected As List(Of String) = New List(Of String)
        For Each port In SerialPort.GetPortNames()

            Detected.Add(port)
        Next

        cboPort.Items.Clear()

        'This is for static reasons 
        ' and checks only for the COM ports 0 to 16 and not much more!
        For i = 0 To 16
            cboPort.Items.Add("COM" & i.ToString)
        Next

        ' With no detected port the selection falls back to COM0. Otherwise each detected name
        ' plus a comma is appended, e.g. COM3 and COM5 give "COM3,COM5,".
        If Detected.Count > 0 Then
            cboPort.SelectedItem = Detected(0)
            For j = 0 To Detected.Count - 1
                Suggested = Suggested & Detected(j) & ","
            Next
        Else
            cboPort.SelectedItem = "COM0"
        End If


        'Set correct values for current (existing) ports!
        If Suggested.Trim <> "" Then
            ' A non-empty Suggested always ends in a comma from the loop above. Mid is 1-based, so
            ' "COM3,COM5," becomes "COM3,COM5".
            If Suggested.Substring(Suggested.Length - 1, 1) = "," Then

                Suggested = Mid(Suggested, 1, Suggested.Length - 1)
            End If
        End If
        ' Item order matters: index 0 is None and index 1 is XOnXOff, which is how
        ' ReadPortSettings2ComSettings and ReadPortSettings map SelectedIndex to a handshake.
        cboHand.Items.Add("None")
        cboHand.Items.Add("XOnXOff")


        lblTestPort.Text = "Προτεινόμενες θύρες: " & Suggested
        lblTestPort.Visible = True

    End Sub
    ''' <summary>
    ''' Stores the form's choices in ComSettings without touching SP. Integer.Parse throws if the
    ''' baud or data bits text is not a number. Parity or stop-bit text matching no case leaves the
    ''' previous value unchanged.
    ''' </summary>
    Private Sub ReadPortSettings2ComSettings()
        With ComSettings


            ' Update all values
            .PortName = cboPort.Text

            'Perhaps because if its not the XonXOff Handshake, then it's automatically a RTS control 
            'hence the Enable is always turned True (Optional!)
            If cboHand.SelectedIndex = 0 Then
                .HandShake = IO.Ports.Handshake.None
            Else
                .HandShake = IO.Ports.Handshake.XOnXOff
            End If

            .RTSEnable = True

            .ReceivedBytesThreshold = 1

            .BaudRate = Integer.Parse(cboBaud.Text)

            ' Chose PARITY
            Select Case cboParity.Text
                Case "None"
                    .Parity = Parity.None
                Case "Odd"
                    .Parity = Parity.Odd
                Case "Even"
                    .Parity = Parity.Even
                Case "Mark"
                    .Parity = Parity.Mark
                Case "Space"
                    .Parity = Parity.Space
            End Select

            ' Chose Stop Bits
            Select Case cboStop.Text
                Case "None"
                    .StopBits = IO.Ports.StopBits.None
                Case "One"
                    .StopBits = IO.Ports.StopBits.One
                Case "Two"
                    .StopBits = IO.Ports.StopBits.Two
                Case "OnePointFive"
                    .StopBits = IO.Ports.StopBits.OnePointFive
            End Select
            .DataBits = Integer.Parse(cboData.Text)

        End With

    End Sub
    ''' <summary>
    ''' Copies only six properties onto SP. The RTSEnable and ReceivedBytesThreshold values kept in
    ''' ComSettings are not applied here.
    ''' </summary>
    Private Sub ApplyPortSettings()
        ' Update all values
        SP.PortName = ComSettings.PortName
        SP.BaudRate = ComSettings.BaudRate
        SP.Parity = ComSettings.Parity
        SP.StopBits = ComSettings.StopBits
        SP.DataBits = ComSettings.DataBits
        SP.Handshake = ComSettings.HandShake

    End Sub
    Private Sub ReadPortSettings()
        With SP

            ' A SerialPort raises an exception if PortName is changed while it is open, so the
            ' port is closed first. It is not reopened here.
            .Close()

            ' Update all values
            .PortName = cboPort.Text

            If cboHand.SelectedIndex = 0 Then
                .Handshake = IO.Ports.Handshake.None
            Else
                .Handshake = IO.Ports.Handshake.XOnXOff
            End If

            .RtsEnable = True

            ' The threshold is set only when the Mono.Runtime type cannot be found, so under Mono
            ' the default is left in place.
            If Type.GetType("Mono.Runtime") Is Nothing Then .ReceivedBytesThreshold = 1
            .Encoding = System.Text.Encoding.ASCII
            .BaudRate = Integer.Parse(cboBaud.Text)

            ' Chose PARITY
            Select Case cboParity.Text
                Case "None"
                    .Parity = Parity.None
                Case "Odd"
                    .Parity = Parity.Odd
                Case "Even"
                    .Parity = Parity.Even
                Case "Mark"
                    .Parity = Parity.Mark
                Case "Space"
                    .Parity = Parity.Space
            End Select

            ' Chose Stop Bits
            Select Case cboStop.Text
                Case "None"
                    .StopBits = IO.Ports.StopBits.None
                Case "One"
                    .StopBits = IO.Ports.StopBits.One
                Case "Two"
                    .StopBits = IO.Ports.StopBits.Two
                Case "OnePointFive"
                    .StopBits = IO.Ports.StopBits.OnePointFive
            End Select

            .DataBits = Integer.Parse(cboData.Text)


        End With

    End Sub
    Private Sub AskToClose()
        ' Nothing happens unless Yes is chosen. ForceClose is set before SF is closed and the
        ' application exits.
        If MsgBox("Θέλετε σίγουρα να εγκαταλείψετε το λογισμικό;", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "Spectra Focus Manager") = MsgBoxResult.Yes Then
            ForceClose = True
            SF.Close()
            System.Windows.Forms.Application.Exit()
        End If
    End Sub
    Private Sub UpdateCounter(ByVal l As Control, ByVal ix As String)
        l.ForeColor = Color.ForestGreen : l.Text = ix
    End Sub
    Private Sub ControlTurnVisibility(ByVal l As Control, ByVal vis As Boolean)
        l.Visible = vis
    End Sub

    Private Sub ControlTurnEnabled(ByVal l As Control, ByVal enb As Boolean)
        l.Enabled = enb
    End Sub
    ''' <summary>
    ''' Both the dialog and its button are given DialogResult OK, and the click is simulated so the
    ''' button's handler runs before the form is closed and disposed.
    ''' </summary>
    Private Sub CloseTheForm()
        frmCancel.DialogResult = Windows.Forms.DialogResult.OK
        frmCancel.btnStopReceiving.DialogResult = Windows.Forms.DialogResult.OK
        frmCancel.btnStopReceiving.PerformClick()

        frmCancel.Close()
        frmCancel.Dispose()
    End Sub
    ''' <summary>
    ''' Each non-blank line becomes one Cord. Points is replaced before parsing, so if reading or
    ''' any Cord constructor throws, the function returns False and Points keeps only the lines
    ''' parsed before the failure.
    ''' </summary>
    Private Function LoadAndValidatePointFile(fn As String) As Boolean
        Try
            Dim txt As String = My.Computer.FileSystem.ReadAllText(fn)
            Dim Lines() As String = txt.Split(ControlChars.CrLf)
            Points = Nothing
            Points = New CordList  ' Instantiate the POINTS to be listed
            For Each line As String In Lines

                If line.Trim = "" Then
                    Continue For
                End If

                Points.Add(New Cord(line))
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ' The Group of Procedures in order to Write a file in RAW DATA format (NO CONVERSIONS)
    ' Part 1. Populate the Raw file thats going to be saved
    ' Part 2. Write raw data into file

    Private Function PopulateRawMeasFromFile() As Boolean
        ' TSReader is replaced with an empty list before reading. If the file cannot be read, it
        ' stays empty and False is returned.
        TSReader = Nothing
        TSReader = New List(Of String)
        Dim txt As String
        Dim Lines() As String
        Dim i As Int32
        Try
            txt = My.Computer.FileSystem.ReadAllText(FromFileRawToConvert)
            Lines = txt.Split(New String() {ControlChars.CrLf, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            For i = 0 To Lines.Count - 1
                ' Lines may end in CR LF, CR or LF. Empty lines are dropped, as SaveRaw drops them,
                ' since CheckDataValidity reads the first character of every line.
                TSReader.Add(Lines(i))
            Next

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Writes MyFieldJob to the path typed in txtFileNameSave. Any exception becomes a False
    ''' result.
    ''' </summary>
    Private Function SaveMeasurementsAsXML() As Boolean
        Try
            MyFieldJob.SaveAsXML(txtFileNameSave.Text)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    Private Function SaveAsXRTC4Format() As Boolean
        Try
            ' Any exception is swallowed, and the caller sees only False, as it does for a path
            ' that SaveXRTC refuses.
            If Not MyFieldJob.SaveXRTC(txtFileNameSave.Text) Then Return False
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' A missing or empty TSReader returns False without writing anything. Unlike SaveRaw, this
    ''' function neither checks the path nor drops whitespace-only lines.
    ''' </summary>
    Private Function SaveNikonRawDataFormat() As Boolean
        If TSReader Is Nothing Then
            Return False
        End If
        If TSReader.Count = 0 Then
            Return False
        End If

        Dim SB As New Text.StringBuilder
        For Each a As String In TSReader
            SB.AppendLine(a)
        Next
        Try
            'Once collected all data start writing
            My.Computer.FileSystem.WriteAllText(txtFileNameSave.Text, SB.ToString, False, Encoding.ASCII)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' The path is checked first, and a refused path only shows a message. Unlike the other save
    ''' helpers, a write error here is not caught and no result is returned.
    ''' </summary>
    Private Sub SaveRaw(ByVal Here As String)

        If General.ValidateFullPathName(Here) = False Then
            MsgBox("Αδύνατη η αποθήκευση στη διαδρομή " & vbNewLine & Here, MsgBoxStyle.Critical, "Χωρίς πρόσβαση")
            Exit Sub
        End If


        Dim SB As New Text.StringBuilder
        For Each a As String In TSReader
            ' Lines that are only whitespace are skipped as well as empty ones, so the output
            ' never contains blank lines.
            If a.Trim = "" Then
                Continue For
            End If
            SB.AppendLine(a)
        Next
        My.Computer.FileSystem.WriteAllText(Here, SB.ToString, False, Encoding.ASCII)
        SB = Nothing
    End Sub
    'End raw data file
End Class
