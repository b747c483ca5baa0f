''' <summary>
''' Checks FitsConnection and the FitsRS record sets it returns against throwaway Jet and SQLite
''' databases. Each test builds its own database through NewLibraryDb or NewJetDb in a new folder,
''' so tests share no tables; the global gUserID is their only shared state. A typical test writes
''' rows with Execute or ExecuteCMD, or through a library helper, and then reads them back as text
''' through a record set. The values come back as strings, so the assertions also fix the text
''' formats for numbers, dates and nulls that the library produces. The same helpers run on both
''' backends, and the SQL dialect is chosen from the connection string.
''' </summary>
Public Class DatabaseTests
    ''' <summary>The shared tables that the library's SQL names, as a Jet database holds them; Jet compares text without regard to case.</summary>
    Friend Shared Function NewLibraryDb(Optional ByVal psCntStr As String = "") As FitsConnection
        ' An empty argument gives a fresh Jet database; any other string is used as given, such as
        ' the SQLite ODBC string in the numbering test. The collate nocase columns make lookups on
        ' ParamID, CodeType, Code and Dscp ignore case, which is why "mode" finds the value
        ' written under "Mode".
        Dim cn As New FitsConnection(If(psCntStr = "", NewJetDb(), psCntStr))
        cn.Execute("create table xxPARAM (ParamID varchar(30) collate nocase, ParamValue varchar(255), FileDate datetime, UpdDate datetime)")
        cn.Execute("create table xxCODE (RNo integer primary key autoincrement, CodeType varchar(20) collate nocase, Code varchar(20) collate nocase, Dscp varchar(50) collate nocase, ProgCode varchar(20), Remark varchar(255), FileDate datetime)")
        ' xxNO has no key and holds one row per NoCode and NoBy pair, with NoNext as the next
        ' number to hand out; after issuing 1000 the row holds 1001.
        cn.Execute("create table xxNO (NoCode varchar(20), NoBy varchar(20), NoNext integer, FileDate datetime, UpdDate datetime)")
        cn.Execute("create table xxAPLOG (RNo integer primary key autoincrement, UserID varchar(20), LoginWS varchar(50), ProgID varchar(50), ActionID varchar(20), LogMsg varchar(255), Remark varchar(255), FileDate datetime)")
        ' The autoincrement RNo is what GetNewRNo, GetRecByRNo and DelByRNo work from in the
        ' record helper test.
        cn.Execute("create table Item (RNo integer primary key autoincrement, Code varchar(10), Qty integer, Price double, Made datetime)")
        Return cn
    End Function

    <Fact>
    Public Sub JetConnectionRunsInsertAndSelectAndReadsTheRowBack()
        Dim cn As New FitsConnection(NewJetDb())
        Assert.True(cn.IsOpen)
        ' This Item table is built without RNo because the test opens its own Jet database instead
        ' of calling NewLibraryDb.
        cn.Execute("create table Item (Code varchar(10), Qty integer, Price double, Made datetime)")
        cn.Execute("insert into Item (Code, Qty, Price, Made) values ('A1', 3, 12.5, '2026-02-10 08:30:00')")
        Dim rs As FitsRS = cn.Execute("select Code, Qty, Price, Made from Item")
        Assert.False(rs.EOF)
        Assert.Equal("A1", rs(0))
        ' A field looked up by name ignores case, so "qty" finds Qty, and every value is read as a
        ' string.
        Assert.Equal("3", rs("qty"))
        Assert.Equal("12.5", rs("Price"))
        ' A date inserted with dashes reads back with slashes and a 24-hour time.
        Assert.Equal("2026/02/10 08:30:00", rs("Made"))
        ' With only one row, MoveNext steps past it and returns False.
        Assert.False(rs.MoveNext())
    End Sub

    <Fact>
    Public Sub ConnectionKnowsItsDialectReopensAndKeepsTransactions()
        Dim cn As FitsConnection = NewLibraryDb()
        Assert.Equal(DBType.Access, cn.Dscp)
        Assert.Equal("now()", cn.GetDateString)
        ' A Jet date literal is wrapped in #; a value that isn't a date becomes the bare null
        ' literal, not a quoted string.
        Assert.Equal("#2026/02/10#", cn.QuotDate(#2/10/2026#))
        Assert.Equal("null", cn.QuotDate("not a date"))
        Dim sq As New FitsConnection("Driver=SQLite3 ODBC Driver;Database=" & Path.Combine(NewFolder(), "a.db"))
        Assert.Equal(DBType.SQLite, sq.Dscp)
        Assert.Equal("'2026/02/10'", sq.QuotDate("2026/02/10"))
        ' The two-argument constructor reuses the SQLite connection object but takes its dialect
        ' from the second string. This lets Oracle's TO_DATE form, with the full time, be checked
        ' without an Oracle server.
        Dim ora As New FitsConnection(sq.Connection, "Provider=MSDAORA;Data Source=orcl")
        Assert.Equal("TO_DATE('2026/02/10 00:00:00', 'YYYY/MM/DD HH24:MI:SS')", ora.QuotDate(#2/10/2026#))

        Dim sCntStr As String = cn.ConnectionString
        cn.Close()
        Assert.False(cn.IsOpen)
        ' Open reconnects with the same ConnectionString, and a second close-and-open cycle works
        ' as well.
        Assert.True(cn.Open())
        Assert.Equal(sCntStr, cn.ConnectionString)
        cn.Close()
        Assert.True(cn.Open())

        cn.BeginTrans()
        cn.Execute("insert into Item (Code) values ('X')")
        cn.RollbackTrans()
        ' The rollback discards the 'X' row, so the table is empty again.
        Assert.True(cn.Execute("select * from Item").EOF)
        cn.BeginTrans()
        cn.Execute("insert into Item (Code) values ('Y')")
        cn.CommitTrans()
        Assert.Equal("Y", cn.Execute("select Code from Item")(0))
        ' Jet's #date# literal compares with a date that Jet's now() stamped.
        cn.Execute("insert into Item (Code, Made) values ('N', " & cn.GetDateString & ")")
        ' The half-open range from today to tomorrow counts only the 'N' row; the committed 'Y'
        ' row has a null Made date and is not counted.
        Assert.Equal("1", cn.Execute("select count(*) from Item where Made >= " & cn.QuotDate(Today) & " and Made < " & cn.QuotDate(Today.AddDays(1)))(0))
    End Sub

    <Fact>
    Public Sub ExecuteSetReadsFieldsAndMovesWhileExecuteMovesOnlyForward()
        Dim cn As FitsConnection = NewLibraryDb()
        cn.Execute("insert into Item (Code, Qty, Price, Made) values ('A', 1, 2.0, '2026-01-05')")
        cn.Execute("insert into Item (Code, Qty, Price, Made) values ('B', 0, 3.25, null)")
        Dim iAffected As Integer
        ' ExecuteCMD reports success and returns the affected count ByRef; both rows are updated,
        ' so the count is 2.
        Assert.True(cn.ExecuteCMD("update Item set Qty = Qty + 1", iAffected))
        Assert.Equal(2, iAffected)

        ' ExecuteSet returns a set that can move both ways, unlike the forward-only set from
        ' Execute at the end of this test.
        Dim rs As FitsRS = cn.ExecuteSet("select Code, Qty, Price, Made from Item order by Code")
        Assert.Equal(4, rs.FieldCount)
        Assert.Equal("Price", rs.FieldName(2))
        Assert.Equal(2, rs.IndexOf("price"))
        Assert.Equal(-1, rs.IndexOf("nothing"))
        ' An unknown field name gives -1 from IndexOf and an empty string from the indexer, not an
        ' error.
        Assert.Equal("", rs("nothing"))
        ' Column types fold into the Text, Numeric and DateTime kinds.
        Assert.Equal(FitsDataType.Text, rs.DataType(0))
        Assert.Equal(FitsDataType.Numeric, rs.DataType(1))
        Assert.Equal(FitsDataType.DateTime, rs.DataType(3))
        Assert.True(rs.BOF = False AndAlso rs.EOF = False)
        ' 2.0 reads as "2" with no trailing zero, and a date with no time part reads without a
        ' time.
        Assert.Equal("2", rs("Price"))
        Assert.Equal("2026/01/05", rs("Made"))
        ' MoveLast lands on row B but returns False, and MoveFirst does the same further on, so
        ' their result is not a "row found" flag.
        Assert.False(rs.MoveLast())
        Assert.Equal("B", rs(0))
        Assert.Equal("3.25", rs(2))
        ' A null date reads as an empty string.
        Assert.Equal("", rs(3))
        Assert.True(rs.MovePrevious())
        Assert.Equal("A", rs(0))
        ' Stepping back from the first row returns False.
        Assert.False(rs.MovePrevious())
        Assert.False(rs.MoveFirst())
        Assert.Equal("A", rs(0))

        Dim rsForward As FitsRS = cn.Execute("select Code from Item")
        ' The forward-only set from Execute throws on MoveFirst and MoveLast.
        Assert.Throws(Of Exception)(Function() rsForward.MoveFirst())
        Assert.Throws(Of Exception)(Function() rsForward.MoveLast())
    End Sub

    <Fact>
    Public Sub ExportedRowsLoadBackAndMisfitLinesAreCounted()
        Dim cn As FitsConnection = NewLibraryDb()
        cn.Execute("insert into Item (Code, Qty, Price, Made) values ('A', 1, 2.0, '2026-01-05')")
        cn.Execute("insert into Item (Code, Qty, Price, Made) values ('B', 0, 3.25, null)")
        Dim sFile As String = Path.Combine(NewFolder(), "item.csv")
        ' WriteText writes a header of field names. Text and dates are in single quotes, numbers
        ' are bare, and null is written as NULL.
        Assert.True(cn.WriteText("select * from Item order by Code", sFile))
        Assert.Equal({"Code,Qty,Price,Made", "'A',1,2,'2026/01/05'", "'B',0,3.25,NULL"}, File.ReadAllLines(sFile))
        Dim rs As FitsRS = cn.Execute("select Code, Qty, Made from Item order by Code")
        ' WriteToLine(False, "|") gives the current row unquoted, joined by the given separator.
        Assert.Equal("A|1|2026/01/05", rs.WriteToLine(False, "|"))
        Dim sCsv As String = Path.Combine(NewFolder(), "item2.csv")
        ' WriteToCSV puts a TABLECSV_ line naming the table ahead of the same header and quoting
        ' that WriteText uses.
        Assert.True(rs.WriteToCSV(sCsv, "Item"))
        Assert.Equal({"TABLECSV_Item", "Code,Qty,Made", "'A',1,'2026/01/05'", "'B',0,NULL"}, File.ReadAllLines(sCsv))
        ' The export has already moved through the rows, so the set then yields an empty line.
        Assert.Equal("", rs.WriteToLine())
        ' WriteToFile returns False when the target folder doesn't exist, rather than creating it.
        Assert.False(cn.Execute("select Code from Item").WriteToFile(Path.Combine(NewFolder(), "none", "item.csv")))
        ' A connection to a server that isn't there makes WriteText return False.
        Assert.False(New FitsConnection("Provider=SQLOLEDB;Data Source=dbserver").WriteText("select * from Item", sFile))

        ' 'C',5 has two fields for four columns, making it a misfit line; the quoted 'D,E' keeps
        ' its comma as one field.
        File.AppendAllText(sFile, "'C',5" & vbCrLf & "'D,E',6,1.5,NULL" & vbCrLf)
        cn.Execute("create table Item2 (Code varchar(10), Qty integer, Price double, Made datetime)")
        Dim iRecords, iErrors As Integer
        ' LoadText counts every data line in iRecords, so A, B, C and D,E give 4. The short C line
        ' is counted in iErrors as 1, and only three rows reach Item2.
        Assert.True(cn.LoadText(sFile, "Item2", iRecords, iErrors))
        Assert.Equal(4, iRecords)
        Assert.Equal(1, iErrors)
        Dim rsBack As FitsRS = cn.Execute("select Code, Qty, Price, Made from Item2 order by Code")
        Assert.Equal("A|1|2|2026/01/05", rsBack.WriteToLine(False, "|"))
        rsBack.MoveNext()
        Assert.Equal("B|0|3.25|NULL", rsBack.WriteToLine(False, "|"))
        rsBack.MoveNext()
        ' A quoted text value keeps its comma.
        Assert.Equal("D,E|6|1.5|NULL", rsBack.WriteToLine(False, "|"))
        Assert.False(rsBack.MoveNext())
        ' A missing file gives False.
        Assert.False(cn.LoadText(Path.Combine(NewFolder(), "none.csv"), "Item2", iRecords, iErrors))
    End Sub

    <Fact>
    Public Sub ParametersAreWrittenThenReadAndAnUnknownOneGivesItsDefault()
        Dim cn As FitsConnection = NewLibraryDb()
        ' The Param setter writes to xxPARAM, and the getter finds the value again under a
        ' different case.
        cn.Param("Mode") = "A"
        Assert.Equal("A", cn.Param("mode"))
        ' SetParamValue updates the existing row instead of adding one, so xxPARAM still holds one
        ' row.
        Assert.True(cn.SetParamValue("Mode", "B"))
        Dim sValue As String = ""
        Assert.True(cn.GetParamValue("Mode", sValue))
        Assert.Equal("B", sValue)
        Assert.Equal("1", cn.Execute("select count(*) from xxPARAM")(0))
        ' For an unknown name, the method returns False and clears the ByRef value to "".
        Assert.False(cn.GetParamValue("Unknown", sValue))
        Assert.Equal("", sValue)
        Assert.Equal("dflt", cn.Param("Unknown", "dflt"))
    End Sub

    <Fact>
    Public Sub CodesAreWrittenAndFoundByCodeAndByDescription()
        Dim cn As FitsConnection = NewLibraryDb()
        ' The CodeDscp setter inserts a missing code and updates it on the second write, leaving
        ' one row.
        cn.CodeDscp("UNIT", "BOX") = "Box"
        Assert.Equal("Box", cn.CodeDscp("UNIT", "BOX"))
        cn.CodeDscp("UNIT", "BOX") = "Carton"
        Assert.Equal("Carton", cn.CodeDscp("UNIT", "BOX"))
        Assert.Equal("1", cn.Execute("select count(*) from xxCODE")(0))
        cn.Execute("insert into xxCODE (CodeType, Code, Dscp, ProgCode, Remark) values ('PAY', 'C1', 'Cash', 'P01', 'at the till')")
        Dim sDscp As String = "", sProg As String = "", sRemark As String = ""
        ' GetCode fills Dscp, ProgCode and Remark through its ByRef arguments.
        Assert.True(cn.GetCode("PAY", "C1", sDscp, sProg, sRemark))
        Assert.Equal({"Cash", "P01", "at the till"}, {sDscp, sProg, sRemark})
        Assert.True(cn.GetCodeDscp("PAY", "C1", sDscp))
        Assert.True(cn.GetProgCode("PAY", "C1", sProg))
        Assert.Equal("P01", sProg)
        ' The default indexer cn(type, code) returns Remark, not Dscp.
        Assert.Equal("at the till", cn("PAY", "C1"))
        ' Code looks up in reverse, from description to code, and gives "" when nothing matches.
        Assert.Equal("C1", cn.Code("PAY", "Cash"))
        Assert.Equal("", cn.Code("PAY", "Cheque"))
        ' GetCode can be called without the output arguments; a missing code returns False.
        Assert.False(cn.GetCode("PAY", "C9"))
        Assert.Equal("", cn.CodeDscp("PAY", "C9"))
        Assert.Equal("", cn("PAY", "C9"))

        ' SQLite and Postgres compare text with regard to case: both sides are upper-cased.
        Dim sq As New FitsConnection("Driver=SQLite3 ODBC Driver;Database=" & Path.Combine(NewFolder(), "code.db"))
        ' This table has no collate nocase, so any case-insensitive match here must come from the
        ' library's own SQL for SQLite.
        sq.Execute("create table xxCODE (RNo integer primary key autoincrement, CodeType varchar(20), Code varchar(20), Dscp varchar(50), ProgCode varchar(20), Remark varchar(255), FileDate datetime)")
        sq.Execute("insert into xxCODE (CodeType, Code, Dscp) values ('COLOR', 'B', 'Blue')")
        Assert.Equal("B", sq.Code("COLOR", "Blue"))
        ' pg shares sq's connection but uses the Postgres dialect. Writing "color","b" updates the
        ' existing COLOR/B row: one row remains, with Dscp set to Navy.
        Dim pg As New FitsConnection(sq.Connection, "Driver={PostgreSQL Unicode};Server=dbserver")
        pg.CodeDscp("color", "b") = "Navy"
        Assert.Equal("1|Navy", sq.Execute("select count(*), max(Dscp) from xxCODE").WriteToLine(False, "|"))
    End Sub

    <Fact>
    Public Sub NumbersCountUpAndFormatOnSQLiteAndJet()
        ' The same numbering checks run on a SQLite file and on a Jet database.
        For Each sCntStr As String In {"Driver=SQLite3 ODBC Driver;Database=" & Path.Combine(NewFolder(), "no.db"), NewJetDb()}
            Dim cn As FitsConnection = NewLibraryDb(sCntStr)
            Dim iNo As Integer, sNo As String = ""
            For i As Integer = 1 To 3
                ' The first call for a new NoCode and NoBy pair starts at 1, and the number is
                ' formatted as NoBy, a dash and three digits, so 1 gives A-001.
                Assert.True(cn.GetNextXXNo("SO", "A", iNo, sNo))
                Assert.Equal(i, iNo)
                Assert.Equal("A-00" & i, sNo)
            Next
            ' Each NoBy counts on its own, so B starts at 1.
            Assert.True(cn.GetNextXXNo("SO", "B", iNo, sNo))
            Assert.Equal("B-001", sNo)
            cn.Execute("update xxNO set NoNext = 1000 where NoBy = 'A'")
            Assert.True(cn.GetNextXXNo("SO", "A", iNo, sNo))
            ' At 1000 the result is A1000, with no dash; it is five characters long, the same as
            ' A-001.
            Assert.Equal("A1000", sNo)
            ' After the number is handed out, NoNext moves past it.
            Assert.Equal("1001", cn.Execute("select NoNext from xxNO where NoBy = 'A'")(0))
        Next
    End Sub

    <Fact>
    Public Sub ApplicationLogGetsTheUserTheMachineAndTheDay()
        Dim cn As FitsConnection = NewLibraryDb()
        ' gUserID is global, and WriteAPLog records it as the log's user.
        gUserID = "U1"
        cn.WriteAPLog("PROG1", "why", "what happened")
        Dim rs As FitsRS = cn.Execute("select UserID, LoginWS, ProgID, ActionID, LogMsg, Remark from xxAPLOG")
        ' With three arguments, ActionID gets today's date as yyyyMMdd, the second argument goes
        ' to Remark and the third to LogMsg; LoginWS gets the machine name.
        Assert.Equal("U1|" & Environment.MachineName & "|PROG1|" & Format(Today, "yyyyMMdd") & "|what happened|why", rs.WriteToLine(False, "|"))
        ' FileDate is stamped when the row is written, so it falls within a minute of now.
        Assert.InRange(CDate(cn.Execute("select FileDate from xxAPLOG")(0)), Now.AddMinutes(-1), Now.AddMinutes(1))
    End Sub

    <Fact>
    Public Sub RecordHelpersFindReadAndDeleteRows()
        Dim cn As FitsConnection = NewLibraryDb()
        cn.Execute("insert into Item (Code) values ('A')")
        cn.Execute("insert into Item (Code) values ('B')")
        ' GetNewRNo gives the RNo of the last insert, here the 'B' row.
        Dim lRNo As Long = cn.GetNewRNo()
        ' GetRecByRNo returns a set read through Fields(...).Value, not through the FitsRS
        ' indexer.
        Assert.Equal("B", cn.GetRecByRNo("Item", lRNo).Fields("Code").Value)
        Assert.True(cn.TableExists("Item"))
        Assert.False(cn.TableExists("NoSuchTable"))
        Assert.True(cn.FieldExists("Item", "Qty"))
        Assert.False(cn.FieldExists("Item", "NoSuchField"))
        Assert.True(cn.DataExists("Item", "Code", "A"))
        Assert.False(cn.DataExists("Item", "Code", "Z"))
        Assert.True(cn.DelByRNo("Item", lRNo))
        Assert.True(cn.GetRecByRNo("Item", lRNo).EOF)
        Assert.True(cn.DelByKey("Item", "Code", "A"))
        Assert.True(cn.Execute("select * from Item").EOF)
        ' DelByKey returns False for a missing table instead of throwing.
        Assert.False(cn.DelByKey("NoSuchTable", "Code", "A"))
        cn.Execute("insert into Item (Code) values ('C')")
        Assert.True(cn.Truncate("Item"))
        Assert.True(cn.Execute("select * from Item").EOF)
    End Sub
End Class
