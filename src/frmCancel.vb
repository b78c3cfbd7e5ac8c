''' <summary>
''' The dialog frmMain shows modally while it waits for the instrument. Cancel means the user gave
''' up; frmMain.CloseTheForm closes it with OK once data arrives.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmCancel
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblWaiting As System.Windows.Forms.Label
    ''' <summary>
    ''' Pressing it or Esc makes ShowDialog return Cancel, which ends the download wait in
    ''' Button_RECEIVE_DATA_FROM_TS.
    ''' </summary>
    Friend WithEvents btnStopReceiving As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblWaiting = New System.Windows.Forms.Label()
        Me.btnStopReceiving = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblWaiting
        '
        Me.lblWaiting.Location = New System.Drawing.Point(12, 15)
        Me.lblWaiting.Name = "lblWaiting"
        Me.lblWaiting.Size = New System.Drawing.Size(300, 40)
        Me.lblWaiting.TabIndex = 0
        Me.lblWaiting.Text = "Αναμονή για δεδομένα από το όργανο . . ." & vbCrLf & "Ξεκινήστε την αποστολή από το όργανο."
        '
        'btnStopReceiving
        '
        Me.btnStopReceiving.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnStopReceiving.Location = New System.Drawing.Point(112, 62)
        Me.btnStopReceiving.Name = "btnStopReceiving"
        Me.btnStopReceiving.Size = New System.Drawing.Size(100, 28)
        Me.btnStopReceiving.TabIndex = 1
        Me.btnStopReceiving.Text = "Ακύρωση"
        '
        'frmCancel
        '
        Me.CancelButton = Me.btnStopReceiving
        Me.ClientSize = New System.Drawing.Size(324, 120)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblWaiting)
        Me.Controls.Add(Me.btnStopReceiving)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmCancel"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Λήψη δεδομένων"
        Me.ResumeLayout(False)
    End Sub
End Class
