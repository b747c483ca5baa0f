' A modal calendar dialog that lets the user pick one day and hands it back as display text.
' PickDate chooses the starting month from a default string, the last picked value shared by all
' instances, or now, then shows the dialog. The Load handler builds 31 day buttons once and calls
' SetCalendar, which lays out this month's buttons and refills the month combo. Navigation buttons
' and the combo shift _currentDate and call SetCalendar again; clicking a day stores its Tag and
' closes with OK.
Option Compare Text

Public Class frmDate
    Private _currentDate As Date = Now
    Private _buttonList As New List(Of Button)
    Private _datePicked As String = ""
    Private _currentButton As Button
    ''' <summary>
    ''' Shared by every instance, and written only when DatePicked is read, not when a day is
    ''' clicked.
    ''' </summary>
    Private Shared _LastDate As String = ""
    Public ReadOnly Property DatePicked() As String
        Get
            _LastDate = _datePicked
            Return _datePicked
        End Get

    End Property
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        'go on month
        _currentDate = DateAdd("M", 1, _currentDate)
        SetCalendar()
    End Sub

    Private Sub SetCalendar()
        ' Detached so that refilling the combo and setting SelectedIndex below don't fire
        ' cboMonth_TextChanged, which would move _currentDate and call back into SetCalendar.
        RemoveHandler cboMonth.TextChanged, AddressOf cboMonth_TextChanged
        Dim iYear As Integer = Year(_currentDate)
        Dim iMonth As Integer = Month(_currentDate)
        Dim dtStart As Date = DateSerial(iYear, iMonth, 1)
        Dim dtEnd As Date = DateAdd("d", -1, DateAdd("M", 1, dtStart))
        Dim iFirstWeekDay As Integer = dtStart.DayOfWeek
        ' DayOfWeek gives Sunday as 0; mapping it to 7 makes columns run Monday (column 0) to
        ' Sunday (column 6).
        If iFirstWeekDay = 0 Then
            iFirstWeekDay = 7
        End If
        Dim iMonthTotalDay As Integer = DateDiff("d", dtStart, dtEnd, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
        ' Days left after the first row, which holds 8 - iFirstWeekDay days. For March 2024,
        ' starting Friday (5), the first row holds 3 days, leaving 28; Int(28 / 7) = 4 with no
        ' remainder, so 5 rows.
        Dim iDays2Calc As Integer = iMonthTotalDay - (7 - iFirstWeekDay + 1)
        Dim iTotalWeek As Integer = 1 + Int(iDays2Calc / 7)
        If iDays2Calc Mod 7 > 0 Then
            iTotalWeek += 1
        End If
        'start calculate
        Dim iHeight As Integer = pnCalendar.Height - lblWeekday1.Top - lblWeekday1.Height
        Dim iwidth As Integer = pnCalendar.Width
        Dim iGap As Integer = 3
        ' Eight gaps across: one before each of the seven columns plus one at the right edge.
        Dim iMargin As Integer = 8 * iGap
        Dim iButtonWidth As Integer = Int((iwidth - iMargin) / 7)
        ' Reused vertically: one gap above each row plus one below the last.
        iMargin = (iTotalWeek + 1) * iGap
        Dim iButtonHeight As Integer = Int((iHeight - iMargin) / iTotalWeek)
        Dim iDayCounter As Integer = 1
        ' Hides all 31, so months shorter than 31 days leave the trailing buttons hidden.
        For n As Integer = 0 To 30
            _buttonList(n).Visible = False
        Next
        For iRowCounter As Integer = 0 To iTotalWeek - 1

            For iColCounter As Integer = 0 To 6
                If iRowCounter = 0 Then 'first
                    ' Skips first-row cells before the 1st; iDayCounter does not advance for them.
                    If iColCounter < (iFirstWeekDay - 1) Then
                        Continue For
                    End If
                End If
                ' Button index n - 1 shows day n, because Load created them in order with Text =
                ' i.
                Dim bt As Button = _buttonList.Item(iDayCounter - 1)
                bt.Width = iButtonWidth
                bt.Height = iButtonHeight
                bt.Left = iGap + iColCounter * (iGap + iButtonWidth)
                bt.Top = lblWeekday1.Top + lblWeekday1.Height + iGap + iRowCounter * (iGap + iButtonHeight)
                ' The Tag is the value cmdDate_Click returns through _datePicked.
                bt.Tag = bmBase.DateDisp(DateSerial(iYear, iMonth, iDayCounter), "")
                bt.Visible = True
                iDayCounter += 1
                ' Leaves only the column loop; the row count computed above makes the outer loop
                ' end at the same row.
                If iDayCounter > dtEnd.Day Then
                    Exit For
                End If
            Next


        Next
        cboMonth.Items.Clear()
        ' The combo lists 25 months: twelve earlier ones, the shown month at index 12, then twelve
        ' later ones.
        For n As Integer = 12 To 1 Step -1
            Dim dt As Date = DateAdd(DateInterval.Month, n * -1, dtStart)
            cboMonth.Items.Add(_T(dt.Year & "年" & Format(dt.Month, "00") & "月", ""))
        Next
        cboMonth.Items.Add(_T(dtStart.Year & "年" & Format(dtStart.Month, "00") & "月", ""))
        For n As Integer = 1 To 12
            Dim dt As Date = DateAdd(DateInterval.Month, n, dtStart)
            cboMonth.Items.Add(_T(dt.Year & "年" & Format(dt.Month, "00") & "月", ""))
        Next
        ' cboMonth_TextChanged relies on index 12 being the shown month.
        cboMonth.SelectedIndex = 12
        AddHandler cboMonth.TextChanged, AddressOf cboMonth_TextChanged

        If _currentButton IsNot Nothing Then
            _currentButton.ForeColor = Color.Black
        End If
        ' The index stays in range because DateAdd clamps the day; moving one month on from 31
        ' January gives the last day of February.
        _currentButton = _buttonList(_currentDate.Day - 1)
        _currentButton.ForeColor = Color.Red
    End Sub

    Private Sub cmdDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        _datePicked = TryCast(sender, Button).Tag
        ' Setting DialogResult closes the modal dialog, so ShowDialog in PickDate returns OK.
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub frmDatePicker_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim iLabelTop As Integer = 10
        Dim iUnitWidth As Integer = Int(pnCalendar.Width / 7)
        Dim lbs As New List(Of Label)
        lbs.Add(lblWeekday1)
        lbs.Add(lblWeekday2)
        lbs.Add(lblWeekday3)
        lbs.Add(lblWeekday4)
        lbs.Add(lblWeekday5)
        lbs.Add(lblWeekday6)
        lbs.Add(lblWeekday7)
        For n As Integer = 0 To lbs.Count - 1
            lbs(n).Text = _T(lbs(n).Text, "")
            ' Centres each label within one seventh of the panel width.
            lbs(n).Left = n * iUnitWidth + Int(iUnitWidth / 2) - Int(lbs(n).Width / 2)
            lbs(n).Top = iLabelTop
        Next
        For i As Integer = 1 To 31
            Dim bt As New Button
            bt.BackColor = Color.OldLace
            bt.FlatStyle = FlatStyle.Popup
            bt.Text = i
            bt.ForeColor = Color.Black
            bt.Visible = False
            bt.Font = New Font(bt.Font.FontFamily, 24)
            _buttonList.Add(bt)
            pnCalendar.Controls.Add(bt)
            AddHandler bt.Click, AddressOf cmdDate_Click
            AddHandler bt.MouseMove, AddressOf cmdDate_MouseMove
        Next
        SetCalendar()
    End Sub
    Private Sub cmdDate_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If _currentButton IsNot Nothing Then
            _currentButton.ForeColor = Color.Black
        End If
        ' Hovering moves the red highlight from the previous button to this one.
        _currentButton = TryCast(sender, Button)
        _currentButton.ForeColor = Color.Red
    End Sub
    Private Sub cmdPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrev.Click
        'Go Back Month

        _currentDate = DateAdd("M", -1, _currentDate)
        SetCalendar()
    End Sub

    Private Sub btnPrevYear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevYear.Click
        _currentDate = DateAdd("yyyy", -1, _currentDate)
        SetCalendar()
    End Sub

    Private Sub cmdNextYear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNextYear.Click
        _currentDate = DateAdd("yyyy", 1, _currentDate)
        SetCalendar()
    End Sub

    Private Sub cmdToday_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdToday.Click
        'Go TodayMonth
        _currentDate = Now
        SetCalendar()
    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        'Exit
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Returns True unless the dialog closes with Cancel, including through the window's close box;
    ''' the caller then reads DatePicked.
    ''' </summary>
    Public Function PickDate(Optional ByVal psDefaultDate As String = "", Optional psTitle As String = "") As Boolean
        PickDate = False

        If psTitle = "" Then
            psTitle = "選取日期"
        End If
        Me.Text = _T(psTitle, "")
        If psDefaultDate = "" Then
            ' With no default, the month of the last value read from DatePicked is reused.
            If _LastDate <> "" Then
                _currentDate = CVDate(_LastDate)
            Else
                _currentDate = Now
            End If
        Else
            ' An unparseable default falls back to the current date.
            If bmBase.IsDate(psDefaultDate) Then
                _currentDate = CVDate(psDefaultDate)
            Else
                _currentDate = Now
            End If
        End If
        If ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
            Exit Function
        End If

        Return True
    End Function

    Private Sub cboMonth_TextChanged(sender As Object, e As EventArgs)
        ' Offset from the centre entry: picking index 10 moves back two months.
        Dim iChangeMonth As Integer = cboMonth.SelectedIndex - 12
        _currentDate = DateAdd(DateInterval.Month, iChangeMonth, _currentDate)
        SetCalendar()
    End Sub
End Class
