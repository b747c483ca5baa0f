<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDate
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
        Me.pnlTop = New System.Windows.Forms.Panel
        Me.cboMonth = New System.Windows.Forms.ComboBox
        Me.cmdToday = New System.Windows.Forms.Button
        Me.cmdNextYear = New System.Windows.Forms.Button
        Me.btnPrevYear = New System.Windows.Forms.Button
        Me.cmdNext = New System.Windows.Forms.Button
        Me.cmdPrev = New System.Windows.Forms.Button
        Me.cmdExit = New System.Windows.Forms.Button
        Me.pnCalendar = New System.Windows.Forms.Panel
        Me.lblWeekday7 = New System.Windows.Forms.Label
        Me.lblWeekday6 = New System.Windows.Forms.Label
        Me.lblWeekday5 = New System.Windows.Forms.Label
        Me.lblWeekday4 = New System.Windows.Forms.Label
        Me.lblWeekday3 = New System.Windows.Forms.Label
        Me.lblWeekday2 = New System.Windows.Forms.Label
        Me.lblWeekday1 = New System.Windows.Forms.Label
        Me.pnlTop.SuspendLayout()
        Me.pnCalendar.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.Color.Blue
        Me.pnlTop.Controls.Add(Me.cboMonth)
        Me.pnlTop.Controls.Add(Me.cmdToday)
        Me.pnlTop.Controls.Add(Me.cmdNextYear)
        Me.pnlTop.Controls.Add(Me.btnPrevYear)
        Me.pnlTop.Controls.Add(Me.cmdNext)
        Me.pnlTop.Controls.Add(Me.cmdPrev)
        Me.pnlTop.Controls.Add(Me.cmdExit)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(594, 47)
        Me.pnlTop.TabIndex = 2
        '
        'cboMonth
        '
        Me.cboMonth.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cboMonth.FormattingEnabled = True
        Me.cboMonth.Location = New System.Drawing.Point(219, 10)
        Me.cboMonth.Name = "cboMonth"
        Me.cboMonth.Size = New System.Drawing.Size(153, 29)
        Me.cboMonth.TabIndex = 21
        '
        'cmdToday
        '
        Me.cmdToday.BackColor = System.Drawing.SystemColors.Control
        Me.cmdToday.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdToday.Location = New System.Drawing.Point(12, 3)
        Me.cmdToday.Name = "cmdToday"
        Me.cmdToday.Size = New System.Drawing.Size(69, 41)
        Me.cmdToday.TabIndex = 20
        Me.cmdToday.Text = "今日"
        Me.cmdToday.UseVisualStyleBackColor = False
        '
        'cmdNextYear
        '
        Me.cmdNextYear.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNextYear.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNextYear.Location = New System.Drawing.Point(443, 3)
        Me.cmdNextYear.Name = "cmdNextYear"
        Me.cmdNextYear.Size = New System.Drawing.Size(69, 41)
        Me.cmdNextYear.TabIndex = 19
        Me.cmdNextYear.Text = "後一年"
        Me.cmdNextYear.UseVisualStyleBackColor = False
        '
        'btnPrevYear
        '
        Me.btnPrevYear.BackColor = System.Drawing.SystemColors.Control
        Me.btnPrevYear.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrevYear.Location = New System.Drawing.Point(82, 3)
        Me.btnPrevYear.Name = "btnPrevYear"
        Me.btnPrevYear.Size = New System.Drawing.Size(69, 41)
        Me.btnPrevYear.TabIndex = 18
        Me.btnPrevYear.Text = "前一年"
        Me.btnPrevYear.UseVisualStyleBackColor = False
        '
        'cmdNext
        '
        Me.cmdNext.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNext.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNext.Location = New System.Drawing.Point(382, 3)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(55, 41)
        Me.cmdNext.TabIndex = 17
        Me.cmdNext.Text = ">>"
        Me.cmdNext.UseVisualStyleBackColor = False
        '
        'cmdPrev
        '
        Me.cmdPrev.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrev.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPrev.Location = New System.Drawing.Point(157, 3)
        Me.cmdPrev.Name = "cmdPrev"
        Me.cmdPrev.Size = New System.Drawing.Size(55, 41)
        Me.cmdPrev.TabIndex = 13
        Me.cmdPrev.Text = "<<"
        Me.cmdPrev.UseVisualStyleBackColor = False
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.cmdExit.Location = New System.Drawing.Point(513, 3)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(81, 41)
        Me.cmdExit.TabIndex = 12
        Me.cmdExit.Text = "離開"
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'pnCalendar
        '
        Me.pnCalendar.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pnCalendar.Controls.Add(Me.lblWeekday7)
        Me.pnCalendar.Controls.Add(Me.lblWeekday6)
        Me.pnCalendar.Controls.Add(Me.lblWeekday5)
        Me.pnCalendar.Controls.Add(Me.lblWeekday4)
        Me.pnCalendar.Controls.Add(Me.lblWeekday3)
        Me.pnCalendar.Controls.Add(Me.lblWeekday2)
        Me.pnCalendar.Controls.Add(Me.lblWeekday1)
        Me.pnCalendar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnCalendar.Location = New System.Drawing.Point(0, 47)
        Me.pnCalendar.Name = "pnCalendar"
        Me.pnCalendar.Size = New System.Drawing.Size(594, 405)
        Me.pnCalendar.TabIndex = 3
        '
        'lblWeekday7
        '
        Me.lblWeekday7.AutoSize = True
        Me.lblWeekday7.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblWeekday7.ForeColor = System.Drawing.Color.Yellow
        Me.lblWeekday7.Location = New System.Drawing.Point(262, 198)
        Me.lblWeekday7.Name = "lblWeekday7"
        Me.lblWeekday7.Size = New System.Drawing.Size(56, 16)
        Me.lblWeekday7.TabIndex = 6
        Me.lblWeekday7.Text = "星期日"
        '
        'lblWeekday6
        '
        Me.lblWeekday6.AutoSize = True
        Me.lblWeekday6.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblWeekday6.ForeColor = System.Drawing.Color.Yellow
        Me.lblWeekday6.Location = New System.Drawing.Point(498, 316)
        Me.lblWeekday6.Name = "lblWeekday6"
        Me.lblWeekday6.Size = New System.Drawing.Size(56, 16)
        Me.lblWeekday6.TabIndex = 5
        Me.lblWeekday6.Text = "星期六"
        '
        'lblWeekday5
        '
        Me.lblWeekday5.AutoSize = True
        Me.lblWeekday5.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblWeekday5.ForeColor = System.Drawing.Color.Yellow
        Me.lblWeekday5.Location = New System.Drawing.Point(110, 198)
        Me.lblWeekday5.Name = "lblWeekday5"
        Me.lblWeekday5.Size = New System.Drawing.Size(56, 16)
        Me.lblWeekday5.TabIndex = 4
        Me.lblWeekday5.Text = "星期五"
        '
        'lblWeekday4
        '
        Me.lblWeekday4.AutoSize = True
        Me.lblWeekday4.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblWeekday4.ForeColor = System.Drawing.Color.Yellow
        Me.lblWeekday4.Location = New System.Drawing.Point(275, 134)
        Me.lblWeekday4.Name = "lblWeekday4"
        Me.lblWeekday4.Size = New System.Drawing.Size(56, 16)
        Me.lblWeekday4.TabIndex = 3
        Me.lblWeekday4.Text = "星期四"
        '
        'lblWeekday3
        '
        Me.lblWeekday3.AutoSize = True
        Me.lblWeekday3.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblWeekday3.ForeColor = System.Drawing.Color.Yellow
        Me.lblWeekday3.Location = New System.Drawing.Point(412, 180)
        Me.lblWeekday3.Name = "lblWeekday3"
        Me.lblWeekday3.Size = New System.Drawing.Size(56, 16)
        Me.lblWeekday3.TabIndex = 2
        Me.lblWeekday3.Text = "星期三"
        '
        'lblWeekday2
        '
        Me.lblWeekday2.AutoSize = True
        Me.lblWeekday2.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblWeekday2.ForeColor = System.Drawing.Color.Yellow
        Me.lblWeekday2.Location = New System.Drawing.Point(353, 269)
        Me.lblWeekday2.Name = "lblWeekday2"
        Me.lblWeekday2.Size = New System.Drawing.Size(56, 16)
        Me.lblWeekday2.TabIndex = 1
        Me.lblWeekday2.Text = "星期二"
        '
        'lblWeekday1
        '
        Me.lblWeekday1.AutoSize = True
        Me.lblWeekday1.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblWeekday1.ForeColor = System.Drawing.Color.Yellow
        Me.lblWeekday1.Location = New System.Drawing.Point(216, 251)
        Me.lblWeekday1.Name = "lblWeekday1"
        Me.lblWeekday1.Size = New System.Drawing.Size(56, 16)
        Me.lblWeekday1.TabIndex = 0
        Me.lblWeekday1.Text = "星期一"
        '
        'frmDatePicker
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(594, 452)
        Me.Controls.Add(Me.pnCalendar)
        Me.Controls.Add(Me.pnlTop)
        Me.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDatePicker"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "選取日期"
        Me.pnlTop.ResumeLayout(False)
        Me.pnCalendar.ResumeLayout(False)
        Me.pnCalendar.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents cboMonth As System.Windows.Forms.ComboBox
    Friend WithEvents cmdToday As System.Windows.Forms.Button
    Friend WithEvents cmdNextYear As System.Windows.Forms.Button
    Friend WithEvents btnPrevYear As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdPrev As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents pnCalendar As System.Windows.Forms.Panel
    Friend WithEvents lblWeekday7 As System.Windows.Forms.Label
    Friend WithEvents lblWeekday6 As System.Windows.Forms.Label
    Friend WithEvents lblWeekday5 As System.Windows.Forms.Label
    Friend WithEvents lblWeekday4 As System.Windows.Forms.Label
    Friend WithEvents lblWeekday3 As System.Windows.Forms.Label
    Friend WithEvents lblWeekday2 As System.Windows.Forms.Label
    Friend WithEvents lblWeekday1 As System.Windows.Forms.Label
End Class
