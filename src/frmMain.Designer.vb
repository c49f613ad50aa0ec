<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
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
        Me.rtbReport = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'rtbReport
        '
        Me.rtbReport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbReport.Location = New System.Drawing.Point(0, 0)
        Me.rtbReport.Name = "rtbReport"
        Me.rtbReport.Size = New System.Drawing.Size(784, 561)
        Me.rtbReport.TabIndex = 0
        Me.rtbReport.Text = ""
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.rtbReport)
        Me.Name = "frmMain"
        Me.Text = "SysCheckSceye6"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents rtbReport As System.Windows.Forms.RichTextBox
End Class
