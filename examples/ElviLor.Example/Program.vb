Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' A caller's part and no more: the connection string, this year's tables, and one window with
''' the store navigation of the permission group named on the command line, a statistics grid and
''' the scheduling window.
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        GGL.strCon = ConfigurationManager.ConnectionStrings("HZstore").ConnectionString
        Dim group As String = If(args.Length > 0, args(0), "")
        Dim year As String = Now.Year.ToString

        Dim store As New HZStore.Warehouse
        store.CreateCCCDJ(year)
        store.CreateCCCMXWPX(year)
        store.CreateCCRDJ(year)
        store.CreateCCRMXWPX(year)
        store.CreateCGDJTab(year)
        store.CreateCGDWPXZ(year)
        store.CreateCCRMXWPXPd(year)
        Dim buying As New HZStore.Procurement
        buying.CreateSGDJTab(year)
        buying.CreateSGDWPXZ(year)

        Dim window As New Form
        window.Text = "ElviLor - " & group
        window.Size = New Size(900, 600)
        Dim grid As New UltraGrid
        grid.Dock = DockStyle.Fill
        Dim tree As New TreeView
        tree.Dock = DockStyle.Left
        tree.Width = 180
        Dim strip As New ToolStrip
        Dim menu As New MenuStrip
        Dim calendar As New Button
        calendar.Text = "员工排班"
        calendar.Dock = DockStyle.Bottom
        AddHandler calendar.Click, Sub() Call New GetMonthDay().Show()
        window.Controls.Add(grid)
        window.Controls.Add(tree)
        window.Controls.Add(calendar)
        window.Controls.Add(strip)
        window.Controls.Add(menu)
        window.MainMenuStrip = menu

        Dim images As New ImageList
        images.Images.Add(New Bitmap(16, 16))
        Dim login As New HZStore.Login
        login.loadMen(group, menu)
        login.loadMen(tree)
        login.loadStrip(group, strip, images)
        store.SumStatistics("按生产部门统计（区分日期)", grid)

        Application.Run(window)
    End Sub
End Module
