' Builds permission-filtered navigation for a Windows Forms app, lets a user edit those
' permissions, and defines a plain holder for one record. Login runs SQL through GGL.dataset
' against code tables (TabCode, TabHRMCode, TabToolStrip) left-joined to per-group permission
' tables (TabTwo, TabHRMTwo, TabToolTwo). It turns the rows into a MenuStrip, TreeView or
' ToolStrip: rows whose Toptype is "0" are roots, and children attach where Toptype equals the
' parent's SysGroupName. The save methods turn the grid table's pending changes into one batch of
' UPDATE or INSERT statements for the group chosen in a ListBox, and every caller or grid value
' goes through SqlText before entering SQL text. Cptalone only stores values and has no logic.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Math
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports Infragistics.Win.UltraWinGrid
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Partial Public Class HZStore

    ''' <summary>
    ''' Builds menus, trees and toolbars from permission rows and saves permission edits; the only
    ''' state kept between calls is MdiParent and the table LogTab loads into LoginTab.
    ''' </summary>
    Public Class Login

        ''' <summary>
        ''' No method in this class reads this field; callers set and read it through MdiParent.
        ''' </summary>
        Private _MdiParent As Form
        Public Property MdiParent() As System.Windows.Forms.Form
            Get
                Return _MdiParent
            End Get
            Set(ByVal value As System.Windows.Forms.Form)
               _MdiParent = value
            End Set
        End Property
        ''' <summary>
        ''' Replaced in full by each LogTab call and never merged with earlier loads.
        ''' </summary>
        Private _LoginTab As DataTable
        Public Property LoginTab() As DataTable
            Get
                Return _LoginTab
            End Get
            Set(ByVal value As DataTable)
                _LoginTab = value
            End Set
        End Property

        ''' <summary>
        ''' Doubles each single quote so the value can sit inside a '...' SQL literal, e.g. O'Neil
        ''' becomes O''Neil. Nothing is returned as Nothing, and VB concatenation then treats it as
        ''' an empty string.
        ''' </summary>
        Private Shared Function SqlText(ByVal value As String) As String
            If value Is Nothing Then Return value
            Return value.Replace("'", "''")
        End Function

#Region "用户登陆权限"
        ''' <summary>
        ''' 用户登陆权限加载
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub LogTab(ByVal userlog As String)
            Dim str As String
            str = " SELECT a.[SysGroupName],a.[SysGroupText],a.Toptype,isnull(b.enable,0) as enable,isnull(b.visible,0) as visible " & vbCrLf
            ' The group filter sits inside the derived table, so the left join still returns every
            ' code, including those the group has no row for; isnull then gives them enable 0 and
            ' visible 0.
            str += " FROM [TabHRMCode] a  left join (select * from TabHRMTwo where GroupOneID='" & SqlText(userlog) & "')  " & vbCrLf
            str += "  b on a.SysGroupName =b.Code  " & vbCrLf
            str += " order by a.sort asc " & vbCrLf
            LoginTab = GGL.dataset(str).Tables(0)
        End Sub
#End Region

#Region "加载菜单"
        ''' <summary>
        ''' 加载菜单
        ''' </summary>
        ''' <param name="UserLog"></param>
        ''' <param name="Menu"></param>
        ''' <remarks></remarks>
        Public Sub loadMen(ByVal UserLog As String, ByVal Menu As MenuStrip)
            Dim str As String

            ' Rows come back in Sort order, and roots and children are added to the menu in that
            ' order.
            str = " SELECT a.[SysGroupName],a.[SysGroupText],a.Toptype,isnull(b.enable,0) as enable,isnull(b.visible,0) as visible "
            str += " FROM [TabCode] a  left join (select * from TabTwo where GroupOneID='" & SqlText(UserLog) & "')  "
            str += "  b on a.SysGroupName =b.Code order by a.Sort asc "

            Dim Data As DataTable
            Data = GGL.dataset(str).Tables(0)
            Dim row As DataRow
            For Each row In Data.Rows

                ' Toptype "0" marks a root. Every other row is reached only through toolMenuItem,
                ' when its Toptype equals an ancestor's SysGroupName, so a row whose Toptype
                ' matches no name is never shown.
                If row("Toptype").ToString = "0" Then
                    Dim Tool As New ToolStripMenuItem
                    Tool.Name = row("SysGroupName")
                    Tool.Text = row("SysGroupText")

                    ' Root items keep the default Enabled and Visible; the enable and visible
                    ' flags are applied only to their descendants.
                    toolMenuItem(Tool, Data)

                    If Not Tool Is Nothing Then
                        Menu.Items.Add(Tool)
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Walks depth-first: it scans the whole table for rows whose Toptype equals tool.Name,
        ''' adds each as a child and recurses on that child, so every node costs one full pass over
        ''' the rows. Returns the same item it was given, with its DropDownItems filled.
        ''' </summary>
        Private Function toolMenuItem(ByVal tool As ToolStripMenuItem, ByVal Tab As DataTable) As ToolStripMenuItem
            Dim item As DataRow
            For Each item In Tab.Rows
                ' Rows with a null Toptype are neither roots nor children and are skipped.
                If item("TopType") Is DBNull.Value Then
                ElseIf tool.Name = item("Toptype") Then

                    Dim child As New ToolStripMenuItem
                    child.Text = item("SysGroupText")
                    child.Name = item("SysGroupName")
                    ' Index 3 is the enable column, and "0" disables the item. A code with no
                    ' TabTwo row gets enable 0 and visible 0, so it is shown but greyed out.
                    If item(3) = "0" Then
                        child.Enabled = False
                    Else
                        child.Enabled = True
                    End If

                    ' Index 4 is the visible column and works in reverse: "0" shows the item and
                    ' any other value hides it, which matches the "hide this feature" caption set
                    ' in has.
                    If item(4) = "0" Then
                        child.Visible = True
                    Else
                        child.Visible = False
                    End If
                    tool.DropDownItems.Add(child)
                    toolMenuItem(child, Tab)
                End If
            Next
            Return tool
        End Function
        ''' <summary>
        ''' 加载树形
        ''' </summary>
        ''' <param name="TreeView"></param>
        ''' <remarks></remarks>
        Public Sub loadMen(ByVal TreeView As TreeView)

            Dim str As String = " SELECT a.[SysGroupName],a.[SysGroupText],a.Toptype,isnull(b.enable,0) as enable,isnull(b.visible,0) as visible "
            str += " FROM [TabHRMCode] a  left join (select * from TabHRMTwo )  "
            str += "  b on a.SysGroupName =b.Code "
            ' The tree lists every TabHRMCode entry without a group filter or enable and visible
            ' flags; with no ORDER BY, sibling order follows whatever order the database returns.
            str = "SELECT  [SysGroupName], [SysGroupText], [Toptype] FROM [TabHRMCode]"
            Dim Data As DataTable
            Data = GGL.dataset(str).Tables(0)
            ' Clearing first makes repeated calls rebuild the tree rather than append to it.
            TreeView.Nodes.Clear()
            Dim row As DataRow
            For Each row In Data.Rows

                If row("Toptype").ToString = "0" Then
                    Dim Tool As New TreeNode
                    Tool.Name = row("SysGroupName")
                    Tool.Text = row("SysGroupText")
                    toolMenuItem(Tool, Data)
                    If Not Tool Is Nothing Then
                        TreeView.Nodes.Add(Tool)
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Runs the same depth-first walk as the menu overload, but on TreeNode and without enable
        ''' or visible handling. It only needs SysGroupName, SysGroupText and Toptype columns in the
        ''' table.
        ''' </summary>
        Public Function toolMenuItem(ByVal Topnode As TreeNode, ByVal Tab As DataTable) As TreeNode
            Dim item As DataRow
            For Each item In Tab.Rows
                If item("TopType") Is DBNull.Value Then
                ElseIf Topnode.Name = item("Toptype") Then

                    Dim child As New TreeNode
                    child.Text = item("SysGroupText")
                    child.Name = item("SysGroupName")
                    Topnode.Nodes.Add(child)
                    toolMenuItem(child, Tab)
                End If
            Next
            Return Topnode
        End Function
#End Region


#Region "加载ToolStrip"
        ''' <summary>
        ''' Adds one button per TabToolStrip row, then the three fixed buttons (help, log in again,
        ''' exit) after them. Buttons are appended rather than replacing what the ToolStrip already
        ''' holds, so calling this twice on one strip duplicates them.
        ''' </summary>
        Public Sub loadStrip(ByVal GroupLog As String, ByVal ToolStrip As ToolStrip, ByVal ImageList As ImageList)
            Dim str As String
            str = " SELECT a.[CodeName],a.[CodeText],isnull(b.enable,0) as enable,"
            str += "isnull(b.visible,0) as visible ,a.CodeImage FROM [TabToolStrip] a  "
            str += " left join (select * from TabToolTwo where GroupId='" & SqlText(GroupLog) & "') b  "
            str += " on a.CodeName =b.Code  "

            ' Columns are read by position: 0 CodeName, 1 CodeText, 2 enable, 3 visible, 4
            ' CodeImage. Reordering the SELECT changes what each button receives.
            Dim Data As DataTable = GGL.dataset(str).Tables(0)
            For Each row As DataRow In Data.Rows
                Dim Tool1 As New ToolStripButton
                Tool1.Name = row(0)
                Tool1.Text = row(1)
                Dim b() As Byte
                ' Every row needs image bytes in CodeImage. A null value makes this cast throw,
                ' and the buttons for later rows are then not added.
                b = row(4)
                ' The stream is left open because GDI+ requires the source stream to stay alive as
                ' long as an Image loaded from it.
                Dim mstream As New System.IO.MemoryStream(b)
                Tool1.Image = System.Drawing.Image.FromStream(mstream)
                Tool1.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                Tool1.TextImageRelation = TextImageRelation.ImageAboveText
                Tool1.ForeColor = Color.Blue
                Tool1.Font = New System.Drawing.Font("宋体", 9, FontStyle.Bold)
                ' Uses the same rules as the menu items: enable "0" disables, visible "0" shows,
                ' and any other visible value hides.
                If row(2) = "0" Then
                    Tool1.Enabled = False
                Else
                    Tool1.Enabled = True
                End If
                If row(3) = "0" Then
                    Tool1.Visible = True
                Else
                    Tool1.Visible = False
                End If

                ToolStrip.Items.Add(Tool1)
            Next

            Dim ToolHelp As New ToolStripButton
            ToolHelp.Name = "ToolHelp"
            ToolHelp.Text = "帮助"
            ' All three fixed buttons use ImageList.Images(0), so the list passed in must hold at
            ' least one image or this line throws.
            ToolHelp.Image = ImageList.Images(0)
            ToolHelp.Font = New Font("宋体", 9, FontStyle.Bold)
            ToolHelp.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            ToolHelp.TextImageRelation = TextImageRelation.ImageAboveText
            ToolHelp.ForeColor = Color.Blue
            ToolStrip.Items.Add(ToolHelp)

            Dim ToolagenHR As New ToolStripButton
            ' The fixed buttons are named ToolHelp, Toolagen and ToolEnd; Toolagen is the
            ' log-in-again button.
            ToolagenHR.Name = "Toolagen"
            ToolagenHR.Text = "重新登陆"
            ToolagenHR.Image = ImageList.Images(0)
            ToolagenHR.Font = New Font("宋体", 9, FontStyle.Bold)
            ToolagenHR.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            ToolagenHR.TextImageRelation = TextImageRelation.ImageAboveText
            ToolagenHR.ForeColor = Color.Blue
            ToolStrip.Items.Add(ToolagenHR)
            Dim ToolEnd As New ToolStripButton
            ToolEnd.Name = "ToolEnd"
            ToolEnd.Text = "退出"
            ToolEnd.Image = ImageList.Images(0)
            ToolEnd.Font = New Font("宋体", 9, FontStyle.Bold)
            ToolEnd.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            ToolEnd.TextImageRelation = TextImageRelation.ImageAboveText
            ToolEnd.ForeColor = Color.Blue
            ToolStrip.Items.Add(ToolEnd)
        End Sub
#End Region

#Region "设置权限一"
        ''' <summary>
        ''' Shows the group's flags for non-root TabCode entries, since roots with TopType "0" are
        ''' excluded. Tab is passed ByVal, so the table loaded here reaches the caller only through
        ''' u.DataSource.
        ''' </summary>
        Public Sub loadQ(ByVal key As String, ByVal Tab As DataTable, ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
            Dim str As String = ""
            str += " SELECT a.[SysGroupName],a.[SysGroupText],isnull(b.enable,0) as enable,isnull(b.visible,0) as visible FROM [TabCode] a "
            str += " left join (select * from TabTwo where GroupOneID='" & SqlText(key) & "')  "
            str += " b on a.SysGroupName =b.Code where TopType<> '0' "
            Tab = GGL.dataset(str).Tables(0)
            ' The grid is bound to what GGL.HasTab returns for the table and the caption map.
            ' SaveLogionPss later casts DataSource back to DataTable, so that return must be a
            ' DataTable.
            u.DataSource = GGL.HasTab(Tab, has)
            ' Column 0 is SysGroupName. It is hidden from the user but is still the Code key the
            ' save writes.
            u.DisplayLayout.Bands(0).Columns(0).Hidden = True
            u.DisplayLayout.Bands(0).Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
            u.DisplayLayout.Bands(0).Columns("visible").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
            u.DisplayLayout.Bands(0).Columns("enable").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
            u.DisplayLayout.Bands(0).Columns("enable").CellAppearance.BackColor = Color.Red
        End Sub
        ''' <summary>
        ''' Maps result column names to display captions. visible is captioned as whether to hide
        ''' the feature, which fits the rule that "0" shows it.
        ''' </summary>
        Private Function has() As Hashtable
            Dim list As New Hashtable
            list.Add("SysGroupText", "导航名称")
            list.Add("enable", "是否启用此功能")
            list.Add("visible", "是否隐藏此功能")
            Return list
        End Function
        ''' <summary>
        ''' Writes the grid's edited rows for the group selected in listBox to TabTwo. It does
        ''' nothing when the table has no pending changes, and because of AcceptChanges each save
        ''' only sends rows changed since the last successful save.
        ''' </summary>
        Public Sub SaveLogionPss(ByVal listBox As ListBox, ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
            Try
                If listBox.SelectedItems.Count > 0 Then
                    Dim _Cptyid As String
                    Dim dt As DataTable = u.DataSource
                    If Not dt.GetChanges Is Nothing Then
                        If dt.Rows.Count > 0 Then
                            ' Spaces are removed from anywhere in the value, not just the ends,
                            ' e.g. " A 1 " becomes "A1". The code, enable and visible values get
                            ' the same cleanup.
                            _Cptyid = SqlText(listBox.SelectedValue.ToString.Trim.Replace(" ", ""))

                            Dim Uimsg As String
                            Uimsg = ""
                            Dim rows As DataRow
                            For Each rows In dt.GetChanges.Rows
                                Dim Str As String
                                ' One COUNT query per changed row decides between UPDATE and
                                ' INSERT. These lookups run at once, before any statement in the
                                ' batch is executed.
                                Str = " SELECT count(*)  FROM [TabTwo] where GroupOneID='" & _Cptyid & "'and Code='" & SqlText(rows("SysGroupName").ToString.Trim.Replace(" ", "")) & "'"

                                If GGL.ExcScalar(Str) > 0 Then
                                    Uimsg += " UPDATE [TabTwo] SET [Enable]= '" & SqlText(rows("Enable").ToString.Trim.Replace(" ", "")) & "',[Visible]='" & SqlText(rows("Visible").ToString.Trim.Replace(" ", "")) & "' where Code='" & SqlText(rows("SysGroupName").ToString.Trim.Replace(" ", "")) & "' and GroupOneID='" & _Cptyid & "' ; "
                                Else
                                    Uimsg += " INSERT INTO [TabTwo]([GroupOneID], [Code], [Enable], [Visible]) "
                                    Uimsg += " VALUES( '" & _Cptyid & "','" & SqlText(rows("SysGroupName").ToString.Trim.Replace(" ", "")) & "','" & SqlText(rows("Enable").ToString.Trim.Replace(" ", "")) & "','" & SqlText(rows("Visible").ToString.Trim.Replace(" ", "")) & "') ;"
                                End If
                            Next
                            ' All statements go to the server in a single ExcQSQL call, and a
                            ' result above 0 is taken as success.
                            If Uimsg.Length > 0 Then
                                If GGL.ExcQSQL(Uimsg) > 0 Then
                                    MsgBox("设定成功", MsgBoxStyle.Information, GGL.Company)
                                    u.DisplayLayout.Bands(0).Columns("Enable").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
                                    u.DisplayLayout.Bands(0).Columns("Visible").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
                                    ' Rows are marked unchanged only after a successful save, so a
                                    ' failed save can be retried with the same edits still
                                    ' pending.
                                    dt.AcceptChanges()
                                Else
                                    MsgBox("设定失败", MsgBoxStyle.Information, GGL.Company)
                                End If
                            End If
                        End If
                    End If

                    ' The list is enabled again whenever a group is selected, whether or not
                    ' anything was saved.
                    listBox.Enabled = True
                Else
                    MsgBox("请选择要设定的权限组", MsgBoxStyle.Information, GGL.Company)
                End If
            Catch ex As Exception
                ' Any exception, including a failed cast of DataSource, is shown with its full
                ' text and is not rethrown.
                MsgBox(ex.ToString, MsgBoxStyle.Information, GGL.Company)
            End Try

        End Sub
#End Region

#Region "设置权限二"
        ''' <summary>
        ''' Loads every TabToolStrip entry with the group's enable and visible flags. Unlike loadQ
        ''' it only returns the table and leaves binding and layout to the caller. SaveLogionPssII
        ''' relies on its column order: 0 CodeName, 1 CodeText, 2 enable, 3 visible.
        ''' </summary>
        Public Function loadQII(ByVal key As String) As DataTable
            Dim str As String = ""
            str += " SELECT a.[CodeName],a.[CodeText],isnull(b.Enable,0) as enable,isnull(b.visible,0) as visible FROM [TabToolStrip] a "
            str += " left join (select * from TabToolTwo where GroupId='" & SqlText(key) & "')  "
            str += " b on a.CodeName =b.Code  "
            loadQII = GGL.dataset(str).Tables(0)
        End Function
        ''' <summary>
        ''' Follows the same flow as SaveLogionPss but writes to TabToolTwo keyed by GroupId. It
        ''' reads row values by position (0 code, 2 enable, 3 visible), so the bound table must keep
        ''' loadQII's column order.
        ''' </summary>
        Public Sub SaveLogionPssII(ByVal ListBox As ListBox, ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
            Try
                If ListBox.SelectedItems.Count > 0 Then
                    Dim _Cptyid As String
                    Dim dt As DataTable = u.DataSource
                    If Not dt.GetChanges Is Nothing Then
                        If dt.Rows.Count > 0 Then
                            _Cptyid = SqlText(ListBox.SelectedValue.ToString.Trim.Replace(" ", ""))
                            Dim Uimsg As String
                            Uimsg = ""
                            Dim rows As DataRow
                            For Each rows In dt.GetChanges.Rows
                                Dim Str As String
                                ' The Code key comes from column 0 and is cleaned the same way as
                                ' the group id before the existence check.
                                Str = " SELECT count(*)  FROM [TabToolTwo] where GroupId='" & _Cptyid & "'and Code='" & SqlText(rows(0).ToString.Trim.Replace(" ", "")) & "'"

                                If GGL.ExcScalar(Str) > 0 Then
                                    Uimsg += " UPDATE [TabToolTwo] SET [Enable]= '" & SqlText(rows(2).ToString.Trim.Replace(" ", "")) & "',[Visible]='" & SqlText(rows(3).ToString.Trim.Replace(" ", "")) & "' where Code='" & SqlText(rows(0).ToString.Trim.Replace(" ", "")) & "' and GroupId='" & _Cptyid & "' ; "
                                Else
                                    Uimsg += " INSERT INTO [TabToolTwo]([GroupId], [Code], [Enable], [Visible]) "
                                    Uimsg += " VALUES( '" & _Cptyid & "','" & SqlText(rows(0).ToString.Trim.Replace(" ", "")) & "','" & SqlText(rows(2).ToString.Trim.Replace(" ", "")) & "','" & SqlText(rows(3).ToString.Trim.Replace(" ", "")) & "') ;"
                                End If
                            Next
                            If Uimsg.Length > 0 Then
                                If GGL.ExcQSQL(Uimsg) > 0 Then
                                    MsgBox("设定成功", MsgBoxStyle.Information, GGL.Company)
                                    ' Columns 2 and 3 are enable and visible in loadQII's layout.
                                    u.DisplayLayout.Bands(0).Columns(2).CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
                                    u.DisplayLayout.Bands(0).Columns(3).CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
                                    dt.AcceptChanges()
                                Else
                                    MsgBox("设定失败", MsgBoxStyle.Information, GGL.Company)
                                End If
                            End If
                        End If
                    End If

                    ListBox.Enabled = True
                Else
                    MsgBox("请选择要设定的权限组", MsgBoxStyle.Information, GGL.Company)
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Information, GGL.Company)
            End Try
        End Sub


#End Region

    End Class

#Region "冲击钻"
    Partial Public Class Cptalone
        ''' <summary>
        ''' Each property reads and writes its own field with no checks. Amounts such as Price,
        ''' Money, MtlPrice and MplMoney are kept as strings, so callers parse and format them.
        ''' </summary>
        Private _bln As Boolean
        Private _id As String
        Private _StartDate As String
        Private _Customer As String
        Private _CptaloneNum As String
        Private _EngNum As String
        Private _WPX_Name As String
        Private _Number As String
        Private _Price As String
        Private _Money As String
        Private _Dty As String
        Private _Groupb As String
        Private _Reason As String
        Private _Responsible As String
        Private _Materials As String
        Private _MaterialNum As String
        Private _MtlPrice As String
        Private _Stainmoney As String
        Private _MaterialsMoney As String
        Private _Mpl As String
        Private _MplMoney As String
        Private _CreatePsn As String    '登陆人

        ''' <summary>
        ''' bln is the only non-string value; nothing here sets or reads it apart from this
        ''' accessor.
        ''' </summary>
        Public Property bln() As Boolean
            Get
                Return _bln
            End Get
            Set(ByVal value As Boolean)
                _bln = value
            End Set
        End Property
        Public Property id() As String
            Get
                Return _id
            End Get
            Set(ByVal value As String)
                _id = value
            End Set
        End Property
        Public Property StartDate() As String
            Get
                Return _StartDate
            End Get
            Set(ByVal value As String)
                _StartDate = value
            End Set
        End Property
        Public Property Customer() As String
            Get
                Return _Customer
            End Get
            Set(ByVal value As String)
                _Customer = value
            End Set
        End Property

        Public Property CptaloneNum() As String
            Get
                Return _CptaloneNum
            End Get
            Set(ByVal value As String)
                _CptaloneNum = value
            End Set
        End Property
        Public Property EngNum() As String
            Get
                Return _EngNum
            End Get
            Set(ByVal value As String)
                _EngNum = value
            End Set
        End Property
        Public Property WPX_Name() As String
            Get
                Return _WPX_Name
            End Get
            Set(ByVal value As String)
                _WPX_Name = value
            End Set
        End Property

        Public Property Number() As String
            Get
                Return _Number
            End Get
            Set(ByVal value As String)
                _Number = value
            End Set
        End Property
        Public Property Price() As String
            Get
                Return _Price
            End Get
            Set(ByVal value As String)
                _Price = value
            End Set
        End Property

        Public Property Money() As String
            Get
                Return _Money
            End Get
            Set(ByVal value As String)
                _Money = value
            End Set
        End Property
        Public Property Dty() As String
            Get
                Return _Dty
            End Get
            Set(ByVal value As String)
                _Dty = value
            End Set
        End Property
        Public Property Groupb() As String
            Get
                Return _Groupb
            End Get
            Set(ByVal value As String)
                _Groupb = value
            End Set
        End Property
        Public Property Reason() As String
            Get
                Return _Reason
            End Get
            Set(ByVal value As String)
                _Reason = value
            End Set
        End Property
        Public Property Responsible() As String
            Get
                Return _Responsible
            End Get
            Set(ByVal value As String)
                _Responsible = value
            End Set
        End Property


        Public Property Materials() As String
            Get
                Return _Materials
            End Get
            Set(ByVal value As String)
                _Materials = value
            End Set
        End Property
        Public Property MaterialNum() As String
            Get
                Return _MaterialNum
            End Get
            Set(ByVal value As String)
                _MaterialNum = value
            End Set
        End Property
        Public Property MtlPrice() As String
            Get
                Return _MtlPrice
            End Get
            Set(ByVal value As String)
                _MtlPrice = value
            End Set
        End Property

        Public Property Stainmoney() As String
            Get
                Return _Stainmoney
            End Get
            Set(ByVal value As String)
                _Stainmoney = value
            End Set
        End Property

        Public Property MaterialsMoney() As String
            Get
                Return _MaterialsMoney
            End Get
            Set(ByVal value As String)
                _MaterialsMoney = value
            End Set
        End Property
        Public Property Mpl() As String
            Get
                Return _Mpl
            End Get
            Set(ByVal value As String)
                _Mpl = value
            End Set
        End Property
        Public Property MplMoney() As String
            Get
                Return _MplMoney
            End Get
            Set(ByVal value As String)
                _MplMoney = value
            End Set
        End Property
        Public Property CreatePsn() As String
            Get
                Return _CreatePsn
            End Get
            Set(ByVal value As String)
                _CreatePsn = value
            End Set
        End Property

    End Class


#End Region
End Class
