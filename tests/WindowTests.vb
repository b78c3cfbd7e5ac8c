Imports System.Windows.Forms

''' <summary>
''' The window's jobs, run through frmMain as a user runs them.
''' </summary>
Public Class WindowTests

    <Fact>
    Public Sub WindowOpensWithItsTabsAndTheDefaultPortSettings()
        ' Deleting the settings file makes the window open with its built-in port defaults.
        File.Delete(General.PortSettingsFile)
        Using w As New WindowDriver
            Assert.Equal("Spectra Focus Manager", w.Form.Text)
            Assert.Equal(6, w.Form.TabControl1.TabPages.Count)
            Assert.Same(w.Form.TabPage1, w.Form.TabControl1.SelectedTab)
            Assert.Equal({"19200", "None", "One", "8", "XOnXOff"},
                         {"cboBaud", "cboParity", "cboStop", "cboData", "cboHand"}.Select(Function(n) w.Control(Of ComboBox)(n).Text))
            ' The port list holds 17 entries, whether or not those ports exist.
            Assert.Equal(17, w.Control(Of ComboBox)("cboPort").Items.Count)
            Assert.StartsWith("Προτεινόμενες θύρες:", w.Form.lblTestPort.Text)
            Assert.Equal({"Raw Data", "ΕΞΑΡΤΗΣΗ 4 format", "Raw Data Xml"}, w.Form.cmbSaveFormat.Items.Cast(Of String))
            Assert.Equal("Raw Data", w.Form.cmbSaveFormat.Text)
            ' The separator defaults to its second entry, and txtOtherSep stays off until "Άλλο"
            ' is picked.
            Assert.Equal({0, 0, 0, 1}, {w.Form.cmbInFile.SelectedIndex, w.Form.cmbSendFileFormat.SelectedIndex,
                                        w.Form.cmbConvertFileFormat.SelectedIndex, w.Form.cmbSeperator.SelectedIndex})
            Assert.False(w.Form.txtOtherSep.Enabled)

            ' Choosing coordinates swaps the save formats for text, Dxf and Xml.
            w.Form.rdCords.Checked = True
            Assert.Equal({"Αρχεία κειμένου (Code,X,Y,H)", "Dxf", "Xml"}, w.Form.cmbSaveFormat.Items.Cast(Of String))
            ' Reading from a file forces raw data, disables the coordinates choice and shows the
            ' open-file button.
            w.Form.rdFile.Checked = True
            Assert.True(w.Form.rdRawData.Checked)
            Assert.False(w.Form.rdCords.Enabled)
            Assert.True(w.Form.cmdOpenFile.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub PortIsTestedAndItsSettingsAreSavedAndRestored()
        ' The finally deletes the settings file written here, so that later tests again start from
        ' the defaults.
        Try
            ' Instrument makes COM1 available in its scratch folder and makes that folder the
            ' working directory. It is created before the window, so the window can find the port.
            Using instrument As New Instrument, w As New WindowDriver
                w.Form.TabControl1.SelectedTab = w.Form.TabPage3
                ' No COM5 exists, so the test reports failure.
                w.Control(Of ComboBox)("cboPort").SelectedItem = "COM5"
                w.Form.cmdTestPorts.PerformClick()
                Assert.Contains("απέτυχε", w.Form.lblTestPort.Text)

                w.Control(Of ComboBox)("cboPort").SelectedItem = "COM1"
                w.Control(Of ComboBox)("cboBaud").SelectedItem = "9600"
                w.Control(Of ComboBox)("cboParity").SelectedItem = "Even"
                w.Control(Of ComboBox)("cboHand").SelectedItem = "None"
                w.Form.cmdTestPorts.PerformClick()
                Assert.Equal("Η δοκιμή της COM1 πέτυχε.", w.Form.lblTestPort.Text)

                ' Saving the settings shows Label8 and opens no message box.
                w.Form.Button9.PerformClick()
                Assert.True(w.Form.Label8.Visible)
                Assert.Empty(w.Messages)
            End Using
            ' A fresh window must read back the saved values. Stop bits and data bits were never
            ' changed and keep their defaults.
            Using w As New WindowDriver
                Assert.Equal({"COM1", "9600", "Even", "One", "8", "None"},
                             {"cboPort", "cboBaud", "cboParity", "cboStop", "cboData", "cboHand"}.Select(Function(n) w.Control(Of ComboBox)(n).Text))
                ' The restored baud rate reaches the serial port itself, not only the combo box.
                Assert.Equal(9600, w.Form.SP.BaudRate)
            End Using
        Finally
            File.Delete(General.PortSettingsFile)
        End Try
    End Sub

    Private Shared Function TempFile() As String
        ' Slashes are replaced because a short date may contain them, and they are not allowed in
        ' a file name.
        Return General.AppPath & "Temp_" & Now.ToShortDateString.Replace("/", "-") & ".txt"
    End Function

    Private Shared Sub UseInstrumentPort(ByVal w As WindowDriver)
        w.Control(Of ComboBox)("cboPort").SelectedItem = "COM1"
        ' With the total station chosen, Button1 reads from the port rather than from a file.
        w.Form.rdTotalStation.Checked = True
    End Sub

    <Fact>
    Public Sub MeasurementsDownloadedFromTheInstrumentAreSavedAsRawDataAndTxm()
        Dim folder As String = NewFolder()
        Using instrument As New Instrument, w As New WindowDriver
            UseInstrumentPort(w)
            w.Form.cmbSaveFormat.SelectedItem = "Raw Data"
            w.Form.txtFileNameSave.Text = Path.Combine(folder, "job.raw")
            ' The file is sent over the virtual line, and the lines the window counts are saved
            ' when receiving stops.
            w.DownloadFromInstrument(instrument, Data("survey.raw"))
            Assert.Equal(File.ReadAllLines(Data("survey.raw")), File.ReadAllLines(Path.Combine(folder, "job.raw")))
            ' Button1 is enabled again once receiving has ended.
            Assert.True(w.Form.Button1.Enabled)

            w.Form.cmbSaveFormat.SelectedItem = "ΕΞΑΡΤΗΣΗ 4 format"
            w.Form.txtFileNameSave.Text = Path.Combine(folder, "job.txm")
            ' The same data is downloaded a second time and saved in the txm format, which writes
            ' the two split files.
            w.DownloadFromInstrument(instrument, Data("survey.raw"))
            Assert.Equal(2, File.ReadAllLines(Path.Combine(folder, "job_Stations.txm")).Length)
            Assert.Equal("4, B, A, 1.5000, 100.00000, 100.00000, 20.0000, 1.6000", File.ReadAllLines(Path.Combine(folder, "job_Points.txm")).Last)
            ' Each of the two downloads ends with one success message.
            Assert.Equal(2, w.Messages.Where(Function(m) m.StartsWith("Επιτυχής εκτέλεση")).Count)
        End Using
    End Sub

    <Fact>
    Public Sub CoordinatesDownloadedFromTheInstrumentAreSavedAsCodeXYHText()
        Dim file As String = Path.Combine(NewFolder(), "points.txt")
        Using instrument As New Instrument, w As New WindowDriver
            UseInstrumentPort(w)
            w.Form.rdCords.Checked = True
            w.Form.txtFileNameSave.Text = file
            ' The incoming coordinates are written out unchanged, in Code,X,Y,H order.
            w.DownloadFromInstrument(instrument, Data("points.seq"))
            Assert.Equal({"S1,1000,1000,100", "1,1050,1000,100", "2,1049.497,950.503,99.8"}, IO.File.ReadAllLines(file))
        End Using
    End Sub

    <Fact>
    Public Sub DataOfTheWrongKindGoesToTheTempFile()
        File.Delete(TempFile)
        Dim target As String = Path.Combine(NewFolder(), "points.txt")
        Try
            Using instrument As New Instrument, w As New WindowDriver
                UseInstrumentPort(w)
                w.Form.rdCords.Checked = True
                w.Form.txtFileNameSave.Text = target
                ' Raw measurements arrive while coordinates are expected.
                w.DownloadFromInstrument(instrument, Data("survey.raw"))
                ' The only message box shown is the warning.
                Assert.StartsWith("Προειδοποίηση", w.Messages.Single)
                Assert.False(IO.File.Exists(target))
                Assert.Equal(IO.File.ReadAllLines(Data("survey.raw")), IO.File.ReadAllLines(TempFile))
            End Using
        Finally
            ' The temp file sits in the program's folder and is dated, so it is removed even when
            ' the test fails.
            IO.File.Delete(TempFile)
        End Try
    End Sub

    <Fact>
    Public Sub CancellingTheWaitClosesThePortAndSavesNothing()
        Dim file As String = Path.Combine(NewFolder(), "job.raw")
        Using instrument As New Instrument, w As New WindowDriver
            UseInstrumentPort(w)
            w.Form.txtFileNameSave.Text = file
            ' The queued call runs only once Button1's handler lets window messages through. It
            ' then waits, pumping, for the waiting dialog and presses its stop button.
            w.Form.BeginInvoke(New MethodInvoker(Sub()
                                                     WaitFor(Function() Application.OpenForms.OfType(Of frmCancel).Any(Function(d) d.Visible), "the waiting dialog", pump:=True)
                                                     Application.OpenForms.OfType(Of frmCancel).Single.btnStopReceiving.PerformClick()
                                                 End Sub))
            w.Form.Button1.PerformClick()
            ' After the cancel, the port is closed, receiving is no longer allowed, the progress
            ' label is hidden and no file is written.
            Assert.False(w.Form.SP.IsOpen)
            Assert.False(General.ALLOW_RECEIVING)
            Assert.False(w.Form.lblProccess.Visible)
            Assert.False(IO.File.Exists(file))
        End Using
    End Sub

    <Fact>
    Public Sub APortThatFailsSendsTheUserToTheSettingsTab()
        Using w As New WindowDriver
            ' No Instrument is created here, so the port cannot be found.
            w.Control(Of ComboBox)("cboPort").SelectedItem = "COM5"
            w.Form.txtFileNameSave.Text = Path.Combine(NewFolder(), "job.raw")
            w.Form.Button1.PerformClick()
            Assert.Same(w.Form.TabPage3, w.Form.TabControl1.SelectedTab)

            w.Form.TabControl1.SelectedTab = w.Form.TabPage2
            ' Sending fails the same way and also moves the user to the settings tab.
            w.Form.txtFileName2Send.Text = Data("points.seq")
            w.Form.Button4.PerformClick()
            Assert.Same(w.Form.TabPage3, w.Form.TabControl1.SelectedTab)
            ' One "port not found" message is shown per attempt, once for receiving and once for
            ' sending.
            Assert.Equal(2, w.Messages.Where(Function(m) m.StartsWith("Η θύρα δεν βρέθηκε.")).Count)
        End Using
    End Sub

    <Fact>
    Public Sub RawDataFileIsConvertedIntoEachMeasurementFormat()
        Dim folder As String = NewFolder()
        Using w As New WindowDriver
            w.Form.rdFile.Checked = True
            ' Setting the private field supplies the source file without going through a file
            ' dialog.
            w.SetField("FromFileRawToConvert", Data("survey.raw"))

            w.Form.cmbSaveFormat.SelectedItem = "Raw Data"
            w.Form.txtFileNameSave.Text = Path.Combine(folder, "job.raw")
            w.Form.Button1.PerformClick()
            Assert.Equal(File.ReadAllLines(Data("survey.raw")), File.ReadAllLines(Path.Combine(folder, "job.raw")))

            w.Form.cmbSaveFormat.SelectedItem = "ΕΞΑΡΤΗΣΗ 4 format"
            w.Form.txtFileNameSave.Text = Path.Combine(folder, "job.txm")
            w.Form.Button1.PerformClick()
            Assert.Equal(4, File.ReadAllLines(Path.Combine(folder, "job_Points.txm")).Length)
            ' A folder that does not exist brings the warning, and the data goes to the temp file,
            ' which is deleted right after.
            w.Form.txtFileNameSave.Text = Path.Combine(folder, "missing", "job.txm")
            w.Form.Button1.PerformClick()
            Assert.StartsWith("Προειδοποίηση", w.Messages.Last)
            File.Delete(TempFile)

            w.Form.cmbSaveFormat.SelectedItem = "Raw Data Xml"
            w.Form.txtFileNameSave.Text = Path.Combine(folder, "job.xml")
            w.Form.Button1.PerformClick()
            Dim job As New FieldJob
            job.LoadFromXML(Path.Combine(folder, "job.xml"))
            ' The Xml holds both setups with their stations and the two known points.
            Assert.Equal({"A", "B"}, job.Setups.Select(Function(s) s.Station.Code))
            Assert.Equal(2, job.KnownPointsCount)

            ' Raw, txm and Xml each gave one success. The failed txm save gave only the warning.
            Assert.Equal(3, w.Messages.Where(Function(m) m.StartsWith("Επιτυχής εκτέλεση")).Count)
            w.SetField("FromFileRawToConvert", Path.Combine(folder, "missing", "x.raw"))
            ' A source file that does not exist brings a "Προσοχή" message.
            w.Form.Button1.PerformClick()
            Assert.StartsWith("Προσοχή", w.Messages.Last)
        End Using
    End Sub

    <Fact>
    Public Sub CoordinatesFileIsSentToTheInstrument()
        Dim received As String = Path.Combine(NewFolder(), "received.txt")
        Using instrument As New Instrument, w As New WindowDriver
            ' From here on, whatever the window sends down the line is stored in the received
            ' file.
            instrument.StartStoring(received)
            w.Form.TabControl1.SelectedTab = w.Form.TabPage2
            w.Control(Of ComboBox)("cboPort").SelectedItem = "COM1"

            w.Form.txtFileName2Send.Text = Data("survey.raw")
            ' A raw measurement file is refused for sending, with a "Προσοχή" message.
            w.Form.Button4.PerformClick()
            Assert.StartsWith("Προσοχή", w.Messages.Last)

            w.Form.txtFileName2Send.Text = Data("points.seq")
            w.Form.Button4.PerformClick()
            Assert.Equal({"S1,1000,1000,100", "1,1050,1000,100", "2,1049.497,950.503,99.8"}, instrument.Received(received))
            ' The progress bar ends at the number of points sent.
            Assert.Equal(3, w.Form.PbarSend.Value)
            Assert.EndsWith("Στάλθηκαν 3 σημεία στο όργανο.", w.Messages.Last)
            ' After sending, the port is closed again and the stop button is hidden.
            Assert.False(w.Form.SP.IsOpen)
            Assert.False(w.Form.btnStopSendingData.Visible)

            ' The stop, clicked while the first point goes out, ends the sending after it.
            w.Form.BeginInvoke(New MethodInvoker(AddressOf w.Form.btnStopSendingData.PerformClick))
            ' This time only one point is reported as sent.
            w.Form.Button4.PerformClick()
            Assert.EndsWith("Στάλθηκαν 1 σημεία στο όργανο.", w.Messages.Last)
        End Using
    End Sub

    <Fact>
    Public Sub FileToSendIsPreviewed()
        Using w As New WindowDriver
            w.Form.TabControl1.SelectedTab = w.Form.TabPage2
            ' PerformClick has no effect on a button that cannot be selected, so the button is
            ' made visible first.
            w.Form.ButtonPreviewFile.Visible = True
            w.Form.txtFileName2Send.Text = Data("points.seq")
            w.Form.ButtonPreviewFile.PerformClick()
            ' Exactly one preview window must be open, holding the file's lines read-only.
            Dim preview As SF = Application.OpenForms.OfType(Of SF).Single
            Assert.True(preview.Visible)
            Assert.True(preview.txtPreview.ReadOnly)
            Assert.Equal({"S1,1000,1000,100", "1,1050,1000,100", "2,1049.497,950.503,99.8"}, preview.txtPreview.Lines)
            preview.Close()

            w.Form.txtFileName2Send.Text = Data("survey.raw")
            ' A raw file is refused with a "Προσοχή" message, and no preview window is left open.
            w.Form.ButtonPreviewFile.PerformClick()
            Assert.StartsWith("Προσοχή", w.Messages.Single)
            Assert.Empty(Application.OpenForms.OfType(Of SF))
        End Using
    End Sub

    <Fact>
    Public Sub FilesAreConvertedWithTheChosenSeparator()
        Dim folder As String = NewFolder()
        Dim output As String = Path.Combine(folder, "out.txt")
        Using w As New WindowDriver
            w.Form.TabControl1.SelectedTab = w.Form.TabPage4
            w.Form.txtConvertOutputFile.Text = output

            w.Form.txtConvertSourceFile.Text = Data("points.seq")
            w.Form.cmbSeperator.SelectedItem = ";"
            ' Each comma in the source is replaced by the chosen separator.
            w.Form.Button10.PerformClick()
            Assert.Equal({"S1;1000;1000;100", "1;1050;1000;100", "2;1049.497;950.503;99.8"}, File.ReadAllLines(output))
            Assert.Equal(3, w.Form.pbConvert.Value)

            ' The second format reads the source as a .txm.
            w.Form.cmbConvertFileFormat.SelectedIndex = 1
            w.Form.txtConvertSourceFile.Text = Data("net.txm")
            w.Form.cmbSeperator.SelectedItem = "Άλλο"
            Assert.True(w.Form.txtOtherSep.Enabled)
            w.Form.txtOtherSep.Text = "|"
            w.Form.Button10.PerformClick()
            Dim rows As String() = File.ReadAllLines(output)
            ' net.txm gives five rows in this output.
            Assert.Equal(5, rows.Length)
            Assert.Contains("B|1|A|1.5|70.48328|100|111.8034|1.5", rows)
            Assert.Equal(2, w.Messages.Where(Function(m) m.StartsWith("Επιτυχής εκτέλεση")).Count)

            File.Delete(output)
            Dim bad As String = Path.Combine(folder, "bad.txm")
            ' The quoted field followed by text makes the reader throw, and its message is shown
            ' to the user.
            File.WriteAllText(bad, "1, A, B, ""1.5""x, 100, 100, 50, 1.5" & vbCrLf)
            w.Form.txtConvertSourceFile.Text = bad
            w.Form.Button10.PerformClick()
            Assert.Contains("Invalid File Format.", w.Messages.Last)
            w.Form.txtConvertSourceFile.Text = Path.Combine(folder, "missing.txm")
            w.Form.Button10.PerformClick()
            w.Form.txtConvertSourceFile.Text = Data("net.txm")
            w.Form.txtConvertOutputFile.Text = Path.Combine(folder, "missing", "out.txt")
            w.Form.Button10.PerformClick()
            ' The bad file, the missing source and the missing output folder each give one message
            ' that is not a success.
            Assert.Equal(3, w.Messages.Where(Function(m) Not m.StartsWith("Επιτυχής εκτέλεση")).Count)
            Assert.False(File.Exists(output))
        End Using
    End Sub

    <Fact>
    Public Sub ExitIsAskedFirst()
        Using w As New WindowDriver
            ' Both the button and closing the window ask first. Answered No, the window stays open
            ' and undisposed.
            w.Form.Button2.PerformClick()
            w.Form.Close()
            Assert.Equal(2, w.Messages.Where(Function(m) m.Contains("Θέλετε σίγουρα να εγκαταλείψετε το λογισμικό;")).Count)
            Assert.True(w.Form.Visible)
            Assert.False(w.Form.IsDisposed)

            w.Answer = DialogResult.Yes
            w.Form.Button2.PerformClick()
            ' A third question, answered Yes, closes and disposes the form.
            Assert.Equal(3, w.Messages.Count)
            Assert.True(w.Form.IsDisposed)
        End Using
    End Sub
End Class
