''' <summary>
''' Jobs 20 to 28: production statistics, quotes, price details, preparation details, the
''' screen-printing summary and the task allocation, run against the SQL Server stand-in.
''' </summary>
Public Class ProductionTests

    ''' <summary>
    ''' Empties every table the tests below read or write, so each test starts from no rows and
    ''' counts such as "3 rows" or "62 arrangements" cannot pick up rows left by another test.
    ''' QuoteData calls it too.
    ''' </summary>
    Private Shared Sub Reset()
        For Each t As String In New String() {"TabProductionRecords", "TabEngNum", "TabItemsPrice", "TabDptQuote", "TabDptQuoteWorkers", _
                                               "TabQuotationSubject", "TabProductiondp", "TabEngNumAlgorithm", "TabEngNumWPX", "TabTaskAgt", _
                                               "TabTaskArrangement", "TabScreenSum01", "TabMtlt", "TabMpt"}
            ' The table names come only from the literal list above, so they are concatenated into
            ' the SQL; a table name cannot be passed as a query parameter.
            Db.Exec("delete from " & t)
        Next
    End Sub

    ''' <summary>
    ''' Inserts one production record with every value passed as a string; the plate argument goes
    ''' into H_Money, the column the grids caption as the plate amount and add to G_Money in
    ''' ALlMoney.
    ''' </summary>
    Private Shared Sub Record(ByVal dpt As String, ByVal day As String, ByVal eng As String, ByVal name As String, ByVal qty As String, _
                              ByVal price As String, ByVal money As String, ByVal plate As String)
        Db.Exec("insert into TabProductionRecords(Production,StartDate,EngNum,WPX_Name,Create_Number,G_Price,G_Money,H_Money) values(@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7)", _
                dpt, day, eng, name, qty, price, money, plate)
    End Sub

    ''' <summary>
    ''' Inserts an order whose DD_Number is the ordered quantity; the quote amounts below are this
    ''' quantity times a unit price.
    ''' </summary>
    Private Shared Sub Order(ByVal eng As String, ByVal name As String, ByVal qty As Decimal, ByVal day As String)
        Db.Exec("insert into TabEngNum(EngNum,WPX_Name,DD_Number,StartDate) values(@p0,@p1,@p2,@p3)", eng, name, qty, day)
    End Sub

    ''' <summary>
    ''' Stores a unit quote B_Price for one item name and department, leaving B_Money empty.
    ''' </summary>
    Private Shared Sub Price(ByVal name As String, ByVal dpt As String, ByVal p As Decimal)
        Db.Exec("insert into TabItemsPrice(WPX_Name,Dpt,B_Price) values(@p0,@p1,@p2)", name, dpt, p)
    End Sub

    ''' <summary>
    ''' Each name becomes one quotation subject; the department quote readers return one row per
    ''' subject, so two names give two rows.
    ''' </summary>
    Private Shared Sub Subjects(ByVal ParamArray names() As String)
        For Each n As String In names
            Db.Exec("insert into TabQuotationSubject(DP_Name) values(@p0)", n)
        Next
    End Sub

    ''' <summary>
    ''' Searches the grid's whole control tree for a control named SummaryFooter and returns the
    ''' text of the first match. If there is no such control, indexing the empty result throws,
    ''' which fails the test.
    ''' </summary>
    Private Shared Function Footer(ByVal g As UltraGrid) As String
        Return g.Controls.Find("SummaryFooter", True)(0).Text
    End Function

    ''' <summary>
    ''' Columns are looked up only in the first band, the one the grids below bind their table to.
    ''' </summary>
    Private Shared Function Col(ByVal g As UltraGrid, ByVal key As String) As UltraGridColumn
        Return g.DisplayLayout.Bands(0).Columns(key)
    End Function

    ''' <summary>
    ''' The methods under test bind a DataTable; any other data source makes the cast throw.
    ''' </summary>
    Private Shared Function Rows(ByVal g As UltraGrid) As DataTable
        Return CType(g.DataSource, DataTable)
    End Function

    ''' <summary>
    ''' Uses the current culture's currency format, so it matches the footer text only when the grid
    ''' code formats with the same culture.
    ''' </summary>
    Private Shared Function Money(ByVal v As Decimal) As String
        Return String.Format("{0:c}", v)
    End Function

    ''' <summary>
    ''' Only Value matters; the methods read the month or date from the picker.
    ''' </summary>
    Private Shared Function Picker(ByVal d As Date) As DateTimePicker
        Return New DateTimePicker With {.Value = d}
    End Function

    <Fact>
    Public Sub SumStatisticsGroupsEverySubject()
        ' March holds three records, totalling 250 in G_Money and 30 in H_Money. The April record
        ' worth 999 is outside the where clause.
        Reset()
        Record("印刷", "2026-03-02", "P6-E1", "杯垫", "100", "0.5", "50", "10")
        Record("印刷", "2026-03-03", "P6-E1", "杯垫", "200", "0.5", "100", "0")
        Record("丝印", "2026-03-02", "P6-E2", "鼠标垫", "50", "2", "100", "20")
        Record("丝印", "2026-04-01", "P6-E2", "鼠标垫", "999", "1", "999", "0")
        Dim w As New HZStore.Warehouse
        Dim where As String = "where StartDate between '2026-03-01' and '2026-03-31'"
        ' Each grouping maps to its expected row count. For example, department plus date gives
        ' (印刷, 03-02), (印刷, 03-03) and (丝印, 03-02), so 3. All departments without date collapses
        ' to 1.
        Dim counts As New Dictionary(Of String, Integer) From {
            {"按生产部门统计（区分日期)", 3}, {"按生产部门统计（不区分日期)", 2}, {"统计全部生产部门(区分日期）", 2},
            {"统计全部生产部门(不区分日期）", 1}, {"按工程单统计(区分部门时间)", 3}, {"按工程单统计(区分部门)", 2},
            {"按工程单统计", 2}, {"按品名统计", 2}, {"按品名统计(区分时间)", 3}}
        For Each kv In counts
            Dim g As New UltraGrid
            ' Capture returns the messages boxed during the call, so an empty list means no error
            ' was shown.
            Dim boxes = MsgBoxes.Capture(Sub() w.SumStatistics(kv.Key, g, where))
            Assert.Empty(boxes)
            Assert.Equal(kv.Value, Rows(g).Rows.Count)
            Assert.Equal("总金额", Col(g, "ALlMoney").Header.Caption)
            Assert.Equal("打版金额", Col(g, "H_Money").Header.Caption)
            Assert.Equal(150, Col(g, "ALlMoney").Width)
            ' Every grouping has the same footer totals: 280 in all = 250 G_Money + 30 H_Money.
            Assert.Contains("总金额: " & Money(280), Footer(g))
            Assert.Contains(": " & Money(30), Footer(g))
            Assert.Contains(": " & Money(250), Footer(g))
        Next
        Dim grid As New UltraGrid
        w.SumStatistics("按生产部门统计（区分日期)", grid, where)
        Dim r As DataRow = Rows(grid).Select("Production='印刷' and StartDate='2026-03-02'")(0)
        Assert.Equal(100.0, CDbl(r("Create_Number")))
        Assert.Equal(0.5, CDbl(r("G_Price")))
        ' ALlMoney for this group is 50 G_Money + 10 H_Money = 60.
        Assert.Equal(60D, CDec(r("ALlMoney")))
        Assert.Equal("生产日期", Col(grid, "StartDate").Header.Caption)
        Assert.Equal(95, Col(grid, "StartDate").Width)
    End Sub

    <Fact>
    Public Sub ProfitAnalysesSetQuotesAgainstProductionCosts()
        ' Three orders with production costs (G_Money + H_Money) of 60, 120 and 10. P6-E3 has a
        ' zero quote price.
        Reset()
        Record("印刷", "2026-03-02", "P6-E1", "杯垫", "100", "0.5", "50", "10")
        Record("丝印", "2026-03-02", "P6-E2", "鼠标垫", "50", "2", "100", "20")
        Order("P6-E1", "杯垫", 100, "2026-03-01")
        Order("P6-E2", "鼠标垫", 50, "2026-03-01")
        Price("杯垫", "印刷", 1D)
        Price("鼠标垫", "丝印", 1.5D)
        Record("印刷", "2026-03-02", "P6-E3", "杯托", "10", "1", "10", "0")
        Order("P6-E3", "杯托", 10, "2026-03-01")
        Price("杯托", "印刷", 0D)
        Dim w As New HZStore.Warehouse
        Dim g As New UltraGrid
        Assert.Empty(MsgBoxes.Capture(Sub() w.SumStatistics("盈利分析", g, "")))
        ' One row per order.
        Assert.Equal(3, Rows(g).Rows.Count)
        Dim r As DataRow = Rows(g).Select("EngNum='P6-E1'")(0)
        Assert.Equal(100.0, CDbl(r("B_Money")))
        ' The column named by a single space holds the quote minus the cost: 100 × 1 − 60 = 40.
        Assert.Equal(40.0, CDbl(r(" ")))
        Assert.Equal("报价金额", Col(g, "B_Money").Header.Caption)
        ' The total here is the cost sum 50 + 10 + 100 + 20 + 10 = 190.
        Assert.Contains("总金额: " & Money(190), Footer(g))
        ' A second department price for the same item; the second analysis adds the two, so
        ' P6-E1's price becomes 1 + 0.5 = 1.5 and its quote 100 × 1.5 = 150.
        Price("杯垫", "丝印", 0.5D)
        Dim g2 As New UltraGrid
        Assert.Empty(MsgBoxes.Capture(Sub() w.SumStatistics("盈利分析二", g2, "")))
        r = Rows(g2).Select("EngNum='P6-E1'")(0)
        Assert.Equal({100D, 1.5D, 150D}, {"DD_Number", "B_Price", "B_Money"}.Select(Function(c) CDec(r(c))))
        r = Rows(g2).Select("EngNum='P6-E2'")(0)
        ' Quote 50 × 1.5 = 75; profit 75 − 120 = −45; the two-space column shows −45 / 75 as
        ' −60.00%.
        Assert.Equal(75.0, CDbl(r("B_Money")))
        Assert.Equal(-45.0, CDbl(r(" ")))
        Assert.Equal("-60.00%", r("  ").ToString)
        ' With a zero quote, the percentage column is expected to read −1000.00% rather than raise
        ' an error.
        Assert.Equal("-1000.00%", Rows(g2).Select("EngNum='P6-E3'")(0)("  ").ToString)
        ' The profits summed: 90 − 45 − 10 = 35.
        Assert.Contains(": " & Money(35), Footer(g2))
    End Sub

    <Fact>
    Public Sub MaterielStatShowsTheMonthsQuotesPerSubject()
        ' Only P6-M1 falls in the picker's month, March. P6-M2 is an April order and must not
        ' appear.
        Reset()
        Subjects("印刷", "丝印")
        Order("P6-M1", "杯垫", 1000, "2026-03-05")
        Order("P6-M2", "杯垫", 10, "2026-04-05")
        Price("杯垫", "印刷", 0.35D)
        Price("杯垫", "丝印", 0.1D)
        ' These rows supply the overrun and consumption figures. The overrun is (1100 − 1000) ×
        ' 0.35 = 35.
        Db.Exec("insert into TabEngNumAlgorithm(EngNum,TotalAllNum,price) values('P6-M1',1100,0.35)")
        Db.Exec("insert into TabEngNumWPX(EngNum,Ingredients,TotalConsumption) values('P6-M1',1,12.5)")
        Dim g As New UltraGrid
        Assert.Empty(MsgBoxes.Capture(Sub() Call New HZStore.Warehouse().loadMaterielStatII(g, Picker(New Date(2026, 3, 20)))))
        Assert.Equal(1, Rows(g).Rows.Count)
        Dim r As DataRow = Rows(g).Rows(0)
        Assert.Equal("P6-M1", r("EngNum"))
        ' Each subject gets a price column and an amount column named after it: 1000 × 0.35 = 350
        ' and 1000 × 0.1 = 100, totalling 450.
        Assert.Equal(0.35D, CDec(r("印刷报价")))
        Assert.Equal(350D, CDec(r("印刷报价金额")))
        Assert.Equal(100D, CDec(r("丝印报价金额")))
        Assert.Equal(450D, CDec(r("总金额")))
        Assert.Equal(35D, CDec(r("超出金额")))
        Assert.Equal("1.00%", r(" ").ToString)
        Assert.Equal(12.5D, CDec(r("TotalConsumption")))
        Assert.True(Col(g, "EngNum1").Hidden)
        Assert.Equal("下单日期", Col(g, "StartDate").Header.Caption)
        Assert.Equal(88, Col(g, "总金额").Width)
    End Sub

    <Fact>
    Public Sub DailyAgendaListsArrangedDaysInRange()
        Reset()
        ' Two task rows for the same order and group, one for each TaskMonth, so each arrangement
        ' row pairs with the task of its own month.
        Db.Exec("insert into TabTaskAgt(Documentary,EngNum,WPX_Name,GroupB,G_X,TaskMonth) values('张三','P6-T1','杯垫','A组','印刷','202603')")
        Db.Exec("insert into TabTaskAgt(Documentary,EngNum,WPX_Name,GroupB,G_X,TaskMonth) values('李四','P6-T1','杯垫','A组','印刷','202602')")
        ' A February day: the range below starts on 25 February, so this row must appear as
        ' 20260226.
        Db.Exec("insert into TabTaskArrangement(EngNum,GroupB,PdtDate,CreateNumber,TaskMonth) values('P6-T1','A组','26',10,'202602')")
        ' March days are inserted out of order. Day 04 has quantity 0 and is expected to be left
        ' out, and day 20 falls after the range end.
        Dim days As New Dictionary(Of String, Integer) From {{"05", 30}, {"03", 20}, {"04", 0}, {"20", 40}}
        For Each kv In days
            Db.Exec("insert into TabTaskArrangement(EngNum,GroupB,PdtDate,CreateNumber,TaskMonth) values('P6-T1','A组',@p0,@p1,'202603')", kv.Key, kv.Value)
        Next
        Dim g As New UltraGrid
        Assert.Empty(MsgBoxes.Capture(Sub() Call New HZStore.DailyAgt().LoadDailyAgt(g, "20260225", "20260310")))
        Dim t As DataTable = Rows(g)
        ' PdtDate is shown as the TaskMonth followed by the day, and rows come out in date order
        ' whatever the insert order was.
        Assert.Equal({"20260226|李四", "20260303|张三", "20260305|张三"}, t.Rows.Cast(Of DataRow).Select(Function(r) r("PdtDate") & "|" & r("Documentary")))
        ' The second row is day 03, with its quantity of 20.
        Assert.Equal(20, CInt(t.Rows(1)("CreateNumber")))
        Assert.Equal("安排生产数量", Col(g, "CreateNumber").Header.Caption)
        Assert.Equal("实际生产数量", Col(g, "ActualNum").Header.Caption)
        Assert.Equal(118, Col(g, "WPX_Name").Width)
    End Sub

    ''' <summary>
    ''' One order of 1000 items and two subjects, with a unit price in TabItemsPrice only for 印刷. An
    ''' older department quote at 0.3 already exists in TabDptQuote.
    ''' </summary>
    Private Shared Sub QuoteData()
        Reset()
        Subjects("印刷", "丝印")
        Order("P6-Q1", "杯垫", 1000, "2026-03-05")
        Price("杯垫", "印刷", 0.35D)
        Db.Exec("insert into TabDptQuote(EngNum,WPX_Name,Dpt,DD_Number,B_Price) values('P6-Q1','杯垫','印刷',1000,0.3)")
    End Sub

    ''' <summary>
    ''' Ordered by Dpt, which in the tests below puts the 丝印 row before the 印刷 row.
    ''' </summary>
    Private Shared Function Quotes() As DataTable
        Return Db.Table("select EngNum,WPX_Name,Dpt,DD_Number,B_Price,Mark,CreatePsn from TabDptQuote order by Dpt")
    End Function

    Private Shared Function Prices() As DataTable
        Return Db.Table("select WPX_Name,Dpt,B_Price,B_Money,Mark,CreatePsn from TabItemsPrice order by Dpt")
    End Function

    <Fact>
    Public Sub DepartmentQuotesShowAndSaveFromTheTable()
        QuoteData()
        Dim f As New HZStore.Finance
        ' One row per subject.
        Dim t As DataTable = f.DptQuote("P6-Q1")
        Assert.Equal(2, t.Rows.Count)
        Dim r As DataRow = t.Select("DP_Name='印刷'")(0)
        ' The price comes from TabItemsPrice (0.35), not from the 0.3 in TabDptQuote, and the
        ' amount is 1000 × 0.35.
        Assert.Equal(0.35D, CDec(r("B_Price")))
        Assert.Equal(350D, CDec(r("B_Money")))
        Assert.True(IsDBNull(t.Select("DP_Name='丝印'")(0)("B_Price")))
        ' Saving an unchanged table shows no message and writes nothing, so the single existing
        ' quote row stays.
        Assert.Empty(MsgBoxes.Capture(Sub() f.SaveQuote(t, "P6-Q1", "admin")))
        Assert.Equal(1, Quotes().Rows.Count)
        r("B_Price") = 0.4D : r("B_Money") = 400D : r("Mark") = "改价"
        Dim s As DataRow = t.Select("DP_Name='丝印'")(0)
        s("B_Price") = 0.1D : s("B_Money") = 100D
        Assert.Equal({"保存成功"}, MsgBoxes.Capture(Sub() f.SaveQuote(t, "P6-Q1", "admin")))
        ' After a successful save the table's changes are accepted, so nothing is pending.
        Assert.Null(t.GetChanges)
        Dim q As DataTable = Quotes()
        Assert.Equal(2, q.Rows.Count)
        Assert.Equal(0.4D, CDec(q.Rows(1)("B_Price")))
        Assert.Equal("改价", q.Rows(1)("Mark"))
        ' The existing 印刷 quote is updated in place and keeps its empty creator. Only the inserted
        ' 丝印 row gets the user, along with the order quantity 1000.
        Assert.True(IsDBNull(q.Rows(1)("CreatePsn")))
        Assert.Equal(0.1D, CDec(q.Rows(0)("B_Price")))
        Assert.Equal(1000D, CDec(q.Rows(0)("DD_Number")))
        Assert.Equal("admin", q.Rows(0)("CreatePsn"))
        Dim p As DataTable = Prices()
        Assert.Equal(2, p.Rows.Count)
        ' The save mirrors prices into TabItemsPrice. There the updated 印刷 row does take the user
        ' as creator, and a 丝印 row is added.
        Assert.Equal(400D, CDec(p.Rows(1)("B_Money")))
        Assert.Equal("admin", p.Rows(1)("CreatePsn"))
        Assert.Equal(0.1D, CDec(p.Rows(0)("B_Price")))
        Assert.Equal(0.4D, CDec(f.DptQuote("P6-Q1").Select("DP_Name='印刷'")(0)("B_Price")))
        ' Deleting a row in the table deletes only that department's quote.
        t.Select("DP_Name='丝印'")(0).Delete()
        Assert.Equal({"保存成功"}, MsgBoxes.Capture(Sub() f.SaveQuote(t, "P6-Q1", "admin")))
        Assert.Equal({"印刷"}, Quotes().Rows.Cast(Of DataRow).Select(Function(x) x("Dpt")))
    End Sub

    <Fact>
    Public Sub DepartmentQuotesSaveFromTheGrid()
        QuoteData()
        Dim f As New HZStore.Finance
        Dim g As New UltraGrid
        ' The grid variant reads through DptQuoteII and saves from the grid's bound table.
        g.DataSource = f.DptQuoteII("P6-Q1")
        Assert.Empty(MsgBoxes.Capture(Sub() f.SaveQuote(g, "P6-Q1", "admin")))
        Dim t As DataTable = Rows(g)
        Dim s As DataRow = t.Select("DP_Name='丝印'")(0)
        ' A subject without a quote still gets the order quantity.
        Assert.Equal(1000D, CDec(s("DD_Number")))
        s("B_Price") = 0.2D : s("B_Money") = 200D
        t.Select("DP_Name='印刷'")(0)("B_Price") = 0.5D
        ' A different user name than before, to show which rows take the creator.
        Assert.Equal({"保存成功"}, MsgBoxes.Capture(Sub() f.SaveQuote(g, "P6-Q1", "lisi")))
        Assert.Null(t.GetChanges)
        Dim q As DataTable = Quotes()
        Assert.Equal(2, q.Rows.Count)
        Assert.Equal(0.2D, CDec(q.Rows(0)("B_Price")))
        Assert.Equal("lisi", q.Rows(0)("CreatePsn"))
        Assert.Equal(0.5D, CDec(q.Rows(1)("B_Price")))
        Dim p As DataTable = Prices()
        Assert.Equal(200D, CDec(p.Rows(0)("B_Money")))
        Assert.Equal(0.5D, CDec(p.Rows(1)("B_Price")))
        t.Select("DP_Name='印刷'")(0).Delete()
        Assert.Equal({"保存成功"}, MsgBoxes.Capture(Sub() f.SaveQuote(g, "P6-Q1", "lisi")))
        Assert.Equal({"丝印"}, Quotes().Rows.Cast(Of DataRow).Select(Function(x) x("Dpt")))
        ' Deleting a quote leaves both TabItemsPrice rows in place.
        Assert.Equal(2, Prices().Rows.Count)
    End Sub

    <Fact>
    Public Sub WorkerQuotesShowAndSave()
        QuoteData()
        ' Worker quotes list one row per department in TabProductiondp, not per quotation subject.
        Db.Exec("insert into TabProductiondp(DP_Name) values('印刷')")
        Db.Exec("insert into TabProductiondp(DP_Name) values('丝印')")
        Db.Exec("insert into TabDptQuoteWorkers(EngNum,WPX_Name,Dpt,B_Price) values('P6-Q1','杯垫','印刷',0.2)")
        Dim f As New HZStore.Finance
        Dim t As DataTable = f.DptQuoteG("P6-Q1")
        Assert.Equal(2, t.Rows.Count)
        Dim r As DataRow = t.Select("DP_Name='印刷'")(0)
        Assert.Equal(0.2D, CDec(r("B_Price")))
        ' A department with no worker quote still gets the item name from the order.
        Assert.Equal("杯垫", t.Select("DP_Name='丝印'")(0)("WPX_Name"))
        Assert.Empty(MsgBoxes.Capture(Sub() f.SaveQuoteG(t, "P6-Q1", "admin")))
        r("B_Price") = 0.25D : r("Mark") = "计件"
        t.Select("DP_Name='丝印'")(0)("B_Price") = 0.05D
        Assert.Equal({"保存成功"}, MsgBoxes.Capture(Sub() f.SaveQuoteG(t, "P6-Q1", "admin")))
        Assert.Null(t.GetChanges)
        Dim q As DataTable = Db.Table("select Dpt,WPX_Name,B_Price,Mark,CreatePsn from TabDptQuoteWorkers order by Dpt")
        Assert.Equal(2, q.Rows.Count)
        Assert.Equal(0.05D, CDec(q.Rows(0)("B_Price")))
        Assert.Equal("admin", q.Rows(0)("CreatePsn"))
        Assert.Equal(0.25D, CDec(q.Rows(1)("B_Price")))
        Assert.Equal("计件", q.Rows(1)("Mark"))
        ' As with department quotes, the updated row keeps its empty creator and only the inserted
        ' row gets the user.
        Assert.True(IsDBNull(q.Rows(1)("CreatePsn")))
        r.Delete()
        Assert.Equal({"保存成功"}, MsgBoxes.Capture(Sub() f.SaveQuoteG(t, "P6-Q1", "admin")))
        Assert.Equal({"丝印"}, Db.Table("select Dpt from TabDptQuoteWorkers").Rows.Cast(Of DataRow).Select(Function(x) x("Dpt")))
    End Sub

    <Fact>
    Public Sub PriceDetailsListOrdersByDate()
        QuoteData()
        ' The order prefix matches both P6-Q1 and P6-Q0, giving P6-Q0 once (no price) and P6-Q1
        ' once per priced department.
        Price("杯垫", "丝印", 0.1D)
        Order("P6-Q0", "鼠标垫", 50, "2026-03-01")
        Dim t As DataTable = New HZStore.Finance().PriceDetails("where a.EngNum like 'P6-Q%'")
        Assert.Equal(3, t.Rows.Count)
        ' The earliest order comes first; it has no price row, so its amount is null.
        Assert.Equal("2026-03-01", t.Rows(0)("StartDate"))
        Assert.True(IsDBNull(t.Rows(0)("B_Money")))
        Dim r As DataRow = t.Select("Dpt='印刷'")(0)
        Assert.Equal("2026-03-05", r("StartDate"))
        ' The amount uses the 0.35 item price, not the 0.3 department quote.
        Assert.Equal(350D, CDec(r("B_Money")))
        Assert.Equal(100D, CDec(t.Select("Dpt='丝印'")(0)("B_Money")))
    End Sub

    <Fact>
    Public Sub PreparationDetailsShowIssuesPerDateAndTheResidual()
        Reset()
        ' Two preparation lines: BL01 for 100 of W1 and BL02 for 50 of W2.
        Db.Exec("insert into TabMpt(StartDate,EngNum,WPX_ID,WPX_Name,Number,NumY,Dnum) values('2026-03-02','P6-L1','W1','布料',100,'5','BL01')")
        Db.Exec("insert into TabMpt(StartDate,EngNum,WPX_ID,WPX_Name,Number,NumY,Dnum) values('2026-03-04','P6-L1','W2','胶水',50,'1','BL02')")
        ' TabMtlt rows match a preparation line by WPX_ID and DnumA = Dnum. Each date becomes a
        ' column named date + "-L".
        Db.Exec("insert into TabMtlt(StartDate,WPX_ID,DnumA,Number) values('2026-03-03','W1','BL01',30)")
        Db.Exec("insert into TabMtlt(StartDate,WPX_ID,DnumA,Number) values('2026-03-05','W1','BL01',20)")
        Dim g As New UltraGrid
        Assert.Empty(MsgBoxes.Capture(Sub() Call New HZStore.Yield().loadDetails(g, Picker(New Date(2026, 3, 1)), Picker(New Date(2026, 3, 31)), "where a.EngNum='P6-L1'")))
        Dim t As DataTable = Rows(g)
        Assert.Equal(2, t.Rows.Count)
        Dim r As DataRow = t.Select("Dnum='BL01'")(0)
        Assert.Equal(30.0, CDbl(r("2026-03-03-L")))
        Assert.Equal(20.0, CDbl(r("2026-03-05-L")))
        ' Residual is the prepared quantity minus the matched quantities: 100 − 30 − 20 = 50. BL02
        ' has no matches and keeps 50.
        Assert.Equal(50.0, CDbl(r("Residual")))
        Assert.Equal(50.0, CDbl(t.Select("Dnum='BL02'")(0)("Residual")))
        Assert.Equal("剩余备料", Col(g, "Residual").Header.Caption)
        Assert.Equal("备料日期", Col(g, "StartDate").Header.Caption)
        Assert.True(Col(g, "DnumA").Hidden)
        Assert.True(Col(g, "WPX_IDII").Hidden)
    End Sub

    <Fact>
    Public Sub ScreenSummarySavesAndRefusesOnceCheckedOut()
        Reset()
        ' Only 丝印 records inside the date range are summarised, so P6-S3 (印刷) is left out.
        Db.Exec("insert into TabProductionRecords(Production,StartDate,EngNum,WPX_Name,GroupB,DW,KLNum) values('丝印','2026-03-10','P6-S1','鼠标垫','A组','张','200')")
        Db.Exec("insert into TabProductionRecords(Production,StartDate,EngNum,WPX_Name,GroupB,DW,KLNum) values('丝印','2026-03-31','P6-S2','鼠标垫','B组','李','100')")
        Db.Exec("insert into TabProductionRecords(Production,StartDate,EngNum,WPX_Name,GroupB,DW,KLNum) values('印刷','2026-03-12','P6-S3','杯垫','B组','李','100')")
        Db.Exec("insert into TabScreenSum01(EngNum,GroupB,DW,Monthly,All_GX,AllLink,G_Price,KLNum) values('P6-S1','A组','张','202603','3','2',0.5,200)")
        Dim y As New HZStore.Yield
        Dim month As DateTimePicker = Picker(New Date(2026, 3, 15))
        Dim g As New UltraGrid
        g.DataSource = y.ScreenSum(month, "2026-03-01", "2026-03-31")
        Dim t As DataTable = Rows(g)
        Assert.Equal(2, t.Rows.Count)
        Dim s1 As DataRow = t.Select("EngNum='P6-S1'")(0)
        ' G_Money comes from the saved summary: 0.5 × 200 = 100.
        Assert.Equal(100D, CDec(s1("G_Money")))
        Assert.Equal("3", s1("All_GX"))
        Assert.Equal("false", s1("finishProject").ToString)
        Dim s2 As DataRow = t.Select("EngNum='P6-S2'")(0)
        ' P6-S2 has no summary row yet, so its price is null, while DW is taken from the
        ' production record.
        Assert.True(IsDBNull(s2("G_Price")))
        Assert.Equal("李", s2("DW"))
        Assert.Empty(MsgBoxes.Capture(Sub() y.SaveScreenSum(g, month, "admin")))
        s1("All_GX") = "4" : s1("G_Price") = 0.6D
        ' KLNum "abc" is not a number and is expected to be stored as 0. The still-null G_Price is
        ' also stored as 0.
        s2("All_GX") = "1" : s2("KLNum") = "abc"
        Assert.Equal({"保存成功"}, MsgBoxes.Capture(Sub() y.SaveScreenSum(g, month, "admin")))
        Assert.Null(t.GetChanges)
        Dim q As DataTable = Db.Table("select EngNum,GroupB,DW,Monthly,All_GX,G_Price,KLNum,CreatePsn from TabScreenSum01 order by EngNum")
        Assert.Equal(2, q.Rows.Count)
        Assert.Equal("4", q.Rows(0)("All_GX"))
        Assert.Equal(0.6D, CDec(q.Rows(0)("G_Price")))
        Assert.Equal("admin", q.Rows(0)("CreatePsn"))
        ' The new P6-S2 row takes its GroupB from the grid and its Monthly "202603" from the
        ' picker's month.
        Assert.Equal("B组", q.Rows(1)("GroupB"))
        Assert.Equal("202603", q.Rows(1)("Monthly"))
        Assert.Equal(0D, CDec(q.Rows(1)("KLNum")))
        Assert.Equal(0D, CDec(q.Rows(1)("G_Price")))
        ' After the save, reloading gives 0.6 × 200 = 120.
        Assert.Equal(120D, CDec(y.ScreenSum(month, "2026-03-01", "2026-03-31").Select("EngNum='P6-S1'")(0)("G_Money")))
        ' Once the month is checked out, the save is refused with a message and the stored All_GX
        ' stays "4".
        Db.Exec("update TabScreenSum01 set Checkout=1 where Monthly='202603'")
        s1("All_GX") = "9"
        Assert.Equal({"此单已经结账"}, MsgBoxes.Capture(Sub() y.SaveScreenSum(g, month, "admin")))
        Assert.Equal("4", Db.Table("select All_GX from TabScreenSum01 where EngNum='P6-S1'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub TaskAllocationShowsDaysAndSavesTasks()
        Reset()
        Db.Exec("insert into TabTaskAgt(Documentary,EngNum,WPX_Name,GroupB,G_X,TaskMonth) values('张三','P6-T1','杯垫','A组','印刷','202603')")
        Db.Exec("insert into TabTaskArrangement(EngNum,GroupB,PdtDate,CreateNumber,TaskMonth) values('P6-T1','A组','03',20,'202603')")
        Db.Exec("insert into TabTaskArrangement(EngNum,GroupB,PdtDate,CreateNumber,TaskMonth) values('P6-T1','A组','05',30,'202603')")
        Dim y As New HZStore.Yield
        Dim month As DateTimePicker = Picker(New Date(2026, 3, 15))
        Dim g As New UltraGrid
        y.loadTaskAgt(g, month)
        Dim t As DataTable = Rows(g)
        Assert.Equal(1, t.Rows.Count)
        ' Arrangement days become columns "1" to "31", holding the quantity or 0 where no
        ' arrangement exists.
        Assert.Equal(20, CInt(t.Rows(0)("3")))
        Assert.Equal(30, CInt(t.Rows(0)("5")))
        Assert.Equal(0, CInt(t.Rows(0)("31")))
        Assert.Equal("跟单", Col(g, "Documentary").Header.Caption)
        Assert.True(Col(g, "Id").Hidden)
        Assert.True(Col(g, "EngNum1").Hidden)
        Assert.Equal(50, Col(g, "1").Width)
        t.Rows(0)("G_X") = "丝印" : t.Rows(0)("5") = 35 : t.Rows(0)("6") = 10
        Dim n As DataRow = t.NewRow()
        ' A new row with only day 1 set, to be inserted as a second task.
        n("Documentary") = "李四" : n("EngNum") = "P6-T2" : n("WPX_Name") = "杯托" : n("GroupB") = "B组" : n("G_X") = "印刷" : n("1") = 5
        t.Rows.Add(n)
        Assert.Equal({"保存成功"}, MsgBoxes.Capture(Sub() y.SaveTask(g, month, "admin")))
        ' The save reloads the grid, so the table is read again here.
        Dim shown As DataTable = Rows(g)
        Assert.Equal(2, shown.Rows.Count)
        Dim r As DataRow = shown.Select("EngNum='P6-T1'")(0)
        Assert.Equal("丝印", r("G_X"))
        Assert.Equal(35, CInt(r("5")))
        Assert.Equal(10, CInt(r("6")))
        Assert.Equal(5, CInt(shown.Select("EngNum='P6-T2'")(0)("1")))
        Dim a As DataTable = Db.Table("select EngNum,TaskMonth,CreatePsn from TabTaskAgt order by EngNum")
        Assert.Equal(2, a.Rows.Count)
        ' The new task takes its TaskMonth from the picker.
        Assert.Equal("202603", a.Rows(1)("TaskMonth"))
        Assert.Equal("admin", a.Rows(0)("CreatePsn"))
        ' Every day column is saved, zeros included: 2 tasks × 31 March days = 62 arrangement
        ' rows.
        Assert.Equal(62, CInt(Db.Table("select count(*) from TabTaskArrangement").Rows(0)(0)))
        Assert.Equal(20, CInt(Db.Table("select CreateNumber from TabTaskArrangement where EngNum='P6-T1' and PdtDate='03'").Rows(0)(0)))
        ' A second save with nothing changed shows no message.
        Assert.Empty(MsgBoxes.Capture(Sub() y.SaveTask(g, month, "admin")))
    End Sub

End Class
