''' <summary>
''' Preview of the coordinates file chosen for sending.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read-only preview that Button_PREVIEW_FILE_TO_SEND fills, one Code,X,Y,H line per point.
    ''' </summary>
    Friend WithEvents txtPreview As System.Windows.Forms.TextBox

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.txtPreview = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txtPreview
        '
        Me.txtPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPreview.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.txtPreview.Multiline = True
        Me.txtPreview.Name = "txtPreview"
        Me.txtPreview.ReadOnly = True
        Me.txtPreview.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtPreview.TabIndex = 0
        Me.txtPreview.WordWrap = False
        '
        'SF
        '
        Me.ClientSize = New System.Drawing.Size(420, 360)
        Me.Controls.Add(Me.txtPreview)
        Me.Name = "SF"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Προεπισκόπηση αρχείου"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
