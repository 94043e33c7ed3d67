''' <summary>
''' Jobs 20 to 28: production statistics, quotes, price details, preparation details, the
''' screen-printing summary and the task allocation, run against the SQL Server stand-in.
''' </summary>
Public Class ProductionTests

    Private Shared Sub Reset()
        For Each t As String In New String() {"TabProductionRecords", "TabEngNum", "TabItemsPrice", "TabDptQuote", "TabDptQuoteWorkers", _
                                               "TabQuotationSubject", "TabProductiondp", "TabEngNumAlgorithm", "TabEngNumWPX", "TabTaskAgt", _
                                               "TabTaskArrangement", "TabScreenSum01", "TabMtlt", "TabMpt"}
            Db.Exec("delete from " & t)
        Next
    End Sub

    Private Shared Sub Record(ByVal dpt As String, ByVal day As String, ByVal eng As String, ByVal name As String, ByVal qty As String, _
                              ByVal price As String, ByVal money As String, ByVal plate As String)
        Db.Exec("insert into TabProductionRecords(Production,StartDate,EngNum,WPX_Name,Create_Number,G_Price,G_Money,H_Money) values(@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7)", _
                dpt, day, eng, name, qty, price, money, plate)
    End Sub

    Private Shared Sub Order(ByVal eng As String, ByVal name As String, ByVal qty As Decimal, ByVal day As String)
        Db.Exec("insert into TabEngNum(EngNum,WPX_Name,DD_Number,StartDate) values(@p0,@p1,@p2,@p3)", eng, name, qty, day)
    End Sub

    Private Shared Sub Price(ByVal name As String, ByVal dpt As String, ByVal p As Decimal)
        Db.Exec("insert into TabItemsPrice(WPX_Name,Dpt,B_Price) values(@p0,@p1,@p2)", name, dpt, p)
    End Sub

    Private Shared Sub Subjects(ByVal ParamArray names() As String)
        For Each n As String In names
            Db.Exec("insert into TabQuotationSubject(DP_Name) values(@p0)", n)
        Next
    End Sub

    Private Shared Function Footer(ByVal g As UltraGrid) As String
        Return g.Controls.Find("SummaryFooter", True)(0).Text
    End Function

    Private Shared Function Col(ByVal g As UltraGrid, ByVal key As String) As UltraGridColumn
        Return g.DisplayLayout.Bands(0).Columns(key)
    End Function

    Private Shared Function Rows(ByVal g As UltraGrid) As DataTable
        Return CType(g.DataSource, DataTable)
    End Function

    Private Shared Function Money(ByVal v As Decimal) As String
        Return String.Format("{0:c}", v)
    End Function

    Private Shared Function Picker(ByVal d As Date) As DateTimePicker
        Return New DateTimePicker With {.Value = d}
    End Function

    <Fact>
    Public Sub SumStatisticsGroupsEverySubject()
        Reset()
        Record("印刷", "2026-03-02", "P6-E1", "杯垫", "100", "0.5", "50", "10")
        Record("印刷", "2026-03-03", "P6-E1", "杯垫", "200", "0.5", "100", "0")
        Record("丝印", "2026-03-02", "P6-E2", "鼠标垫", "50", "2", "100", "20")
        Record("丝印", "2026-04-01", "P6-E2", "鼠标垫", "999", "1", "999", "0")
        Dim w As New HZStore.Warehouse
        Dim where As String = "where StartDate between '2026-03-01' and '2026-03-31'"
        Dim counts As New Dictionary(Of String, Integer) From {
            {"按生产部门统计（区分日期)", 3}, {"按生产部门统计（不区分日期)", 2}, {"统计全部生产部门(区分日期）", 2},
            {"统计全部生产部门(不区分日期）", 1}, {"按工程单统计(区分部门时间)", 3}, {"按工程单统计(区分部门)", 2},
            {"按工程单统计", 2}, {"按品名统计", 2}, {"按品名统计(区分时间)", 3}}
        For Each kv In counts
            Dim g As New UltraGrid
            Dim boxes = MsgBoxes.Capture(Sub() w.SumStatistics(kv.Key, g, where))
            Assert.Empty(boxes)
            Assert.Equal(kv.Value, Rows(g).Rows.Count)
            Assert.Equal("总金额", Col(g, "ALlMoney").Header.Caption)
            Assert.Equal("打版金额", Col(g, "H_Money").Header.Caption)
            Assert.Equal(150, Col(g, "ALlMoney").Width)
            Assert.Contains("总金额: " & Money(280), Footer(g))
            Assert.Contains(": " & Money(30), Footer(g))
            Assert.Contains(": " & Money(250), Footer(g))
        Next
        Dim grid As New UltraGrid
        w.SumStatistics("按生产部门统计（区分日期)", grid, where)
        Dim r As DataRow = Rows(grid).Select("Production='印刷' and StartDate='2026-03-02'")(0)
        Assert.Equal(100.0, CDbl(r("Create_Number")))
        Assert.Equal(0.5, CDbl(r("G_Price")))
        Assert.Equal(60D, CDec(r("ALlMoney")))
        Assert.Equal("生产日期", Col(grid, "StartDate").Header.Caption)
        Assert.Equal(95, Col(grid, "StartDate").Width)
    End Sub

    <Fact>
    Public Sub ProfitAnalysesSetQuotesAgainstProductionCosts()
        Reset()
        Record("印刷", "2026-03-02", "P6-E1", "杯垫", "100", "0.5", "50", "10")
        Record("丝印", "2026-03-02", "P6-E2", "鼠标垫", "50", "2", "100", "20")
        Order("P6-E1", "杯垫", 100, "2026-03-01")
        Order("P6-E2", "鼠标垫", 50, "2026-03-01")
        Price("杯垫", "印刷", 1D)
        Price("鼠标垫", "丝印", 1.5D)
        Dim w As New HZStore.Warehouse
        Dim g As New UltraGrid
        Assert.Empty(MsgBoxes.Capture(Sub() w.SumStatistics("盈利分析", g, "")))
        Dim r As DataRow = Rows(g).Select("EngNum='P6-E1'")(0)
        Assert.Equal(100.0, CDbl(r("B_Money")))
        Assert.Equal(40.0, CDbl(r(" ")))
        Assert.Equal("报价金额", Col(g, "B_Money").Header.Caption)
        Assert.Contains("总金额: " & Money(180), Footer(g))
        Dim g2 As New UltraGrid
        Assert.Empty(MsgBoxes.Capture(Sub() w.SumStatistics("盈利分析二", g2, "")))
        r = Rows(g2).Select("EngNum='P6-E2'")(0)
        Assert.Equal(75.0, CDbl(r("B_Money")))
        Assert.Equal(-45.0, CDbl(r(" ")))
        Assert.Equal("-60.00%", r("  ").ToString)
        Assert.Contains(": " & Money(-5), Footer(g2))
    End Sub

End Class
