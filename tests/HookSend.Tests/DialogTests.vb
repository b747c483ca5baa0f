''' <summary>The dialogs shown modally, as another program shows them, with their buttons pressed while they are shown.</summary>
Public Class DialogTests
    ''' <summary>
    ''' The search covers nested controls and takes the first match; with no match, indexing the
    ''' empty array throws.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal pForm As Form, ByVal psName As String) As T
        Return CType(pForm.Controls.Find(psName, True)(0), T)
    End Function

    ''' <summary>Once the form is shown, runs pAction on it.</summary>
    Private Shared Sub WhenShown(ByVal pForm As Form, ByVal pAction As Action)
        ' The handler runs inside the modal loop of ShowInput or PickDate, so its button presses
        ' happen while the call is still waiting for an answer.
        AddHandler pForm.Shown, Sub() pAction()
    End Sub

    ''' <summary>
    ''' Buttons are clicked in the order given.
    ''' </summary>
    Private Shared Sub Press(ByVal pForm As Form, ParamArray ByVal psButtons() As String)
        For Each sName As String In psButtons
            Find(Of Button)(pForm, sName).PerformClick()
        Next
    End Sub

    <Fact>
    Public Sub KeypadTypesBacksClearsAndConfirmsOrCancels()
        Dim sText As String = ""
        Dim iShown As Integer
        Dim oKeypad As New frmANumKey
        WhenShown(oKeypad, Sub()
                               iShown += 1
                               ' Starting from the default "9", pressing 1 and 2 gives 912, A is
                               ' typed and then removed by Back, cmdKey4 adds "-", and 3 gives
                               ' 912-3. On the second showing the handler just closes the form.
                               If iShown = 1 Then Press(oKeypad, "cmdNum1", "cmdNum2", "cmdKeyA", "cmdBack", "cmdKey4", "cmdNum3", "cmdOK") Else oKeypad.Close()
                           End Sub)
        Assert.True(oKeypad.ShowInput(sText, "9"))
        Assert.Equal("912-3", sText)
        ' Shown again and closed by its close box, the keypad confirmed before gives False.
        Assert.False(oKeypad.ShowInput(sText))

        oKeypad = New frmANumKey
        ' 9 is cleared, then 5 and Z give 5Z. Exit makes ShowInput return False, but the typed
        ' text is still passed back.
        WhenShown(oKeypad, Sub() Press(oKeypad, "cmdNum9", "cmdClear", "cmdNum5", "cmdKeyZ", "cmdExit"))
        Assert.False(oKeypad.ShowInput(sText))
        Assert.Equal("5Z", sText)
    End Sub

    ''' <summary>The keypad with a key raised on the form, as KeyPreview hands a key pressed in its box to the form.</summary>
    Private Class KeyedKeypad
        Inherits frmANumKey
        Public Sub PressKey(ByVal pKey As Keys)
            ' Calling OnKeyDown directly raises the form's KeyDown without a real keystroke.
            OnKeyDown(New KeyEventArgs(pKey))
        End Sub
    End Class

    <Fact>
    Public Sub KeypadConfirmsOnEnter()
        Dim sText As String = ""
        Dim oKeypad As New KeyedKeypad
        WhenShown(oKeypad, Sub()
                               Press(oKeypad, "cmdNum7")
                               ' The A key doesn't change the entry, since the result stays 7, and
                               ' Enter confirms it as OK does.
                               oKeypad.PressKey(Keys.A)
                               oKeypad.PressKey(Keys.Enter)
                           End Sub)
        Assert.True(oKeypad.ShowInput(sText))
        Assert.Equal("7", sText)
    End Sub

    <Fact>
    Public Sub PasswordEntryStartsEmptyAndMasksAndTheLabelShowsInTheTitle()
        Dim sText As String = ""
        Dim sSeen As String = ""
        Dim oKeypad As New frmANumKey
        WhenShown(oKeypad, Sub()
                               Dim txtKey As TextBox = Find(Of TextBox)(oKeypad, "txtKey")
                               ' The box is read before any key is pressed: it is empty even
                               ' though EnterPWD was given "1234", and it masks with '*'.
                               sSeen = "[" & txtKey.Text & "]" & txtKey.PasswordChar
                               Press(oKeypad, "cmdNum4", "cmdNum2", "cmdOK")
                           End Sub)
        Assert.True(oKeypad.EnterPWD(sText, "1234"))
        Assert.Equal("[]*", sSeen)
        Assert.Equal("42", sText)

        oKeypad = New frmANumKey
        WhenShown(oKeypad, Sub()
                               ' ShowInput2 puts the label in both the title and lblMsg, and the
                               ' default "3" in the box; pressing 1 adds to it, giving 31.
                               sSeen = oKeypad.Text & "|" & Find(Of Label)(oKeypad, "lblMsg").Text & "|" & Find(Of TextBox)(oKeypad, "txtKey").Text
                               Press(oKeypad, "cmdNum1", "cmdOK")
                           End Sub)
        Assert.True(oKeypad.ShowInput2(sText, "Quantity", "3"))
        Assert.Equal("Quantity|Quantity|3", sSeen)
        Assert.Equal("31", sText)
    End Sub

    ''' <summary>The day buttons that the calendar shows.</summary>
    Private Shared Function DayButtons(ByVal pForm As Form) As List(Of Button)
        ' Only visible buttons are counted, so the count matches the days in the month shown.
        Return Find(Of Panel)(pForm, "pnCalendar").Controls.OfType(Of Button)().Where(Function(b) b.Visible).ToList()
    End Function

    <Fact>
    Public Sub DatePickerShowsTheMonthOfTheDefaultAndGivesThePressedDay()
        Dim iDays As Integer
        Dim oPicker As New frmDate
        WhenShown(oPicker, Sub()
                               iDays = DayButtons(oPicker).Count
                               ' The default's month shows 28 days, and pressing day 15 closes the
                               ' picker with that day in DatePicked.
                               DayButtons(oPicker).First(Function(b) b.Text = "15").PerformClick()
                           End Sub)
        Assert.True(oPicker.PickDate("2026/02/10"))
        Assert.Equal(28, iDays)
        Assert.Equal("2026/02/15", oPicker.DatePicked)
    End Sub

    <Fact>
    Public Sub DatePickerMovesByMonthYearTodayAndTheListAndCancels()
        Dim oMonths As New List(Of String)
        Dim oPicker As New frmDate
        WhenShown(oPicker, Sub()
                               Dim cboMonth As ComboBox = Find(Of ComboBox)(oPicker, "cboMonth")
                               ' Next and previous month change the month and its day count (31,
                               ' then back to 28). Next year keeps the month in the following
                               ' year, and btnPrevYear returns to the first year. The empty entry
                               ' chooses index 11 in the month list, which is expected to show the
                               ' first month, and Today goes to the current month. Exit then makes
                               ' PickDate return False.
                               For Each sButton As String In {"cmdNext", "cmdPrev", "cmdNextYear", "btnPrevYear", "", "cmdToday"}
                                   If sButton = "" Then cboMonth.SelectedIndex = 11 Else Press(oPicker, sButton)
                                   oMonths.Add(cboMonth.Text & ":" & DayButtons(oPicker).Count)
                               Next
                               Press(oPicker, "cmdExit")
                           End Sub)
        Assert.False(oPicker.PickDate("2026/02/10"))
        Dim sToday As String = Today.Year & "年" & Format(Today.Month, "00") & "月:" & Date.DaysInMonth(Today.Year, Today.Month)
        Assert.Equal({"2026年03月:31", "2026年02月:28", "2027年02月:28", "2026年02月:28", "2026年01月:31", sToday}, oMonths.ToArray())
    End Sub
End Class
