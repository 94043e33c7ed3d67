Imports System.IO

''' <summary>
''' Jobs 9 to 12: store and HR navigation for a permission group, and the permission screens.
''' </summary>
Public Class NavigationTests

    ' The menu tree a form's TabCode/TabHRMCode holds: two top menus, 入库/出库 under 仓库,
    ' 出库明细 under 出库, 孤项 under none. Group NV1 has flags for 入库 (enabled) and 出库 (disabled, hidden).
    Private Shared Sub Seed()
        ' Every navigation table is emptied and TabOne loses only NV1, so each test sees exactly
        ' the seeded rows.
        For Each t As String In {"TabCode", "TabHRMCode", "TabTwo", "TabHRMTwo", "TabToolStrip", "TabToolTwo"}
            Db.Exec("DELETE FROM " & t)
        Next
        Db.Exec("DELETE FROM TabOne WHERE SysGroupOneID=@p0", "NV1")
        Db.Exec("INSERT INTO TabOne(SysGroupOneID,SysGroupOneName) VALUES(@p0,@p1)", "NV1", "仓管组")
        For Each t As String In {"TabCode", "TabHRMCode"}
            ' Columns are code, caption, parent code (Toptype) and sort. "0" marks a top menu, and
            ' 孤项 has a null parent. The same rows go into the store table and the HR table, so
            ' both loaders can be compared.
            Dim rows(,) As Object = {{"M1", "仓库", "0", 1}, {"M11", "入库", "M1", 2}, {"M12", "出库", "M1", 3}, {"M121", "出库明细", "M12", 4}, {"M2", "报表", "0", 5}, {"M3", "孤项", Nothing, 6}}
            For i As Integer = 0 To 5
                Db.Exec("INSERT INTO " & t & "(SysGroupName,SysGroupText,Toptype,Sort) VALUES(@p0,@p1,@p2,@p3)", rows(i, 0), rows(i, 1), rows(i, 2), rows(i, 3))
            Next
        Next
        For Each t As String In {"TabTwo", "TabHRMTwo"}
            ' The Visible column means "hide": M11 ends up enabled and shown, while M12 ends up
            ' disabled and hidden. M121 and the top menus get no flag row.
            Db.Exec("INSERT INTO " & t & "(GroupOneID,Code,Enable,Visible) VALUES(@p0,@p1,@p2,@p3)", "NV1", "M11", True, False)
            Db.Exec("INSERT INTO " & t & "(GroupOneID,Code,Enable,Visible) VALUES(@p0,@p1,@p2,@p3)", "NV1", "M12", False, True)
        Next
    End Sub

    Private Shared Function Png(ByVal color As Color) As Byte()
        ' The picture is 12×10 and filled with one colour, so its size and any pixel prove the
        ' toolbar decoded these stored bytes and not the 16×16 list image.
        Using bmp As New Bitmap(12, 10), ms As New MemoryStream
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(color)
            End Using
            bmp.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

    ' The group list a permission form binds to TabOne; selected or not.
    Private Shared Function Groups(ByVal selected As Boolean) As ListBox
        ' A fresh BindingContext lets the list bind without a form. Index -1 leaves no group
        ' selected, which the saves must refuse.
        Dim lb As New ListBox With {.BindingContext = New BindingContext}
        lb.DataSource = Db.Table("SELECT SysGroupOneID,SysGroupOneName FROM TabOne WHERE SysGroupOneID='NV1'")
        lb.DisplayMember = "SysGroupOneName"
        lb.ValueMember = "SysGroupOneID"
        lb.SelectedIndex = If(selected, 0, -1)
        Return lb
    End Function

    Private Shared Function Item(ByVal menu As MenuStrip, ByVal ParamArray path() As String) As ToolStripMenuItem
        ' Items are found by Name, and the loaders use the code (SysGroupName or CodeName) as the
        ' name. A missing key gives Nothing, and the next step throws.
        Dim it As ToolStripMenuItem = menu.Items(path(0))
        For i As Integer = 1 To path.Length - 1
            it = it.DropDownItems(path(i))
        Next
        Return it
    End Function

    ' Enabled, shown (Available: an unshown menu reports Visible False) and caption of an item.
    Private Shared Function State(ByVal it As ToolStripItem) As String
        ' Produces "caption:Enabled/Available", for example "出库:False/False" for a greyed, hidden
        ' item.
        Return it.Text & ":" & it.Enabled & "/" & it.Available
    End Function

    Private Shared Function Flags(ByVal table As String, ByVal group As String, ByVal groupCol As String) As String
        ' Gives one "Code=EV" entry per flag row, sorted by code, each flag as 0 or 1. For
        ' example, M11=10 means enabled and not hidden.
        Return String.Join(";", Db.Table("SELECT Code,Enable,Visible FROM " & table & " WHERE " & groupCol & "='" & group & "' ORDER BY Code").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "=" & Convert.ToInt32(r(1)) & Convert.ToInt32(r(2))))
    End Function

    <Fact>
    Public Sub StoreMenuLoginTabAndTreeFollowTheGroup()
        Seed()
        Dim login As New HZStore.Login
        Dim menu As New MenuStrip
        ' The menus come from TabCode and TabTwo. Only Toptype "0" rows become top menus, and 孤项,
        ' with a null parent, appears nowhere.
        login.loadMen("NV1", menu)
        Assert.Equal({"仓库", "报表"}, menu.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray())
        ' 仓库 holds only its two direct children; 出库明细 nests one level further down, under 出库.
        Assert.Equal(2, Item(menu, "M1").DropDownItems.Count)
        ' Flags map straight through: enabled with hide off gives True/True, while disabled with
        ' hide on gives False/False.
        Assert.Equal("入库:True/True", State(Item(menu, "M1", "M11")))
        Assert.Equal("出库:False/False", State(Item(menu, "M1", "M12")))
        ' no flag row: shown but greyed
        Assert.Equal("出库明细:False/True", State(Item(menu, "M1", "M12", "M121")))
        ' 报表 has no child rows, so it gets no dropdown items.
        Assert.Equal(0, Item(menu, "M2").DropDownItems.Count)

        ' LogTab and the tree read TabHRMCode and TabHRMTwo, not TabCode and TabTwo as the menus do
        ' (src/HZStore.vb says so); Seed fills both alike
        login.LogTab("NV1")
        ' LoginTab has every code row in Sort order, including 孤项. A row without a flag row reads
        ' 0 for both flags.
        Assert.Equal({"仓库|0|0", "入库|1|0", "出库|0|1", "出库明细|0|0", "报表|0|0", "孤项|0|0"},
                     login.LoginTab.Rows.Cast(Of DataRow).Select(Function(r) r("SysGroupText") & "|" & Convert.ToInt32(r("enable")) & "|" & Convert.ToInt32(r("visible"))).ToArray())
        Dim tree As New TreeView
        ' The "old" node shows that loadMen(tree) clears the tree before filling it.
        tree.Nodes.Add("old")
        login.loadMen(tree)
        Assert.Equal({"仓库", "报表"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
        Assert.Equal("出库明细", tree.Nodes("M1").Nodes("M12").Nodes("M121").Text)
        ' The tree nests like the menu: two children under 仓库 and 出库明细 under 出库.
        Assert.Equal(2, tree.Nodes("M1").Nodes.Count)
    End Sub

    <Fact>
    Public Sub StoreToolbarShowsPicturesFlagsAndFixedButtons()
        Seed()
        Db.Exec("INSERT INTO TabToolStrip(CodeName,CodeText,CodeImage) VALUES(@p0,@p1,@p2)", "T1", "入库单", Png(Color.Red))
        Db.Exec("INSERT INTO TabToolStrip(CodeName,CodeText,CodeImage) VALUES(@p0,@p1,@p2)", "T2", "出库单", Png(Color.Blue))
        ' Only T1 has a flag row for NV1, enabled and not hidden.
        Db.Exec("INSERT INTO TabToolTwo(GroupId,Code,Enable,Visible) VALUES(@p0,@p1,@p2,@p3)", "NV1", "T1", True, False)
        Dim images As New ImageList
        images.Images.Add(New Bitmap(16, 16))
        Dim strip As New ToolStrip
        Dim login As New HZStore.Login
        login.loadStrip("NV1", strip, images)
        ' T2 has no flag row, so it is shown but greyed, as menu items are. Three fixed buttons
        ' follow the database entries, enabled and shown.
        Assert.Equal({"入库单:True/True", "出库单:False/True", "帮助:True/True", "重新登陆:True/True", "退出:True/True"},
                     strip.Items.Cast(Of ToolStripItem).Select(Function(i) State(i)).ToArray())
        Dim pic As Bitmap = strip.Items("T1").Image
        ' The size and colour checks show each entry's picture was decoded from its own CodeImage
        ' bytes.
        Assert.Equal(New Size(12, 10), pic.Size)
        Assert.Equal(Color.Red.ToArgb(), pic.GetPixel(3, 3).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), CType(strip.Items("T2").Image, Bitmap).GetPixel(3, 3).ToArgb())
        ' Toolagen is one of the fixed buttons and is given an image.
        Assert.NotNull(strip.Items("Toolagen").Image)
    End Sub

    <Fact>
    Public Sub StoreMenuPermissionsSaveUpdateOrInsertAndShowInTheMenu()
        Seed()
        Dim login As New HZStore.Login
        Dim grid As New UltraGrid
        ' loadQ binds the group's permission rows to the grid, with Chinese captions, the first
        ' column hidden and enable shown as a checkbox.
        login.loadQ("NV1", Nothing, grid)
        Dim cols = grid.DisplayLayout.Bands(0).Columns
        Assert.Equal("导航名称", cols("SysGroupText").Header.Caption)
        Assert.Equal("是否启用此功能", cols("enable").Header.Caption)
        Assert.Equal("是否隐藏此功能", cols("visible").Header.Caption)
        Assert.True(cols(0).Hidden)
        Assert.Equal(Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox, cols("enable").Style)
        Dim dt As DataTable = grid.DataSource
        ' Only the child items appear, in Sort order. The top menus and the parentless 孤项 are left
        ' out.
        Assert.Equal({"入库|1|0", "出库|0|1", "出库明细|0|0"},
                     dt.Rows.Cast(Of DataRow).Select(Function(r) r("SysGroupText") & "|" & Convert.ToInt32(r("enable")) & "|" & Convert.ToInt32(r("visible"))).ToArray())
        ' Edits go straight into the bound DataTable, which SaveLogionPss reads.
        dt.Rows(0)("visible") = True   ' 入库 has a row: UPDATE
        dt.Rows(2)("enable") = True    ' 出库明细 has none: INSERT
        Dim lb As ListBox = Groups(True)
        ' One success message. M11 becomes 11 by updating its existing row (the count check shows
        ' no duplicate was added). M12 stays 01, and M121 gets a new row, 10.
        Assert.Equal({"设定成功"}, MsgBoxes.Capture(Sub() login.SaveLogionPss(lb, grid)))
        Assert.Equal("M11=11;M12=01;M121=10", Flags("TabTwo", "NV1", "GroupOneID"))
        Assert.Equal(1, Db.Table("SELECT * FROM TabTwo WHERE Code='M11'").Rows.Count)
        ' After the save, clicking the enable column selects the row instead of editing the cell.
        Assert.Equal(CellClickAction.RowSelect, cols("enable").CellClickAction)
        Dim menu As New MenuStrip
        login.loadMen("NV1", menu)
        ' Reloading the menus shows the saved flags: 入库 hidden and 出库明细 now enabled.
        Assert.Equal("入库:True/False", State(Item(menu, "M1", "M11")))
        Assert.Equal("出库明细:True/True", State(Item(menu, "M1", "M12", "M121")))
    End Sub

    <Fact>
    Public Sub StoreToolbarPermissionsSaveUpdateOrInsertAndShowInTheToolbar()
        Seed()
        Db.Exec("INSERT INTO TabToolStrip(CodeName,CodeText,CodeImage) VALUES(@p0,@p1,@p2)", "T1", "入库单", Png(Color.Red))
        Db.Exec("INSERT INTO TabToolStrip(CodeName,CodeText,CodeImage) VALUES(@p0,@p1,@p2)", "T2", "出库单", Png(Color.Blue))
        Db.Exec("INSERT INTO TabToolTwo(GroupId,Code,Enable,Visible) VALUES(@p0,@p1,@p2,@p3)", "NV1", "T1", True, False)
        Dim login As New HZStore.Login
        Dim grid As New UltraGrid
        ' loadQII returns the toolbar permission table rather than binding it. T2, without a flag
        ' row, reads 0/0.
        grid.DataSource = login.loadQII("NV1")
        Dim dt As DataTable = grid.DataSource
        Assert.Equal({"入库单|1|0", "出库单|0|0"},
                     dt.Rows.Cast(Of DataRow).Select(Function(r) r("CodeText") & "|" & Convert.ToInt32(r("enable")) & "|" & Convert.ToInt32(r("visible"))).ToArray())
        dt.Rows(0)("enable") = False
        dt.Rows(1)("enable") = True
        ' T1's row is updated to 00 and T2 is inserted as 10, which a reloaded toolbar shows as
        ' greyed and enabled.
        Assert.Equal({"设定成功"}, MsgBoxes.Capture(Sub() login.SaveLogionPssII(Groups(True), grid)))
        Assert.Equal("T1=00;T2=10", Flags("TabToolTwo", "NV1", "GroupId"))
        Dim images As New ImageList
        images.Images.Add(New Bitmap(16, 16))
        Dim strip As New ToolStrip
        login.loadStrip("NV1", strip, images)
        Assert.Equal("入库单:False/True", State(strip.Items("T1")))
        Assert.Equal("出库单:True/True", State(strip.Items("T2")))
    End Sub

    <Fact>
    Public Sub PermissionSavesRefuseWithoutAGroupAndSkipWhenNothingChanged()
        Seed()
        Dim store As New HZStore.Login, hrm As New HZHRM.Login
        Dim g1 As New UltraGrid, g2 As New UltraGrid, g3 As New UltraGrid
        store.loadQ("NV1", Nothing, g1)
        g2.DataSource = store.loadQII("NV1")
        hrm.loadQ("NV1", Nothing, g3)
        Dim none As ListBox = Groups(False)
        ' With no group selected, each of the three saves shows the same prompt and writes
        ' nothing.
        Assert.Equal({"请选择要设定的权限组", "请选择要设定的权限组", "请选择要设定的权限组"},
                     MsgBoxes.Capture(Sub()
                                          store.SaveLogionPss(none, g1)
                                          store.SaveLogionPssII(none, g2)
                                          hrm.SaveLogionPssII(none, g3)
                                      End Sub).ToArray())
        Dim lb As ListBox = Groups(True)
        ' With nothing edited and the list disabled, no save shows a message. Afterwards the list
        ' is enabled again, and both flag tables still hold their seeded values.
        lb.Enabled = False
        Assert.Empty(MsgBoxes.Capture(Sub()
                                          store.SaveLogionPss(lb, g1)
                                          store.SaveLogionPssII(lb, g2)
                                          hrm.SaveLogionPssII(lb, g3)
                                      End Sub))
        Assert.True(lb.Enabled)
        Assert.Equal("M11=10;M12=01", Flags("TabTwo", "NV1", "GroupOneID"))
        Assert.Equal("M11=10;M12=01", Flags("TabHRMTwo", "NV1", "GroupOneID"))
    End Sub

    <Fact>
    Public Sub HrmNavigationAndPermissions()
        Seed()
        ' The caption is changed only in TabHRMCode, so 入职 showing up proves the HR loaders read
        ' that table.
        Db.Exec("UPDATE TabHRMCode SET SysGroupText=@p0 WHERE SysGroupName='M11'", "入职")
        Dim login As New HZHRM.Login
        login.LogTab("NV1")
        ' The HR LogTab carries code and parent. 孤项's null Toptype prints as an empty field.
        Assert.Equal({"M1|0|0|0", "M11|M1|1|0", "M12|M1|0|1", "M121|M12|0|0", "M2|0|0|0", "M3||0|0"},
                     login.LoginTab.Rows.Cast(Of DataRow).Select(Function(r) r("SysGroupName") & "|" & r("Toptype") & "|" & Convert.ToInt32(r("enable")) & "|" & Convert.ToInt32(r("visible"))).ToArray())
        Dim menu As New MenuStrip
        login.loadMen("NV1", menu)
        Assert.Equal(2, menu.Items.Count)
        Assert.Equal("入职:True/True", State(Item(menu, "M1", "M11")))
        ' The flag mapping matches the store menus: 出库 is disabled and hidden, and 出库明细 has no
        ' row, so it is greyed but shown.
        Assert.Equal("出库:False/False", State(Item(menu, "M1", "M12")))
        Assert.Equal("出库明细:False/True", State(Item(menu, "M1", "M12", "M121")))
        Dim tree As New TreeView
        login.loadMen(tree)
        Assert.Equal("入职", tree.Nodes("M1").Nodes("M11").Text)
        Assert.Equal("出库明细", tree.Nodes("M1").Nodes("M12").Nodes("M121").Text)

        Dim grid As New UltraGrid
        login.loadQ("NV1", Nothing, grid)
        Assert.Equal("是否隐藏此功能", grid.DisplayLayout.Bands(0).Columns("visible").Header.Caption)
        Dim dt As DataTable = grid.DataSource
        ' As in the store version, only the three child rows are listed.
        Assert.Equal(3, dt.Rows.Count)
        dt.Rows(1)("enable") = True    ' 出库 has a row: UPDATE
        dt.Rows(2)("visible") = True   ' 出库明细 has none: INSERT
        ' M12 is updated to 11 and M121 is inserted as 01. Reloading then hides 出库明细 while leaving
        ' it disabled.
        Assert.Equal({"设定成功"}, MsgBoxes.Capture(Sub() login.SaveLogionPssII(Groups(True), grid)))
        Assert.Equal("M11=10;M12=11;M121=01", Flags("TabHRMTwo", "NV1", "GroupOneID"))
        Dim again As New MenuStrip
        login.loadMen("NV1", again)
        Assert.Equal("出库明细:False/False", State(Item(again, "M1", "M12", "M121")))
    End Sub

    <Fact>
    Public Sub ReportColumnPermissionsSaveSettingsAndTheSelect()
        Seed()
        ' Clears NV1's column settings and saved selects, then sets only G_X: visible, with sort
        ' 2.
        Db.Exec("DELETE FROM TabGroupBeerMachineReportTwo WHERE GroupOneID=@p0", "NV1")
        Db.Exec("DELETE FROM TabGroupTabName WHERE GroupId=@p0", "NV1")
        Db.Exec("INSERT INTO TabGroupBeerMachineReportTwo(GroupOneID,TabName,Code,Visible,Sort) VALUES(@p0,@p1,@p2,@p3,@p4)", "NV1", "TabTaskAgt", "G_X", 1, 2)
        Dim y As New HZStore.Yield
        Dim grid As New UltraGrid
        ' Lists every column of TabTaskAgt joined to the group's settings. Unset columns show the
        ' group as 未设置, Visible 0, and 字段未影射到汉字 where no Chinese name is mapped.
        y.loadQ("NV1", "TabTaskAgt", grid, Nothing)
        Dim cols = grid.DisplayLayout.Bands(0).Columns
        Assert.Equal({"组名", "字段名", "中文名", "可查看", "排序"}, {"SysGroupOneName", "name", "ChiName", "Visible", "Sort"}.Select(Function(c) cols(c).Header.Caption).ToArray())
        Assert.Equal(Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox, cols("Visible").Style)
        Dim dt As DataTable = grid.DataSource
        ' columns without a setting come first (null sort), in table order
        Assert.Equal({"未设置|Id|编号|0", "未设置|Documentary|字段未影射到汉字|0", "未设置|EngNum|字段未影射到汉字|0", "未设置|WPX_Name|品名|0",
                      "未设置|GroupB|组别|0", "未设置|TaskMonth|字段未影射到汉字|0", "未设置|CreatePsn|创建/修改人|0", "仓管组|G_X|工序|1"},
                     dt.Rows.Cast(Of DataRow).Select(Function(r) r("SysGroupOneName") & "|" & r("name") & "|" & r("ChiName") & "|" & r("Visible")).ToArray())
        ' Ticks WPX_Name with sort 1, placing it ahead of G_X's sort 2.
        dt.Rows(3)("Visible") = 1
        dt.Rows(3)("Sort") = 1
        Assert.Equal({"设定成功"}, MsgBoxes.Capture(Sub() y.SaveQ(Groups(True), grid, "TabTaskAgt")))
        ' The stored select lists the ticked columns in ascending sort order, with names in
        ' brackets.
        Assert.Equal("select [WPX_Name],[G_X] from [TabTaskAgt]", Db.Table("SELECT SQLValue FROM TabGroupTabName WHERE GroupId='NV1' AND TabName='TabTaskAgt'").Rows(0)(0))
        Dim saved As DataTable = Db.Table("SELECT Code,Visible,Sort FROM TabGroupBeerMachineReportTwo WHERE GroupOneID='NV1' AND TabName='TabTaskAgt'")
        ' Every column now has a row: unset ones are saved as 0|0, and G_X keeps its sort of 2.
        Assert.Equal("CreatePsn|0|0;Documentary|0|0;EngNum|0|0;G_X|1|2;GroupB|0|0;Id|0|0;TaskMonth|0|0;WPX_Name|1|1",
                     String.Join(";", saved.Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1) & "|" & r(2)).OrderBy(Function(x) x, StringComparer.Ordinal)))
        y.loadQ("NV1", "TabTaskAgt", grid, Nothing)
        dt = grid.DataSource
        ' With every column set, rows order by sort: the six sort-0 columns first, then WPX_Name
        ' at index 6 and G_X at index 7.
        Assert.Equal("仓管组|WPX_Name", dt.Rows(6)("SysGroupOneName") & "|" & dt.Rows(6)("name"))

        ' nothing ticked any more: every row updated, an empty select stored over the old one
        dt.Rows(6)("Visible") = 0
        dt.Rows(7)("Visible") = 0
        ' Unticking both leaves nothing visible. All 8 rows are updated to Visible 0, and an empty
        ' string replaces the stored select.
        Assert.Equal({"设定成功"}, MsgBoxes.Capture(Sub() y.SaveQ(Groups(True), grid, "TabTaskAgt")))
        Assert.Equal("", Db.Table("SELECT SQLValue FROM TabGroupTabName WHERE GroupId='NV1' AND TabName='TabTaskAgt'").Rows(0)(0))
        Assert.Equal(8, Db.Table("SELECT * FROM TabGroupBeerMachineReportTwo WHERE GroupOneID='NV1' AND TabName='TabTaskAgt' AND Visible=0").Rows.Count)
        Assert.Equal({"请选择要设定的权限组"}, MsgBoxes.Capture(Sub() y.SaveQ(Groups(False), grid, "TabTaskAgt")))
    End Sub

    <Fact>
    Public Sub ProductionColumnChecksSaveAndReload()
        Seed()
        Db.Exec("DELETE FROM TabGroupBeerMachineReportTwo WHERE GroupOneID=@p0", "NV1")
        Db.Exec("DELETE FROM TabGroupTabName WHERE GroupId=@p0", "NV1")
        ' Only EngNum is set: visible, with sort 1.
        Db.Exec("INSERT INTO TabGroupBeerMachineReportTwo(GroupOneID,TabName,Code,Visible,Sort) VALUES(@p0,@p1,@p2,@p3,@p4)", "NV1", "ProdReport", "EngNum", 1, 1)
        Dim y As New HZStore.Yield
        Dim list As New CheckedListBox
        ' Fills the list with one "column-中文名" entry for each of 34 columns and ticks those whose
        ' Visible is set.
        y.loadProduction("NV1", "ProdReport", Nothing, list)
        Assert.Equal(34, list.Items.Count)
        Assert.Equal("ID-编号", list.Items(0))
        Assert.Contains("finishProject-不需要", list.Items.Cast(Of Object).Select(Function(o) o.ToString))
        Assert.Equal({"EngNum-工程单号"}, list.CheckedItems.Cast(Of Object).Select(Function(o) o.ToString).ToArray())
        list.SetItemChecked(0, True)
        ' Item 33 is EngNum's entry, as its saved row shows below. The saved select lists ticked
        ' columns in list order and reads from TabProductionRecords.
        list.SetItemChecked(33, False)
        Dim wpx As Integer = list.Items.IndexOf("WPX_Name-品名")
        list.SetItemChecked(wpx, True)
        Assert.Equal({"设定成功"}, MsgBoxes.Capture(Sub() y.SaveProd(Groups(True), list, "ProdReport")))
        Assert.Equal("select [ID],[WPX_Name] from [TabProductionRecords]", Db.Table("SELECT SQLValue FROM TabGroupTabName WHERE GroupId='NV1' AND TabName='ProdReport'").Rows(0)(0))
        ' All 34 columns get a row. EngNum's existing row is updated, not duplicated: Visible
        ' becomes 0 and its sort of 1 is kept.
        Assert.Equal(34, Db.Table("SELECT * FROM TabGroupBeerMachineReportTwo WHERE GroupOneID='NV1' AND TabName='ProdReport'").Rows.Count)
        ' EngNum's row is updated: unticked, its sort kept
        Assert.Equal("0|1", Db.Table("SELECT Visible,Sort FROM TabGroupBeerMachineReportTwo WHERE GroupOneID='NV1' AND Code='EngNum'").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)).Single())
        y.loadProduction("NV1", "ProdReport", Nothing, list)
        ' Reloading ticks exactly the two saved columns.
        Assert.Equal({"ID-编号", "WPX_Name-品名"}, list.CheckedItems.Cast(Of Object).Select(Function(o) o.ToString).ToArray())
    End Sub
End Class
