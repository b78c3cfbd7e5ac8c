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

    ''' <summary>
    ''' The port is declared WithEvents so Handles clauses can attach to it. Assigning a new
    ''' SerialPort to this field moves those handlers to the new object. SerialPort raises
    ''' DataReceived on a worker thread, so a handler that touches these controls must marshal back
    ''' to the UI thread.
    ''' </summary>
    Friend WithEvents SP As System.IO.Ports.SerialPort
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmbInFile As System.Windows.Forms.ComboBox
    Friend WithEvents groupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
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
    Friend WithEvents rdRawData As System.Windows.Forms.RadioButton
    Friend WithEvents rdFile As System.Windows.Forms.RadioButton
    Friend WithEvents rdTotalStation As System.Windows.Forms.RadioButton
    Friend WithEvents cmdOpenFile As System.Windows.Forms.Button
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents txtFileNameSave As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cmbSaveFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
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
    Friend WithEvents cmbConvertFileFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents btnBrowse4Target As System.Windows.Forms.Button
    Friend WithEvents txtConvertOutputFile As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtOtherSep As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cmbSeperator As System.Windows.Forms.ComboBox
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTipMimetix As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTipegeo As System.Windows.Forms.ToolTip
    Friend WithEvents lblProccess As System.Windows.Forms.Label
    Friend WithEvents btnStopReceiving As System.Windows.Forms.Button
    Friend WithEvents btnStopSendingData As System.Windows.Forms.Button
    Friend WithEvents PbarSend As System.Windows.Forms.ProgressBar
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents LBLSENDINFO As System.Windows.Forms.Label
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
    Friend WithEvents ButtonPreviewFile As System.Windows.Forms.Button

#Region "Variable Initializations"

    ''' <summary>
    ''' Starts False and is only changed by code in other parts of this class.
    ''' </summary>
    Private ForceClose As Boolean = False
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
