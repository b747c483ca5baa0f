' A reusable on-screen keypad dialog that collects a short string from digit, letter and symbol
' buttons and hands it back to the caller. A caller uses ShowInput, ShowInput2 or EnterPWD. Each
' one resets mbInputOK, preloads txtKey, shows the form modally, copies txtKey.Text into the ByRef
' argument and returns whether OK ended the dialog. Every button appends through KeyIn. OK, Exit
' and the Enter key end the dialog by hiding the form rather than closing it, so the same instance
' can be shown again. Option Compare Text makes the string comparisons in this class
' case-insensitive.
Option Compare Text
Public Class frmANumKey
    ''' <summary>
    ''' Holds the default passed to the Show methods; initForm copies it into txtKey, but initForm
    ''' runs only once, from the constructor.
    ''' </summary>
    Private msDefault As String = ""
    ''' <summary>
    ''' Becomes True only in cmdOK_Click, and every entry point and cmdExit_Click reset it to False,
    ''' so after ShowDialog returns it tells accept apart from cancel.
    ''' </summary>
    Private mbInputOK As Boolean = False
    Private Declare Function ActivateKeyboardLayout Lib "user32" (ByVal HKL As Integer, ByVal flags As Integer) As Integer
    Private Declare Function GetKeyboardLayout Lib "user32" (ByVal dwLayout As Integer) As Integer
    ''' <summary>
    ''' The ANSI alias writes the layout identifier into the caller's string, so the buffer must
    ''' already be allocated to KL_NAMELENGTH characters.
    ''' </summary>
    Private Declare Function GetKeyboardLayoutName Lib "user32" Alias "GetKeyboardLayoutNameA" (ByVal pwszKLID As String) As Integer
    ' 取KeyBoard 鍵盤名稱 API
    Private Const KL_NAMELENGTH As Integer = 9
    Private Const HKL_NEXT As Integer = 1
    Private Const HKL_PREV As Integer = 0
    ' 分別需要的參數
    Private Sub SwitchKB()
        '----- 用來解決桌面的鍵盤跟程式內的變換鍵盤的问題
        On Error GoTo L1

        ' The buffer is pre-filled with spaces so the API has room to write into it.
        Dim strBuf As String = Space(KL_NAMELENGTH), lngLayout As Integer

        ' Passing 0 asks for the layout of the calling thread.
        lngLayout = GetKeyboardLayout(0)
        GetKeyboardLayoutName(strBuf)
        If LeftFS(strBuf, 4) <> "0000" Then
        End If

L0:
        On Error Resume Next
        Exit Sub
' The handler logs through ErrorProc, then Resume Next continues after the failing statement and
' falls through to L0, so the sub never raises.
L1:
        ErrorProc("frmANumKey_SwitchKB")
        Resume Next
    End Sub
    ''' <summary>
    ''' Called once from the constructor after InitializeComponent, because it touches txtKey. If a
    ''' step fails, ErrorSave logs it and Resume Next carries on, so the cursor is still restored to
    ''' Default.
    ''' </summary>
    Private Sub initForm()
        On Error GoTo L1
        Me.Cursor = Cursors.WaitCursor
        SwitchKB()
        txtKey.Text = msDefault
        ' Puts the caret after the preloaded text, so typing continues at the end.
        txtKey.SelectionStart = Len(txtKey.Text)
        mbInputOK = False

        ' CCenterForm is given the form itself.
        CCenterForm(Me)
        Me.Text = ""
        Me.Cursor = Cursors.Default
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorSave("initForm", "")
        Resume Next
    End Sub
    Private Sub fmKB_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter takes the same path as clicking OK, so the accept logic lives in one place.
        If e.KeyCode = Keys.Enter Then
            cmdOK.PerformClick()
        End If
    End Sub
    Private Sub fmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' The cancel path leaves mbInputOK False, so the Show methods return False even though
    ''' psInputText still receives whatever was typed.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        On Error Resume Next
        mbInputOK = False
        ' Focus goes back to the box before hiding, so the next time the form is shown it starts
        ' with focus in the box.
        txtKey.Focus()
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Clearing leaves mbInputOK alone; only OK or Exit end the dialog.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        txtKey.Text = ""
        txtKey.Focus()
    End Sub
    ''' <summary>
    ''' Removes the last character whatever the caret position, e.g. "A12" has length 3, so Mid(…,
    ''' 1, 2) gives "A1"; an empty box is left as it is.
    ''' </summary>
    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        Dim IL, TL As Object

        IL = txtKey.Text
        TL = txtKey.TextLength
        If TL > 0 Then
            IL = Mid(IL, 1, TL - 1)
            txtKey.Text = IL
        End If
        txtKey.Focus()

        txtKey.SelectionStart = txtKey.Text.Length
    End Sub
    ''' <summary>
    ''' Every key button routes here, so this is the single place where the length limit is
    ''' enforced.
    ''' </summary>
    Private Sub KeyIn(ByVal psKey As String)
        Dim lsTemp As String
        lsTemp = ""

        lsTemp = txtKey.Text & psKey
        ' Rejects a key that would overflow the box, e.g. with MaxLength 4 and "1234", adding "5"
        ' gives length 5, so the text stays "1234". Keys always append at the end, never at the
        ' caret.
        If Len(lsTemp) <= txtKey.MaxLength Then
            txtKey.Text = lsTemp
        End If
        txtKey.Focus()
        txtKey.SelectionStart = txtKey.Text.Length
    End Sub
    Private Sub cmdNum0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum0.Click
        KeyIn("0")
    End Sub
    Private Sub cmdNum1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum1.Click
        KeyIn("1")
    End Sub
    Private Sub cmdNum2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum2.Click
        KeyIn("2")
    End Sub
    Private Sub cmdNum3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum3.Click
        KeyIn("3")
    End Sub
    Private Sub cmdNum4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum4.Click
        KeyIn("4")
    End Sub
    Private Sub cmdNum5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum5.Click
        KeyIn("5")
    End Sub
    Private Sub cmdNum6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum6.Click
        KeyIn("6")
    End Sub
    Private Sub cmdNum7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum7.Click
        KeyIn("7")
    End Sub
    Private Sub cmdNum8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum8.Click
        KeyIn("8")
    End Sub
    Private Sub cmdNum9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNum9.Click
        KeyIn("9")
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        On Error Resume Next
        ' Setting the flag before Hide matters, because hiding the form ends ShowDialog and the
        ' caller reads mbInputOK right afterwards.
        mbInputOK = True
        txtKey.Focus()
        Me.Hide()
    End Sub
    ''' <summary>
    ''' No As clause is given, so the Boolean comes back boxed as Object. The caller must check it,
    ''' because psInputText is filled on cancel too.
    ''' </summary>
    Public Function ShowInput(ByRef psInputText As String, Optional ByVal psDefault As String = "")
        Dim rtn
        rtn = False
        msDefault = psDefault
        mbInputOK = False
        lblMsg.Text = ""
        Me.Text = ""
        txtKey.Text = psDefault
        txtKey.Focus()
        txtKey.SelectionStart = Len(txtKey.Text)
        Try
            ' PasswordChar is reassigned because the same instance keeps the mask EnterPWD sets
            ' between calls.
            txtKey.PasswordChar = ""
            Me.ShowDialog()
        Catch ex As Exception

        End Try
        psInputText = txtKey.Text
        If mbInputOK Then rtn = True
        Return rtn
    End Function
    ''' <summary>
    ''' Works like ShowInput, but shows psLabel both in lblMsg and in the title bar.
    ''' </summary>
    Public Function ShowInput2(ByRef psInputText As String, ByVal psLabel As String, Optional ByVal psDefault As String = "")
        Dim rtn
        rtn = False
        msDefault = psDefault
        mbInputOK = False
        lblMsg.Text = psLabel
        txtKey.Text = psDefault
        Me.Text = psLabel
        txtKey.Focus()
        txtKey.SelectionStart = Len(txtKey.Text)
        Try
            txtKey.PasswordChar = ""
            Me.ShowDialog()
        Catch ex As Exception

        End Try
        psInputText = txtKey.Text
        If mbInputOK Then rtn = True
        Return rtn
    End Function
    ''' <summary>
    ''' Unlike the other entry points, it ignores psDefault for the box and always starts empty,
    ''' with the input masked.
    ''' </summary>
    Public Function EnterPWD(ByRef psInputText As String, Optional ByVal psDefault As String = "")
        'Input 密碼 Function
        On Error GoTo L1
        Dim IL, TL As Object
        IL = ""
        TL = ""
        EnterPWD = False

        txtKey.Text = ""
        msDefault = psDefault
        mbInputOK = False
        lblMsg.Text = ""
        Me.Text = ""
        txtKey.PasswordChar = "*"
        ' If this throws, ErrorProc logs it and Resume Next continues here, so psInputText and the
        ' result are still assigned from the current state.
        Me.ShowDialog()

        psInputText = txtKey.Text

        If mbInputOK Then EnterPWD = True
L0:
        On Error Resume Next
        Exit Function
L1:
        ErrorProc("EnterPWD")
        Resume Next
        Exit Function
    End Function
    Private Sub cmdKeyA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyA.Click
        KeyIn("A")
    End Sub
    Private Sub pnlKey_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlKey.Paint

    End Sub
    Private Sub cmdKeyQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyQ.Click
        KeyIn("Q")
    End Sub
    Private Sub cmdKeyZ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyZ.Click
        KeyIn("Z")
    End Sub
    Private Sub cmdKeyW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyW.Click
        KeyIn("W")
    End Sub
    Private Sub cmdKeyE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyE.Click
        KeyIn("E")
    End Sub
    Private Sub cmdKeyR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyR.Click
        KeyIn("R")
    End Sub
    Private Sub cmdKeyT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyT.Click
        KeyIn("T")
    End Sub
    Private Sub cmdKeyY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyY.Click
        KeyIn("Y")
    End Sub
    Private Sub cmdKeyU_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyU.Click
        KeyIn("U")
    End Sub
    Private Sub cmdKeyI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyI.Click
        KeyIn("I")
    End Sub
    Private Sub cmdKeyO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyO.Click
        KeyIn("O")
    End Sub
    Private Sub cmdKeyP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyP.Click
        KeyIn("P")
    End Sub
    ''' <summary>
    ''' The numbered cmdKey buttons insert symbols rather than digits; digits come only from the
    ''' cmdNum buttons.
    ''' </summary>
    Private Sub cmdKey1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKey1.Click
        KeyIn("%")
    End Sub
    Private Sub cmdKeyS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyS.Click
        KeyIn("S")
    End Sub
    Private Sub cmdKeyD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyD.Click
        KeyIn("D")
    End Sub
    Private Sub cmdKeyF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyF.Click
        KeyIn("F")
    End Sub
    Private Sub cmdKeyG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyG.Click
        KeyIn("G")
    End Sub
    Private Sub cmdKeyH_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyH.Click
        KeyIn("H")
    End Sub
    Private Sub cmdKeyJ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyJ.Click
        KeyIn("J")
    End Sub
    Private Sub cmdKeyK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyK.Click
        KeyIn("K")
    End Sub
    Private Sub cmdKeyL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyL.Click
        KeyIn("L")
    End Sub
    Private Sub cmdKeyX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyX.Click
        KeyIn("X")
    End Sub
    Private Sub cmdKeyC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyC.Click
        KeyIn("C")
    End Sub
    Private Sub cmdKeyV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyV.Click
        KeyIn("V")
    End Sub
    Private Sub cmdKeyB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyB.Click
        KeyIn("B")
    End Sub
    Private Sub cmdKeyN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyN.Click
        KeyIn("N")
    End Sub
    Private Sub cmdKeyM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeyM.Click
        KeyIn("M")
    End Sub
    Private Sub cmdKey3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKey3.Click
        KeyIn(".")
    End Sub
    Private Sub cmdKey2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKey2.Click
        KeyIn("/")
    End Sub
    Private Sub cmdKey4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKey4.Click
        KeyIn("-")
    End Sub
    Public Sub New()
        MyBase.New()
        ' 此為設計工具所需的呼叫。
        InitializeComponent()
        ' It runs while msDefault still holds its field initializer, so per-call defaults are
        ' applied by the Show methods instead.
        initForm()

    End Sub
    Private Sub cmdKey5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKey5.Click
        KeyIn(":")
    End Sub
    Private Sub cmdKey6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKey6.Click
        KeyIn("_")
    End Sub
    Private Sub cmdKey7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKey7.Click
        KeyIn("+")
    End Sub

End Class
