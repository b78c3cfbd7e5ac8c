Imports System.Data.SqlClient
Imports System.IO.Ports
Imports System.Collections.Generic

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' When disposing is False the call comes from the finalizer, so managed components
            ' must not be touched. The container can also be Nothing when the form holds no
            ' components that need it.
            If disposing AndAlso components IsNot Nothing Then
                ' Disposing the container also disposes SP, ImageList1 and the three ToolTips,
                ' because each was created with Me.components; the tab pages, buttons and labels
                ' are disposed through the form's own control tree in MyBase.Dispose.
                components.Dispose()
            End If
        Finally
            ' This runs last so the base form releases its handle and child controls after the
            ' components are gone.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SP = New System.IO.Ports.SerialPort(Me.components)
        Me.SFD = New System.Windows.Forms.SaveFileDialog()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.rdTotalStation = New System.Windows.Forms.RadioButton()
        Me.rdFile = New System.Windows.Forms.RadioButton()
        Me.cmdOpenFile = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.rdRawData = New System.Windows.Forms.RadioButton()
        Me.rdCords = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmbInFile = New System.Windows.Forms.ComboBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cmbSaveFormat = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtFileNameSave = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnStopReceiving = New System.Windows.Forms.Button()
        Me.lblProccess = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmbSendFileFormat = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtFileName2Send = New System.Windows.Forms.TextBox()
        Me.btnBrowseFile2Send = New System.Windows.Forms.Button()
        Me.ButtonPreviewFile = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.btnStopSendingData = New System.Windows.Forms.Button()
        Me.PbarSend = New System.Windows.Forms.ProgressBar()
        Me.LBLSENDINFO = New System.Windows.Forms.Label()
        Me.groupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboPort = New System.Windows.Forms.ComboBox()
        Me.label2 = New System.Windows.Forms.Label()
        Me.cboBaud = New System.Windows.Forms.ComboBox()
        Me.label3 = New System.Windows.Forms.Label()
        Me.cboParity = New System.Windows.Forms.ComboBox()
        Me.label4 = New System.Windows.Forms.Label()
        Me.cboStop = New System.Windows.Forms.ComboBox()
        Me.label5 = New System.Windows.Forms.Label()
        Me.cboData = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cboHand = New System.Windows.Forms.ComboBox()
        Me.cmdTestPorts = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.lblTestPort = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtConvertSourceFile = New System.Windows.Forms.TextBox()
        Me.btnBrowse4Source = New System.Windows.Forms.Button()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cmbConvertFileFormat = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtConvertOutputFile = New System.Windows.Forms.TextBox()
        Me.btnBrowse4Target = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cmbSeperator = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtOtherSep = New System.Windows.Forms.TextBox()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.pbConvert = New System.Windows.Forms.ProgressBar()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ApplicationTitle = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Copyright = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.LinkLabel3 = New System.Windows.Forms.LinkLabel()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTipMimetix = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTipegeo = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.groupBox2.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.ImageList = Me.ImageList1
        Me.TabControl1.Location = New System.Drawing.Point(8, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(544, 392)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Controls.Add(Me.GroupBox5)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.GroupBox6)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.btnStopReceiving)
        Me.TabPage1.Controls.Add(Me.lblProccess)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(536, 366)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Λήψη δεδομένων"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(536, 366)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Αποστολή δεδομένων"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.groupBox2)
        Me.TabPage3.Controls.Add(Me.Label8)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(536, 366)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Ρυθμίσεις θύρας"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.GroupBox7)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(536, 366)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Μετατροπή αρχείων"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.PictureBox1)
        Me.TabPage5.Controls.Add(Me.ApplicationTitle)
        Me.TabPage5.Controls.Add(Me.Label15)
        Me.TabPage5.Controls.Add(Me.Label16)
        Me.TabPage5.Controls.Add(Me.Copyright)
        Me.TabPage5.Controls.Add(Me.Label17)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(536, 366)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Σχετικά"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.GroupBox8)
        Me.TabPage6.Controls.Add(Me.GroupBox9)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(536, 366)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Συνεργάτες"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.rdTotalStation)
        Me.GroupBox4.Controls.Add(Me.rdFile)
        Me.GroupBox4.Controls.Add(Me.cmdOpenFile)
        Me.GroupBox4.Location = New System.Drawing.Point(10, 8)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(250, 85)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.Text = "Προέλευση δεδομένων"
        '
        'rdTotalStation
        '
        Me.rdTotalStation.Checked = True
        Me.rdTotalStation.Location = New System.Drawing.Point(15, 22)
        Me.rdTotalStation.Name = "rdTotalStation"
        Me.rdTotalStation.Size = New System.Drawing.Size(220, 20)
        Me.rdTotalStation.TabIndex = 0
        Me.rdTotalStation.TabStop = True
        Me.rdTotalStation.Text = "Από το όργανο (σειριακή θύρα)"
        '
        'rdFile
        '
        Me.rdFile.Location = New System.Drawing.Point(15, 52)
        Me.rdFile.Name = "rdFile"
        Me.rdFile.Size = New System.Drawing.Size(100, 20)
        Me.rdFile.TabIndex = 1
        Me.rdFile.Text = "Από αρχείο"
        '
        'cmdOpenFile
        '
        Me.cmdOpenFile.Location = New System.Drawing.Point(120, 49)
        Me.cmdOpenFile.Name = "cmdOpenFile"
        Me.cmdOpenFile.Size = New System.Drawing.Size(115, 25)
        Me.cmdOpenFile.TabIndex = 2
        Me.cmdOpenFile.Text = "Επιλογή αρχείου..."
        Me.cmdOpenFile.Visible = False
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.rdRawData)
        Me.GroupBox5.Controls.Add(Me.rdCords)
        Me.GroupBox5.Location = New System.Drawing.Point(270, 8)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(250, 85)
        Me.GroupBox5.TabIndex = 1
        Me.GroupBox5.Text = "Είδος δεδομένων"
        '
        'rdRawData
        '
        Me.rdRawData.Checked = True
        Me.rdRawData.Location = New System.Drawing.Point(15, 22)
        Me.rdRawData.Name = "rdRawData"
        Me.rdRawData.Size = New System.Drawing.Size(220, 20)
        Me.rdRawData.TabIndex = 0
        Me.rdRawData.TabStop = True
        Me.rdRawData.Text = "Μετρήσεις (Raw Data)"
        '
        'rdCords
        '
        Me.rdCords.Location = New System.Drawing.Point(15, 52)
        Me.rdCords.Name = "rdCords"
        Me.rdCords.Size = New System.Drawing.Size(220, 20)
        Me.rdCords.TabIndex = 1
        Me.rdCords.Text = "Συντεταγμένες (Code,X,Y,H)"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.cmbInFile)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 98)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(510, 55)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.Text = "Δεδομένα οργάνου"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(15, 24)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(110, 20)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Μορφή δεδομένων:"
        '
        'cmbInFile
        '
        Me.cmbInFile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbInFile.FormattingEnabled = True
        Me.cmbInFile.Items.AddRange(New Object() {"Nikon Raw Data"})
        Me.cmbInFile.Location = New System.Drawing.Point(130, 21)
        Me.cmbInFile.Name = "cmbInFile"
        Me.cmbInFile.Size = New System.Drawing.Size(360, 21)
        Me.cmbInFile.TabIndex = 1
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label9)
        Me.GroupBox6.Controls.Add(Me.cmbSaveFormat)
        Me.GroupBox6.Controls.Add(Me.Label11)
        Me.GroupBox6.Controls.Add(Me.txtFileNameSave)
        Me.GroupBox6.Controls.Add(Me.cmdBrowse)
        Me.GroupBox6.Location = New System.Drawing.Point(10, 158)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(510, 90)
        Me.GroupBox6.TabIndex = 3
        Me.GroupBox6.Text = "Αποθήκευση"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(15, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(110, 20)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Μορφή αρχείου:"
        '
        'cmbSaveFormat
        '
        Me.cmbSaveFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSaveFormat.FormattingEnabled = True
        Me.cmbSaveFormat.Location = New System.Drawing.Point(130, 21)
        Me.cmbSaveFormat.Name = "cmbSaveFormat"
        Me.cmbSaveFormat.Size = New System.Drawing.Size(360, 21)
        Me.cmbSaveFormat.TabIndex = 1
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(15, 57)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(110, 20)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "Αρχείο:"
        '
        'txtFileNameSave
        '
        Me.txtFileNameSave.Location = New System.Drawing.Point(130, 54)
        Me.txtFileNameSave.Name = "txtFileNameSave"
        Me.txtFileNameSave.Size = New System.Drawing.Size(320, 20)
        Me.txtFileNameSave.TabIndex = 3
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(455, 52)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(35, 24)
        Me.cmdBrowse.TabIndex = 4
        Me.cmdBrowse.Text = "..."
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(10, 260)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(150, 30)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "Λήψη δεδομένων"
        '
        'btnStopReceiving
        '
        Me.btnStopReceiving.Location = New System.Drawing.Point(170, 260)
        Me.btnStopReceiving.Name = "btnStopReceiving"
        Me.btnStopReceiving.Size = New System.Drawing.Size(150, 30)
        Me.btnStopReceiving.TabIndex = 5
        Me.btnStopReceiving.Text = "Τέλος λήψης"
        Me.btnStopReceiving.Visible = False
        '
        'lblProccess
        '
        Me.lblProccess.Location = New System.Drawing.Point(10, 300)
        Me.lblProccess.Name = "lblProccess"
        Me.lblProccess.Size = New System.Drawing.Size(510, 20)
        Me.lblProccess.TabIndex = 6
        Me.lblProccess.Text = ""
        Me.lblProccess.Visible = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.cmbSendFileFormat)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.txtFileName2Send)
        Me.GroupBox3.Controls.Add(Me.btnBrowseFile2Send)
        Me.GroupBox3.Controls.Add(Me.ButtonPreviewFile)
        Me.GroupBox3.Controls.Add(Me.Button4)
        Me.GroupBox3.Controls.Add(Me.btnStopSendingData)
        Me.GroupBox3.Controls.Add(Me.PbarSend)
        Me.GroupBox3.Controls.Add(Me.LBLSENDINFO)
        Me.GroupBox3.Location = New System.Drawing.Point(10, 8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(510, 235)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.Text = "Αποστολή συντεταγμένων στο όργανο"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(15, 24)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(110, 20)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Μορφή αρχείου:"
        '
        'cmbSendFileFormat
        '
        Me.cmbSendFileFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSendFileFormat.FormattingEnabled = True
        Me.cmbSendFileFormat.Items.AddRange(New Object() {"Αρχεία κειμένου (Code,X,Y,H)"})
        Me.cmbSendFileFormat.Location = New System.Drawing.Point(130, 21)
        Me.cmbSendFileFormat.Name = "cmbSendFileFormat"
        Me.cmbSendFileFormat.Size = New System.Drawing.Size(360, 21)
        Me.cmbSendFileFormat.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(15, 57)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(110, 20)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "Αρχείο:"
        '
        'txtFileName2Send
        '
        Me.txtFileName2Send.Location = New System.Drawing.Point(130, 54)
        Me.txtFileName2Send.Name = "txtFileName2Send"
        Me.txtFileName2Send.Size = New System.Drawing.Size(320, 20)
        Me.txtFileName2Send.TabIndex = 3
        '
        'btnBrowseFile2Send
        '
        Me.btnBrowseFile2Send.Location = New System.Drawing.Point(455, 52)
        Me.btnBrowseFile2Send.Name = "btnBrowseFile2Send"
        Me.btnBrowseFile2Send.Size = New System.Drawing.Size(35, 24)
        Me.btnBrowseFile2Send.TabIndex = 4
        Me.btnBrowseFile2Send.Text = "..."
        '
        'ButtonPreviewFile
        '
        Me.ButtonPreviewFile.Location = New System.Drawing.Point(130, 82)
        Me.ButtonPreviewFile.Name = "ButtonPreviewFile"
        Me.ButtonPreviewFile.Size = New System.Drawing.Size(120, 26)
        Me.ButtonPreviewFile.TabIndex = 5
        Me.ButtonPreviewFile.Text = "Προεπισκόπηση"
        Me.ButtonPreviewFile.Visible = False
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(15, 120)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(120, 30)
        Me.Button4.TabIndex = 6
        Me.Button4.Text = "Αποστολή"
        '
        'btnStopSendingData
        '
        Me.btnStopSendingData.Location = New System.Drawing.Point(145, 120)
        Me.btnStopSendingData.Name = "btnStopSendingData"
        Me.btnStopSendingData.Size = New System.Drawing.Size(120, 30)
        Me.btnStopSendingData.TabIndex = 7
        Me.btnStopSendingData.Text = "Διακοπή αποστολής"
        Me.btnStopSendingData.Visible = False
        '
        'PbarSend
        '
        Me.PbarSend.Location = New System.Drawing.Point(15, 165)
        Me.PbarSend.Name = "PbarSend"
        Me.PbarSend.Size = New System.Drawing.Size(475, 20)
        Me.PbarSend.TabIndex = 8
        '
        'LBLSENDINFO
        '
        Me.LBLSENDINFO.Location = New System.Drawing.Point(15, 195)
        Me.LBLSENDINFO.Name = "LBLSENDINFO"
        Me.LBLSENDINFO.Size = New System.Drawing.Size(475, 20)
        Me.LBLSENDINFO.TabIndex = 9
        Me.LBLSENDINFO.Text = ""
        '
        'groupBox2
        '
        Me.groupBox2.Controls.Add(Me.Label1)
        Me.groupBox2.Controls.Add(Me.cboPort)
        Me.groupBox2.Controls.Add(Me.label2)
        Me.groupBox2.Controls.Add(Me.cboBaud)
        Me.groupBox2.Controls.Add(Me.label3)
        Me.groupBox2.Controls.Add(Me.cboParity)
        Me.groupBox2.Controls.Add(Me.label4)
        Me.groupBox2.Controls.Add(Me.cboStop)
        Me.groupBox2.Controls.Add(Me.label5)
        Me.groupBox2.Controls.Add(Me.cboData)
        Me.groupBox2.Controls.Add(Me.Label6)
        Me.groupBox2.Controls.Add(Me.cboHand)
        Me.groupBox2.Controls.Add(Me.cmdTestPorts)
        Me.groupBox2.Controls.Add(Me.Button9)
        Me.groupBox2.Controls.Add(Me.lblTestPort)
        Me.groupBox2.Location = New System.Drawing.Point(10, 8)
        Me.groupBox2.Name = "groupBox2"
        Me.groupBox2.Size = New System.Drawing.Size(510, 255)
        Me.groupBox2.TabIndex = 0
        Me.groupBox2.Text = "Ρυθμίσεις σειριακής θύρας"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(15, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(150, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Θύρα:"
        '
        'cboPort
        '
        Me.cboPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPort.FormattingEnabled = True
        Me.cboPort.Location = New System.Drawing.Point(170, 25)
        Me.cboPort.Name = "cboPort"
        Me.cboPort.Size = New System.Drawing.Size(150, 21)
        Me.cboPort.TabIndex = 1
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(15, 58)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(150, 20)
        Me.label2.TabIndex = 2
        Me.label2.Text = "Ταχύτητα (Baud):"
        '
        'cboBaud
        '
        Me.cboBaud.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBaud.FormattingEnabled = True
        Me.cboBaud.Items.AddRange(New Object() {"1200", "2400", "4800", "9600", "19200", "38400", "57600", "115200"})
        Me.cboBaud.Location = New System.Drawing.Point(170, 55)
        Me.cboBaud.Name = "cboBaud"
        Me.cboBaud.Size = New System.Drawing.Size(150, 21)
        Me.cboBaud.TabIndex = 3
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(15, 88)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(150, 20)
        Me.label3.TabIndex = 4
        Me.label3.Text = "Ισοτιμία (Parity):"
        '
        'cboParity
        '
        Me.cboParity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboParity.FormattingEnabled = True
        Me.cboParity.Items.AddRange(New Object() {"None", "Odd", "Even", "Mark", "Space"})
        Me.cboParity.Location = New System.Drawing.Point(170, 85)
        Me.cboParity.Name = "cboParity"
        Me.cboParity.Size = New System.Drawing.Size(150, 21)
        Me.cboParity.TabIndex = 5
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(15, 118)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(150, 20)
        Me.label4.TabIndex = 6
        Me.label4.Text = "Stop bits:"
        '
        'cboStop
        '
        Me.cboStop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStop.FormattingEnabled = True
        Me.cboStop.Items.AddRange(New Object() {"One", "Two", "OnePointFive"})
        Me.cboStop.Location = New System.Drawing.Point(170, 115)
        Me.cboStop.Name = "cboStop"
        Me.cboStop.Size = New System.Drawing.Size(150, 21)
        Me.cboStop.TabIndex = 7
        '
        'label5
        '
        Me.label5.Location = New System.Drawing.Point(15, 148)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(150, 20)
        Me.label5.TabIndex = 8
        Me.label5.Text = "Data bits:"
        '
        'cboData
        '
        Me.cboData.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboData.FormattingEnabled = True
        Me.cboData.Items.AddRange(New Object() {"7", "8"})
        Me.cboData.Location = New System.Drawing.Point(170, 145)
        Me.cboData.Name = "cboData"
        Me.cboData.Size = New System.Drawing.Size(150, 21)
        Me.cboData.TabIndex = 9
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(15, 178)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(150, 20)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Χειραψία (Handshake):"
        '
        'cboHand
        '
        Me.cboHand.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHand.FormattingEnabled = True
        Me.cboHand.Location = New System.Drawing.Point(170, 175)
        Me.cboHand.Name = "cboHand"
        Me.cboHand.Size = New System.Drawing.Size(150, 21)
        Me.cboHand.TabIndex = 11
        '
        'cmdTestPorts
        '
        Me.cmdTestPorts.Location = New System.Drawing.Point(340, 23)
        Me.cmdTestPorts.Name = "cmdTestPorts"
        Me.cmdTestPorts.Size = New System.Drawing.Size(150, 28)
        Me.cmdTestPorts.TabIndex = 12
        Me.cmdTestPorts.Text = "Δοκιμή θύρας"
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(340, 57)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(150, 28)
        Me.Button9.TabIndex = 13
        Me.Button9.Text = "Αποθήκευση ρυθμίσεων"
        '
        'lblTestPort
        '
        Me.lblTestPort.Location = New System.Drawing.Point(15, 210)
        Me.lblTestPort.Name = "lblTestPort"
        Me.lblTestPort.Size = New System.Drawing.Size(480, 35)
        Me.lblTestPort.TabIndex = 14
        Me.lblTestPort.Text = ""
        '
        'Label8
        '
        Me.Label8.ForeColor = System.Drawing.Color.Blue
        Me.Label8.Location = New System.Drawing.Point(10, 272)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(510, 20)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = ""
        Me.Label8.Visible = False
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Label19)
        Me.GroupBox7.Controls.Add(Me.txtConvertSourceFile)
        Me.GroupBox7.Controls.Add(Me.btnBrowse4Source)
        Me.GroupBox7.Controls.Add(Me.Label18)
        Me.GroupBox7.Controls.Add(Me.cmbConvertFileFormat)
        Me.GroupBox7.Controls.Add(Me.Label20)
        Me.GroupBox7.Controls.Add(Me.txtConvertOutputFile)
        Me.GroupBox7.Controls.Add(Me.btnBrowse4Target)
        Me.GroupBox7.Controls.Add(Me.Label12)
        Me.GroupBox7.Controls.Add(Me.cmbSeperator)
        Me.GroupBox7.Controls.Add(Me.Label13)
        Me.GroupBox7.Controls.Add(Me.txtOtherSep)
        Me.GroupBox7.Controls.Add(Me.Button10)
        Me.GroupBox7.Controls.Add(Me.pbConvert)
        Me.GroupBox7.Location = New System.Drawing.Point(10, 8)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(510, 245)
        Me.GroupBox7.TabIndex = 0
        Me.GroupBox7.Text = "Μετατροπή αρχείων"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(15, 25)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(130, 20)
        Me.Label19.TabIndex = 0
        Me.Label19.Text = "Αρχείο προέλευσης:"
        '
        'txtConvertSourceFile
        '
        Me.txtConvertSourceFile.Location = New System.Drawing.Point(150, 22)
        Me.txtConvertSourceFile.Name = "txtConvertSourceFile"
        Me.txtConvertSourceFile.Size = New System.Drawing.Size(300, 20)
        Me.txtConvertSourceFile.TabIndex = 1
        '
        'btnBrowse4Source
        '
        Me.btnBrowse4Source.Location = New System.Drawing.Point(455, 20)
        Me.btnBrowse4Source.Name = "btnBrowse4Source"
        Me.btnBrowse4Source.Size = New System.Drawing.Size(35, 24)
        Me.btnBrowse4Source.TabIndex = 2
        Me.btnBrowse4Source.Text = "..."
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(15, 57)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(130, 20)
        Me.Label18.TabIndex = 3
        Me.Label18.Text = "Μορφή αρχείου:"
        '
        'cmbConvertFileFormat
        '
        Me.cmbConvertFileFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbConvertFileFormat.FormattingEnabled = True
        Me.cmbConvertFileFormat.Items.AddRange(New Object() {"Αρχεία συντεταγμένων (Code,X,Y,H)", "ΕΞΑΡΤΗΣΗ 4 μετρήσεις (*.txm)"})
        Me.cmbConvertFileFormat.Location = New System.Drawing.Point(150, 54)
        Me.cmbConvertFileFormat.Name = "cmbConvertFileFormat"
        Me.cmbConvertFileFormat.Size = New System.Drawing.Size(340, 21)
        Me.cmbConvertFileFormat.TabIndex = 4
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(15, 89)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(130, 20)
        Me.Label20.TabIndex = 5
        Me.Label20.Text = "Αρχείο εξόδου:"
        '
        'txtConvertOutputFile
        '
        Me.txtConvertOutputFile.Location = New System.Drawing.Point(150, 86)
        Me.txtConvertOutputFile.Name = "txtConvertOutputFile"
        Me.txtConvertOutputFile.Size = New System.Drawing.Size(300, 20)
        Me.txtConvertOutputFile.TabIndex = 6
        '
        'btnBrowse4Target
        '
        Me.btnBrowse4Target.Location = New System.Drawing.Point(455, 84)
        Me.btnBrowse4Target.Name = "btnBrowse4Target"
        Me.btnBrowse4Target.Size = New System.Drawing.Size(35, 24)
        Me.btnBrowse4Target.TabIndex = 7
        Me.btnBrowse4Target.Text = "..."
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(15, 121)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(130, 20)
        Me.Label12.TabIndex = 8
        Me.Label12.Text = "Διαχωριστικό:"
        '
        'cmbSeperator
        '
        Me.cmbSeperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSeperator.FormattingEnabled = True
        Me.cmbSeperator.Items.AddRange(New Object() {"Κενό", ",", ";", "Tab", "Άλλο"})
        Me.cmbSeperator.Location = New System.Drawing.Point(150, 118)
        Me.cmbSeperator.Name = "cmbSeperator"
        Me.cmbSeperator.Size = New System.Drawing.Size(120, 21)
        Me.cmbSeperator.TabIndex = 9
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(290, 121)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(45, 20)
        Me.Label13.TabIndex = 10
        Me.Label13.Text = "Άλλο:"
        '
        'txtOtherSep
        '
        Me.txtOtherSep.Enabled = False
        Me.txtOtherSep.Location = New System.Drawing.Point(340, 118)
        Me.txtOtherSep.Name = "txtOtherSep"
        Me.txtOtherSep.Size = New System.Drawing.Size(50, 20)
        Me.txtOtherSep.TabIndex = 11
        '
        'Button10
        '
        Me.Button10.Location = New System.Drawing.Point(15, 160)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(120, 30)
        Me.Button10.TabIndex = 12
        Me.Button10.Text = "Μετατροπή"
        '
        'pbConvert
        '
        Me.pbConvert.Location = New System.Drawing.Point(15, 205)
        Me.pbConvert.Name = "pbConvert"
        Me.pbConvert.Size = New System.Drawing.Size(475, 20)
        Me.pbConvert.TabIndex = 13
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(15, 15)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(120, 120)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'ApplicationTitle
        '
        Me.ApplicationTitle.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ApplicationTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.ApplicationTitle.Location = New System.Drawing.Point(150, 15)
        Me.ApplicationTitle.Name = "ApplicationTitle"
        Me.ApplicationTitle.Size = New System.Drawing.Size(370, 25)
        Me.ApplicationTitle.TabIndex = 1
        Me.ApplicationTitle.Text = "Spectra Focus Manager"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(150, 50)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(370, 35)
        Me.Label15.TabIndex = 2
        Me.Label15.Text = "Λήψη, αποστολή και μετατροπή δεδομένων γεωδαιτικών σταθμών μέσω σειριακής θύρας."
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(150, 90)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(370, 35)
        Me.Label16.TabIndex = 3
        Me.Label16.Text = "Αποθήκευση σε Raw Data, ΕΞΑΡΤΗΣΗ 4, Xml, Dxf και αρχεία κειμένου."
        '
        'Copyright
        '
        Me.Copyright.Location = New System.Drawing.Point(150, 130)
        Me.Copyright.Name = "Copyright"
        Me.Copyright.Size = New System.Drawing.Size(370, 20)
        Me.Copyright.TabIndex = 4
        Me.Copyright.Text = "© Με την επιφύλαξη παντός δικαιώματος."
        '
        'Label17
        '
        Me.Label17.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label17.ForeColor = System.Drawing.Color.Blue
        Me.Label17.Location = New System.Drawing.Point(150, 160)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(370, 20)
        Me.Label17.TabIndex = 5
        Me.Label17.Text = "www.spectraprecision.com"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.PictureBox2)
        Me.GroupBox8.Controls.Add(Me.Label21)
        Me.GroupBox8.Controls.Add(Me.LinkLabel1)
        Me.GroupBox8.Controls.Add(Me.PictureBox3)
        Me.GroupBox8.Controls.Add(Me.Label22)
        Me.GroupBox8.Controls.Add(Me.LinkLabel2)
        Me.GroupBox8.Location = New System.Drawing.Point(10, 8)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(510, 170)
        Me.GroupBox8.TabIndex = 0
        Me.GroupBox8.Text = "Ανάπτυξη"
        '
        'PictureBox2
        '
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox2.Location = New System.Drawing.Point(15, 22)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(64, 64)
        Me.PictureBox2.TabIndex = 0
        Me.PictureBox2.TabStop = False
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(90, 22)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(400, 20)
        Me.Label21.TabIndex = 1
        Me.Label21.Text = "Σχεδιασμός και ανάπτυξη λογισμικού"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Location = New System.Drawing.Point(90, 45)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(400, 20)
        Me.LinkLabel1.TabIndex = 2
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "www.partner-a.example"
        '
        'PictureBox3
        '
        Me.PictureBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox3.Location = New System.Drawing.Point(15, 95)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(64, 64)
        Me.PictureBox3.TabIndex = 3
        Me.PictureBox3.TabStop = False
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(90, 95)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(400, 20)
        Me.Label22.TabIndex = 4
        Me.Label22.Text = "Υπολογισμοί και τοπογραφικές εφαρμογές"
        '
        'LinkLabel2
        '
        Me.LinkLabel2.Location = New System.Drawing.Point(90, 118)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(400, 20)
        Me.LinkLabel2.TabIndex = 5
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "www.partner-b.example"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.PictureBox4)
        Me.GroupBox9.Controls.Add(Me.Label23)
        Me.GroupBox9.Controls.Add(Me.LinkLabel3)
        Me.GroupBox9.Controls.Add(Me.Label24)
        Me.GroupBox9.Controls.Add(Me.Label25)
        Me.GroupBox9.Controls.Add(Me.Label26)
        Me.GroupBox9.Controls.Add(Me.Label27)
        Me.GroupBox9.Controls.Add(Me.Label28)
        Me.GroupBox9.Location = New System.Drawing.Point(10, 185)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(510, 170)
        Me.GroupBox9.TabIndex = 1
        Me.GroupBox9.Text = "Υποστήριξη"
        '
        'PictureBox4
        '
        Me.PictureBox4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox4.Location = New System.Drawing.Point(15, 22)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(64, 64)
        Me.PictureBox4.TabIndex = 0
        Me.PictureBox4.TabStop = False
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(90, 22)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(400, 20)
        Me.Label23.TabIndex = 1
        Me.Label23.Text = "Εμπορική υποστήριξη και εκπαίδευση"
        '
        'LinkLabel3
        '
        Me.LinkLabel3.Location = New System.Drawing.Point(90, 45)
        Me.LinkLabel3.Name = "LinkLabel3"
        Me.LinkLabel3.Size = New System.Drawing.Size(400, 20)
        Me.LinkLabel3.TabIndex = 2
        Me.LinkLabel3.TabStop = True
        Me.LinkLabel3.Text = "www.partner-c.example"
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(15, 95)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(120, 20)
        Me.Label24.TabIndex = 3
        Me.Label24.Text = "Μονάδες γωνιών:"
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(140, 95)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(350, 20)
        Me.Label25.TabIndex = 4
        Me.Label25.Text = "Βαθμοί (grad, 400 ανά κύκλο)"
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(15, 118)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(120, 20)
        Me.Label26.TabIndex = 5
        Me.Label26.Text = "Μορφές αρχείων:"
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(140, 118)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(350, 20)
        Me.Label27.TabIndex = 6
        Me.Label27.Text = "Raw Data, ΕΞΑΡΤΗΣΗ 4, Xml, Dxf, Code,X,Y,H"
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(15, 141)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(475, 20)
        Me.Label28.TabIndex = 7
        Me.Label28.Text = "Για ερωτήσεις επικοινωνήστε με τον προμηθευτή σας."
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(462, 406)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(90, 27)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "Έξοδος"
        '
        'SFD
        '
        Me.SFD.OverwritePrompt = True
        '
        'ToolTip1
        '
        Me.ToolTip1.SetToolTip(Me.cmdTestPorts, "Ανοίγει την επιλεγμένη θύρα με τις τρέχουσες ρυθμίσεις.")
        Me.ToolTip1.SetToolTip(Me.Button9, "Οι ρυθμίσεις αποθηκεύονται στο Port.xml.")
        Me.ToolTipMimetix.SetToolTip(Me.LinkLabel2, "www.partner-b.example")
        Me.ToolTipegeo.SetToolTip(Me.LinkLabel3, "www.partner-c.example")
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 441)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Button2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Spectra Focus Manager"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.groupBox2.ResumeLayout(False)
        Me.groupBox2.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.ResumeLayout(False)

    End Sub


    ''' <summary>
    ''' The port is declared WithEvents so Handles clauses can attach to it. Assigning a new
    ''' SerialPort to this field moves those handlers to the new object. SerialPort raises
    ''' DataReceived on a worker thread, so a handler that touches these controls must marshal back
    ''' to the UI thread.
    ''' </summary>
    Friend WithEvents SP As System.IO.Ports.SerialPort
    ''' <summary>
    ''' InitializeComponent only turns on OverwritePrompt, so the dialog asks before replacing an
    ''' existing file; filter, title and default name keep their defaults until set at run time.
    ''' </summary>
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    ''' <summary>
    ''' InitializeComponent sets no properties on this dialog, so it opens with the platform
    ''' defaults.
    ''' </summary>
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' Configured for 32-bit 16x16 images and assigned to TabControl1.ImageList, but
    ''' InitializeComponent adds no images, so tabs show no icons unless images are added later.
    ''' </summary>
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Holds the six pages in the order they were added, TabPage1 to TabPage6, which is also their
    ''' index 0 to 5. SelectedIndex 0 makes the receive page the one shown at start.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    ''' <summary>
    ''' DropDownList with a single item and no SelectedIndex, so SelectedItem is Nothing until the
    ''' user or code picks that item.
    ''' </summary>
    Friend WithEvents cmbInFile As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' The baud items are strings such as "9600", so they need converting to Integer before use as
    ''' a baud rate. The parity and stop-bit items are spelled like the Parity and StopBits enum
    ''' member names. cboPort and cboHand get no items here.
    ''' </summary>
    Friend WithEvents groupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    ''' <summary>
    ''' At 480x35 it is tall enough for two lines of result text.
    ''' </summary>
    Friend WithEvents lblTestPort As System.Windows.Forms.Label
    Friend WithEvents cmdTestPorts As System.Windows.Forms.Button
    Friend WithEvents label5 As System.Windows.Forms.Label
    Friend WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents label3 As System.Windows.Forms.Label
    Friend WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents rdCords As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Checked is True at start. GroupBox4 and GroupBox5 each form their own radio group, so source
    ''' and data type are two independent choices.
    ''' </summary>
    Friend WithEvents rdRawData As System.Windows.Forms.RadioButton
    Friend WithEvents rdFile As System.Windows.Forms.RadioButton
    Friend WithEvents rdTotalStation As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Starts hidden. It sits beside rdFile, so only a change to Visible at run time makes file
    ''' selection reachable.
    ''' </summary>
    Friend WithEvents cmdOpenFile As System.Windows.Forms.Button
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents txtFileNameSave As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    ''' <summary>
    ''' Unlike cmbInFile, it gets no items here, and DropDownList blocks typed text, so the list
    ''' stays empty until items are added at run time.
    ''' </summary>
    Friend WithEvents cmbSaveFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    ''' <summary>
    ''' Shares the row with btnStopReceiving, which starts hidden, so at first only the start button
    ''' is visible.
    ''' </summary>
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    ''' <summary>
    ''' Added to the form rather than to a tab page, so it stays visible whichever tab is selected.
    ''' </summary>
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' One item and no initial selection, the same pattern as cmbInFile.
    ''' </summary>
    Friend WithEvents cmbSendFileFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents btnBrowseFile2Send As System.Windows.Forms.Button
    Friend WithEvents txtFileName2Send As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ApplicationTitle As System.Windows.Forms.Label
    Friend WithEvents Copyright As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents btnBrowse4Source As System.Windows.Forms.Button
    Friend WithEvents txtConvertSourceFile As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    ''' <summary>
    ''' Index 0 is the Code,X,Y,H text format and index 1 is the .txm format; nothing is
    ''' preselected.
    ''' </summary>
    Friend WithEvents cmbConvertFileFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents btnBrowse4Target As System.Windows.Forms.Button
    Friend WithEvents txtConvertOutputFile As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    ''' <summary>
    ''' Starts disabled. It pairs with the last cmbSeperator item, index 4.
    ''' </summary>
    Friend WithEvents txtOtherSep As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    ''' <summary>
    ''' Items 0 and 3 are words, not the separator characters, so the item text cannot be used as
    ''' the separator for those two choices.
    ''' </summary>
    Friend WithEvents cmbSeperator As System.Windows.Forms.ComboBox
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Three separate ToolTip components are created; ToolTip1 covers the two port buttons, and
    ''' each of the others covers one link label.
    ''' </summary>
    Friend WithEvents ToolTipMimetix As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTipegeo As System.Windows.Forms.ToolTip
    Friend WithEvents lblProccess As System.Windows.Forms.Label
    Friend WithEvents btnStopReceiving As System.Windows.Forms.Button
    Friend WithEvents btnStopSendingData As System.Windows.Forms.Button
    ''' <summary>
    ''' Minimum and Maximum are not set here, so the defaults of 0 and 100 apply until code changes
    ''' them.
    ''' </summary>
    Friend WithEvents PbarSend As System.Windows.Forms.ProgressBar
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents LBLSENDINFO As System.Windows.Forms.Label
    ''' <summary>
    ''' Same default 0 to 100 range as PbarSend.
    ''' </summary>
    Friend WithEvents pbConvert As System.Windows.Forms.ProgressBar
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel3 As System.Windows.Forms.LinkLabel
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    ''' <summary>
    ''' Starts hidden, like cmdOpenFile and the two stop buttons.
    ''' </summary>
    Friend WithEvents ButtonPreviewFile As System.Windows.Forms.Button

#Region "Variable Initializations"

    ''' <summary>
    ''' Starts False and is only changed by code in other parts of this class.
    ''' </summary>
    Private ForceClose As Boolean = False
    ''' <summary>
    ''' Starts as String.Empty rather than Nothing, so Length and comparisons work on it before any
    ''' assignment.
    ''' </summary>
    Private FromFileRawToConvert As String = String.Empty
    ''' <summary>
    ''' This field is Nothing until something creates it, so code that reads it before that point
    ''' fails.
    ''' </summary>
    Private TSReader As List(Of String)
    ''' <summary>
    ''' Starts at zero for each new form instance.
    ''' </summary>
    Private Counter As Integer = 0
    ''' <summary>
    ''' Like TSReader, this is Nothing until it is assigned.
    ''' </summary>
    Private Points As CordList
    ''' <summary>
    ''' Also Nothing until it is assigned.
    ''' </summary>
    Private MyFieldJob As FieldJob
    ''' <summary>
    ''' Starts False, so a new form does not begin in a stopped state.
    ''' </summary>
    Private STOPSENDINGPRESSED As Boolean = False

#End Region

    ''' <summary>
    ''' InitializeComponent must run before anything reads a control field. Until it runs, every
    ''' WithEvents field here is Nothing and no Handles clause is wired.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
