''' <summary>
''' Jobs 29 to 40: material plan and purchasing state, requisitions, the record-keeping saves,
''' engineering orders and the HR lists, trees and saves.
''' </summary>
Public Class RecordsTests

    ''' <summary>
    ''' Current year as text. It is appended to every yearly table name (for example "TabCCCDJ"
    ''' &amp; Y) and put in front of the month and day of each seeded date.
    ''' </summary>
    Private Shared ReadOnly Y As String = Now.Year.ToString
    ''' <summary>
    ''' Shared by all instances. xUnit builds a new instance for each test, so this flag makes the
    ''' yearly tables get created once per test process instead of before every test.
    ''' </summary>
    Private Shared made As Boolean

    Public Sub New()
        ' Runs before the guard so that every instance, not only the first, points GGL at the test
        ' database.
        Db.Init()
        If made Then Return
        Dim w As New HZStore.Warehouse
        Dim p As New HZStore.Procurement
        ' The table creation is wrapped in Quiet, so a message box from any Create call fails the
        ' constructor instead of leaving a modal box waiting.
        Quiet(Sub()
                  w.CreateCCCDJ(Y) : w.CreateCCCMXWPX(Y) : w.CreateCCRDJ(Y) : w.CreateCCRMXWPX(Y)
                  w.CreateCGDJTab(Y) : w.CreateCGDWPXZ(Y) : p.CreateSGDJTab(Y) : p.CreateSGDWPXZ(Y)
              End Sub)
        ' Set only after all eight Create calls return. If Quiet throws, the flag stays False and
        ' the next test instance tries again.
        made = True
    End Sub

    ''' <summary>Runs a library call that should show no message box.</summary>
    Private Shared Sub Quiet(ByVal action As Action)
        ' Capture closes each box and returns its text. An empty list is the only passing result,
        ' so any message the library shows fails the test.
        Assert.Empty(MsgBoxes.Capture(action))
    End Sub

    ''' <summary>
    ''' An Action cannot return a value, so the result is caught in the closure variable r. An
    ''' exception from f passes out through Capture before the assertion runs.
    ''' </summary>
    Private Shared Function Quiet(Of T)(ByVal f As Func(Of T)) As T
        Dim r As T
        Quiet(Sub() r = f())
        Return r
    End Function

    ''' <summary>
    ''' Turns each row into one string of the chosen columns joined by "|", so a whole row is
    ''' compared at once. For example, EngNum and Number on the first plan row give "R7M1E2|30".
    ''' Rows keep the table's own order.
    ''' </summary>
    Private Shared Function Cells(ByVal tab As DataTable, ByVal ParamArray cols() As String) As String()
        Return tab.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", cols.Select(Function(c) Show(r(c))))).ToArray
    End Function

    ''' <summary>A cell as a grid shows it: numbers without trailing zeros, text trimmed.</summary>
    Private Shared Function Show(ByVal v As Object) As String
        ' With "0.####", 200.2500 gives "200.25" and 30.0 gives "30". Other values are trimmed,
        ' which removes fixed-width padding, and a DBNull cell becomes an empty string.
        If TypeOf v Is Decimal OrElse TypeOf v Is Double Then Return CDec(v).ToString("0.####")
        Return v.ToString.Trim
    End Function

    ''' <summary>A material with open plan lines, an open purchase, goods in and goods out.</summary>
    Private Shared Sub MaterialRows(ByVal m As String)
        ' Removes the material's rows left by an earlier run, so the totals below count only what
        ' this method seeds.
        Db.Exec("delete from TabEngNumPlan where MaterialId=@p0; delete from TabWP where WPX_ID=@p0", m)
        For Each t In {"TabCCCMXWPX", "TabCCRMXWPX", "TabCGMXWP"}
            Db.Exec("delete from " & t & Y & " where WPX_ID=@p0", m)
        Next
        ' Master record whose name and spec later appear together as the full name "钢板 2mm".
        Db.Exec("insert into TabWP (WPX_ID,WPX_Name,WPX_GG,dw) values (@p0,'钢板','2mm','张')", m)
        ' Three plan lines of 100, 30 and 50 in different states. The assertions show only the
        ' first two (in progress and not started). The finished line of 50 never appears.
        Dim plan = "insert into TabEngNumPlan (StartDate,EngNum,WPX_Name,MaterialId,Materials,Customer,Number,Staus) values (@p0,@p1,'机箱',@p2,'钢板','客户A',@p3,@p4)"
        Db.Exec(plan, Y & "-03-02", m & "E1", m, 100, "进行中")
        Db.Exec(plan, Y & "-03-01", m & "E2", m, 30, "未开始")
        Db.Exec(plan, Y & "-03-03", m & "E3", m, 50, "已完成")
        ' Approved goods-out slip for engineering order E1, with one line of 40. This leaves E1
        ' with 100 - 40 = 60 still to issue, E2 with 30, and a total of 90.
        Db.Exec("delete from TabCCCDJ" & Y & " where CCC_ID=@p0; insert into TabCCCDJ" & Y & " (fDateKey,CCC_ID,GC_ID,SH_Staus) values (@p1,@p0,@p2,'已审核')", m & "C", Y, m & "E1")
        Db.Exec("insert into TabCCCMXWPX" & Y & " (fDateKey,CCCWPX_ID,CCC_ID,WPX_ID,SH_Number) values (@p0,@p1,@p2,@p3,'40')", Y, m & "CX", m & "C", m)
        ' Purchase with order number m & "PO" and two lines: 500 being bought and 70 cancelled.
        ' Only the first line counts toward what is still to receive.
        Db.Exec("delete from TabCGDJ" & Y & " where CG_ID=@p0; insert into TabCGDJ" & Y & " (fDateKey,CG_ID,DD_ID) values (@p1,@p0,@p2)", m & "G", Y, m & "PO")
        Dim cg = "insert into TabCGMXWP" & Y & " (fDateKey,CGX_ID,CG_ID,CG_WPFullName,dw,CGX_Number,CGX_GetDate,WPX_ID,Staus) values (@p0,@p1,@p2,'钢板 2mm','张',@p3,@p4,@p5,@p6)"
        Db.Exec(cg, Y, m & "GX1", m & "G", "500", Y & "-04-01", m, "采购中")
        Db.Exec(cg, Y, m & "GX2", m & "G", "70", Y & "-04-01", m, "已取消")
        ' Approved goods-in slip on the same order number, with 200 received. This gives 500 - 200
        ' = 300 outstanding and stock of 200 - 40 = 160.
        Db.Exec("delete from TabCCRDJ" & Y & " where CCR_ID=@p0; insert into TabCCRDJ" & Y & " (fDateKey,CCR_ID,PoNum,SH_Staus) values (@p1,@p0,@p2,'已审核')", m & "R", Y, m & "PO")
        Db.Exec("insert into TabCCRMXWPX" & Y & " (fDateKey,CCRWPX_ID,CCR_ID,WPX_ID,SH_Number) values (@p0,@p1,@p2,@p3,'200')", Y, m & "RX", m & "R", m)
    End Sub

    <Fact>
    Public Sub MaterialPlanShowsWhatIsStillToIssueToReceiveAndInStock()
        MaterialRows("R7M1")
        Dim p As New HZStore.Procurement
        Dim ds = Quiet(Function() p.Plan("R7M1"))
        ' E2 comes before E1, the earlier start date first. ctynum is the planned number minus
        ' what was issued (100 - 40 = 60). SH_Number is empty for E2 because nothing was issued
        ' against it.
        Assert.Equal({"R7M1E2|30|30|", "R7M1E1|100|60|40"}, Cells(ds.Tables(0), "EngNum", "Number", "ctynum", "SH_Number"))
        ' Second table: one total of what is still to issue, 60 + 30.
        Assert.Equal(90.0, CDbl(ds.Tables(1).Rows(0)(0)))
        Dim pe = Quiet(Function() p.PlanEngNum("R7M1")).Tables(0)
        ' Ordered 500, received 200, outstanding 300. The cancelled line of 70 is absent.
        Assert.Equal({"R7M1G|R7M1PO|500|200|300|采购中"}, Cells(pe, "CG_ID", "DD_ID", "CGX_Number", "SH_Number", "Num", "Staus"))
        Dim st = Quiet(Function() p.Statistics("R7M1"))
        ' Three tables: outstanding purchases, outstanding issues, and in/out/stock per material.
        Assert.Equal(3, st.Tables.Count)
        Assert.Equal({"R7M1G|300"}, Cells(st.Tables(0), "CG_ID", "Num"))
        Assert.Equal({"R7M1E2|30", "R7M1E1|60"}, Cells(st.Tables(1), "EngNum", "ctynum"))
        ' Stock is goods in minus goods out: 200 - 40 = 160.
        Assert.Equal({"R7M1|钢板 2mm|200|40|160"}, Cells(st.Tables(2), "wpx_id", "fullName", "CCR_Number", "CCC_Number", "CCCun_Number"))
    End Sub

    <Fact>
    Public Sub RequisitionsShowRequesterApproverAndPurchaseState()
        ' Employee rows give the names that the requisition list shows for the requester (EM_ID)
        ' and the approver (SH_Psn).
        Db.Exec("delete from TabEmployees where EmployeeID in ('R7P1','R7P2'); insert into TabEmployees values ('R7P1','张三'); insert into TabEmployees values ('R7P2','李四')")
        Db.Exec("delete from TabSGDJ" & Y & " where SG_GID='R7G'; delete from TabSGMXWP" & Y & " where SGM_ID like 'R7S%'")
        Dim dj = "insert into TabSGDJ" & Y & " (fDateKey,SG_ID,SG_GID,GHPsn,DP_ID,EM_ID,SG_DateTime,SH_title,SH_Psn,bCG) values (@p0,@p1,'R7G','王五','D1','R7P1',@p2,@p3,@p4,@p5)"
        ' SG1 is approved, has an approver, and has bCG "0". SG2 is unapproved, has no approver
        ' (Nothing becomes DBNull in Db.Exec) and has a purchase number in bCG.
        Db.Exec(dj, Y, "R7SG1", Y & "-05-06 10:00", "已审核", "R7P2", "0")
        Db.Exec(dj, Y, "R7SG2", Y & "-05-07", "未审核", Nothing, "CG001")
        Dim mx = "insert into TabSGMXWP" & Y & " (fDateKey,SGM_ID,SG_ID,WPX_ID,WPX_FullName,dw,SGM_Number,SGM_HNumber,SGM_GetDate) values (@p0,@p1,@p2,'M','钢板','张',@p3,@p4,@p5)"
        Db.Exec(mx, Y, "R7S1", "R7SG1", 10, 8, Y & "-05-20")
        Db.Exec(mx, Y, "R7S2", "R7SG2", 5, 5, Y & "-05-21")
        Dim p As New HZStore.Procurement
        ' SGWP takes a raw clause that is appended to its query, written against the alias aa.
        Dim a = Quiet(Function() p.SGWP(" where aa.SG_GID='R7G' order by aa.SG_ID"))
        ' The time part of SG1's date is dropped. bCG "0" is shown as a "not yet in a purchase
        ' order" text, while a purchase number passes through. The approver name is empty when
        ' SH_Psn is null.
        Assert.Equal({Y & "-05-06|张三|R7SG1|钢板|10|8|未进采购单|已审核|李四", Y & "-05-07|张三|R7SG2|钢板|5|5|CG001|未审核|"},
                     Cells(a, "SG_DateTime", "LastName", "SG_ID", "WPX_FullName", "SGM_Number", "SGM_HNumber", "bCG", "SH_title", "SHPsn"))
        ' This clause compares aa.bCG with the display text, yet it matches SG1, whose stored bCG
        ' is "0". So in SGWPMX the clause is evaluated against the translated value.
        Dim b = Quiet(Function() p.SGWPMX(" where aa.bCG='未进采购单' and aa.SG_GID='R7G'"))
        Assert.Equal({"R7SG1|王五"}, Cells(b, "SG_ID", "GHPsn"))
    End Sub

    ''' <summary>
    ''' Builds a complete record. The customer contains an apostrophe, so the save has to carry
    ''' quoted text intact. Only the number, start date and money vary between calls.
    ''' </summary>
    Private Shared Function Drill(ByVal num As String, ByVal start As String, ByVal money As String) As HZStore.Cptalone
        Dim c As New HZStore.Cptalone
        c.CptaloneNum = num : c.StartDate = start : c.Customer = "O'Brien 五金" : c.EngNum = "E9" : c.WPX_Name = "钻头"
        c.Number = "10" : c.Price = "1.5" : c.Money = money : c.Reason = "断裂" : c.Responsible = "赵六" : c.CreatePsn = "admin"
        Return c
    End Function

    <Fact>
    Public Sub ImpactDrillRecordIsInsertedThenUpdatedByItsNumber()
        Db.Exec("delete from TabCptalone where CptaloneNum='R7D1'")
        Dim c = Drill("R7D1", Y & "-06-01", "15")
        ' First save of a new number inserts the row, shows the success box and sets bln to True.
        Assert.Equal({"保存成功"}, MsgBoxes.Capture(Sub() c.SaveCptalone(c)))
        Assert.True(c.bln)
        ' Same number with a later date and money 16. The save must update the existing row: Cells
        ' finds exactly one row, holding the new values.
        c = Drill("R7D1", Y & "-06-02", "16")
        Assert.Equal({"保存成功"}, MsgBoxes.Capture(Sub() c.SaveCptalone(c)))
        Assert.Equal({"R7D1|O'Brien 五金|钻头|16|断裂|admin"}, Cells(Db.Table("select * from TabCptalone where CptaloneNum='R7D1'"), "CptaloneNum", "Customer", "WPX_Name", "Money", "Reason", "CreatePsn"))
        ' StartDate is stored as a date, so the text date is converted on save and read back as a
        ' Date.
        Assert.Equal(New Date(Now.Year, 6, 2), Db.Table("select StartDate from TabCptalone where CptaloneNum='R7D1'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub MaterialIssueRowsAreUpdatedByIdOrInsertedAndPreparationByDnum()
        Db.Exec("delete from TabMtlt where DnumA='R7A'; delete from TabMpt where Dnum='R7A'")
        ' Existing row whose generated Id is passed back in the grid table, so it should be
        ' updated, not duplicated.
        Db.Exec("insert into TabMtlt (StartDate,EngNum,WPX_ID,WPX_Name,Dnum,DnumA,Number,NumY,Mark,CreatePsn) values (@p0,'E1','M1','旧','L1','R7A',5,'1','','u0')", Y & "-07-01")
        Dim id = Db.Table("select Id from TabMtlt where DnumA='R7A'").Rows(0)(0).ToString
        Dim t As New DataTable
        For Each c In {"Id", "StartDate", "EngNum", "Dnum", "Number", "NumY", "Mark"}
            t.Columns.Add(c)
        Next
        ' A row with an Id updates that record. A row with an empty Id is inserted. The apostrophe
        ' in Mark must survive the save.
        t.Rows.Add(id, Y & "-07-02", "E1", "L1", "6", "2", "Li's 补领")
        t.Rows.Add("", Y & "-07-03", "E2", "L2", "3.5", "0", "")
        Dim m As New HZStore.Mtlt
        ' The material id, material name, user and DnumA are applied to every row. That is why the
        ' old name and creator "u0" are replaced by M7, 铜线 and admin.
        Assert.True(Quiet(Function() m.SaveMtlt(t, "admin", "M7", "铜线", "R7A")))
        Assert.Equal({"E1|L1|M7|铜线|6|Li's 补领|admin", "E2|L2|M7|铜线|3.5||admin"},
                     Cells(Db.Table("select * from TabMtlt where DnumA='R7A' order by Dnum"), "EngNum", "Dnum", "WPX_ID", "WPX_Name", "Number", "Mark", "CreatePsn"))
        ' SaveMpt is keyed by Dnum. The second call with the same Dnum overwrites the first,
        ' leaving one row with 12 and 2 and the apostrophe kept in the name.
        Assert.True(Quiet(Function() m.SaveMpt(Y & "-07-02", "E1", "M7", "铜线", "9", "1", "admin", "R7A")))
        Assert.True(Quiet(Function() m.SaveMpt(Y & "-07-02", "E1", "M7", "6' 铜线", "12", "2", "admin", "R7A")))
        Assert.Equal({"E1|M7|6' 铜线|12|2"}, Cells(Db.Table("select * from TabMpt where Dnum='R7A'"), "EngNum", "WPX_ID", "WPX_Name", "Number", "NumY"))
    End Sub

    <Fact>
    Public Sub SalesOrderHeaderIsSavedByNumAndItsLinesByIdOrInserted()
        Db.Exec("delete from TabSalessingle where Num='R7SO'; delete from TabSalesDetail where Num='R7SO'")
        Dim s As New HZStore.Sales
        ' The header is saved twice under one Num. The second call overwrites the customer and
        ' creator rather than adding a row.
        Assert.True(Quiet(Function() s.SaveSalesSingle("R7SO", "客户A", Y & "-08-01", "钱七", "孙八", "周九", "吴十", "admin")))
        Assert.True(Quiet(Function() s.SaveSalesSingle("R7SO", "O'Brien 五金", Y & "-08-02", "钱七", "孙八", "周九", "吴十", "admin2")))
        Assert.Equal({"O'Brien 五金|admin2"}, Cells(Db.Table("select * from TabSalessingle where Num='R7SO'"), "Customer", "CreatePsn"))
        Db.Exec("insert into TabSalesDetail (Num,EngNum,WPX_Name,Number) values ('R7SO','E1','旧','1')")
        Dim id = Db.Table("select Id from TabSalesDetail where Num='R7SO'").Rows(0)(0).ToString
        Dim t As New DataTable
        For Each c In {"Id", "EngNum", "SalesOrder", "WPX_Name", "dw", "Number", "Price", "Money", "PriceType", "Sore", "Mark"}
            t.Columns.Add(c)
        Next
        ' The existing Id makes this row an update. The blank Id on the next row makes it an
        ' insert.
        t.Rows.Add(id, "E1", "PO1", "机箱", "台", "2", "100", "200", "不含税", "A", "")
        t.Rows.Add("", "E2", "PO2", "6' 网线", "条", "1", "300", "300", "含税", "B", "急")
        Assert.True(Quiet(Function() s.SaveSalesDetail(t, "R7SO")))
        Assert.Equal({"E1|PO1|机箱|2|200|不含税", "E2|PO2|6' 网线|1|300|含税"},
                     Cells(Db.Table("select * from TabSalesDetail where Num='R7SO' order by EngNum"), "EngNum", "SalesOrder", "WPX_Name", "Number", "Money", "PriceType"))
    End Sub

    <Fact>
    Public Sub EngineeringOrdersShowInTheGridWithTheirCaptions()
        Db.Exec("delete from TabEngNum where EngNum='R7E1'; insert into TabEngNum (EngNum,WPX_Name) values ('R7E1','机箱')")
        ' RecordsEngNum supplies the query text that GGL.dataset runs. RecordsEngNumTab then binds
        ' the table to the grid and sets captions and widths.
        Dim s As New Store.MySqlString
        Dim tab = Quiet(Function() GGL.dataset(s.RecordsEngNum).Tables(0))
        Dim g As New UltraGrid
        s.RecordsEngNumTab(g, tab)
        Dim cols = g.DisplayLayout.Bands(0).Columns
        Assert.Equal("工程单号", cols("EngNum").Header.Caption)
        Assert.Equal("品名", cols("WPX_Name").Header.Caption)
        Assert.Equal(86, cols("EngNum").Width)
        Assert.Equal(166, cols("WPX_Name").Width)
        ' Contains rather than Equal, because the table holds every engineering order in the
        ' database, not only R7E1.
        Assert.Contains("R7E1|机箱", Cells(tab, "EngNum", "WPX_Name"))
    End Sub

    ''' <summary>
    ''' Depth-first list of node texts, each prefixed by its ancestors' texts and "/". A child of
    ''' 总公司 is listed as "总公司/生产部", directly after its parent.
    ''' </summary>
    Private Shared Function Paths(ByVal nodes As TreeNodeCollection, Optional ByVal prefix As String = "") As List(Of String)
        Dim l As New List(Of String)
        For Each n As TreeNode In nodes
            l.Add(prefix & n.Text)
            l.AddRange(Paths(n.Nodes, prefix & n.Text & "/"))
        Next
        Return l
    End Function

    <Fact>
    Public Sub CompanyAndDepartmentTreeIsBuilt()
        ' The whole table is cleared because the tree reads every row.
        Db.Exec("delete from TabHRMCPY_dpt")
        Dim ins = "insert into TabHRMCPY_dpt (CPY_dptName,CPY_dptText,CPY_dptToptype,sort,Top_CPY) values (@p0,@p1,@p2,1,@p3)"
        ' C1 and C2 have parent type "0" and become roots. D1 hangs under C1 and D2 under D1. D3
        ' has a null parent, and the expected paths show it nowhere.
        Db.Exec(ins, "C1", "总公司", "0", "0")
        Db.Exec(ins, "D1", "生产部", "C1", "C1")
        Db.Exec(ins, "D2", "一车间", "D1", "C1")
        Db.Exec(ins, "C2", "分公司", "0", "0")
        Db.Exec(ins, "D3", "无上级", Nothing, "C1")
        Dim h As New HZHRM.HRMCpyDpt
        Dim tv As New TreeView
        Quiet(Sub() h.loadCpyDptTree(tv))
        Assert.Equal({"总公司", "总公司/生产部", "总公司/生产部/一车间", "分公司"}, Paths(tv.Nodes))
        ' The root nodes carry the Tag "TopCPY".
        Assert.Equal("TopCPY", tv.Nodes(0).Tag)
        ' An empty filter behaves like no filter. Reloading replaces the nodes, so the count stays
        ' 4 rather than growing to 8.
        Quiet(Sub() h.loadCpyDptTree(tv, ""))
        Assert.Equal(4, Paths(tv.Nodes).Count)
        ' The filter drops C1 and C2 (their Top_CPY is "0"), so D1 becomes a root. The first node
        ' ends up selected.
        Quiet(Sub() h.loadCpyDptTree(tv, " where Top_CPY='C1'"))
        Assert.Equal({"生产部", "生产部/一车间"}, Paths(tv.Nodes))
        Assert.Equal("D1", tv.SelectedNode.Name)
    End Sub

    <Fact>
    Public Sub SkillsTreeShowsGroupsAndTheirSkills()
        Db.Exec("delete from TabHRMSkillsGroup; delete from TabHRMSkillsDY")
        Dim g = "insert into TabHRMSkillsGroup (SkillsName,SkillsText,SkillsTopType,Top_Skills) values (@p0,@p1,@p2,@p3)"
        ' S1 has no parent type and becomes the root group. S2 and S3 nest below it.
        Db.Exec(g, "S1", "焊接", Nothing, "Top_Skills")
        Db.Exec(g, "S2", "电焊", "S1", "S1")
        Db.Exec(g, "S3", "手工电弧焊", "S2", "S1")
        ' Skills attach to groups through SkillsGroup: one under S2, one directly under S1.
        Db.Exec("insert into TabHRMSkillsDY (SkillsName,SkillsGroup) values ('手工焊','S2'); insert into TabHRMSkillsDY (SkillsName,SkillsGroup) values ('氩弧焊','S1')")
        Dim h As New HZHRM.HRMSkills
        Dim tv As New TreeView
        ' LoadSkillsTree shows groups only. LoadSkills adds each group's skills after its child
        ' groups.
        Quiet(Sub() h.LoadSkillsTree(tv))
        Assert.Equal({"焊接", "焊接/电焊", "焊接/电焊/手工电弧焊"}, Paths(tv.Nodes))
        Quiet(Sub() h.LoadSkills(tv))
        Assert.Equal({"焊接", "焊接/电焊", "焊接/电焊/手工电弧焊", "焊接/电焊/手工焊", "焊接/氩弧焊"}, Paths(tv.Nodes))
        Assert.Equal("Top_Skills", tv.Nodes(0).Tag)
        ' Image index 1 marks a group and 0 marks a skill. Under the root, the group 电焊 comes
        ' before the skill 氩弧焊.
        Assert.Equal({1, 0}, tv.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.ImageIndex))
        Assert.Equal({1, 0}, tv.Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.ImageIndex))
    End Sub

    <Fact>
    Public Sub RecruitmentListsPlansWithLastOperationAndCandidatesWithLatestStatus()
        Db.Exec("delete from TabHRMPlan; delete from TabHRMPlanCZ; delete from TabHRMCandidates; delete from TabHRMYPStatusCZ")
        Db.Exec("insert into TabHRMPlan (PostDP,PostName,PsnNumber,starDate,PlanStatus) values ('生产部','焊工',2,@p0,'招聘中')", Y & "-01-10")
        Dim plan = Db.Table("select IDII from TabHRMPlan").Rows(0)(0)
        ' Two operations are logged for the plan. The list shows only the later date.
        Db.Exec("insert into TabHRMPlanCZ (PlanID,CZdate) values (@p0,@p1); insert into TabHRMPlanCZ (PlanID,CZdate) values (@p0,@p2)", plan, Y & "-01-11", Y & "-01-15")
        Db.Exec("insert into TabHRMCandidates (ZPPsnName,phone,YPStaus,CDPlans) values ('小王','139','面试',@p0)", plan)
        Dim cd = Db.Table("select CDID from TabHRMCandidates").Rows(0)(0)
        ' The candidate's status log has two entries. The list shows the latest one next to the
        ' stored YPStaus.
        Db.Exec("insert into TabHRMYPStatusCZ (PsnID,PsnNewStadus,CreateDate) values (@p0,'初试',@p1); insert into TabHRMYPStatusCZ (PsnID,PsnNewStadus,CreateDate) values (@p0,'录用',@p2)", cd, Y & "-02-01", Y & "-02-03")
        Dim r As New HZHRM.HRMRecruitmentplans
        Dim pl = Quiet(Function() r.Planlist())
        ' The date cell goes through Date.ToString in the current culture, so the expected text is
        ' built the same way.
        Assert.Equal({"焊工|2|招聘中|" & New Date(Now.Year, 1, 15).ToString}, Cells(pl, "PostName", "PsnNumber", "PlanStatus", "CreateDate"))
        Dim ta = Quiet(Function() r.talent())
        Assert.Equal({"小王|焊工|面试|录用"}, Cells(ta, "ZPPsnName", "PostName", "YPStaus", "PsnNewStadus"))
    End Sub

    Private Shared Function Types(ByVal list As DataTable) As String()
        Return Cells(list, "Coding", "Name", "Mark")
    End Function

    <Fact>
    Public Sub OvertimeAndFileTypesAreListedOldestFirstAndSavedByIdOrInserted()
        Db.Exec("delete from TabHRMOvertimeType; delete from TabHRMFileType")
        ' O2 is inserted first but created later. Listing by CreateDate puts O1 before O2.
        Db.Exec("insert into TabHRMOvertimeType (Coding,Name,CreateDate) values ('O2','节日',@p0); insert into TabHRMOvertimeType (Coding,Name,CreateDate) values ('O1','平时',@p1)", Y & "-01-02", Y & "-01-01")
        Dim o As New HZHRM.HRMAttendance.OvertimeType With {.CreatePsn = "admin"}
        Dim t = Quiet(Function() o.HrmOvertimeType())
        Assert.Equal({"O1|平时|", "O2|节日|"}, Types(t))
        ' After ordering, Rows(1) is O2. The added row leaves its first (key) column null, which
        ' makes the save insert it.
        t.Rows(1)("Name") = "法定节日"
        t.Rows.Add(DBNull.Value, "O3", "周末", "双休")
        ' Rows with a key are updated and rows without one are inserted. All of it is confirmed by
        ' a single success box.
        Assert.Equal({"保存成功"}, MsgBoxes.Capture(Sub() o.NewchangesOvertimeType(t)))
        Assert.Equal({"O1|平时|", "O2|法定节日|", "O3|周末|双休"}, Types(Quiet(Function() o.HrmOvertimeType())))
        Dim f As New HZHRM.HRMAttendance.FileType With {.CreatePsn = "admin"}
        t = Quiet(Function() f.HrmFileType())
        t.Rows.Add(DBNull.Value, "F1", "合同", "")
        Assert.Equal({"保存成功"}, MsgBoxes.Capture(Sub() f.NewchangesFileType(t)))
        t = Quiet(Function() f.HrmFileType())
        Assert.Equal({"F1|合同|"}, Types(t))
    End Sub

    <Fact>
    Public Sub TypeRowWithAnEmptyCodingIsRefusedAndNothingSaved()
        Db.Exec("delete from TabHRMOvertimeType; delete from TabHRMFileType")
        Dim o As New HZHRM.HRMAttendance.OvertimeType With {.CreatePsn = "admin"}
        Dim t = Quiet(Function() o.HrmOvertimeType())
        t.Rows.Add(DBNull.Value, "O1", "平时", "")
        ' The second row's Coding is only a space. It is refused as empty, and the valid O1 row is
        ' not written either.
        t.Rows.Add(DBNull.Value, " ", "节日", "")
        Assert.Equal({"编码不能为空"}, MsgBoxes.Capture(Sub() o.NewchangesOvertimeType(t)))
        Dim f As New HZHRM.HRMAttendance.FileType With {.CreatePsn = "admin"}
        t = Quiet(Function() f.HrmFileType())
        t.Rows.Add(DBNull.Value, "", "合同", "")
        Assert.Equal({"编码不能为空"}, MsgBoxes.Capture(Sub() f.NewchangesFileType(t)))
        ' Both tables stay empty, so the check rejects the whole table before anything is written.
        Assert.Empty(Db.Table("select * from TabHRMOvertimeType union all select * from TabHRMFileType").Rows)
    End Sub

    <Fact>
    Public Sub FailedSavesAreReported()
        Db.Exec("delete from TabCptalone where CptaloneNum='R7D2'; delete from TabMtlt where DnumA='R7F'; delete from TabMpt where Dnum='R7F'; delete from TabSalessingle where Num='R7SF'")
        ' "六月" cannot be converted to a date, so the save fails. bln is first set to True to show
        ' that the failure resets it.
        Dim c = Drill("R7D2", "六月", "1")
        c.bln = True
        Assert.Equal({"保存失败"}, MsgBoxes.Capture(Sub() c.SaveCptalone(c)))
        Assert.False(c.bln)
        Dim t As New DataTable
        For Each n In {"Id", "StartDate", "EngNum", "Dnum", "Number", "NumY", "Mark"}
            t.Columns.Add(n)
        Next
        t.Rows.Add("", "六月", "E1", "L1", "1", "0", "")
        Dim m As New HZStore.Mtlt
        ' Unlike SaveCptalone, these saves report failure only through their False result; Quiet
        ' asserts that no box appears.
        Assert.False(Quiet(Function() m.SaveMtlt(t, "admin", "M7", "铜线", "R7F")))
        Assert.False(Quiet(Function() m.SaveMpt("六月", "E1", "M7", "铜线", "9", "1", "admin", "R7F")))
        Assert.False(Quiet(Function() New HZStore.Sales().SaveSalesSingle("R7SF", "客户A", "六月", "", "", "", "", "admin")))
        ' None of the failed saves leaves a partial row.
        Assert.Empty(Db.Table("select Id from TabCptalone where CptaloneNum='R7D2' union all select Id from TabMtlt where DnumA='R7F' union all select Id from TabMpt where Dnum='R7F' union all select Id from TabSalessingle where Num='R7SF'").Rows)
        Dim p As New HZHRM.HRMPayroll With {.DDate = "六月", .DNum = "R7WF", .DTitle = "", .PayMonths = "", .PayLb = "", .Mark = "", .User = "admin"}
        Assert.Equal({"保存失败"}, MsgBoxes.Capture(Sub() p.SavePayRoll(New DataTable, New CheckedListBox)))
    End Sub

    <Fact>
    Public Sub PayrollSavesThePayslipAndSumsItsSubjects()
        Db.Exec("delete from TabHRMPayslip; delete from TabHRMPay; delete from TabHrmWage; delete from TabHRMWageSubject")
        ' Two wage subjects are defined.
        Db.Exec("insert into TabHRMWageSubject (SubjectName) values ('基本工资'); insert into TabHRMWageSubject (SubjectName) values ('加班费')")
        Dim t As New DataTable
        ' The first four columns identify the employee. Each remaining column holds one subject's
        ' amounts.
        For Each c In {"工号", "部门", "姓名", "备注", "基本工资", "加班费", "奖金"}
            t.Columns.Add(c)
        Next
        t.Rows.Add("E01", "生产部", "张三", "", "3000", "200.25", "50")
        t.Rows.Add("E02", "品质部", "李四", "试用", "2500", "0", "50")
        Dim subjects As New CheckedListBox
        ' Items read "number-工资-name". Only checked subjects are saved, so the bonus column's 50s
        ' never reach TabHrmWage.
        subjects.Items.Add("1-工资-基本工资", True)
        subjects.Items.Add("2-工资-加班费", True)
        subjects.Items.Add("3-工资-奖金", False)
        Dim p As New HZHRM.HRMPayroll With {.DDate = Y & "-09-10", .DNum = "R7W1", .DTitle = "八月工资", .PayMonths = Y & "-08", .PayLb = "月薪", .Mark = "", .User = "admin"}
        Assert.Equal({"保存成功"}, MsgBoxes.Capture(Sub() p.SavePayRoll(t, subjects)))
        Assert.Equal({"E01|生产部|张三", "E02|品质部|李四"}, Cells(Db.Table("select * from TabHRMPay where DNum='R7W1' order by EmId"), "EmId", "EmDpt", "EmName"))
        ' 2 employees × 2 checked subjects = 4 wage rows, each holding the grid amount.
        Assert.Equal({"E01|基本工资|3000", "E01|加班费|200.25", "E02|基本工资|2500", "E02|加班费|0"}, Cells(Db.Table("select * from TabHrmWage where WageId='R7W1' order by JobNum, Id"), "JobNum", "SubjectName", "Money"))
        Dim pr = Quiet(Function() p.loadPayRoll("R7W1"))
        ' loadPayRoll turns the wage rows back into one column per subject.
        Assert.Equal({"E01|张三|3000|200.25", "E02|李四|2500|0"}, Cells(pr, "Emid", "EmName", "基本工资", "加班费"))
        Dim m = Quiet(Function() p.CpyPayMonth())
        ' Totals per month: 3000 + 2500 = 5500 and 200.25 + 0 = 200.25. The column named " " holds
        ' their sum, 5700.25.
        Assert.Equal({Y & "-08|R7W1|5500|200.25|5700.25"}, Cells(m, "PayMonths", "WageId", "基本工资", "加班费", " "))
    End Sub

    <Fact>
    Public Sub TripAndLeaveTypesAreAddedChangedListedAndDeleted()
        Db.Exec("delete from TabHRMTripType; delete from TabHRMLeaveType")
        Dim s As New HRMStr.MySqlString
        ' ExcQSQL returns the number of rows affected. Without an id argument, the built statement
        ' inserts.
        Assert.Equal(1, GGL.ExcQSQL(s.SqlAddUpdateTripType("T1", "出差", "外地", "admin")))
        Assert.Equal(1, GGL.ExcQSQL(s.SqlAddUpdateTripType("T2", "培训", "", "admin")))
        Dim t = Quiet(Function() GGL.dataset(s.loadTripType).Tables(0))
        Dim idII = t.Rows(0)("IdII").ToString
        ' Passing the IdII of the first listed row turns the statement into an update of T1.
        Assert.Equal(1, GGL.ExcQSQL(s.SqlAddUpdateTripType("T1A", "长途出差", "外省", "admin", idII)))
        Assert.Equal(1, GGL.ExcQSQL(s.deleteTripType(t.Rows(1)("IdII").ToString)))
        t = Quiet(Function() GGL.dataset(s.loadTripType).Tables(0))
        Dim g As New UltraGrid
        ' loadUTab sets captions on the visible code, name and note columns and hides the IdII
        ' key.
        s.loadUTab(g, t)
        Dim c = g.DisplayLayout.Bands(0).Columns
        Assert.Equal({"编码", "名称", "说明"}, {c("Id").Header.Caption, c("TipName").Header.Caption, c("Mark").Header.Caption})
        Assert.True(c("IdII").Hidden)
        Assert.Equal({"T1A|长途出差|外省"}, Cells(t, "Id", "TipName", "Mark"))
        Assert.Equal(1, GGL.ExcQSQL(s.SqlAddUpdateLeaveType("L1", "事假", "", "admin")))
        Assert.Equal(1, GGL.ExcQSQL(s.SqlAddUpdateLeaveType("L2", "病假", "", "admin")))
        t = Quiet(Function() GGL.dataset(s.loadLeaveType).Tables(0))
        ' For leave types the key column is Id and the visible code is Coding, the reverse of the
        ' trip-type naming.
        Assert.Equal(1, GGL.ExcQSQL(s.SqlAddUpdateLeaveType("L1", "事假", "扣薪", "admin", t.Rows(0)("Id").ToString)))
        Assert.Equal(1, GGL.ExcQSQL(s.deleteLeaveType(t.Rows(1)("Id").ToString)))
        t = Quiet(Function() GGL.dataset(s.loadLeaveType).Tables(0))
        s.loadULeaveTypeTab(g, t)
        c = g.DisplayLayout.Bands(0).Columns
        Assert.Equal({"编码", "名称", "说明"}, {c("Coding").Header.Caption, c("LeaveName").Header.Caption, c("Mark").Header.Caption})
        Assert.True(c("Id").Hidden)
        Assert.Equal({"L1|事假|扣薪"}, Cells(t, "Coding", "LeaveName", "Mark"))
    End Sub
End Class
