''' <summary>bmADODB's jobs on the global connection gCnt, with the settings a menu program leaves.</summary>
Public Class GlobalConnectionTests
    Private Shared Function ConnectLibraryDb() As FitsConnection
        ' The library tables are built through a FitsConnection, and the global gCnt is pointed at
        ' the same database. What the global helpers write can therefore be read back through cn.
        Dim cn As FitsConnection = DatabaseTests.NewLibraryDb()
        Assert.True(ConnectADO(cn.ConnectionString, gCnt))
        ' SetDBType sets gDBDscp and gGetDate for the dialect of this connection string.
        SetDBType(cn.ConnectionString)
        Return cn
    End Function

    ''' <summary>The text of the message box that pAction shows, which is then closed; Mono's message box keeps it in UIAMessage.</summary>
    Private Shared Function MessageShownBy(ByVal pAction As Action) As String
        Dim sText As String = Nothing
        ' The timer ticks on the UI thread every 100 ms and runs while the message box's own loop
        ' runs. It finds the open form that has the non-public UIAMessage property, keeps its text
        ' and closes the box, so pAction can return.
        Dim oTimer As New Timer With {.Interval = 100}
        AddHandler oTimer.Tick, Sub()
                                    For Each oForm As Form In Application.OpenForms
                                        Dim oMessage = oForm.GetType().GetProperty("UIAMessage", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                                        If oMessage IsNot Nothing Then
                                            sText = CStr(oMessage.GetValue(oForm))
                                            oTimer.Stop()
                                            oForm.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        oTimer.Start()
        pAction()
        oTimer.Dispose()
        ' The result is Nothing if no message box appeared.
        Return sText
    End Function

    <Fact>
    Public Sub ConnectOpensFromStringsSettingsAndTheIniFile()
        Dim cnt As ADODB.Connection = Nothing
        Dim sJet As String = NewJetDb()
        Assert.True(ConnectADO(sJet, cnt))
        ' State 1 is ADODB's open state.
        Assert.Equal(1, cnt.State)
        ' A server that can't be reached makes ConnectADO return False.
        Assert.False(ConnectADO("Provider=SQLOLEDB;Data Source=dbserver;Initial Catalog=shop", cnt))
        Dim sSQLite As String = "Driver=SQLite3 ODBC Driver;Database=" & Path.Combine(NewFolder(), "a.db")
        Assert.True(ConnectADO2(sSQLite, cnt))
        Assert.False(ConnectADO2("Provider=MSDAORA;Data Source=orcl", cnt))

        ' InitGCNT reads the program id from SYS/ID/APID and uses it as the key for the connection
        ' string and for the password stored as Encrypt's output. gCntStr then carries the
        ' password in plain form as a Jet database password clause.
        SaveSetting("SYS", "ID", "APID", "AP7")
        SaveSetting("ID_KIT", "ADOCntStr", "AP7", sJet)
        SaveSetting("ID_KIT", "DBPWD", "AP7", Encrypt("s3cret", "ID_KIT"))
        Assert.True(InitGCNT())
        Assert.Equal(1, gCnt.State)
        ' A Jet string gives ACCESS and now().
        Assert.Equal("ACCESS", gDBDscp)
        Assert.Equal("now()", gGetDate)
        Assert.Contains("Jet OLEDB:Database Password=s3cret;", gCntStr)

        Dim sOldIni As String = gINIFile
        Try
            ' gINIFile is pointed at a temporary file and restored in Finally, so later tests see
            ' the original path.
            gINIFile = Path.Combine(NewFolder(), "HookSend.ini")
            ' InitINIgCNT reads the connection string from the GCNT key in the PARAM section.
            File.WriteAllText(gINIFile, "[PARAM]" & vbCrLf & "GCNT=" & sSQLite & vbCrLf)
            Assert.True(InitINIgCNT())
            Assert.Equal("SQLITE", gDBDscp)
            ' A connection that fails is shown without its password.
            File.WriteAllText(gINIFile, "[PARAM]" & vbCrLf & "GCNT=Provider=SQLOLEDB;Data Source=dbserver;User ID=sa;Password=pw1;" & vbCrLf)
            Dim sShown As String = MessageShownBy(Sub() Assert.False(InitINIgCNT()))
            Assert.Contains("Password=****;", sShown)
            Assert.DoesNotContain("pw1", sShown)
        Finally
            gINIFile = sOldIni
        End Try
        SetDBType("Provider=SQLOLEDB;Data Source=dbserver")
        Assert.Equal("MS_SQL", gDBDscp)
        Assert.Equal("getDate()", gGetDate)
        gCnt = New ADODB.Connection With {.ConnectionString = "Provider=SQLOLEDB;Data Source=dbserver"}
        ' Without an argument, SetDBType reads gCnt's ConnectionString; the connection doesn't
        ' need to be open.
        SetDBType()
        Assert.Equal("MS_SQL", gDBDscp)
    End Sub

    <Fact>
    Public Sub GlobalConnectionHelpersReadWriteNumberLogAndDelete()
        Dim cn As FitsConnection = ConnectLibraryDb()
        ' These global helpers work through gCnt rather than a FitsConnection, and give the same
        ' results.
        Assert.True(SetParamValue("Mode", "A"))
        Assert.True(SetParamValue("Mode", "B"))
        Dim sValue As String = ""
        Assert.True(GetParamValue("mode", sValue))
        Assert.Equal("B", sValue)
        Assert.False(GetParamValue("Unknown", sValue))

        cn.Execute("insert into xxCODE (CodeType, Code, Dscp, Remark) values ('PAY', 'C1', 'Cash', 'till')")
        Dim sDscp As String = "", sRemark As String = ""
        ' The fourth argument receives Remark.
        Assert.True(GetCodeDscp("PAY", "C1", sDscp, sRemark))
        Assert.Equal("Cash|till", sDscp & "|" & sRemark)
        Assert.False(GetCodeDscp("PAY", "C9", sDscp))

        Dim iNo As Integer, sNo As String = ""
        For i As Integer = 1 To 3
            Assert.True(GetNextXXNo("SO", "A", iNo, sNo))
            Assert.Equal("A-00" & i, sNo)
        Next
        ' Every xxNO row is set, so the next number issued is exactly 1000, formatted as A1000.
        cn.Execute("update xxNO set NoNext = 1000")
        Assert.True(GetNextXXNo("SO", "A", iNo, sNo))
        Assert.Equal(1000, iNo)
        Assert.Equal("A1000", sNo)

        gUserID = "U2"
        ' In the three-argument form, today's date becomes ActionID, and line breaks are dropped
        ' from the message, giving line1line2.
        WriteAPLog("PROG1", "why", "line1" & vbCrLf & "line2")
        ' In the four-argument form the arguments go to ActionID, LogMsg and Remark in turn.
        WriteAPLog("PROG1", "ACT", "msg", "remark")
        Dim rs As FitsRS = cn.Execute("select UserID, ProgID, ActionID, LogMsg, Remark from xxAPLOG order by RNo")
        Assert.Equal("U2|PROG1|" & Format(Today, "yyyyMMdd") & "|line1line2|why", rs.WriteToLine(False, "|"))
        rs.MoveNext()
        Assert.Equal("U2|PROG1|ACT|msg|remark", rs.WriteToLine(False, "|"))

        Assert.True(TableExists(gCnt, "Item"))
        Assert.False(TableExists(gCnt, "NoSuchTable"))
        cn.Execute("insert into Item (Code) values ('A')")
        cn.Execute("insert into Item (Code) values ('B')")
        ' Appending "" turns the Long into the string that the global helpers take.
        Dim sRNo As String = cn.GetNewRNo() & ""
        Assert.Equal("B", GetRecByRNo("Item", sRNo).Fields("Code").Value)
        Assert.True(DeleteByRNo("Item", sRNo))
        ' Deleting a second time returns False, so the result reports whether a row was removed.
        Assert.False(DeleteByRNo("Item", sRNo))
        Assert.True(DeleteByKey("Item", "Code", "A"))
        Assert.False(DeleteByKey("Item", "Code", "A"))
        ' The size query reads SQL Server's sysfiles, which no database here has.
        Assert.False(CheckDBSizeMB())
        ' On a lost connection the lookups fail instead of reading a record set that is not there.
        gCnt.Close()
        Assert.False(GetParamValue("Mode", sValue))
        Assert.False(GetCodeDscp("PAY", "C1", sDscp))

        ' gCnt moves to a fresh SQLite database with its own xxNO, so numbering starts again at 1
        ' there.
        Dim sq As FitsConnection = DatabaseTests.NewLibraryDb("Driver=SQLite3 ODBC Driver;Database=" & Path.Combine(NewFolder(), "no.db"))
        Assert.True(ConnectADO(sq.ConnectionString, gCnt))
        SetDBType(sq.ConnectionString)
        For i As Integer = 1 To 2
            Assert.True(GetNextXXNo("SO", "A", iNo, sNo))
            Assert.Equal(i & "|A-00" & i, iNo & "|" & sNo)
        Next
    End Sub

    <Fact>
    Public Sub RightsComeFromTheMenuSettingsAndTheUserTables()
        SaveSetting("SYS", "ID", "UserID", "")
        Dim sMsg As String = ""
        ' With an empty UserID, SetRight fails before reading any tables.
        Assert.False(SetRight("AP101", sMsg))
        Assert.Equal("No UserID!", sMsg)

        ' NewJetDb is given the file name here, and the menu database's connection string is
        ' stored where SetRight looks for it.
        Dim menu As New FitsConnection(NewJetDb("IDMENU.mdb"))
        menu.Execute("create table ID_User (UserID varchar(20), UserPwd varchar(50), PwdUpdDate datetime)")
        menu.Execute("create table ID_Right (GrpID varchar(20), ProgID varchar(20), RFlag varchar(1), AFlag varchar(1), DFlag varchar(1), UFlag varchar(1), QFlag varchar(1), PFlag varchar(1))")
        menu.Execute("insert into ID_User (UserID, UserPwd) values ('U1', 'pw')")
        menu.Execute("insert into ID_Right values ('G1', 'AP101', 'Y', 'Y', 'N', 'Y', 'Y', 'N')")
        menu.Execute("insert into ID_Right values ('G1', 'BKSendBHQ', 'N', 'Y', 'Y', 'Y', 'Y', 'Y')")
        SaveSetting("SYS", "ID", "IDMENUCNTSTR", menu.ConnectionString)
        For Each sProg As String In {"AP101.exe", "APSENDHQ"}
            ' GrpID and UserID are saved again on each pass because SetRight clears UserID, as the
            ' check that follows shows.
            SaveSetting("SYS", "ID", "GrpID", "G1")
            SaveSetting("SYS", "ID", "UserID", "U1")
            ' "AP101.exe" finds the AP101 rights, so the .exe suffix doesn't stop the match.
            Dim bRight As Boolean = SetRight(sProg, sMsg)
            Assert.Equal("", GetSetting("SYS", "ID", "UserID", ""))
            If sProg = "APSENDHQ" Then
                ' Found under the name the menu knows it by, where running is not allowed.
                Assert.False(bRight)
                Assert.Equal("ErrorNoRunRight", sMsg)
            Else
                Assert.True(bRight)
                Assert.Equal("pw", gUserPwd)
                ' The A, D, U, Q and P flags of the AP101 row go to the globals; RFlag has no
                ' global here.
                Assert.Equal("Y|N|Y|Y|N", gAFlag & "|" & gDFlag & "|" & gUFlag & "|" & gQFlag & "|" & gPFlag)
            End If
        Next

        Assert.True(ConnectADO(menu.ConnectionString, gCnt))
        SetDBType(menu.ConnectionString)
        ' The result follows the row's RFlag: Y for AP101 gives True, N for BKSendBHQ gives False,
        ' and no row at all gives False.
        Assert.True(ChkRight("G1", "AP101"))
        Assert.False(ChkRight("G1", "BKSendBHQ"))
        Assert.False(ChkRight("G1", "AP999"))
        ' The new password is stored in a form that Encrypt turns back into newpw.
        Assert.True(UpdUserPwd("newpw", "U1"))
        Dim sStored As String = menu.Execute("select UserPwd from ID_User")(0)
        Assert.NotEqual("newpw", sStored)
        Assert.Equal("newpw", Encrypt(sStored, "ID_KIT"))
        gCnt.Close()
        ' Once gCnt is closed, ChkRight returns False.
        Assert.False(ChkRight("G1", "AP101"))
    End Sub

    <Fact>
    Public Sub MessagesComeFromTheMessageFileWithTheirPlaceholdersFilled()
        gWorkDir = NewFolder()
        ' InitMsgDB creates IDMSG.MDB with a Msg table in gWorkDir.
        Assert.True(InitMsgDB())
        Dim sFile As String = Path.Combine(gWorkDir, "IDMSG.MDB")
        Assert.True(File.Exists(sFile))
        Dim msg As New FitsConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sFile)
        msg.Execute("insert into Msg (MsgID, MsgText) values ('M001', 'Item %%1 of %%2 in %%3')")
        ' %%1, %%2 and %%3 are filled from the arguments in order. Placeholders without an
        ' argument stay as they are, and an unknown id returns the id itself.
        Assert.Equal("Item a of b in c", IDMsg("M001", "a", "b", "c"))
        Assert.Equal("Item a of %%2 in %%3", IDMsg("M001", "a"))
        Assert.Equal("M404", IDMsg("M404", "a"))
    End Sub

    <Fact>
    Public Sub RowsGoToTextAndCsvFilesAndLoadBack()
        Dim cn As FitsConnection = ConnectLibraryDb()
        cn.Execute("insert into Item (Code, Qty, Price, Made) values ('A', 1, 2.0, '2026-01-05 08:00:00')")
        cn.Execute("insert into Item (Code, Qty, Price, Made) values ('B', 0, 3.25, null)")
        Dim sDir As String = NewFolder()
        Dim sText As String = Path.Combine(sDir, "item.txt")
        ' With True, WriteToText writes a header and plain comma-joined values, with none of the
        ' CSV quoting.
        Assert.True(WriteToText(sText, gCnt.Execute("select Code, Qty from Item order by Code"), True))
        Assert.Equal({"Code,Qty", "A,1", "B,0"}, File.ReadAllLines(sText))

        Dim sCsv As String = Path.Combine(sDir, "item.csv")
        Assert.True(WriteToCSV(sCsv, "Item", gCnt.Execute("select * from Item order by Code")))
        ' The CSV file starts with the TABLECSV_ line that names the table, followed by the
        ' header.
        Assert.Equal("TABLECSV_Item|Code,Qty,Price,Made", String.Join("|", File.ReadAllLines(sCsv).Take(2)))
        ' A value that can't be written as text fails the export and leaves the file free.
        cn.Execute("create table Pic (Code varchar(10), Photo blob)")
        cn.Execute("insert into Pic values ('P1', x'0102')")
        Dim sPic As String = Path.Combine(sDir, "pic.csv")
        Assert.False(WriteToCSV(sPic, "Pic", gCnt.Execute("select * from Pic")))
        File.AppendAllText(sPic, "")
        ' The True form finds the table from the file's TABLECSV_ line. Item still holds only A
        ' and B afterwards, so the load adds no second copies of those rows.
        Assert.True(LoadTextToDB_ToBeDeleted(sCsv, True, gCnt))
        Dim rs As FitsRS = cn.Execute("select Code, Qty, Price, Made from Item order by Code")
        Assert.Equal("A|1|2|2026/01/05 08:00:00", rs.WriteToLine(False, "|"))
        rs.MoveNext()
        Assert.Equal("B", rs("Code"))
        Assert.False(rs.MoveNext())

        Dim sSaved As String = Path.Combine(sDir, "saved.csv")
        ' SaveRST2CSV writes the quoted form without the TABLECSV_ line, so LoadText2DB can read
        ' it with the table named separately.
        Assert.True(SaveRST2CSV(gCnt.Execute("select * from Item order by Code"), sSaved))
        Assert.Equal({"Code,Qty,Price,Made", "'A',1,2,'2026/01/05 08:00:00'"}, File.ReadAllLines(sSaved).Take(2).ToArray())
        File.AppendAllText(sSaved, "'C',5" & vbCrLf & "'D,E',6,1.5,NULL" & vbCrLf)
        cn.Execute("create table Item2 (Code varchar(10), Qty integer, Price double, Made datetime)")
        Dim iRecords, iErrors As Integer
        ' As with FitsConnection.LoadText, the four data lines count as 4 records, and the short C
        ' line as 1 error.
        Assert.True(LoadText2DB(sSaved, "Item2", gCnt, iRecords, iErrors))
        Assert.Equal(4, iRecords)
        Assert.Equal(1, iErrors)
        Assert.Equal("A|1|2|2026/01/05 08:00:00", cn.Execute("select Code, Qty, Price, Made from Item2 order by Code").WriteToLine(False, "|"))
        ' The quoted 'D,E' line keeps its comma and loads with its numbers.
        Assert.Equal("6|1.5", cn.Execute("select Qty, Price from Item2 where Code = 'D,E'").WriteToLine(False, "|"))
    End Sub
End Class
