Imports System.Windows.Forms

Partial Public Class HZHRM
    ''' <summary>
    ''' Reads a permission group's menu rights and shows them as a MenuStrip, a TreeView or an
    ''' editable grid, and writes edited rights back. Menu codes come from TabHRMCode, where Toptype
    ''' holds the parent's SysGroupName and "0" marks a top item. Per-group enable and visible flags
    ''' come from TabHRMTwo, keyed by GroupOneID and Code.
    ''' </summary>
    Public Class Login
        Public Property MdiParent As Form
        Public Property LoginTab As DataTable

        ''' <summary>
        ''' Stores the result in LoginTab instead of returning it. A code with no TabHRMTwo row for
        ''' this group gets 0 for both enable and visible.
        ''' </summary>
        Public Sub LogTab(ByVal userlog As String)
            Dim sql As String = " SELECT a.[SysGroupName],a.[SysGroupText],a.Toptype,isnull(b.enable,0) as enable,isnull(b.visible,0) as visible " + vbCrLf
            sql += " FROM [TabHRMCode] a  left join (select * from TabHRMTwo where GroupOneID='" & Replace(userlog, "'", "''") & "')  " + vbCrLf
            sql += "  b on a.SysGroupName =b.Code  " + vbCrLf
            sql += " order by a.sort asc " + vbCrLf
            LoginTab = dataset(sql).Tables(0)
        End Sub

        ''' <summary>
        ''' Adds the group's top-level menus to Menu, with submenus built by toolMenuItem. Existing
        ''' items are not cleared, so a second call adds a second copy of every menu.
        ''' </summary>
        Public Sub loadMen(ByVal UserLog As String, ByVal Menu As MenuStrip)
            Dim sql As String = " SELECT a.[SysGroupName],a.[SysGroupText],a.Toptype,isnull(b.enable,0) as enable,isnull(b.visible,0) as visible " + vbCrLf
            sql += " FROM [TabHRMCode] a  left join (select * from TabHRMTwo where GroupOneID='" & Replace(UserLog, "'", "''") & "')  " + vbCrLf
            sql += "  b on a.SysGroupName =b.Code  " + vbCrLf
            sql += " order by a.sort asc " + vbCrLf
            Dim Tablogin As DataTable = dataset(sql).Tables(0)

            ' Rows come back in TabHRMCode sort order, so menus appear in that order.
            For Each row As DataRow In Tablogin.Rows
                If row("Toptype").ToString = "0" Then
                    Dim tool As New ToolStripMenuItem
                    tool.Name = row("SysGroupName")
                    tool.Text = row("SysGroupText")
                    toolMenuItem(tool, Tablogin)
                    If tool IsNot Nothing Then
                        Menu.Items.Add(tool)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Recursively adds each code whose Toptype equals tool.Name as a dropdown child, then
        ''' descends into it. Top-level items keep their default state; only children receive the
        ''' group's flags.
        ''' </summary>
        Private Function toolMenuItem(ByVal tool As ToolStripMenuItem, ByVal Tab As DataTable) As ToolStripMenuItem
            For Each row As DataRow In Tab.Rows

                If row("TopType") Is DBNull.Value Then
                ElseIf tool.Name = row("Toptype") Then
                    Dim child As New ToolStripMenuItem
                    child.Text = row("SysGroupText")
                    child.Name = row("SysGroupName")
                    ' Columns are read by position: 3 is enable and 4 is visible. An enable value
                    ' of "0" disables the item. A visible value of "0" shows it and any other
                    ' value hides it, so this flag means "hide", matching the grid caption 是否隐藏此功能
                    ' (whether to hide).
                    If row(3) = "0" Then
                        child.Enabled = False
                    Else
                        child.Enabled = True
                    End If
                    If row(4) = "0" Then
                        child.Visible = True
                    Else
                        child.Visible = False
                    End If
                    tool.DropDownItems.Add(child)
                    Me.toolMenuItem(child, Tab)
                End If
            Next
            Return tool
        End Function


        ''' <summary>
        ''' Fills TreeView with every menu code, whatever the group rights. It runs only the plain
        ''' TabHRMCode query.
        ''' </summary>
        Public Sub loadMen(ByVal TreeView As TreeView)
            Dim sql As String = " SELECT a.[SysGroupName],a.[SysGroupText],a.Toptype,isnull(b.enable,0) as enable,isnull(b.visible,0) as visible "
            sql += " FROM [TabHRMCode] a  left join (select * from TabHRMTwo )  "
            sql += "  b on a.SysGroupName =b.Code "

            sql = "SELECT  [SysGroupName], [SysGroupText], [Toptype] FROM [TabHRMCode]"

            Dim Tablogin As DataTable = dataset(sql).Tables(0)
            TreeView.Nodes.Clear()
            For Each row As DataRow In Tablogin.Rows
                If row("Toptype").ToString = "0" Then
                    Dim tool As New TreeNode
                    tool.Name = row("SysGroupName")
                    tool.Text = row("SysGroupText")
                    ' Tool is a TreeNode here, so the TreeNode overload of toolMenuItem is the one
                    ' called. It fills tool in place.
                    toolMenuItem(tool, Tablogin)
                    If tool IsNot Nothing Then
                        TreeView.Nodes.Add(tool)
                    End If
                End If
            Next
        End Sub
        ''绑定节点
        Public Function toolMenuItem(ByVal Topnode As TreeNode, ByVal Tab As DataTable) As TreeNode
            ' Recursively attaches each code whose Toptype equals Topnode.Name, then descends into
            ' it. A parent cycle in TabHRMCode would recurse without end.
            For Each row As DataRow In Tab.Rows

                If row("TopType") Is DBNull.Value Then
                ElseIf Topnode.Name = row("Toptype") Then
                    Dim child As New TreeNode
                    child.Text = row("SysGroupText")
                    child.Name = row("SysGroupName")
                    Topnode.Nodes.Add(child)
                    Me.toolMenuItem(child, Tab)
                End If
            Next
            Return Topnode
        End Function

        Public Event ToolMenuClickaA As ToolMenuClickA
        ''' <summary>
        ''' Loads every non-root code with this group's enable and visible flags into grid U. The
        ''' assignment to Tab only changes the local ByVal copy, so the caller reads the data back
        ''' through U.DataSource.
        ''' </summary>
        Public Sub loadQ(ByVal key As String, ByVal Tab As DataTable, ByVal U As Infragistics.Win.UltraWinGrid.UltraGrid)
            Dim Sql As String = ""
            Sql += " SELECT a.[SysGroupName],a.[SysGroupText],isnull(b.enable,0) as enable,isnull(b.visible,0) as visible FROM [TabHRMCode] a "
            Sql += " left join (select * from TabHRMTwo where GroupOneID='" & Replace(key, "'", "''") & "')  "
            Sql += " b on a.SysGroupName =b.Code where TopType<> '0' "
            Tab = dataset(Sql).Tables(0)
            U.DataSource = GGL.HasTab(Tab, has())
            ' Column 0, the code, is hidden but stays in the data, because SaveLogionPssII reads
            ' it as row(0) to key each update.
            U.DisplayLayout.Bands(0).Columns(0).Hidden = True
            U.DisplayLayout.Bands(0).Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
            ' Columns 3 (visible) and 2 (enable) are shown as checkboxes so the flags can be
            ' toggled in place. The enable column is highlighted in red.
            U.DisplayLayout.Bands(0).Columns(3).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
            U.DisplayLayout.Bands(0).Columns(2).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
            U.DisplayLayout.Bands(0).Columns(2).CellAppearance.BackColor = System.Drawing.Color.Red

        End Sub

        ''' <summary>
        ''' Maps query column names to display captions: 导航名称 (navigation name), 是否启用此功能 (whether
        ''' this function is enabled) and 是否隐藏此功能 (whether this function is hidden).
        ''' </summary>
        Private Function has() As Hashtable
            Dim ha As New Hashtable
            ha.Add("SysGroupText", "导航名称")
            ha.Add("enable", "是否启用此功能")
            ha.Add("visible", "是否隐藏此功能")
            Return ha
        End Function

        ''' <summary>
        ''' Writes back only the grid rows changed since the last accept, for the group selected in
        ''' ListBox. For each changed row, a count query decides between UPDATE and INSERT. All
        ''' statements are then sent as one batch. The grid's DataSource must be a DataTable.
        ''' </summary>
        Public Sub SaveLogionPssII(ByVal ListBox As System.Windows.Forms.ListBox, ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)

            If ListBox.SelectedItems.Count > 0 Then
                Dim Tab As DataTable = u.DataSource
                ' GetChanges returns Nothing when nothing was edited, so the method then does
                ' nothing except re-enable the ListBox.
                If Tab.GetChanges IsNot Nothing Then
                    If Tab.Rows.Count > 0 Then
                        ' Spaces are removed everywhere in the value, not only at the ends, and
                        ' quotes are doubled. For example, "G 01" becomes "G01". Codes and flags
                        ' below are treated the same way.
                        Dim userlog As String = ListBox.SelectedValue.ToString.Trim.Replace(" ", "").Replace("'", "''")
                        Dim Sql As String = ""
                        For Each row As DataRow In Tab.GetChanges.Rows
                            ' Each changed row costs one ExcScalar round trip before the batch is
                            ' built. The existence check reflects the database as it is before any
                            ' of this batch runs.
                            Dim sql1 As String = " SELECT count(*)  FROM [TabHRMTwo] where GroupOneID='" & userlog & "'and Code='" & row(0).ToString.Trim.Replace(" ", "").Replace("'", "''") & "'"
                            If ExcScalar(sql1) > 0 Then
                                Sql += " UPDATE [TabHRMTwo] SET [Enable]= '" & row(2).ToString.Trim.Replace(" ", "").Replace("'", "''") & "',[Visible]='" & row(3).ToString.Trim.Replace(" ", "").Replace("'", "''") & "' where Code='" & row(0).ToString.Trim.Replace(" ", "").Replace("'", "''") & "' and GroupOneID='" & userlog & "' ; "
                            Else
                                Sql += " INSERT INTO [TabHRMTwo]([GroupOneID], [Code], [Enable], [Visible]) "
                                Sql += " VALUES( '" & userlog & "','" & row(0).ToString.Trim.Replace(" ", "").Replace("'", "''") & "','" & row(2).ToString.Trim.Replace(" ", "").Replace("'", "''") & "','" & row(3).ToString.Trim.Replace(" ", "").Replace("'", "''") & "') ;"
                            End If
                        Next
                        If Sql.Length > 0 Then
                            If ExcQSQL(Sql) > 0 Then
                                MsgBox("设定成功", MsgBoxStyle.Information, GGL.Company)
                                u.DisplayLayout.Bands(0).Columns(2).CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
                                u.DisplayLayout.Bands(0).Columns(3).CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
                                ' Clearing the change state after success means the next save
                                ' sends only new edits. On failure, the changes are kept so the
                                ' save can be retried.
                                Tab.AcceptChanges()
                            Else
                                MsgBox("设定失败", MsgBoxStyle.Information, GGL.Company)
                            End If
                        End If
                    End If
                End If
                ' Runs whenever a group is selected, whatever the outcome of the save.
                ListBox.Enabled = True
            Else
                MsgBox("请选择要设定的权限组", MsgBoxStyle.Information, GGL.Company)
            End If
        End Sub

        ''' <summary>
        ''' The signature used by the ToolMenuClickaA event declared above.
        ''' </summary>
        Public Delegate Sub ToolMenuClickA(ByVal sender As Object, ByVal e As EventArgs)
    End Class
End Class
