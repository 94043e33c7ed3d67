''' <summary>
''' Job 1: GGL runs SQL on the configured database (the SQL Server stand-in in the test run).
''' </summary>
Public Class DatabaseTests

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this runs before each one: it clears every
    ''' WPL_ID starting with DB and inserts exactly DB1 and DB2, so the counts below are 2 whatever
    ''' earlier runs left.
    ''' </summary>
    Public Sub New()
        Db.Exec("delete from TabWPType where WPL_ID like 'DB%'")
        Db.Exec("insert into TabWPType (WPL_ID, WPL_Name) values (@p0, @p1)", "DB1", "钢材")
        Db.Exec("insert into TabWPType (WPL_ID, WPL_Name) values (@p0, @p1)", "DB2", "油漆")
    End Sub

    <Fact>
    Public Sub QueriesReturnRowsValuesAndCounts()
        ' Two statements in one batch come back as two tables. Ordered by WPL_ID, row 1 of the
        ' first table is DB2.
        Dim ds = GGL.dataset("select WPL_ID, WPL_Name from TabWPType where WPL_ID like 'DB%' order by WPL_ID; select count(*) from TabWPType")
        Assert.Equal(2, ds.Tables.Count)
        Assert.Equal("油漆", ds.Tables(0).Rows(1)("WPL_Name"))
        Assert.Equal(2, CInt(GGL.ExcScalar("select count(*) from TabWPType where WPL_ID like 'DB%'")))
        Assert.Equal("钢材", GGL.ExcScalar("select WPL_Name from TabWPType where WPL_ID='DB1'"))
        ' A query that matches no row gives Nothing, not an empty string.
        Assert.Null(GGL.ExcScalar("select WPL_Name from TabWPType where WPL_ID='none'"))
        ' ExcQSQL returns the affected-row count, and the next query already sees the change.
        Assert.Equal(1, GGL.ExcQSQL("update TabWPType set WPL_Name='钢板' where WPL_ID='DB1'"))
        Assert.Equal("钢板", GGL.ExcScalar("select WPL_Name from TabWPType where WPL_ID='DB1'"))
    End Sub

    <Fact>
    Public Sub ExistsCheckIsFalseWhenRowsAreFound()
        ' eixtsDP returns False when the count is non-zero, True when it is zero, and False when
        ' the query itself fails.
        Assert.False(GGL.eixtsDP("select count(*) from TabWPType"))
        Assert.True(GGL.eixtsDP("select count(*) from TabWPType where WPL_ID='none'"))
        Assert.False(GGL.eixtsDP("select count(*) from NoSuchTable"))
    End Sub

    <Fact>
    Public Sub FailingSqlShowsItsErrorAndReturnsEmpty()
        Dim ds As DataSet = Nothing
        ' MsgBoxes.Capture collects the messages shown during the action. A failed query still
        ' returns a DataSet, with no tables and one message naming the table.
        Dim shown = MsgBoxes.Capture(Sub() ds = GGL.dataset("select * from NoSuchTable"))
        Assert.Empty(ds.Tables)
        Assert.Contains("NoSuchTable", Assert.Single(shown))
        ' value starts at 1, so the Null check proves ExcScalar replaced it on failure.
        Dim value As Object = 1
        shown = MsgBoxes.Capture(Sub() value = GGL.ExcScalar("select nothing from NoSuchTable"))
        Assert.Null(value)
        Assert.Single(shown)
        Assert.Equal(0, GGL.ExcQSQL("insert into NoSuchTable values (1)"))
    End Sub
End Class
