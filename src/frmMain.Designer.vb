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
        Me.lstMsg = New System.Windows.Forms.ListBox
        Me.cmdStop = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lstMsg
        '
        Me.lstMsg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstMsg.IntegralHeight = False
        Me.lstMsg.Location = New System.Drawing.Point(0, 0)
        Me.lstMsg.Name = "lstMsg"
        Me.lstMsg.Size = New System.Drawing.Size(360, 226)
        Me.lstMsg.TabIndex = 0
        '
        'cmdStop
        '
        Me.cmdStop.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.cmdStop.Location = New System.Drawing.Point(0, 226)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(360, 36)
        Me.cmdStop.TabIndex = 1
        Me.cmdStop.Text = "停止"
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(360, 262)
        Me.Controls.Add(Me.lstMsg)
        Me.Controls.Add(Me.cmdStop)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "HookSend"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstMsg As System.Windows.Forms.ListBox
    Friend WithEvents cmdStop As System.Windows.Forms.Button
End Class
