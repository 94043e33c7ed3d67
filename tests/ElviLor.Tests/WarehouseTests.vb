''' <summary>
''' Jobs 8 and 14 to 19: document numbers, yearly tables and views, goods in and out, stock on
''' hand, purchasing lines and the stock count.
''' </summary>
Public Class WarehouseTests
    ''' <summary>
    ''' Instance fields. xUnit builds a new instance for every test, so the constructor below
    ''' reseeds the data before each one.
    ''' </summary>
    Private ReadOnly Y As String = CStr(Now.Year)
    Private ReadOnly W As New HZStore.Warehouse
    Private ReadOnly P As New HZStore.Procurement

    ' The current year's tables and views, then two materials, an approved and an unapproved slip
    ' each way, three requisitions (approved or not, bought or not) and one purchase of three lines.
    Public Sub New()
        ' Sets the connection string that both GGL and Db use.
        Db.Init()
        ' The current year's tables are created first, because the seed below writes through views
        ' over them.
        W.CreateCCCDJ(Y) : W.CreateCCCMXWPX(Y) : W.CreateCCRDJ(Y) : W.CreateCCRMXWPX(Y)
        W.CreateCGDJTab(Y) : W.CreateCGDWPXZ(Y) : W.CreateCCRMXWPXPd(Y)
        P.CreateSGDJTab(Y) : P.CreateSGDWPXZ(Y)
        ' Clears every view and master table the queries read, so each test starts from exactly
        ' the rows seeded here.
        For Each t In {"VTabCCRMXWPX", "VTabCCRDJ", "VTabCCCMXWPX", "VTabCCCDJ", "VTabSGM", "VTabSGDJ", "VTabCGMXWP", "VTabCGDJ", "VTabPDIIMXWPX", "TabPD", "TabWP", "TabWPType", "TabEmployees", "TabDepatement", "TabAuthors", "TabCKS"}
            Db.Exec("delete from " & t)
        Next
        Db.Exec("insert into TabWPType (WPL_ID, WPL_Name) values (@p0, @p1)", "T1", "原料")
        ' Two materials: steel with bounds 100 and 3, screws with bounds 50 and 10. toalarm later
        ' returns these bounds.
        Db.Exec("insert into TabWP (WPX_ID, WPX_Name, WPX_GG, WPX_YS, WPX_TM, dw, WPL_ID, UpNumber, DownNumber) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)", "YL00000007", "钢板", "2mm", "灰", "", "张", "T1", 100, 3)
        Db.Exec("insert into TabWP (WPX_ID, WPX_Name, WPX_GG, WPX_YS, WPX_TM, dw, WPL_ID, UpNumber, DownNumber) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)", "YL00000012", "螺丝", "M4", "", "", "个", "T1", 50, 10)
        Db.Exec("insert into TabEmployees (EmployeeID, LastName) values (@p0, @p1)", "E1", "张三")
        Db.Exec("insert into TabEmployees (EmployeeID, LastName) values (@p0, @p1)", "E2", "李四")
        Db.Exec("insert into TabDepatement (DP_ID, DP_Name) values (@p0, @p1)", "D1", "生产部")
        Db.Exec("insert into TabAuthors (QY_ID, AU_jName) values (@p0, @p1)", "A1", "供应商甲")
        Db.Exec("insert into TabCKS (CK_ID, CK_Name) values (@p0, @p1)", "K1", "一号仓")
        ' Approved goods in: steel 10 at 2.5 (25) and screws 5 at 4 (20). The unapproved slip of
        ' 100 steel follows.
        Slip(Y, "CKRK20261210000001", "已审核", "2026-12-10", {"YL00000007", 10, 2.5}, {"YL00000012", 5, 4})
        Slip(Y, "CKRK20261211000002", "未审核", "2026-12-11", {"YL00000007", 100, 1})
        ' Approved goods out: steel 4 at 2.5 (10). Unapproved: 50 more. Counting approved slips
        ' only, steel stock is 10 - 4 = 6 and screws 5.
        Slip(Y, "CKCK20261212000003", "已审核", "2026-12-12", {"YL00000007", 4, 2.5})
        Slip(Y, "CKCK20261213000004", "未审核", "2026-12-13", {"YL00000007", 50, 2.5})
        ' SG1 is approved and bought, SG2 unapproved, SG3 approved but not bought. This lets each
        ' query show which states it counts.
        Requisition(Y, "SG1", "已审核", "1", {"YL00000007", 8, "2.5"}, {"YL00000012", 3, "4"})
        Requisition(Y, "SG2", "未审核", "0", {"YL00000007", 30, "2.5"})
        Requisition(Y, "SG3", "已审核", "0", {"YL00000007", 2, "2.5"})
        Db.Exec("insert into VTabCGDJ (fDateKey, CG_ID, CG_Psn, CG_PsnID, DD_ID, CG_GetDate, CreatePsn, CreateDate) values (@p0, 'CG1', '王五', 'E1', 'DD1', '2026-12-05', 'E1', '2026-12-01')", Y)
        ' CG1-2 has no price or date, and CG1-3's date lies in the month before the window that
        ' loadByDateWp is asked for.
        PurchaseLine(Y, "CG1-1", "YL00000007", "8", "2.5", "2026-12-05")
        PurchaseLine(Y, "CG1-2", "YL00000012", "3", Nothing, Nothing)
        PurchaseLine(Y, "CG1-3", "YL00000007", "6", "2.5", "2026-11-01")
    End Sub

    ' A goods-in (CKRK...) or goods-out (CKCK...) slip and its lines {material, quantity, price}.
    Private Sub Slip(ByVal year As String, ByVal id As String, ByVal state As String, ByVal day As String, ByVal ParamArray lines()() As Object)
        ' The id prefix picks the table family. The line columns are then named from it, e.g.
        ' CCR_Number or CCC_Number.
        Dim k As String = If(id.StartsWith("CKRK"), "CCR", "CCC")
        If k = "CCR" Then
            ' The supplier, receiver, approver and creator codes give the names the joins resolve.
            ' PoNum PO1 is what CCRPlanDJ filters on.
            Db.Exec("insert into VTabCCRDJ (fDateKey, CCR_ID, Psn_ID, Psn_ID2, Psn_ID3, GC_ID, CCR_date, CCR_Mark, PoNum, SH_Staus, SH_Psn, SH_Date, CreatePsn, CreateDate) values (@p0, @p1, 'A1', 'E1', '生产部', 'GC01', @p2, '备注', 'PO1', @p3, 'E2', @p2, 'E1', @p2)", year, id, day, state)
        Else
            ' LL_ID repeats the slip id, which is the value the out-slip queries return as LL_ID.
            Db.Exec("insert into VTabCCCDJ (fDateKey, CCC_ID, Psn_ID, Psn_ID2, Psn_ID3, LL_ID, DP_ID, LL_Date, GC_ID, CC_Mark, SH_Staus, SH_Psn, SH_Date, CreatePsn, CreateDate) values (@p0, @p1, 'E1', 'E1', 'E2', @p1, 'D1', @p2, 'GC01', '领料', @p3, 'E2', @p2, 'E1', @p2)", year, id, day, state)
        End If
        ' Line ids are the slip id plus "-" and the index. The approved quantity and price are set
        ' equal to those requested.
        For i = 0 To lines.Length - 1
            Db.Exec("insert into VTab" & k & "MXWPX (fDateKey, " & k & "WPX_ID, " & k & "_ID, WPX_ID, WPX_ALLName, " & k & "_Number, " & k & "_Price, CK_ID, SH_Number, SH_Price) values (@p0, @p1, @p2, @p3, '', @p4, @p5, 'K1', @p4, @p5)", year, id & "-" & i, id, lines(i)(0), lines(i)(1), lines(i)(2).ToString)
        Next
    End Sub

    Private Sub Requisition(ByVal year As String, ByVal id As String, ByVal state As String, ByVal bcg As String, ByVal ParamArray lines()() As Object)
        Db.Exec("insert into VTabSGDJ (fDateKey, SG_ID, SG_GID, GHPsn, DP_ID, EM_ID, SG_DateTime, SH_title, SH_Psn, bCG, CreatePsn, CreateDate) values (@p0, @p1, 'GC01', '王五', 'D1', 'E1', '2026-12-01', @p2, 'E2', @p3, 'E1', '2026-12-01')", year, id, state, bcg)
        For i = 0 To lines.Length - 1
            ' The approved quantity and price equal the requested ones, so totals come straight
            ' from the seeded numbers.
            Db.Exec("insert into VTabSGM (fDateKey, SGM_ID, SG_ID, WPX_ID, WPX_FullName, dw, SGM_Number, SGM_HNumber, SGM_Price, SGM_HPrice) values (@p0, @p1, @p2, @p3, '', '', @p4, @p4, @p5, @p5)", year, id & "-" & i, id, lines(i)(0), lines(i)(1), lines(i)(2))
        Next
    End Sub

    Private Sub PurchaseLine(ByVal year As String, ByVal n As String, ByVal wpx As String, ByVal num As String, ByVal price As String, ByVal day As String)
        ' Every line gets the fixed purchase price 2.4 and links to SG1. A Nothing price or date
        ' becomes DBNull in Db.Exec.
        Db.Exec("insert into VTabCGMXWP (fDateKey, CGX_ID, CG_ID, CG_GCID, CG_WPFullName, dw, CGX_Number, CGX_Price, CGX_GetDate, WPX_ID, SG_ID, price, Staus) values (@p0, @p1, 'CG1', 'GC01', '品' + @p1, '张', @p2, '2.4', @p3, @p4, 'SG1', @p5, '已采购')", year, n, num, day, wpx, price)
    End Sub

    Private Shared Function Row(ByVal dt As DataTable, ByVal col As String, ByVal value As String) As DataRow
        ' Single throws unless exactly one row matches, so every lookup also checks that the key
        ' is unique in the result.
        Return dt.Select(col & " = '" & value & "'").Single
    End Function

    Private Shared Function Caption(ByVal g As UltraGrid, ByVal key As String) As String
        Return g.DisplayLayout.Bands(0).Columns(key).Header.Caption
    End Function

    <Fact>
    Public Sub NextNumbersFollowTheHighestIds()
        ' The highest YL id is YL00000012, so the next is YL00000013. A prefix with no ids starts
        ' at zero.
        Assert.Equal("YL00000013", GGL.LoadWPX_ID("YL"))
        Assert.Equal("ZZ00000000", GGL.LoadWPX_ID("ZZ"))
        ' The slip-number pattern expects the stamp, some digits, then a counter one past the
        ' highest seeded suffix of that kind: 000002 → 000003 for goods in, 000004 → 000005 for
        ' goods out.
        Dim stamp As String = Today.Year & Today.Month & Today.Day
        Assert.Matches("^CKRK" & stamp & "\d{3,6}000003$", GGL.LOADRK_id())
        Assert.Matches("^CKCK" & stamp & "\d{3,6}000005$", GGL.LOADCK_id())
    End Sub

    <Fact>
    Public Sub SecondYearTablesJoinTheViews()
        Dim py As String = CStr(Now.Year - 1)
        W.CreateCCCDJ(py) : W.CreateCCCMXWPX(py) : W.CreateCCRDJ(py) : W.CreateCCRMXWPX(py)
        W.CreateCGDJTab(py) : W.CreateCGDWPXZ(py) : W.CreateCCRMXWPXPd(py)
        P.CreateSGDJTab(py) : P.CreateSGDWPXZ(py)
        For Each t In {"TabCCCDJ", "TabCCCMXWPX", "TabCCRDJ", "TabCCRMXWPX", "TabCGDJ", "TabCGMXWP", "TabPDIIMXWPX", "TabSGDJ", "TabSGMXWP"}
            ' Type 'U' limits the count to user tables. Both years must exist for each family.
            Assert.Equal(2, CInt(Db.Table("select count(*) from sysobjects where type = 'U' and name in ('" & t & Y & "', '" & t & py & "')").Rows(0)(0)))
        Next
        Slip(py, "CKRK20251230000009", "已审核", py & "-12-30", {"YL00000012", 7, 4})
        Slip(py, "CKCK20251231000010", "已审核", py & "-12-31", {"YL00000012", 1, 4})
        Requisition(py, "SG9", "已审核", "1", {"YL00000012", 6, "4"})
        PurchaseLine(py, "CG9-1", "YL00000012", "6", "4", Nothing)
        ' Writing through the views with fDateKey set to the previous year lands each row in that
        ' year's table, as the next loop checks.
        Db.Exec("insert into VTabCGDJ (fDateKey, CG_ID) values (@p0, 'CG9')", py)
        Db.Exec("insert into VTabPDIIMXWPX (fDateKey, PDMX_ID, PD_ID, WPX_ID) values (@p0, 'M9', 'PD0', 'YL00000012')", py)
        For Each t In {"TabCCCDJ", "TabCCCMXWPX", "TabCCRDJ", "TabCCRMXWPX", "TabCGDJ", "TabCGMXWP", "TabPDIIMXWPX", "TabSGDJ", "TabSGMXWP"}
            Assert.Equal(1, Db.Table("select * from " & t & py).Rows.Count)
        Next
        ' Screw stock across both years: 5 + 7 - 1 = 11.
        Assert.Equal(11D, CDec(Row(W.CKCKWP(""), "wpx_id", "YL00000012")("CCCun_Number")))
        ' Approved screw requisitions across years: 3 + 6 = 9.
        Assert.Equal(9D, CDec(Row(W.CCRWP("GC01"), "WPX_ID", "YL00000012")("SGM_HNumber")))
        ' Counts CG1-1 and CG1-2 plus last year's CG9-1. Lines with no date are kept. CG1-3, dated
        ' before the window, is left out.
        Assert.Equal(3, W.loadByDateWp("", "2026-12-01", "2026-12-31").Rows.Count)
        ' Approved goods-in lines from the start of last year: the two lines of slip 000001 plus
        ' last year's one.
        Assert.Equal(3, W.CCCRDJ(py & "-01-01", "2026-12-31", " and b.SH_Staus='已审核'").Rows.Count)
    End Sub

    <Fact>
    Public Sub ProductionRecordsViewIsMadeThenAltered()
        Dim y As New HZStore.Yield
        ' CreateTab returns SQL that adds the table if needed, runs the insert and rebuilds the
        ' view. The third call reuses WH1, and the view still covers both tables.
        Assert.Equal(1, GGL.ExcQSQL(y.CreateTab("TabProductionRecordsWH1", "insert into TabProductionRecordsWH1 (Production, EngNum) values ('一部', 'GC01')")))
        Assert.Equal(1, GGL.ExcQSQL(y.CreateTab("TabProductionRecordsWH2", "insert into TabProductionRecordsWH2 (Production, EngNum) values ('二部', 'GC02')")))
        Assert.Equal(1, GGL.ExcQSQL(y.CreateTab("TabProductionRecordsWH1", "insert into TabProductionRecordsWH1 (Production, EngNum) values ('一部', 'GC03')")))
        Assert.Equal({"GC01", "GC03"}, Db.Table("select EngNum from VTabProductionRecords where Production = '一部' order by EngNum").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
        Assert.Equal("二部", Db.Table("select Production from VTabProductionRecords where EngNum = 'GC02'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub GoodsOutQueriesShowSlipsAndAmounts()
        ' Only the approved out slip is returned. AllHMoney = 4 × 2.5 = 10.
        Dim dj As DataTable = W.CCCDJ("", "", "where b.SH_Staus='已审核'")
        Assert.Equal(1, dj.Rows.Count)
        Assert.Equal({"CKCK20261212000003", "钢板", "生产部", "张三"}, {dj.Rows(0)("LL_ID"), dj.Rows(0)("WPX_Name"), dj.Rows(0)("DP_Name"), dj.Rows(0)("LastName")})
        Assert.Equal(10.0, CDbl(dj.Rows(0)("AllHMoney")))
        ' Both slips for GC01, whatever their state. The second totals 50 × 2.5 = 125.
        Dim ed = W.CCCDJEdit("where b.GC_ID='GC01'")
        Assert.Equal({"CKCK20261212000003", "CKCK20261213000004"}, ed.Rows.Cast(Of DataRow).Select(Function(r) r("CCC_ID").ToString))
        Assert.Equal(125.0, CDbl(ed.Rows(1)("allmoney")))
        Assert.Equal({"张三", "李四", "未审核"}, {ed.Rows(1)("psn_id2II"), ed.Rows(1)("psn_id3II"), ed.Rows(1)("SH_Staus")})
        Assert.Equal(2, W.CCCPlanDJ("GC01").Rows.Count)
        Assert.Equal(0, W.CCCPlanDJ("GC02").Rows.Count)
        ' Requisition lines for GC01. Steel counts the approved SG1 and SG3: 8 + 2 = 10, at 2.5
        ' gives 25. kcun is stock on hand, 5 for screws.
        Dim t = W.CCCDTab("GC01")
        Dim steel = Row(t, "WPX_ID", "YL00000007")
        Assert.Equal({"False", "钢板  2mm 灰 ", "张"}, {steel("主料"), steel("fullName"), steel("dw")})
        Assert.Equal({10D, 25D}, {CDec(steel("SGM_HNumber")), CDec(steel("AllMoney"))})
        Assert.Equal({3D, 5D}, {CDec(Row(t, "WPX_ID", "YL00000012")("SGM_HNumber")), CDec(Row(t, "WPX_ID", "YL00000012")("kcun"))})
        ' An apostrophe in the order id yields an empty table, and no message box.
        Assert.Empty(MsgBoxes.Capture(Sub() t = W.CCCDTab("GC'01")))
        Assert.Empty(t.Rows)
        Dim rrr = Row(W.CCCRRR(), "WPX_ID", "YL00000012")
        Assert.Equal({"GC01", "5", "0"}, {rrr("GC_ID").ToString, rrr("CCR_Number").ToString, rrr("CCC_Number").ToString})
    End Sub

    <Fact>
    Public Sub GoodsInQueriesShowSlipsAndAmounts()
        ' Approved goods-in lines: 10 × 2.5 = 25 and 5 × 4 = 20.
        Dim dj As DataTable = W.CCCRDJ("2026-12-01", "2026-12-31", " and b.SH_Staus='已审核'")
        Assert.Equal({25D, 20D}, dj.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("RMoney"))))
        Assert.Equal({"原料", "钢板", "供应商甲", "张三", "李四"}, {dj.Rows(0)("WPL_Name"), dj.Rows(0)("WPX_Name"), dj.Rows(0)("AU_jName"), dj.Rows(0)("LastName"), dj.Rows(0)("AU_Name")})
        ' Without the state filter, the unapproved line of 100 is included, making 3 rows.
        Assert.Equal(3, W.CCCRDJ("2026-12-01", "2026-12-31", "").Rows.Count)
        ' Starting the window one day later leaves only the unapproved slip. Its money is 100 × 1
        ' = 100.
        Dim ed = W.CCRDJEdit("2026-12-11", "2026-12-31", "")
        Assert.Equal({"CKRK20261211000002", "100", "未审核"}, {ed.Rows(0)("CCR_ID"), ed.Rows(0)("allmoney").ToString, ed.Rows(0)("SH_Staus")})
        Dim ii = W.CRRDJII(" where a.SH_Staus='已审核'")
        Assert.Equal({"CKRK20261210000001", "张三", "李四", "张三"}, {ii.Rows.Cast(Of DataRow).Single()("CCR_ID"), ii.Rows(0)("jsPsn"), ii.Rows(0)("shPsn"), ii.Rows(0)("CreatePsn")})
        Dim wp = W.CRRDJWP(" where a.CCR_ID='CKRK20261210000001'")
        ' SHallmoney = approved quantity × approved price.
        Assert.Equal({25D, 20D}, wp.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("SHallmoney"))))
        Assert.Equal("一号仓", wp.Rows(0)("CK_Name"))
        Dim cw As DataTable = W.CCRWP("GC01")
        ' Only SG1, the bought requisition, counts here: 8, at 2.5 gives 20. CCCDTab instead gives
        ' 10.
        Assert.Equal({8D, 20D}, {CDec(Row(cw, "WPX_ID", "YL00000007")("SGM_HNumber")), CDec(Row(cw, "WPX_ID", "YL00000007")("AllMoney"))})
        ' Both slips on PO1 for steel are returned, approved or not.
        Assert.Equal({10D, 100D}, W.CCRPlanDJ("PO1", "YL00000007").Rows.Cast(Of DataRow).Select(Function(r) CDec(r("SH_Number"))))
        Assert.Equal(0, W.CCRPlanDJ("PO2", "YL00000007").Rows.Count)
    End Sub

    <Fact>
    Public Sub StockOnHandCountsApprovedSlipsOnly()
        ' Three queries must agree: steel in 10, out 4, stock 6. The unapproved slips are ignored.
        For Each t In {W.CKCKWP(""), W.CKRKWP(" where a.WPX_ID like 'YL%'"), P.SGWPSP("")}
            Dim steel = Row(t, "wpx_id", "YL00000007")
            Assert.Equal({"钢板 2mm 灰 ", "10", "4", "6"}, {steel("fullName"), steel("CCR_Number").ToString, steel("CCC_Number").ToString, steel("CCCun_Number").ToString})
            Assert.Equal("5", Row(t, "wpx_id", "YL00000012")("CCCun_Number").ToString)
        Next
        Assert.Equal("6", P.WPX_KC("YL00000007").Rows.Cast(Of DataRow).Single()("CCCun_Number").ToString)
        Dim alarm = Row(W.toalarm(""), "wpx_id", "YL00000012")
        Assert.Equal({5D, 50D, 10D}, {CDec(alarm("CCCun_Number")), CDec(alarm("UpNumber")), CDec(alarm("DownNumber"))})
        Dim lv As New ListView
        ' Each call adds a row to the same ListView. An unknown material gives a fixed two-cell
        ' row.
        P.loadView(lv, "'YL00000007'")
        P.loadView(lv, "'YL99999999'")
        Dim items = lv.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(x) x.Text))).ToList
        Assert.Equal({"YL00000007|钢板  2mm 灰|6|10|4", "所申购原材料|从来没申购过"}, items)
    End Sub

    <Fact>
    Public Sub PurchasingLinesShowRequisitionAndPurchases()
        ' A second steel line on SG1: HNumber 8 + 8 = 16, AllMoney 16 × 2.5 = 40.
        Db.Exec("insert into VTabSGM (fDateKey, SGM_ID, SG_ID, WPX_ID, WPX_FullName, dw, SGM_Number, SGM_HNumber, SGM_Price, SGM_HPrice) values (@p0, 'SG1-2', 'SG1', 'YL00000007', '', '', 8, 8, 2.5, 2.5)", Y)
        Dim cg = W.CGDM("SG1")
        Dim steel = Row(cg, "wpx_id", "YL00000007")
        Assert.Equal({"GC01", "钢板  2mm 灰 ", "张"}, {steel("SG_GID").ToString.Trim, steel("fullName"), steel("dw")})
        Assert.Equal({16D, 40D}, {CDec(steel("HNumber")), CDec(steel("AllMoney"))})
        Assert.Equal(2, cg.Rows.Count)
        ' The clause is appended after the date condition, so it can be an "order by" or an extra
        ' "and". The undated line shows price 0.00.
        Dim bd = W.loadByDateWp(" order by WPX_ID", "2026-12-01", "2026-12-31")
        Assert.Equal({"2026-12-05|YL00000007|8|2.5|2.4", "|YL00000012|3|0.00|2.4"}, bd.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r("CGX_GetDate"), r("WPX_ID"), r("CGX_Number"), r("price"), r("CGX_Price"))))
        Assert.Empty(W.loadByDateWp(" and CG_GCID='GC02'", "2026-12-01", "2026-12-31").Rows)
        ' The lines of one goods-in slip, each joined to the goods-out slips of the same material.
        ' Steel matches two, and the screws, with none, keep a null LL_Id, giving 3 rows.
        Dim mx = W.WPXMatrix(" where b.CCR_ID='CKRK20261210000001' order by j.LL_Id")
        Assert.Equal(3, mx.Rows.Count)
        Assert.Equal({"CKCK20261212000003", "CKCK20261213000004"}, mx.Select("WPX_ID = 'YL00000007'").Select(Function(r) r("LL_Id").ToString))
        Assert.Equal(DBNull.Value, Row(mx, "WPX_ID", "YL00000012")("LL_Id"))
    End Sub

    ''' <summary>
    ''' Previews a count with LoadPd and saves it with CreatePd, returning the boxes shown.
    ''' </summary>
    Private Function Count(ByVal pdID As String, ByVal day As String) As List(Of String)
        Dim g As New UltraGrid
        Dim t = W.LoadPd("", pdID, New DataTable, g)
        Return MsgBoxes.Capture(Sub() W.CreatePd("", t, pdID, "E1", "李四", day))
    End Function

    <Fact>
    Public Sub StockCountPreviewsWritesAndStampsTheSlips()
        ' Long texts for the screws, which the count must write and read back.
        Db.Exec("update TabWP set WPX_Name = '不锈钢内六角圆柱头螺丝', WPX_GG = 'M4x20 304 GB70.1', WPX_YS = '银色', WPX_TM = '6901234567892' where WPX_ID = 'YL00000012'")
        ' Approved out slips for steel not yet stamped by a count. The unapproved slip is never
        ' listed.
        Assert.Equal("CKCK20261212000003", W.NotPbPD_IDWPX("YL00000007").Rows.Cast(Of DataRow).Single()("LL_ID"))
        Assert.Equal("10", W.NotPbPD_IDRWPX("YL00000007").Rows.Cast(Of DataRow).Single()("SH_Number"))
        Dim g As New UltraGrid
        Dim t = W.LoadPd("", "PD1", New DataTable, g)
        Assert.Same(t, g.DataSource)
        Assert.Equal({"期初结存", "入库次数", "出库次数", "结余数量", "结余金额", "品名"}, {Caption(g, "pd_LastNumber"), Caption(g, "CCRCount"), Caption(g, "CCCount"), Caption(g, "PD_ThisNumber"), Caption(g, "PD_ThisMoney"), Caption(g, "WPX_Name")})
        Dim steel = Row(t, "WPX_ID", "YL00000007")
        ' With no earlier count, steel starts at 0. 0 + 10 - 4 = 6 in stock, and 25 - 10 = 15 in
        ' money, from one in slip and one out slip.
        Assert.Equal({0D, 10D, 25D, 4D, 10D, 6D, 15D, 1D, 1D}, {"pd_LastNumber", "CCR_Number", "CCR_Money", "CCC_Number", "CCC_Money", "PD_ThisNumber", "PD_ThisMoney", "CCRCount", "CCCount"}.Select(Function(c) CDec(steel(c))))
        ' The save clears the preview table on success.
        Assert.Equal({"盘点成功"}, MsgBoxes.Capture(Sub() W.CreatePd("", t, "PD1", "E1", "李四", "2026-12-14")))
        Assert.Equal(0, t.Rows.Count)
        ' Only approved slips get the count id. The unapproved ones stay blank, so a later count
        ' still skips them.
        Assert.Equal({"CKRK20261210000001|PD1", "CKRK20261211000002|"}, Db.Table("select CCR_ID, PDID from VTabCCRDJ order by CCR_ID").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1).ToString))
        Assert.Equal({"CKCK20261212000003|PD1", "CKCK20261213000004|"}, Db.Table("select CCC_ID, PDID from VTabCCCDJ order by CCC_ID").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1).ToString))
        W.loadPDWPX(g, "PD1")
        Dim shown = Row(CType(g.DataSource, DataTable), "WPX_ID", "YL00000007")
        Assert.Equal({"期初数量", "期末数量", "盘点人", "监盘人"}, {Caption(g, "PD_LastNumber"), Caption(g, "PD_ThisNumber"), Caption(g, "LastName"), Caption(g, "PD_PsnII")})
        Assert.Equal({"钢板", "6", "15", "张三", "李四"}, {shown("WPX_Name").ToString, CDbl(shown("PD_ThisNumber")).ToString, CDbl(shown("PD_ThisMoney")).ToString, shown("LastName").ToString, shown("PD_PsnII").ToString})
        Assert.Equal(2, CType(g.DataSource, DataTable).Rows.Count)
        Assert.Equal("CKCK20261212000003", W.PDCCCWPXDJ("YL00000007", "PD1").Rows.Cast(Of DataRow).Single()("LL_ID"))
        Assert.Equal(10D, CDec(W.PDCCRWPXDJ("YL00000007", "PD1").Rows.Cast(Of DataRow).Single()("SH_Number")))
        ' Once stamped, a slip is no longer pending for any count.
        Assert.Equal(0, W.NotPbPD_IDWPX("YL00000007").Rows.Count)
        Assert.Equal(0, W.NotPbPD_IDRWPX("YL00000007").Rows.Count)
    End Sub

    <Fact>
    Public Sub SecondCountCarriesTheFirstForwardAndCountsOnlyNewSlips()
        ' Before PD1: screws gain 1.5 at 0.5. Stock is 5 + 1.5 = 6.5 and money 20 + 0.75 = 20.75.
        Slip(Y, "CKRK20261213000007", "已审核", "2026-12-13", {"YL00000012", "1.5", 0.5})
        Assert.Equal({"盘点成功"}, Count("PD1", "2026-12-14"))
        Slip(Y, "CKRK20261215000005", "已审核", "2026-12-15", {"YL00000007", 20, 3})
        Slip(Y, "CKCK20261215000006", "已审核", "2026-12-15", {"YL00000012", 2, 4})
        Dim t = W.LoadPd("", "PD2", New DataTable, New UltraGrid)
        Dim cols = {"pd_LastNumber", "Pd_LastMoney", "CCR_Number", "CCR_Money", "CCC_Number", "CCC_Money", "PD_ThisNumber", "PD_ThisMoney"}
        ' Steel carries PD1's 6 and 15 forward, then adds 20 at 3 (60): 26 and 75.
        Assert.Equal({6D, 15D, 20D, 60D, 0D, 0D, 26D, 75D}, cols.Select(Function(c) CDec(Row(t, "WPX_ID", "YL00000007")(c))))
        ' Screws: 6.5 - 2 = 4.5 and 20.75 - 8 = 12.75.
        Assert.Equal({6.5D, 20.75D, 0D, 0D, 2D, 8D, 4.5D, 12.75D}, cols.Select(Function(c) CDec(Row(t, "WPX_ID", "YL00000012")(c))))
        Assert.Equal({"盘点成功"}, MsgBoxes.Capture(Sub() W.CreatePd("", t, "PD2", "E1", "李四", "2026-12-15")))
        ' Each count keeps its own lines, so PD1's figures survive PD2.
        Assert.Equal({"PD1|YL00000007|6|15", "PD1|YL00000012|6.5|20.75", "PD2|YL00000007|26|75", "PD2|YL00000012|4.5|12.75"}, Db.Table("select PD_ID, WPX_ID, PD_ThisNumber, PD_ThisMoney from VTabPDIIMXWPX order by PD_ID, WPX_ID").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1) & "|" & CDbl(r(2)) & "|" & CDbl(r(3))))
        Assert.Equal("PD2", Db.Table("select PDID from VTabCCRDJ where CCR_ID = 'CKRK20261215000005'").Rows(0)(0))
        Assert.Equal("PD1", Db.Table("select PDID from VTabCCRDJ where CCR_ID = 'CKRK20261210000001'").Rows(0)(0))
        ' With every approved slip stamped, a third count is refused, and TabPD still holds two
        ' counts.
        Assert.Equal({"请确定是否有可盘点的原材料/或已盘点过"}, Count("PD3", "2026-12-16"))
        Assert.Equal(2, Db.Table("select * from TabPD").Rows.Count)
    End Sub
End Class
