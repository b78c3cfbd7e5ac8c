' Event handlers of the main window that move survey data between an instrument on a serial port
' (SP) and files. Load builds General.ComSettings and fills the port combos, and each combo change
' closes SP and copies one setting onto it. Receiving is split across two threads: the receive
' button opens SP, arms ALLOW_RECEIVING and waits in frmCancel, while SP_DATA_RECEIVED collects
' lines into TSReader until the port closes. SAVE_DOWNLOADED_DATA then cleans and checks those
' lines, parses them into Points or MyFieldJob, and writes the chosen format, falling back to a
' dated raw file on failure. Sending writes one line per point of a loaded file, and conversion
' rewrites a coordinate or .txm file as separated columns.
Imports System.IO.Ports
Imports System.Text
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "EVENTS"

    ''' <summary>
    ''' Unless ForceClose is set, every close request is cancelled and handed to AskToClose. With it
    ''' set, the preview form SF is closed and the whole application is ended.
    ''' </summary>
    Private Sub frmMain_ASK_TO_CLOSE_X(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If ForceClose = False Then
            e.Cancel = True
            AskToClose()
        Else
            SF.Close()
            ' When Application.Exit raised this closing, calling it again is left out: Mono's
            ' Application.Exit would raise it once more, without end.
            If e.CloseReason <> CloseReason.ApplicationExitCall Then Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' ComSettings is created first because both the SP block and the LoadXML branch read it.
    ''' Setting SelectedItem on each combo raises its SelectedIndexChanged handler below, so SP ends
    ''' up carrying the loaded or default values.
    ''' </summary>
    Private Sub frmMain_LOAD(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        General.ComSettings = New MySerialPort()

        AddComPorts()

        With SP
            .RtsEnable = General.ComSettings.RTSEnable
            ' Mono does not implement ReceivedBytesThreshold (it throws NotImplementedException).
            If Type.GetType("Mono.Runtime") Is Nothing Then .ReceivedBytesThreshold = General.ComSettings.ReceivedBytesThreshold
            .Encoding = Encoding.ASCII
            .ReadTimeout = General.ComSettings.ReadTimeout
        End With

        ' If the settings file loads, each combo shows the saved value. Otherwise the defaults are
        ' 19200 baud, 8 data bits, no parity, one stop bit and XOnXOff, and the port stays as
        ' AddComPorts left it.
        If General.ComSettings.LoadXML(General.PortSettingsFile) Then
            cboPort.SelectedItem = General.ComSettings.PortName
            cboBaud.SelectedItem = General.ComSettings.BaudRate.ToString
            cboParity.SelectedItem = General.ComSettings.Parity.ToString
            cboStop.SelectedItem = General.ComSettings.StopBits.ToString
            cboData.SelectedItem = General.ComSettings.DataBits.ToString
            cboHand.SelectedItem = General.ComSettings.HandShake.ToString
        Else
            cboBaud.SelectedItem = "19200"
            cboParity.SelectedItem = "None"
            cboStop.SelectedItem = "One"
            cboData.SelectedItem = "8"
            cboHand.SelectedItem = "XOnXOff"
        End If

        cmbSendFileFormat.SelectedIndex = 0
        cmbInFile.SelectedIndex = 0
        cmbConvertFileFormat.SelectedIndex = 0
        ' Index 1 of the separator list is chosen; the change runs Combo_SEPERATOR_CHANGED, which
        ' sets whether txtOtherSep is enabled.
        cmbSeperator.SelectedIndex = 1
        TabPage1.Focus()

    End Sub

    Private Sub Combo_DATABITS_CHANGED(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboData.SelectedIndexChanged
        SP.DataBits = Integer.Parse(cboData.Text)
    End Sub

    Private Sub Combo_SEPERATOR_CHANGED(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSeperator.SelectedIndexChanged
        ' "Άλλο" is the free-text choice; only then can txtOtherSep be edited, and
        ' Button_CONVERT_FILE reads it only in that case.
        If cmbSeperator.Text = "Άλλο" Then
            txtOtherSep.Enabled = True
            txtOtherSep.Focus()
        Else
            txtOtherSep.Enabled = False
        End If

    End Sub

    Private Sub Combo_PORT_CHANGED(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPort.SelectedIndexChanged
        ' SerialPort refuses a PortName change while open, so the port is closed first; the next
        ' Open uses the new name.
        SP.Close()
        SP.PortName = cboPort.Text
    End Sub

    Private Sub Combo_BAUDRATE_CHANGED(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboBaud.SelectedIndexChanged
        SP.Close()
        SP.BaudRate = Integer.Parse(cboBaud.Text)
    End Sub

    Private Sub Combo_PARITY_CHANGED(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboParity.SelectedIndexChanged
        SP.Close()

        With SP
            ' The text is matched against the five Parity names; any other text leaves SP.Parity
            ' as it was.
            Dim newValue As String = cboParity.Text
            If newValue = "None" Then
                .Parity = Parity.None
            ElseIf newValue = "Odd" Then
                .Parity = Parity.Odd
            ElseIf newValue = "Even" Then
                .Parity = Parity.Even
            ElseIf newValue = "Mark" Then
                .Parity = Parity.Mark
            ElseIf newValue = "Space" Then
                .Parity = Parity.Space
            End If
        End With
    End Sub

    Private Sub Combo_STOPBITS_CHANGED(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboStop.SelectedIndexChanged
        SP.Close()

        With SP
            ' Same matching as parity, on the StopBits names; unmatched text leaves SP.StopBits
            ' unchanged.
            Dim newValue As String = cboStop.Text
            If newValue = "None" Then
                .StopBits = StopBits.None
            ElseIf newValue = "One" Then
                .StopBits = StopBits.One
            ElseIf newValue = "Two" Then
                .StopBits = StopBits.Two
            ElseIf newValue = "OnePointFive" Then
                .StopBits = StopBits.OnePointFive
            End If
        End With
    End Sub

    Private Sub Combo_HANDSHAKE_CHANGED(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboHand.SelectedIndexChanged
        SP.Close()

        With SP
            ' Only the position matters here: index 0 gives no handshake and every other index
            ' gives XOnXOff, so the first combo entry must be the no-handshake one.
            If cboHand.SelectedIndex = 0 Then
                .Handshake = Handshake.None
            Else
                .Handshake = Handshake.XOnXOff
            End If
        End With
    End Sub

    Private Sub Combo_TYPE_OF_FILE_TO_SAVE_CHANGED(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSaveFormat.SelectedIndexChanged
        ' Clearing the target name makes the user browse again, so a path picked under the
        ' previous format's filter is not written in the new format.
        txtFileNameSave.Clear()
    End Sub

    Private Sub Text_SEPERATOR_VALIDATION(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOtherSep.Validated
        ' A blank separator is turned back into a comma, so the "Άλλο" choice never yields an
        ' empty separator during conversion.
        If txtOtherSep.Text.Trim = "" Then txtOtherSep.Text = ","
    End Sub

    Private Sub Link_VISIT_BRIMEZO(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Each of these link and label handlers opens a web address through Process.Start, which
        ' uses the system's default handler.
        System.Diagnostics.Process.Start("http://www.partner-a.example")
    End Sub

    Private Sub Link_VISIT_MIMETIX(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        System.Diagnostics.Process.Start("http://www.partner-b.example")
    End Sub

    Private Sub Link_VISIT_GARRANIX(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel3.LinkClicked
        System.Diagnostics.Process.Start("http://www.partner-c.example")
    End Sub

    Private Sub Link_VISIT_SPECTRA_MAIN(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label17.Click
        System.Diagnostics.Process.Start("http://www.spectraprecision.com/")
    End Sub

    Private Sub Link_VISIT_SPECTRA_APP(ByVal sender As Object, ByVal e As System.EventArgs) Handles ApplicationTitle.Click
        System.Diagnostics.Process.Start("http://www.spectraprecision.com/")
    End Sub

    Private Sub Radio_FILE_CHECKED_CHANGED(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdFile.CheckedChanged
        ' Reading from a file supports raw measurements only, so rdRawData is forced and rdCords
        ' disabled. Setting rdRawData also runs Radio_RAWDATA_OR_CORDS_CHANGED, and this runs on
        ' unchecking as well as checking.
        cmdOpenFile.Visible = rdFile.Checked
        rdRawData.Checked = True
        rdCords.Enabled = Not rdFile.Checked
    End Sub

    Private Sub Radio_TOTALSTATION_CHECKED_CHANGED(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdTotalStation.CheckedChanged
        cmdOpenFile.Visible = rdFile.Checked
        rdCords.Enabled = Not rdFile.Checked
    End Sub

    Private Sub Radio_RAWDATA_OR_CORDS_CHANGED(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdCords.CheckedChanged, rdRawData.CheckedChanged
        ' Both radios share this handler, so a switch can raise it twice, once for each radio;
        ' both runs read rdRawData and end in the same state, with the target name cleared.
        If rdRawData.Checked Then
            SetDownloadFormatMeas()
            txtFileNameSave.Clear()
        Else
            SetDownloadFormatCords()
            txtFileNameSave.Clear()
        End If
    End Sub

    Private Sub Button_EXIT_APPLICATION(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        AskToClose()
    End Sub

    Private Sub Button_TEST_PORT(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTestPorts.Click
        lblTestPort.Visible = False
        ' The current combo values are read before reopening. On success the port is left open;
        ' later handlers close it again before their own Open.
        ReadPortSettings()

        If SP.IsOpen Then SP.Close()

        Try
            SP.Open()
            lblTestPort.ForeColor = Color.Blue
            lblTestPort.Text = "Η δοκιμή της " & cboPort.Text & " πέτυχε."
            lblTestPort.Visible = True
        Catch ex As Exception
            lblTestPort.ForeColor = Color.Red
            lblTestPort.Text = "Η δοκιμή της " & cboPort.Text & " απέτυχε. " & _
                                              "Παρακαλώ αλλάξτε τις ρυθμίσεις."
            lblTestPort.Visible = True
        End Try
    End Sub


    ''' <summary>
    ''' A target file is required first. From a file, lines are loaded and saved at once. From the
    ''' port, SP is reopened, TSReader and Counter start fresh, ALLOW_RECEIVING is armed, and
    ''' frmCancel waits modally for the first data.
    ''' </summary>
    Private Sub Button_RECEIVE_DATA_FROM_TS(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        If txtFileNameSave.Text.Trim = "" Then
            MsgBox("Δεν επιλέξατε αρχείο καταγραφής.", MsgBoxStyle.Exclamation, "Προσοχή.")
            Exit Sub
        End If

        If rdFile.Checked Then
            ' AndAlso skips ValidateFullPathName for a blank name, and the save runs only after
            ' PopulateRawMeasFromFile reports success.
            If (Not FromFileRawToConvert.Trim = "") AndAlso ValidateFullPathName(FromFileRawToConvert) Then
                If PopulateRawMeasFromFile() Then
                    If Not (TSReader Is Nothing) Then SAVE_DOWNLOADED_DATA()
                End If
            Else
                MsgBox("Επιλέξατε τη χρήση αρχείου προέλευσης," & vbCrLf & "ωστόσο δεν επιλέξατε έγκυρο όνομα αρχείου." & vbCrLf & vbCrLf & "Η διαδικασία ματαιώθηκε.", MsgBoxStyle.Critical, "Προσοχή")
                Exit Sub
            End If
        Else
            If SP.IsOpen Then SP.Close()

            Try
                SP.Open()
            Catch ex As Exception
                MsgBox("Ελέγξτε τις ρυθμίσεις σας.", MsgBoxStyle.Exclamation, "Η θύρα δεν βρέθηκε.")
                TabControl1.SelectedTab = TabPage3
                Exit Sub
            End Try

            ' The previous download's lines are dropped so a new session starts from an empty
            ' list.
            If Not (TSReader Is Nothing) Then
                TSReader.Clear()
                TSReader = Nothing
            End If

            TSReader = New List(Of String)
            Counter = 0
            lblProccess.ForeColor = Color.Blue
            lblProccess.Text = "Αναμονή για λήψη δεδομένων . . ."
            lblProccess.Visible = True
            ' This must be True before the dialog opens, because SP_DATA_RECEIVED ignores every
            ' event while it is False.
            ALLOW_RECEIVING = True

            ' Cancel means the user stopped waiting. The flag is cleared first so a late
            ' DataReceived does not start the reading loop. The input buffer is discarded twice
            ' with pauses so bytes still arriving after the first discard are dropped before
            ' closing.
            If frmCancel.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
                ALLOW_RECEIVING = False

                lblProccess.ForeColor = Color.Red
                lblProccess.Text = "Ακύρωση λήψης . . ."
                SP.DiscardInBuffer()
                Threading.Thread.Sleep(500)
                SP.DiscardInBuffer()
                Threading.Thread.Sleep(500)
                SP.Close()
                btnStopReceiving.Visible = False
                lblProccess.Visible = False

                ' Lines already collected before the cancel can still be saved if the user
                ' confirms.
                If Not (TSReader Is Nothing) Then
                    If TSReader.Count > 0 Then
                        If MsgBox("Αποθήκευση των " & TSReader.Count & " στοιχείων;", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Διακοπή λήψης") = MsgBoxResult.Yes Then
                            SAVE_DOWNLOADED_DATA()
                        End If
                    End If
                End If
            End If

            ' This is reached on any dialog result. If the dialog closed because data arrived,
            ' reading continues in SP_DATA_RECEIVED until btnStopReceiving closes the port and
            ' saves.
            ALLOW_RECEIVING = False
        End If
    End Sub

    ''' <summary>
    ''' Shared by the file path, the stop button and the cancel prompt. It checks and cleans
    ''' TSReader, parses it by the chosen radio, and writes the format named in cmbSaveFormat. Any
    ''' failure writes the raw lines to AppPath "Temp_" plus the date, and ends.
    ''' </summary>
    Private Sub SAVE_DOWNLOADED_DATA()
        If TSReader Is Nothing Then Exit Sub

        If TSReader.Count = 0 Then Exit Sub

        Dim strDate As String
        ' The short date has "/" replaced by "-" because "/" cannot appear in a file name.
        strDate = Now.ToShortDateString.Replace("/", "-")
        Dim Validated As Boolean

        ' Raw-data mode expects measurement lines; otherwise coordinate lines. CheckDataValidity
        ' also rewrites TSReader, and the parsers below read it.
        If rdRawData.Checked Then
            Validated = CheckDataValidity(MustBeCords:=False)
        Else
            Validated = CheckDataValidity(MustBeCords:=True)
        End If

        If Not Validated Then
            MsgBox("Τα δεδομένα που λάβατε από το όργανο," & vbCrLf & _
                     "δεν είναι της μορφής του αρχείου που επιλέξατε." & vbCrLf & vbCrLf & _
                     "Η αποθήκευση δεν θα πραγματοποιηθεί. Τα δεδομένα θα αποθηκευτούν στη θέση:" & vbCrLf & _
                     General.AppPath & "Temp_" & strDate & ".txt", MsgBoxStyle.Critical, "Προειδοποίηση")
            SaveRaw(General.AppPath & "Temp_" & strDate & ".txt")
            Exit Sub
        End If

        If rdCords.Checked Then
            Call PARSE_CORDS()

            'αποθήκευση
            Select Case cmbSaveFormat.Text
                Case "Αρχεία κειμένου (Code,X,Y,H)"
                    If Points.SaveSeq(txtFileNameSave.Text) Then
                        'ΟΚ
                    Else
                        MsgBox("Προέκυψε αναπάντεχο σφάλμα κατά την προσπάθεια" & vbCrLf & _
                               "αποθήκευσης των δεδομένων σας." & vbCrLf & vbCrLf & _
                               "Η αποθήκευση δεν θα πραγματοποιηθεί. Τα δεδομένα θα αποθηκευτούν στη θέση:" & vbCrLf & _
                               General.AppPath & "Temp_" & strDate & ".txt", MsgBoxStyle.Critical, "Προειδοποίηση")
                        SaveRaw(General.AppPath & "Temp_" & strDate & ".txt")
                        Exit Sub
                    End If
                Case "Dxf"
                    Try
                        ' Using disposes the DXFmaker even if Write throws; the Catch then takes
                        ' the same raw-file fallback as the other formats.
                        Using moDxf As New DXFmaker(txtFileNameSave.Text)
                            moDxf.OpenWrite()
                            moDxf.Write(Points)
                            moDxf.Close()
                        End Using
                    Catch ex As Exception
                        MsgBox("Προέκυψε αναπάντεχο σφάλμα κατά την προσπάθεια" & vbCrLf & _
                               "αποθήκευσης των δεδομένων σας." & vbCrLf & vbCrLf & _
                               "Η αποθήκευση δεν θα πραγματοποιηθεί. Τα δεδομένα θα αποθηκευτούν στη θέση:" & vbCrLf & _
                               General.AppPath & "Temp_" & strDate & ".txt", MsgBoxStyle.Critical, "Προειδοποίηση")
                        SaveRaw(General.AppPath & "Temp_" & strDate & ".txt")
                        Exit Sub
                    End Try
                Case "Xml"
                    If Points.SaveXML(txtFileNameSave.Text) Then
                        'ΟΚ
                    Else
                        MsgBox("Προέκυψε αναπάντεχο σφάλμα κατά την προσπάθεια" & vbCrLf & _
                               "αποθήκευσης των δεδομένων σας." & vbCrLf & vbCrLf & _
                               "Η αποθήκευση δεν θα πραγματοποιηθεί. Τα δεδομένα θα αποθηκευτούν στη θέση:" & vbCrLf & _
                               General.AppPath & "Temp_" & strDate & ".txt", MsgBoxStyle.Critical, "Προειδοποίηση")
                        SaveRaw(General.AppPath & "Temp_" & strDate & ".txt")
                        Exit Sub
                    End If
            End Select
        Else
            ' The three save functions below take no arguments, so they work from the form's state
            ' after this parse.
            Call PARSE_MEASUREMENTS()

            'Αποθήκευση
            Select Case cmbSaveFormat.Text
                Case "Raw Data"
                    If SaveNikonRawDataFormat() Then
                        'ΟΚ
                    Else
                        MsgBox("Προέκυψε αναπάντεχο σφάλμα κατά την προσπάθεια" & vbCrLf & _
                               "αποθήκευσης των δεδομένων σας." & vbCrLf & vbCrLf & _
                               "Η αποθήκευση δεν θα πραγματοποιηθεί. Τα δεδομένα θα αποθηκευτούν στη θέση:" & vbCrLf & _
                               General.AppPath & "Temp_" & strDate & ".txt", MsgBoxStyle.Critical, "Προειδοποίηση")
                        SaveRaw(General.AppPath & "Temp_" & strDate & ".txt")
                        Exit Sub
                    End If

                Case "ΕΞΑΡΤΗΣΗ 4 format"
                    If SaveAsXRTC4Format() Then
                        'ΟΚ
                    Else
                        MsgBox("Προέκυψε αναπάντεχο σφάλμα κατά την προσπάθεια" & vbCrLf & _
                               "αποθήκευσης των δεδομένων σας." & vbCrLf & vbCrLf & _
                               "Η αποθήκευση δεν θα πραγματοποιηθεί. Τα δεδομένα θα αποθηκευτούν στη θέση:" & vbCrLf & _
                               General.AppPath & "Temp_" & strDate & ".txt", MsgBoxStyle.Critical, "Προειδοποίηση")
                        SaveRaw(General.AppPath & "Temp_" & strDate & ".txt")
                        Exit Sub
                    End If

                Case "Raw Data Xml"
                    If SaveMeasurementsAsXML() Then
                        'ΟΚ
                    Else
                        MsgBox("Προέκυψε αναπάντεχο σφάλμα κατά την προσπάθεια" & vbCrLf & _
                               "αποθήκευσης των δεδομένων σας." & vbCrLf & vbCrLf & _
                               "Η αποθήκευση δεν θα πραγματοποιηθεί. Τα δεδομένα θα αποθηκευτούν στη θέση:" & vbCrLf & _
                               General.AppPath & "Temp_" & strDate & ".txt", MsgBoxStyle.Critical, "Προειδοποίηση")
                        SaveRaw(General.AppPath & "Temp_" & strDate & ".txt")
                        Exit Sub
                    End If
            End Select
        End If

        'Προβολή?
        If MsgBox("Η αποθήκευση του αρχείου ολοκληρώθηκε" & vbCrLf & _
                "Προβολή;", MsgBoxStyle.Information Or MsgBoxStyle.YesNo, "Επιτυχής εκτέλεση") = MsgBoxResult.Yes Then

            ' Process.Start on the file opens it with the application associated with its
            ' extension. If there is none, the user is offered a plain text editor.
            Try
                System.Diagnostics.Process.Start(txtFileNameSave.Text)
            Catch ex As Exception
                If MsgBox("Δεν βρέθηκε εφαρμογή που να μπορεί να προβάλλει το αρχείο." & vbCrLf & _
                          "Άνοιγμα με το Notepad;", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "Αδύνατη η προβολή του αρχείου") = MsgBoxResult.Yes Then
                    If cmbSaveFormat.Text <> "ΕΞΑΡΤΗΣΗ 4 format" Then
                        System.Diagnostics.Process.Start("Notepad.Exe", txtFileNameSave.Text)
                    Else
                        ' For this format the chosen name is not opened; two files derived from it
                        ' are. For "C:\d\job.txm" these are "C:\d\job_Stations.txm" and
                        ' "C:\d\job_Points.txm".
                        Dim xrtFolder As String = Path.GetDirectoryName(txtFileNameSave.Text)
                        Dim xrtName As String = Path.GetFileNameWithoutExtension(txtFileNameSave.Text)
                        Dim ST_file As String = xrtFolder & "\" & xrtName & "_Stations.txm"
                        Dim PN_file As String = xrtFolder & "\" & xrtName & "_Points.txm"

                        System.Diagnostics.Process.Start("Notepad.Exe", ST_file)
                        System.Diagnostics.Process.Start("Notepad.Exe", PN_file)


                    End If
                End If
            End Try
        Else
            Exit Sub
        End If

    End Sub

    Private Sub Button_SELECT_FILE_TO_SAVE_FROM_TOTALSTATION(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        ' The dialog's filter follows the save format, so the proposed extension matches what
        ' SAVE_DOWNLOADED_DATA will write.
        Select Case cmbSaveFormat.Text
            Case "Αρχεία κειμένου (Code,X,Y,H)"
                SFD.Filter = "Αρχεία συντεταγμένων (*.seq,*.txt) |*.seq;*.txt|Όλα τα αρχεία (*.*) |*.*"
            Case "Dxf"
                SFD.Filter = "Αρχεία σχεδίου (*.dxf) |*.dxf"
            Case "Xml"
                SFD.Filter = "Αρχεία xml (*.xml) |*.xml"
            Case "Raw Data"
                SFD.Filter = "Αρχεία Raw Data (*.dat;*.nik) |*.dat;*.nik"
            Case "ΕΞΑΡΤΗΣΗ 4 format"
                SFD.Filter = "Αρχεία μετρήσεων ΕΞΑΡΤΗΣΗ 4 (*.txm) |*.txm"
            Case "Raw Data Xml"
                SFD.Filter = "Αρχεία xml (*.xml) |*.xml"
        End Select

        SFD.Title = "Επιλογή αρχείου αποθήκευσης"
        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtFileNameSave.Text = SFD.FileName
        End If
    End Sub

    Private Sub Button_FROM_FILE_RAWDATA_TO_CONVERT(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOpenFile.Click
        OFD.Filter = "Αρχεία Raw Data (*.dat;*.nik) |*.dat;*.nik"
        OFD.Title = "Επιλογή αρχείου αποθήκευσης"
        If OFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The path is kept only in FromFileRawToConvert, which the receive handler checks
            ' before reading the file.
            FromFileRawToConvert = OFD.FileName
        End If
    End Sub

    Private Sub Button_STOP_RECEIVING_DATA_FROM_TS(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStopReceiving.Click
        lblProccess.Text = "Ακύρωση λήψης . . ."
        ' Closing SP makes the waiting ReadLine in SP_DATA_RECEIVED fail, which ends its loop. The
        ' pause gives that loop time to stop before SAVE_DOWNLOADED_DATA reads TSReader.
        SP.Close()
        Button1.Enabled = True
        Threading.Thread.Sleep(500)
        lblProccess.Visible = False

        SAVE_DOWNLOADED_DATA()
    End Sub

    Private Sub Button_SAVE_COMPORT_SETTINGS(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button9.Click

        ' The combo values are copied into ComSettings, applied to the closed port, and written to
        ' PortSettingsFile. If writing fails, Label8 is not updated.
        SP.Close()
        ReadPortSettings2ComSettings()

        SP.Close()

        ApplyPortSettings()

        If General.ComSettings.SaveXML(General.PortSettingsFile) = False Then
            MsgBox("Οι ρυθμίσεις δεν μπόρεσαν να αποθηκευτούν." & vbCrLf & "Πιθανώς να μην έχετε τα απαραίτητα δικαιώματα πρόσβασης σ'αυτόν τον Η/Υ.", MsgBoxStyle.Critical, "Αποτυχία αποθήκευσης")
            Exit Sub
        End If

        Label8.Text = "Οι ρυθμίσεις σας αποθηκεύτηκαν με επιτυχία."
        Label8.Visible = True

    End Sub

    Private Sub Button_BROWSE_FILE_TO_SEND(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowseFile2Send.Click

        OFD.Filter = "Αρχεία συντεταγμένων (*.seq,*.txt) |*.seq;*.txt|Όλα τα αρχεία (*.*) |*.*"
        OFD.Title = "Επιλογή αρχείου συντεταγμένων"
        If OFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtFileName2Send.Text = OFD.FileName
            ' The preview button appears only once a file name has been chosen.
            ButtonPreviewFile.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' SerialPort raises this on a worker thread, so the controls are reached through Invoke. Only
    ''' a download that waits in frmCancel is read: the dialog closes and the instrument's lines go
    ''' into TSReader until the port is closed; the ReadTimeout lets the loop see that.
    ''' </summary>
    Private Sub SP_DATA_RECEIVED(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs) Handles SP.DataReceived
        If Not ALLOW_RECEIVING Then Exit Sub
        ' Cleared at once, so the events that follow leave the reading to this one.
        ALLOW_RECEIVING = False
        ' Invoke runs on the UI thread and waits for it, so the dialog is closed, the stop button
        ' shown and the receive button disabled before reading starts.
        Me.Invoke(New MethodInvoker(AddressOf CloseTheForm))
        Me.Invoke(New Action(Of Control, Boolean)(AddressOf ControlTurnVisibility), btnStopReceiving, True)
        Me.Invoke(New Action(Of Control, Boolean)(AddressOf ControlTurnEnabled), Button1, False)

        Dim line As String
        While SP.IsOpen
            Try
                ' ReadLine waits for the port's NewLine, and TrimEnd drops the CR of CRLF endings.
                ' "P1,100.0,200.0,10.0" followed by CR LF is stored as "P1,100.0,200.0,10.0". A
                ' timeout only loops back to recheck IsOpen.
                line = SP.ReadLine().TrimEnd(ControlChars.Cr)
            Catch ex As TimeoutException
                Continue While
            Catch ex As Exception
                ' The port was closed by btnStopReceiving.
                Exit While
            End Try
            ' Blank lines are neither stored nor counted, so Counter stays equal to
            ' TSReader.Count.
            If line.Trim = "" Then Continue While
            TSReader.Add(line)
            Counter += 1
            Me.Invoke(New Action(Of Control, String)(AddressOf UpdateCounter), lblProccess, "Ελήφθησαν " & Counter & " γραμμές . . .")
        End While
    End Sub

    Private Sub Button_SEND_FILE_TO_TS(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Both this check and the loop below use Points after LoadAndValidatePointFile, so an
        ' empty result stops before the port is opened.
        If Not LoadAndValidatePointFile(txtFileName2Send.Text) OrElse Points.Count = 0 Then
            MsgBox("Το αρχείο δεν είναι έγκυρο αρχείο συντεταγμένων (Code,X,Y,H)." & vbCrLf & "Δεν στάλθηκαν δεδομένα.", MsgBoxStyle.Exclamation, "Προσοχή.")
            Exit Sub
        End If

        ReadPortSettings()
        If SP.IsOpen Then SP.Close()
        Try
            SP.Open()
        Catch ex As Exception
            MsgBox("Ελέγξτε τις ρυθμίσεις σας.", MsgBoxStyle.Exclamation, "Η θύρα δεν βρέθηκε.")
            TabControl1.SelectedTab = TabPage3
            Exit Sub
        End Try

        STOPSENDINGPRESSED = False
        Button4.Enabled = False
        btnStopSendingData.Visible = True
        ' The bar counts points: with 40 points, after 10 writes it shows 10 of 40 and the label
        ' reads 10 of 40.
        PbarSend.Maximum = Points.Count
        PbarSend.Value = 0
        Dim sent As Integer = 0
        ' One "Code,X,Y,H" line a point. DoEvents keeps the window answering, so that
        ' btnStopSendingData can stop the sending after the current point.
        For Each p As Cord In Points
            If STOPSENDINGPRESSED Then Exit For
            SP.Write(p.ToString & vbCrLf)
            sent += 1
            PbarSend.Value = sent
            LBLSENDINFO.Text = "Στάλθηκαν " & sent & " από " & Points.Count & " σημεία."
            Application.DoEvents()
        Next
        ' The port is closed whether the loop finished or was stopped. sent reports how many lines
        ' were written.
        SP.Close()
        btnStopSendingData.Visible = False
        Button4.Enabled = True
        MsgBox("Στάλθηκαν " & sent & " σημεία στο όργανο.", MsgBoxStyle.Information, "Αποστολή δεδομένων")
    End Sub

    Private Sub Button_STOP_SENDING_DATA(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStopSendingData.Click
        ' Only the flag is set. The send loop sees it at the start of its next point, after
        ' DoEvents has let this click run.
        STOPSENDINGPRESSED = True
    End Sub

    Private Sub Button_PREVIEW_FILE_TO_SEND(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPreviewFile.Click
        If Not LoadAndValidatePointFile(txtFileName2Send.Text) Then
            MsgBox("Το αρχείο δεν είναι έγκυρο αρχείο συντεταγμένων (Code,X,Y,H).", MsgBoxStyle.Exclamation, "Προσοχή.")
            Exit Sub
        End If
        ' The preview shows each point's ToString, the same text the send loop writes, without the
        ' CRLF.
        SF.txtPreview.Lines = Points.ConvertAll(Function(p) p.ToString).ToArray
        SF.Show()
    End Sub

    Private Sub Button_BROWSE_CONVERT_SOURCE(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse4Source.Click
        ' Index 0 means a coordinate file and any other index a .txm measurement file;
        ' Button_CONVERT_FILE makes the same choice by the same index.
        If cmbConvertFileFormat.SelectedIndex = 0 Then
            OFD.Filter = "Αρχεία συντεταγμένων (*.seq,*.txt) |*.seq;*.txt|Όλα τα αρχεία (*.*) |*.*"
        Else
            OFD.Filter = "Αρχεία μετρήσεων ΕΞΑΡΤΗΣΗ 4 (*.txm) |*.txm|Όλα τα αρχεία (*.*) |*.*"
        End If
        OFD.Title = "Επιλογή αρχείου προέλευσης"
        If OFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtConvertSourceFile.Text = OFD.FileName
        End If
    End Sub

    Private Sub Button_BROWSE_CONVERT_TARGET(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse4Target.Click
        SFD.Filter = "Αρχεία κειμένου (*.txt) |*.txt|Όλα τα αρχεία (*.*) |*.*"
        SFD.Title = "Επιλογή αρχείου εξόδου"
        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtConvertOutputFile.Text = SFD.FileName
        End If
    End Sub

    ''' <summary>
    ''' Reads the source with the reader of the chosen format and writes the same records one a
    ''' line with the chosen separator: coordinates as Code, X, Y, H; measurements in the .txm
    ''' column order.
    ''' </summary>
    Private Sub Button_CONVERT_FILE(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button10.Click
        ' Only the output path is validated here. A source that the readers return as Nothing is
        ' turned into a FileNotFoundException and reported by the Catch below.
        If Not ValidateFullPathName(txtConvertOutputFile.Text) Then
            MsgBox("Αδύνατη η αποθήκευση στη διαδρομή " & vbNewLine & txtConvertOutputFile.Text, MsgBoxStyle.Critical, "Χωρίς πρόσβαση")
            Exit Sub
        End If
        Dim sep As String
        ' "Κενό" becomes a space and "Tab" a tab character, "Άλλο" takes txtOtherSep, and any
        ' other entry is used literally, such as "," or ";".
        Select Case cmbSeperator.Text
            Case "Κενό" : sep = " "
            Case "Tab" : sep = vbTab
            Case "Άλλο" : sep = txtOtherSep.Text
            Case Else : sep = cmbSeperator.Text
        End Select
        ' Invariant culture always gives a dot as the decimal mark, so 1234.5 is written as
        ' "1234.5" and not "1234,5", which would clash with a comma separator.
        Dim n = Function(v As Double) v.ToString(Globalization.CultureInfo.InvariantCulture)

        Dim rows As New List(Of String)
        Try
            If cmbConvertFileFormat.SelectedIndex = 0 Then
                Dim pts As List(Of SCords) = Read.CordsFromSEQ(txtConvertSourceFile.Text)
                If pts Is Nothing Then Throw New FileNotFoundException("Το αρχείο δεν βρέθηκε.")
                For Each p As SCords In pts
                    ' With "," as the separator, code P1 at 100.5, 200.25, 10 becomes
                    ' "P1,100.5,200.25,10".
                    rows.Add(String.Join(sep, p.Code, n(p.X), n(p.Y), n(p.Z)))
                Next
            Else
                Dim setups As List(Of InstrumentSetup) = Read.MeasurementsFromXRTCRaw(txtConvertSourceFile.Text)
                If setups Is Nothing Then Throw New FileNotFoundException("Το αρχείο δεν βρέθηκε.")
                For Each s As InstrumentSetup In setups
                    For Each m As Measurement In s.Measurements
                        ' One row is written per measurement. The setup's station code,
                        ' orientation code and instrument height are repeated on every row of that
                        ' setup.
                        rows.Add(String.Join(sep, m.Code, s.NeededStationCode, s.NeededOrientationCode, n(m.TargetHeight), n(m.HorizontalReading), n(m.VerticalAngle), n(m.SlopeDistance), n(s.InstrumentHeight)))
                    Next
                Next
            End If
        Catch ex As Exception
            MsgBox("Η μετατροπή δεν πραγματοποιήθηκε:" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Μη έγκυρο αρχείο")
            Exit Sub
        End Try

        ' All rows are built before writing, so a failed read leaves the output file untouched.
        ' The file is then overwritten in ASCII, where characters outside ASCII become "?".
        pbConvert.Maximum = rows.Count
        pbConvert.Value = 0
        Dim SB As New Text.StringBuilder
        For Each r As String In rows
            SB.AppendLine(r)
            pbConvert.Value += 1
        Next
        My.Computer.FileSystem.WriteAllText(txtConvertOutputFile.Text, SB.ToString, False, Encoding.ASCII)
        MsgBox("Μετατράπηκαν " & rows.Count & " εγγραφές.", MsgBoxStyle.Information, "Επιτυχής εκτέλεση")
    End Sub

#End Region

#Region "PRIVATE METHODS"

    ''' <summary>
    ''' Every line of TSReader loses one leading control character (other than LF), and TSReader is
    ''' replaced by the cleaned list. Only the first line is tested: coordinates need at least 3
    ''' comma fields and measurements at most 3. "P1,100,200,10" has 4 fields and so passes only as
    ''' coordinates; "CO,job" passes only as measurements.
    ''' </summary>
    Private Function CheckDataValidity(MustBeCords As Boolean) As Boolean
        If TSReader Is Nothing Then Return False

        If TSReader.Count = 0 Then Return False

        Dim i As Integer
        Dim BufferCh As String = String.Empty
        Dim CleanedLines As New List(Of String)
        Dim CleanedLine As String
        Dim strSplit As String()

        For i = 0 To TSReader.Count - 1
            BufferCh = TSReader(i)
            ' Just the first character is removed, so a line starting with two control characters
            ' keeps the second.
            If Char.IsControl(BufferCh(0)) Then
                If BufferCh(0) <> vbLf Then
                    BufferCh = BufferCh.Substring(1)
                End If
            End If
            CleanedLines.Add(BufferCh)
        Next

        ' TSReader is rebuilt here, so callers and the parsers after a successful check see the
        ' cleaned lines.
        TSReader = Nothing
        TSReader = New List(Of String)
        For Each CleanedLine In CleanedLines
            TSReader.Add(CleanedLine)
        Next
        CleanedLines = Nothing

        If MustBeCords Then
            strSplit = TSReader(0).Split(",")
            If strSplit.Count < 3 Then Return False
        Else
            strSplit = TSReader(0).Split(",")
            If strSplit.Count > 3 Then Return False
        End If

        Return True
    End Function

#End Region

#Region "Private Members"

#End Region

#Region "Private parsers, writers"

    Private Sub PARSE_MEASUREMENTS()
        ' The whole of TSReader is converted in one call, replacing any earlier MyFieldJob.
        MyFieldJob = New NikonRawFormat2().Convert(TSReader)
    End Sub

    Private Sub PARSE_CORDS()
        ' Points is replaced, and each line becomes one Cord through its constructor, in the order
        ' received.
        Points = Nothing
        Points = New CordList
        For Each str As String In TSReader
            Points.Add(New Cord(str))
        Next
    End Sub

#End Region

#Region "Designer Controls"
    ''' <summary>
    ''' The combos are declared WithEvents because the Handles clauses on their handlers above
    ''' require it.
    ''' </summary>
    Private WithEvents cboHand As System.Windows.Forms.ComboBox
    Private WithEvents cboData As System.Windows.Forms.ComboBox
    Private WithEvents cboStop As System.Windows.Forms.ComboBox
    Private WithEvents cboParity As System.Windows.Forms.ComboBox
    Private WithEvents cboBaud As System.Windows.Forms.ComboBox
    Private WithEvents cboPort As System.Windows.Forms.ComboBox
#End Region

End Class
