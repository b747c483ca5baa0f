Public Class DatabaseTests
    <Fact>
    Public Sub JetConnectionRunsInsertAndSelectAndReadsTheRowBack()
        Dim cn As New FitsConnection(NewJetDb())
        Assert.True(cn.IsOpen)
        cn.Execute("create table Item (Code varchar(10), Qty integer, Price double, Made datetime)")
        cn.Execute("insert into Item (Code, Qty, Price, Made) values ('A1', 3, 12.5, '2026-02-10 08:30:00')")
        Dim rs As FitsRS = cn.Execute("select Code, Qty, Price, Made from Item")
        Assert.False(rs.EOF)
        Assert.Equal("A1", rs(0))
        Assert.Equal("3", rs("qty"))
        Assert.Equal("12.5", rs("Price"))
        Assert.Equal("2026/02/10 08:30:00", rs("Made"))
        Assert.False(rs.MoveNext())
    End Sub
End Class
