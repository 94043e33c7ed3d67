' Saves grid edits for department quotes and for per-group column visibility settings, and loads
' those settings back for display, by building SQL Server batches as text. Finance.SaveQuote walks
' the changed rows of a grid's bound DataTable. For each row it runs one query to decide between
' UPDATE and INSERT on the quote, and it appends an IF EXISTS upsert on the price list; the whole
' batch is then sent in one call. Yield.loadQ and loadProduction read a table's columns from
' syscolumns/sysobjects, attach a label and the Visible flag and Sort stored for a group, and fill
' a grid or a checked list. SaveQ and SaveProd write those flags back per column and store, keyed
' by group and table name, a SELECT that lists the visible columns. Text values are spliced in
' with single quotes doubled, and bracketed identifiers have ] doubled.
Partial Public Class HZStore


    Partial Public Class Finance
        ''' <summary>
        ''' Only rows changed since the last AcceptChanges are saved, and all their statements are
        ''' joined into one batch. EngNum drives the existing-quote check, and UserLog is written as
        ''' CreatePsn. Success, failure and exceptions are reported in message boxes and are never
        ''' rethrown to the caller.
        ''' </summary>
        Sub SaveQuote(ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal EngNum As String, ByVal UserLog As String)
            Try


                u.DataBind()
                ' The grid must be bound directly to a DataTable; any other source fails this
                ' conversion and ends in the Catch block.
                Dim Tab As DataTable = u.DataSource
                If Tab Is Nothing Then Exit Sub
                ' With no pending changes it returns without any database call and without a
                ' message.
                If Tab.GetChanges Is Nothing Then Exit Sub

                Dim SQL As String = ""
                Dim Parms As New List(Of SqlParameter)

                Dim Row As DataRow
                ' GetChanges is evaluated once and yields a copy holding only added, modified and
                ' deleted rows.
                For Each Row In Tab.GetChanges.Rows
                    ' A deleted row takes the order's quote for that department away; the price list keeps its price.
                    If Row.RowState = DataRowState.Deleted Then
                        ' This branch must come before any Row(...) read, because reading a field
                        ' of a deleted row throws. Parms is filled only through DeleteQuote, since
                        ' every other statement embeds its values as literals.
                        SQL += DeleteQuote("TabDptQuote", Row, Parms)
                        Continue For
                    End If
                    Dim sqlStr As String = "SELECT [EngNum],[WPX_Name],[Dpt] FROM [TabDptQuote]" & vbCrLf
                    ' This query runs immediately, once per changed row, so the UPDATE/INSERT
                    ' choice is fixed while the batch is built. It filters on the EngNum argument
                    ' and the row's DP_Name.
                    sqlStr += "where [EngNum]='" & Replace(EngNum, "'", "''") & "'and [Dpt]='" & Row("DP_Name").ToString.Replace("'", "''") & "'" & vbCrLf

                    ' Any result other than Nothing means a quote for this order and department
                    ' already exists, so the row becomes an UPDATE; otherwise it becomes an
                    ' INSERT.
                    If GGL.ExcScalar(sqlStr) <> Nothing Then
                        SQL += "UPDATE [TabDptQuote]" & vbCrLf
                        SQL += "SET [DD_Number]='" & Row("DD_Number").ToString.Replace("'", "''") & "',[B_Price]='" & Row("B_Price").ToString.Replace("'", "''") & "', [Mark]='" & Row("Mark").ToString.Replace("'", "''") & "'" & vbCrLf
                        SQL += "WHERE [EngNum]='" & Row("EngNum").ToString.Replace("'", "''") & "' and [Dpt]='" & Row("DP_Name").ToString.Replace("'", "''") & "';" & vbCrLf
                    Else
                        ' Only the INSERT writes WPX_Name and CreatePsn, so an UPDATE keeps the
                        ' original creator and product name.
                        SQL += "INSERT INTO [TabDptQuote]" & vbCrLf
                        SQL += "(" & vbCrLf
                        SQL += "[EngNum], [WPX_Name], [Dpt],[DD_Number]," & vbCrLf
                        SQL += "[B_Price],[Mark], [CreatePsn]" & vbCrLf
                        SQL += ")" & vbCrLf
                        SQL += "VALUES(" & vbCrLf
                        SQL += "'" & Row("EngNum").ToString.Replace("'", "''") & "','" & Row("WPX_Name").ToString.Replace("'", "''") & "','" & Row("DP_Name").ToString.Replace("'", "''") & "','" & Row("DD_Number").ToString.Replace("'", "''") & "'," & vbCrLf
                        SQL += "'" & Row("B_Price").ToString.Replace("'", "''") & "','" & Row("Mark").ToString.Replace("'", "''") & "','" & Replace(UserLog, "'", "''") & "'" & vbCrLf
                        SQL += ");" & vbCrLf

                    End If

                    ' Unlike the quote, this upsert is decided on the server when the batch runs,
                    ' and its values are trimmed. The key is product name plus department, not the
                    ' order. Example: two orders for the same product in department X both write
                    ' the same price row, and the one saved last wins.
                    SQL += "if exists (SELECT * FROM [TabItemsPrice] where WPX_Name='" & Row("WPX_Name").ToString.Trim.Replace("'", "''") & "' and Dpt='" & Row("DP_Name").ToString.Trim.Replace("'", "''") & "') " & vbCrLf
                    SQL += "begin " & vbCrLf
                    SQL += "UPDATE [TabItemsPrice]" & vbCrLf
                    ' Here an existing price row also gets CreatePsn overwritten with the current
                    ' user.
                    SQL += "SET [B_Price]='" & Row("B_Price").ToString.Trim.Replace("'", "''") & "',[B_Money]='" & Row("B_Money").ToString.Trim.Replace("'", "''") & "', [Mark]='" & Row("Mark").ToString.Trim.Replace("'", "''") & "',[CreatePsn]='" & Replace(UserLog, "'", "''") & "'" & vbCrLf
                    SQL += "WHERE [WPX_Name]='" & Row("WPX_Name").ToString.Trim.Replace("'", "''") & "' and [Dpt]='" & Row("DP_Name").ToString.Trim.Replace("'", "''") & "'" & vbCrLf
                    SQL += "end else " & vbCrLf
                    SQL += "begin " & vbCrLf
                    SQL += "INSERT INTO [TabItemsPrice](" & vbCrLf
                    SQL += "[WPX_Name], [Dpt], [B_Price]," & vbCrLf
                    SQL += "[B_Money], [Mark], [CreatePsn]" & vbCrLf
                    SQL += ")" & vbCrLf
                    SQL += "VALUES(" & vbCrLf
                    SQL += "'" & Row("WPX_Name").ToString.Trim.Replace("'", "''") & "','" & Row("DP_Name").ToString.Trim.Replace("'", "''") & "','" & Row("B_Price").ToString.Trim.Replace("'", "''") & "'," & vbCrLf
                    SQL += "'" & Row("B_Money").ToString.Trim.Replace("'", "''") & "','" & Row("Mark").ToString.Trim.Replace("'", "''") & "','" & Replace(UserLog, "'", "''") & "'" & vbCrLf
                    ' Each row's statements end with ';' and a line break, so rows can be appended
                    ' in any number.
                    SQL += ") end ;" & vbCrLf
                Next
                ' The entire batch and the collected parameters go out in one call, and any
                ' non-Nothing result counts as success. Only then does AcceptChanges clear the row
                ' states so the same edits are not sent again; after a failure they stay pending
                ' for another save.
                If GGL.ExcQSQL(SQL, Parms.ToArray) <> Nothing Then

                    MsgBox("保存成功", MsgBoxStyle.Information, GGL.Company)
                    Tab.AcceptChanges()
                Else

                    MsgBox("保存失败", MsgBoxStyle.Information, GGL.Company)
                End If
            Catch err As Exception
                ' A failing existence query also lands here, before AcceptChanges, so every edit
                ' stays pending.
                MsgBox(err.ToString, MsgBoxStyle.Information, GGL.Company)
            End Try
        End Sub

    End Class

    Partial Public Class Yield
        ''' <summary>
        ''' Lists every column of table TabName with its label, group name, Visible flag and Sort
        ''' for group key, then rebinds grid u to that list with captions from has.
        ''' </summary>
        Public Sub loadQ(ByVal key As String, ByVal TabName As String, ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal Tab As DataTable)
            Dim sql As String = ""
            ' The group name comes through c, so a column with no stored setting shows the
            ' fallback label.
            sql += "select isnull(d.SysGroupOneName,'未设置') as SysGroupOneName,a.name,ChiName=case a.name " & vbCrLf
            sql += "when 'bearid' then '单号'" & vbCrLf
            sql += "when 'WPX_Name' then '品名'" & vbCrLf
            sql += "when 'DD_Number' then '订单数量'" & vbCrLf
            sql += "when 'G_X' then '工序'" & vbCrLf
            sql += "when 'G_Price' then '工序价格'" & vbCrLf
            sql += "when 'All_Number' then '累计数量'" & vbCrLf
            sql += "when 'Create_Number' then '生产数量'" & vbCrLf
            sql += "when 'Money' then '工价金额'" & vbCrLf
            sql += "when 'B_Price' then '报价单价'" & vbCrLf
            sql += "when 'AllMoney' then '报价金额'" & vbCrLf
            sql += "when 'Mark' then '备注'" & vbCrLf
            sql += "when 'BII_Price' then '打版价'" & vbCrLf
            sql += "when 'AllMoneyII' then '打版金额'" & vbCrLf
            sql += "when 'AllMoneyIII' then '总金额'" & vbCrLf
            sql += "when 'StartDate' then '日期'" & vbCrLf
            sql += "when 'CreatePsn' then '创建/修改人'" & vbCrLf
            sql += "when 'CreateDate' then '创建时间'" & vbCrLf

            sql += "when 'StampID' then '单号'" & vbCrLf

            sql += "when 'Lnk' then '印色'" & vbCrLf
            sql += "when 'LnkNum' then '印工'" & vbCrLf
            sql += "when 'Composing' then '排版'" & vbCrLf
            sql += "when 'StoreNumber' then '开料石数'" & vbCrLf
            sql += "when 'DW' then '单位'" & vbCrLf
            sql += "when 'PricePrice' then '报价单价'" & vbCrLf


            sql += "when 'MachinePrintingid' then '单号'" & vbCrLf
            sql += "when 'CuttingNumber' then '开料数'" & vbCrLf
            sql += "when 'PricePrice' then '报价单价'" & vbCrLf


            sql += "when 'ColorPlayID' then '单号'" & vbCrLf
            sql += "when 'Gauges' then '机号'" & vbCrLf
            sql += "when 'GroupB' then '组别'" & vbCrLf
            sql += "when 'PriceQuete' then '报价工价'" & vbCrLf

            sql += "when 'ColorPrintID' then '单号'" & vbCrLf
            sql += "when 'Num' then '出个数'" & vbCrLf

            sql += "when 'PackagId' then '单号'" & vbCrLf
            sql += "when 'Price_GX' then '工价价'" & vbCrLf

            sql += "when 'SewingID' then '单号'" & vbCrLf
            sql += "when 'ClavusId' then '单号'" & vbCrLf
            sql += "when 'Cutoffid' then '单号'" & vbCrLf
            sql += "when 'BatsNum' then '打数'" & vbCrLf
            sql += "when 'frequencyid' then '单号'" & vbCrLf
            sql += "when 'PsnNum' then '人数'" & vbCrLf

            sql += "when 'Screenid' then '单号'" & vbCrLf
            sql += "when 'LnkTrue' then '实际印色'" & vbCrLf
            sql += "when 'RowMethod' then '排法'" & vbCrLf
            sql += "when 'MoneyII' then '报价金额'" & vbCrLf
            sql += "when 'Create_SC_Number' then '生产数量'" & vbCrLf
            sql += "when 'ID' then '编号'" & vbCrLf

            sql += "when 'IDID' then '编号'" & vbCrLf
            sql += " else '字段未影射到汉字'"
            sql += "end " & vbCrLf
            ' A column without a setting row gets Visible 0 and a null Sort. SQL Server sorts
            ' nulls first in ascending order, so unset columns appear before ordered ones, in
            ' column order.
            sql += ",isnull(c.Visible,0) as Visible ,Sort from syscolumns  a " & vbCrLf
            sql += "inner join  sysobjects b on a.id=b.id" & vbCrLf

            ' Settings are narrowed to this group and table before the join on column name, so
            ' rows belonging to other groups or tables cannot attach.
            sql += "left join (select * from TabGroupBeerMachineReportTwo where GroupOneID='" & Replace(key, "'", "''") & "'and TabName='" & Replace(TabName, "'", "''") & "')c on a.name=c.Code" & vbCrLf

            sql += "left join TabOne d on c.GroupOneID=d.SysGroupOneID" & vbCrLf

            ' sysobjects and syscolumns are SQL Server catalog views; the table is chosen by its
            ' name.
            sql += "where b.name ='" & Replace(TabName, "'", "''") & "' order by sort,a.colorder ASC" & vbCrLf


            ' The old source is detached before the layout is changed and the new table is bound.
            u.DataSource = Nothing
            Tab = GGL.dataset(sql).Tables(0)
            u.DisplayLayout.Override.RowSelectorNumberStyle = Infragistics.Win.UltraWinGrid.RowSelectorNumberStyle.VisibleIndex
            u.DisplayLayout.Override.RowSelectorNumberStyle = Infragistics.Win.UltraWinGrid.RowSelectorNumberStyle.RowIndex
            u.DisplayLayout.Override.RowSelectorWidth = 30
            u.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
            u.DisplayLayout.Override.RowSelectorStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
            ' The header captions built by has are passed through GGL.HasTab together with the
            ' table before binding.
            u.DataSource = GGL.HasTab(Tab, has)
            ' The Visible alias in the query supplies this column, and it is shown as a checkbox.
            u.DisplayLayout.Bands(0).Columns("Visible").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
        End Sub
        ''' <summary>
        ''' Keys are the query's output column names, and values are their display captions.
        ''' </summary>
        Private Function has() As Hashtable
            Dim A As New Hashtable
            A.Add("SysGroupOneName", "组名")
            A.Add("name", "字段名")
            A.Add("Visible", "可查看")
            A.Add("Sort", "排序")
            A.Add("ChiName", "中文名")
            Return A
        End Function
        ''' <summary>
        ''' Needs a selected group. Once any row has changed, every row is rewritten, not only the
        ''' changed ones. Each visible column is added to a SELECT that is stored in TabGroupTabName
        ''' under the group and table.
        ''' </summary>
        Sub SaveQ(ByVal listbox As ListBox, ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal TabName As String)
            Try
                If listbox.SelectedItems.Count > 0 Then
                    Dim Tab As DataTable = u.DataSource
                    ' GetChanges only gates the save; the loop below walks Tab.Rows, so unchanged
                    ' rows are also upserted.
                    If Tab.GetChanges IsNot Nothing AndAlso Tab.Rows.Count > 0 Then
                        ' The group id is the selected value with all spaces removed and quotes
                        ' doubled, and it is reused in every statement below.
                        Dim SysGroup As String = listbox.SelectedValue.ToString.Trim.Replace(" ", "").Replace("'", "''")
                        Dim SQL As String = ""
                        Dim Sum As String = "select "
                        Dim Row As DataRow
                        For Each Row In Tab.Rows
                            If Row("Visible").ToString.Trim = "1" Then
                                ' Example: rows A (1), B (0), C (1) give "select [A],[C],", which
                                ' ends up as "select [A],[C] from [TabName]".
                                Sum += "[" & Row("Name").ToString.Trim.Replace("]", "]]") & "],"
                            End If

                            ' The query returns "name" while the code reads "Name"; DataTable
                            ' column lookup falls back to a case-insensitive match, so both refer
                            ' to the same column. The existence check runs now, once per row.
                            Dim sqlStr = " SELECT *  FROM [TabGroupBeerMachineReportTwo] where GroupOneID='" & SysGroup & "'and code='" & Row("Name").ToString.Trim.Replace("'", "''") & "'and TabName='" & Replace(TabName, "'", "''") & "'"
                            If GGL.ExcScalar(sqlStr) <> Nothing Then
                                SQL += " UPDATE [TabGroupBeerMachineReportTwo] SET [Visible]= '" & Row("Visible").ToString.Trim.Replace("'", "''") & "',[Sort]='" & Row("Sort").ToString.Trim.Replace("'", "''") & "'where GroupOneID='" & SysGroup & "'and Code='" & Row("Name").ToString.Trim.Replace("'", "''") & "'and TabName='" & Replace(TabName, "'", "''") & "'; " & vbCrLf
                            Else

                                SQL += " INSERT INTO [TabGroupBeerMachineReportTwo]([GroupOneID],[Code],[Visible],[Sort],[TabName]) " & vbCrLf
                                SQL += " VALUES( '" & SysGroup & "','" & Row("Name").ToString.Trim.Replace("'", "''") & "','" & Row("Visible").ToString.Trim.Replace("'", "''") & "','" & Row("Sort").ToString.Trim.Replace("'", "''") & "','" & Replace(TabName, "'", "''") & "');" & vbCrLf
                            End If
                        Next
                        ' Sum still equals "select " only when no row was visible.
                        If Sum <> "select " Then
                            ' Trimming commas removes the trailing one; none can lead, because Sum
                            ' starts with "select ".
                            Sum = Sum.Trim(",")
                            Sum += " from [" & TabName.Replace("]", "]]") & "]"
                            Dim str As String = " SELECT *  FROM [TabGroupTabName] where GroupId='" & SysGroup & "'and TabName='" & Replace(TabName, "'", "''") & "'"
                            If GGL.ExcScalar(str) <> Nothing Then
                                ' The stored SELECT has its quotes doubled so it fits inside the
                                ' string literal.
                                SQL += "UPDATE [TabGroupTabName]SET [SQLValue]='" & Sum.Trim.Replace("'", "''") & "' WHERE GroupId='" & SysGroup & "' and TabName='" & Replace(TabName, "'", "''") & "'" & vbCrLf
                            Else
                                SQL += " INSERT INTO [TabGroupTabName]([GroupId],[TabName],[SQLValue]) " & vbCrLf
                                SQL += "values('" & SysGroup & "','" & Replace(TabName, "'", "''") & "','" & Sum.Replace("'", "''") & "');" & vbCrLf
                            End If
                        Else

                            ' When no column is visible, an empty SQLValue is stored instead of a
                            ' SELECT with no columns.
                            Sum = ""
                            Dim str2 As String = " SELECT *  FROM [TabGroupTabName] where GroupId='" & SysGroup & "'and TabName='" & Replace(TabName, "'", "''") & "'"
                            If GGL.ExcScalar(str2) <> Nothing Then
                                SQL += "UPDATE [TabGroupTabName]SET [SQLValue]='" & Sum.Trim & "' WHERE GroupId='" & SysGroup & "' and TabName='" & Replace(TabName, "'", "''") & "'" & vbCrLf
                            Else
                                SQL += " INSERT INTO [TabGroupTabName]([GroupId],[TabName],[SQLValue]) " & vbCrLf
                                SQL += "values('" & SysGroup & "','" & Replace(TabName, "'", "''") & "','" & Sum & "');" & vbCrLf
                            End If
                        End If
                        ' SQL is never empty at this point, because one of the TabGroupTabName
                        ' branches always appends. A return above zero counts as success.
                        If SQL.Length > 0 Then
                            If GGL.ExcQSQL(SQL) > 0 Then
                                MsgBox("设定成功", MsgBoxStyle.Information, GGL.Company)
                                ' After success, clicking a Visible cell only selects it, and
                                ' AcceptChanges clears the pending state, so a repeat save without
                                ' edits writes nothing.
                                u.DisplayLayout.Bands(0).Columns("Visible").CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
                                Tab.AcceptChanges()
                            Else
                                MsgBox("设定失败", MsgBoxStyle.Information, GGL.Company)
                            End If
                        End If
                    End If
                    ' Runs whenever a group was selected, whatever the outcome, but not after an
                    ' exception.
                    listbox.Enabled = True
                Else
                    MsgBox("请选择要设定的权限组", MsgBoxStyle.Information, GGL.Company)
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Information, GGL.Company)
            End Try
        End Sub

        ''' <summary>
        ''' Same query shape as loadQ, but the columns always come from TabProductionRecords;
        ''' TabName only filters the settings. Each label has the form "name-label", which SaveProd
        ''' splits. Each item is checked when its stored Visible is set.
        ''' </summary>
        Public Sub loadProduction(ByVal key As String, ByVal TabName As String, ByVal Tab As DataTable, ByVal CheckedListBox As CheckedListBox)
            Dim sql As String = ""
            sql += "select isnull(d.SysGroupOneName,'未设置') as SysGroupOneName,a.name,ChiName=case a.name " & vbCrLf
            sql += "when 'ID' then 'ID-编号'" & vbCrLf
            sql += "when 'Production' then 'Production-生产部'" & vbCrLf
            sql += "when 'StartDate' then 'StartDate-日期'" & vbCrLf
            sql += "when 'EngNum' then 'EngNum-工程单号'" & vbCrLf
            sql += "when 'WPX_Name' then 'WPX_Name-品名'" & vbCrLf
            sql += "when 'DD_Number' then 'DD_Number-订单数量'" & vbCrLf
            sql += "when 'Create_Number' then 'Create_Number-生产数量'" & vbCrLf
            sql += "when 'All_Number' then 'All_Number-累计生产数量'" & vbCrLf
            sql += "when 'G_X' then 'G_X-工序'" & vbCrLf
            sql += "when 'G_Price' then 'G_Price-工价'" & vbCrLf
            sql += "when 'G_Money' then 'G_Money-工序金额'" & vbCrLf
            sql += "when 'B_Price' then 'B_Price-报价'" & vbCrLf
            sql += "when 'B_Money' then 'B_Money-报价金额'" & vbCrLf
            sql += "when 'HitVersionNum' then 'HitVersionNum-打版数量'" & vbCrLf
            sql += "when 'H_Price' then 'H_Price-打版价格'" & vbCrLf
            sql += "when 'H_Money' then 'H_Money-打版金额'" & vbCrLf
            sql += "when 'AllMony' then 'AllMony-总金额'" & vbCrLf
            sql += "when 'BatsNum' then 'BatsNum-打数'" & vbCrLf
            sql += "when 'PF' then 'PF-排法'" & vbCrLf
            sql += "when 'PsnNum' then 'PsnNum-人数'" & vbCrLf
            sql += "when 'P_B' then 'P_B-排版'" & vbCrLf
            sql += "when 'KLNum' then 'KLNum-开料石数'" & vbCrLf
            sql += "when 'Gauges' then 'Gauges-机号'" & vbCrLf
            sql += "when 'Num' then 'Num-出个数'" & vbCrLf
            sql += "when 'LinkTrue' then 'LinkTrue-实际印色'" & vbCrLf
            sql += "when 'BatsNum' then 'BatsNum-打数'" & vbCrLf
            sql += "when 'PsnNum' then 'PsnNum-人数'" & vbCrLf
            sql += "when 'PandNlink' then 'PandNlink-正底印色总和'" & vbCrLf
            sql += "when 'GroupB' then 'GroupB-组别'" & vbCrLf
            sql += "when 'Mark' then 'Mark-备注'" & vbCrLf

            sql += "when 'DW' then 'DW-单位'" & vbCrLf
            sql += "when 'AllLink' then 'AllLink-总印色'" & vbCrLf
            ' Unmapped columns still start with their name and a hyphen, so SaveProd can recover
            ' them.
            sql += " else a.name+'-不需要'"
            sql += "end " & vbCrLf
            sql += ",isnull(c.Visible,0) as Visible ,Sort from syscolumns  a " & vbCrLf
            sql += "inner join  sysobjects b on a.id=b.id" & vbCrLf

            sql += "left join (select * from TabGroupBeerMachineReportTwo where GroupOneID='" & Replace(key, "'", "''") & "'and TabName='" & Replace(TabName, "'", "''") & "')c on a.name=c.Code" & vbCrLf

            sql += "left join TabOne d on c.GroupOneID=d.SysGroupOneID" & vbCrLf

            sql += "where b.name ='TabProductionRecords' order by sort,a.colorder ASC" & vbCrLf


            Tab = GGL.dataset(sql).Tables(0)

            CheckedListBox.Items.Clear()
            For Each row In Tab.Rows
                ' Visible is never null here because of isnull; 0 gives False and any other number
                ' gives True.
                Dim Visible As Boolean = Convert.ToBoolean(row("Visible"))
                CheckedListBox.Items.Add(row("ChiName"), Visible)
            Next
        End Sub
        ''' <summary>
        ''' Rewrites the setting for every list item on each call. There is no change check, because
        ''' the checked list keeps no row states.
        ''' </summary>
        Public Sub SaveProd(ByVal ListBox As ListBox, ByVal CheckedListBox As CheckedListBox, ByVal TabName As String)
            Try
                Dim GroupOneID As String
                If ListBox.SelectedItems.Count > 0 Then


                    GroupOneID = ListBox.SelectedValue.ToString.Trim.Replace(" ", "").Replace("'", "''")
                    Dim SQL As String = ""
                    Dim Sum As String = "select "

                    For i As Integer = 0 To CheckedListBox.Items.Count - 1 Step 1
                        ' The column name is the text before the first hyphen. Example:
                        ' "EngNum-label" gives "EngNum", but a name that itself contains a hyphen
                        ' would be cut short.
                        Dim name As String = CheckedListBox.Items(i).ToString.Split("-")(0)
                        Dim sselect As Integer
                        Dim sqlStr = " SELECT *  FROM [TabGroupBeerMachineReportTwo] where GroupOneID='" & GroupOneID & "'and code='" & name.Replace("'", "''") & "'and TabName='" & Replace(TabName, "'", "''") & "'"
                        ' Converting the Boolean gives 1 for checked and 0 for unchecked, and that
                        ' number is stored as Visible.
                        sselect = Convert.ToInt16(CheckedListBox.GetItemChecked(i))
                        If sselect = 1 Then
                            Sum += "[" & name.Replace("]", "]]") & "],"
                        End If

                        If GGL.ExcScalar(sqlStr) <> Nothing Then
                            SQL += " UPDATE [TabGroupBeerMachineReportTwo] SET [Visible]= '" & sselect & "' where GroupOneID='" & GroupOneID & "'and Code='" & name.Replace("'", "''") & "'and TabName='" & Replace(TabName, "'", "''") & "'; " & vbCrLf
                        Else
                            ' No Sort value is supplied, so this path writes only the visibility.
                            SQL += " INSERT INTO [TabGroupBeerMachineReportTwo]([GroupOneID],[Code],[Visible],[TabName]) " & vbCrLf
                            SQL += " VALUES( '" & GroupOneID & "','" & name.Replace("'", "''") & "','" & sselect & "','" & Replace(TabName, "'", "''") & "');" & vbCrLf
                        End If
                    Next
                    If Sum <> "select " Then
                        Sum = Sum.Trim(",")
                        ' The stored SELECT always targets TabProductionRecords, matching the
                        ' table the loader lists.
                        Sum += " from [TabProductionRecords]"
                        Dim str As String = " SELECT *  FROM [TabGroupTabName] where GroupId='" & GroupOneID & "'and TabName='" & Replace(TabName, "'", "''") & "'"
                        If GGL.ExcScalar(str) <> Nothing Then
                            SQL += "UPDATE [TabGroupTabName]SET [SQLValue]='" & Sum.Trim.Replace("'", "''") & "' WHERE GroupId='" & GroupOneID & "' and TabName='" & Replace(TabName, "'", "''") & "'" & vbCrLf
                        Else
                            SQL += " INSERT INTO [TabGroupTabName]([GroupId],[TabName],[SQLValue]) " & vbCrLf
                            SQL += "values('" & GroupOneID & "','" & Replace(TabName, "'", "''") & "','" & Sum.Replace("'", "''") & "');" & vbCrLf
                        End If
                    Else

                        Sum = ""
                        Dim str2 As String = " SELECT *  FROM [TabGroupTabName] where GroupId='" & GroupOneID & "'and TabName='" & Replace(TabName, "'", "''") & "'"
                        If GGL.ExcScalar(str2) <> Nothing Then
                            SQL += "UPDATE [TabGroupTabName]SET [SQLValue]='" & Sum.Trim & "' WHERE GroupId='" & GroupOneID & "' and TabName='" & Replace(TabName, "'", "''") & "'" & vbCrLf
                        Else
                            SQL += " INSERT INTO [TabGroupTabName]([GroupId],[TabName],[SQLValue]) " & vbCrLf
                            SQL += "values('" & GroupOneID & "','" & Replace(TabName, "'", "''") & "','" & Sum & "');" & vbCrLf
                        End If
                    End If
                    If SQL.Length > 0 Then
                        ' Success is judged as in SaveQ, a return above zero; unlike SaveQ, no
                        ' control state is reset afterwards.
                        If GGL.ExcQSQL(SQL) > 0 Then
                            MsgBox("设定成功", MsgBoxStyle.Information, GGL.Company)

                        Else
                            MsgBox("设定失败", MsgBoxStyle.Information, GGL.Company)
                        End If
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Information, GGL.Company)
            End Try
        End Sub

    End Class

End Class
