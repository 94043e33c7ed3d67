Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.Misc
Imports Infragistics.Win
Partial Public Class HZStore
    Partial Public Class Yield

        ''' <summary>
        ''' Makes a value usable inside a single-quoted T-SQL literal by doubling each quote, so a'b
        ''' becomes a''b. Nothing becomes an empty string, so callers can pass a missing cell value
        ''' and still get a quoted empty literal.
        ''' </summary>
        Private Shared Function SqlText(ByVal s As String) As String
            If s Is Nothing Then Return ""
            Return s.Replace("'", "''")
        End Function

#Region " Modify 登记生产记录表"

        ''' <summary>
        ''' Fills the grid with prepared-material rows from TabMpt. It runs two queries: the first
        ''' finds the issue dates, and the second pivots TabMtlt quantities into one column per date
        ''' and subtracts them from the prepared quantity. The main query has no date filter of its
        ''' own. Whatever text the caller passes in value is appended after the join's ON clause, so
        ''' the caller's WHERE or ORDER BY text ends up there.
        ''' </summary>
        Public Sub loadDetails(ByVal u As UltraGrid, ByVal StartDate As Windows.Forms.DateTimePicker, ByVal EndDate As Windows.Forms.DateTimePicker, Optional ByVal value As String = "")
            Dim sql As String = ""
            ' Style 120 truncated to 10 characters yields yyyy-MM-dd. These strings become both
            ' the CASE match values and the column names of the pivot below.
            sql &= "select distinct convert(varchar(10),a.StartDate,120) as StartDate" & vbNewLine
            sql &= "from TabMtlt a inner join TabMpt b " & vbNewLine
            ' The range applies to TabMpt's StartDate, so only issue dates of records whose
            ' prepared-material record falls in the range get their own column.
            sql &= "on b.Dnum=a.DnumA where b.StartDate between '" & StartDate.Value.ToString("yyyy-MM-dd") & "' and '" & EndDate.Value.ToString("yyyy-MM-dd") & "'" & vbNewLine
            Dim CT As DataTable = GGL.dataset(sql).Tables(0)
            Dim str As String = ""
            str = ""
            Dim dr As DataRow
            Dim sum1 As String = ""
            ' The Residual expression starts from the prepared quantity, and each loop pass
            ' appends one subtraction.
            sum1 = "cast(a.Number as float)"
            ' For each date D, one pivot column [D-L] is added, summing that day's issued number,
            ' and Residual gains "-isnull([D-L],0)". For example, Number 100 with issues of 30 and
            ' 45 on two dates gives Residual 25. If no dates are found, no pivot columns are added
            ' and Residual equals Number.
            For Each dr In CT.Rows
                str &= "sum( case StartDate when'" & dr.Item("StartDate").ToString & "' then  cast(number as float) else '0'end) [" & dr.Item("StartDate").ToString & "-L]," & vbNewLine
                sum1 += "-isnull([" & dr.Item("StartDate").ToString & "-L],0)" & vbNewLine
            Next

            Dim Selsql As String = ""
            Selsql += "select a.WPX_Name,convert(varchar(10),a.StartDate,120) as StartDate," & vbNewLine
            ' a.WPX_ID is aliased so it does not clash with the WPX_Id coming from b.*.
            ' loadWithMptDetails hides both.
            Selsql += "a.Dnum,a.EngNum,a.WPX_ID as WPX_IDII,a.Number,a.NumY,b.*," & vbNewLine
            Selsql &= sum1 & " as Residual" & vbNewLine
            Selsql += " from  TabMpt a left join (" & vbNewLine
            Selsql += "SELECT " & vbNewLine
            Selsql &= str & vbNewLine
            Selsql += "DnumA,WPX_Id" & vbNewLine
            Selsql += "from TabMtlt " & vbNewLine
            ' Grouping by material and document gives at most one issued row per TabMpt row. The
            ' left join keeps prepared items that have no issues yet, and their pivot columns are
            ' NULL, which Residual treats as 0 via isnull.
            Selsql += "group by WPX_Id,DnumA ) b " & vbNewLine
            Selsql += "on a.Dnum=b.DnumA and a.WPX_ID=b.WPX_Id" & vbNewLine
            Selsql &= value & vbNewLine
            GGL.LoadUGrid(u)
            Dim DT As DataTable = GGL.dataset(Selsql).Tables(0)

            ' The query result is passed to GGL.HasTab together with the caption map. Layout
            ' settings are applied only after the data source is set, because they address the
            ' bound columns by name.
            u.DataSource = GGL.HasTab(DT, Me.hasMptDetails)
            Me.loadWithMptDetails(u)
        End Sub
        ''' <summary>
        ''' Pairs result column names with the Chinese captions shown for the material-preparation
        ''' grid. WPX_IDII and the per-date pivot columns have no entry.
        ''' </summary>
        Private Function hasMptDetails() As Hashtable
            Dim exitems As New Hashtable
            exitems.Add("StartDate", "备料日期")
            exitems.Add("Dnum", "备料单号")
            exitems.Add("WPX_Name", "物料名称")
            exitems.Add("Number", "备料数量")
            exitems.Add("NumY", "备料Y数")
            exitems.Add("DnumA", "备料单号")
            exitems.Add("WPX_Id", "物料编号")
            exitems.Add("EngNum", "工程单号")

            exitems.Add("Residual", "剩余备料")
            Return exitems
        End Function
        ''' <summary>
        ''' Sets fixed widths and hides the join keys (DnumA, WPX_Id, WPX_IDII) that loadDetails'
        ''' query returns. Every name used here must exist in that query's result. Clicking a cell
        ''' selects the whole row.
        ''' </summary>
        Private Sub loadWithMptDetails(ByVal u As UltraGrid)
            Dim b As UltraGridBand = u.DisplayLayout.Bands(0)
            b.Columns("StartDate").Width = 85
            b.Columns("Dnum").Width = 77
            b.Columns("WPX_Name").Width = 118
            b.Columns("Number").Width = 77
            b.Columns("NumY").Width = 77
            b.Columns("EngNum").Width = 77
            b.Columns("DnumA").Hidden = True
            b.Columns("WPX_Id").Hidden = True
            b.Columns("WPX_IDII").Hidden = True
            b.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
            b = Nothing
        End Sub
        
#End Region

        ''' <summary>
        ''' Returns a T-SQL batch as text without running it. If table TabName is missing, the batch
        ''' creates it with the production-record columns, runs sqlValue, and then creates or alters
        ''' the VTabProductionRecords view. If the table already exists, only sqlValue runs. The
        ''' view definition is computed now, from the TabProductionRecords% tables that exist at
        ''' call time.
        ''' </summary>
        Public Function CreateTab(ByVal TabName As String, ByVal sqlValue As String) As String
            Dim str As String = ""
            Dim sql As String = ""
            Dim dt As DataTable
            Dim strSQL As String = ""
            sql = "select name from sysobjects where name=N'VTabProductionRecords' and type ='V'"
            ' An empty result from the sysobjects lookup is taken to mean the view does not exist
            ' yet, so CREATE is used. Otherwise ALTER redefines it.
            If GGL.ExcScalar(sql) = "" Then
                strSQL = "select name from sysobjects where name like 'TabProductionRecords%'"
                str += ""
                str += " create view [VTabProductionRecords] " & vbNewLine
                str += "  as " & vbNewLine
                dt = GGL.dataset(strSQL).Tables(0)
                ' The view is a UNION ALL of the new table and every existing
                ' TabProductionRecords% table. A closing bracket inside the name is doubled so it
                ' stays a valid bracketed identifier.
                Dim strA As String = " select * from [" & If(TabName, "").Replace("]", "]]") & "]" & vbNewLine & " union all" & vbNewLine

                For Each dr In dt.Rows
                    strA += " select * from " & dr(0) & vbNewLine
                    strA &= " union all" & vbNewLine
                Next
                ' Cuts the final 11 characters so the text no longer ends in a dangling union all.
                ' When no matching tables exist, only the new table's select remains.
                strA = strA.Remove(strA.Length - 11, 11)
                str &= strA
            Else
                str = " ALTER  view [VTabProductionRecords]  as  " & vbNewLine
                Dim dr As Object
                Dim strA As String = " select * from [" & If(TabName, "").Replace("]", "]]") & "]" & vbNewLine & " union all" & vbNewLine

                sql = "select name from sysobjects where name like 'TabProductionRecords%'"
                For Each dr In GGL.dataset(sql).Tables(0).Rows
                    strA += " select * from " & dr(0) & vbNewLine
                    strA += " union all " & vbNewLine
                Next
                strA = strA.Remove(strA.Length - 11, 11)
                str &= strA
            End If


            Dim returnval As String = ""
            ' The table name appears here as a string literal, so it is quote-escaped with
            ' SqlText. In the CREATE TABLE line it is a bracketed identifier and escaped
            ' differently.
            returnval &= "if not exists ( select name from sysobjects where name=N'" & SqlText(TabName) & "'and type ='u') " & vbNewLine
            returnval &= "begin " & vbNewLine
            returnval &= "CREATE TABLE [" & If(TabName, "").Replace("]", "]]") & "] (" & vbNewLine
            returnval &= "[ID] [int] IDENTITY (1, 1) NOT NULL ," & vbNewLine
            returnval &= "[Production] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[StartDate] [datetime] NULL ," & vbNewLine
            returnval &= "[EngNum] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[WPX_Name] [varchar] (230) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[DW] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[DD_Number] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[Create_Number] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[All_Number] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[G_X] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[G_Price] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[G_Money] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[B_Price] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[B_Money] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[HitVersionNum] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[H_Price] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[H_Money] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[AllMony] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[BatsNum] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[PF] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[PsnNum] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[P_B] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[KLNum] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[Gauges] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[Num] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[LinkTrue] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[PandNlink] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[AllLink] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[GroupB] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "[Mark] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            ' finishProject defaults to 0. ScreenSum maps 0 to 'false' and 1 or 2 to 'true'.
            returnval &= "[finishProject] [int] NULL   DEFAULT (0)," & vbNewLine
            returnval &= "[CreatePsn] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            ' CreateDate is stored as varchar but defaults to getdate(), so the server fills it on
            ' insert when no value is given.
            returnval &= "[CreateDate] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL  DEFAULT (getdate())," & vbNewLine
            returnval &= "[finishPsn] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbNewLine
            returnval &= "PRIMARY KEY  CLUSTERED " & vbNewLine
            returnval &= "(" & vbNewLine
            returnval &= "[ID]" & vbNewLine
            returnval &= ")  ON [PRIMARY] " & vbNewLine
            returnval &= ") ON [PRIMARY]" & vbNewLine
            returnval &= sqlValue & vbNewLine
            ' CREATE VIEW and ALTER VIEW must be alone in their T-SQL batch, so the view text is
            ' run through exec. Its single quotes are doubled to fit inside exec's string literal.
            returnval &= "exec('" & str.Replace("'", "''") & "')" & vbNewLine
            returnval &= "end " & vbNewLine
            returnval &= "else " & vbNewLine
            returnval &= "begin " & vbNewLine
            ' When the table already exists, only the caller's sqlValue runs and the view is left
            ' unchanged.
            returnval &= sqlValue & vbNewLine
            returnval &= "end " & vbNewLine
            Return returnval
        End Function

#Region "Screen_Sum 丝印工序汇总表"

        ''' <summary>
        ''' Builds the silk-screen (丝印) process summary for one month. Subquery a lists the distinct
        ''' project and product pairs recorded in the date range. Subquery b lists every silk-screen
        ''' record up to the end date with a non-empty KLNum, merged with that month's saved prices
        ''' from TabScreenSum01. The two are joined on EngNum only, so one project row from a can
        ''' repeat once per matching record in b.
        ''' </summary>
        Public Function ScreenSum(ByVal DateMonths As DateTimePicker, ByVal StartDateMonths As String, ByVal EndDateMonths As String) As DataTable
            Dim sql As String = ""
            Dim Months As String = ""
            Months = DateMonths.Value.Month
            ' Month numbers below 10 get a leading zero, so month 3 becomes "03" and Monthly
            ' becomes the year followed by 03. This yyyyMM key must match what SaveScreenSum
            ' writes to TabScreenSum01.
            If Months.Length < 2 Then
                Months = "0" & Months
            End If
            Dim Monthly As String = ""
            Monthly = DateMonths.Value.Year & Months
            
            sql = ""
            sql &= "select a.*,b.[DW],b.[KLNum],b.[All_GX],b.[AllLink]," & vbNewLine
            ' Projects in a with no match in b get finishProject 'false' instead of NULL.
            sql &= "b.[G_Price], b.[G_Money],b.[GroupB],isnull(finishProject,'false') as finishProject " & vbNewLine

            sql &= " from "

            sql &= "(SELECT  distinct " & vbNewLine
            sql &= "a.[EngNum],a.[WPX_Name]FROM [TabProductionRecords] a " & vbNewLine
            sql &= "left join TabScreenSum01 b on a.EngNum=b.EngNum and a.GroupB=b.GroupB AND a.DW=b.DW " & vbNewLine
            sql &= "where Production='丝印' and StartDate between '" & SqlText(StartDateMonths) & "' and '" & SqlText(EndDateMonths) & "'" & vbNewLine
            sql &= ") a" & vbNewLine

            sql &= "left join " & vbNewLine

            sql &= "(" & vbNewLine
            sql &= "SELECT  distinct" & vbNewLine
            sql &= "a.[EngNum],a.[WPX_Name],a.[DW],a.[KLNum],b.[All_GX],b.[AllLink]," & vbNewLine
            ' G_Money is KLNum times the saved G_Price, rounded to 2 decimals. For example, KLNum
            ' 120 at G_Price 0.35 gives 42.00. It is NULL when there is no saved price for the
            ' month, because the left join then supplies NULL.
            sql &= "b.[G_Price], cast(cast(a.KLNum as float) * cast(b.[G_Price]as float)as decimal(38,2))as G_Money ,a.[GroupB],finishProject=case a.[finishProject]" & vbNewLine
            sql &= "when '0' then 'false'" & vbNewLine
            sql &= "when '1' then 'true'" & vbNewLine
            sql &= "when '2' then 'true'" & vbNewLine
            sql &= "else 'false'end " & vbNewLine
            sql &= "FROM [TabProductionRecords]a" & vbNewLine
            ' The Monthly condition sits in the ON clause rather than WHERE, so records without a
            ' saved price for that month still appear, with NULL price columns.
            sql &= "left join TabScreenSum01 b on a.EngNum=b.EngNum and a.GroupB=b.GroupB  and a.DW=b.DW and Monthly='" & Monthly & "' " & vbNewLine

            sql &= "where Production='丝印' "
            sql &= "  and StartDate <='" & SqlText(EndDateMonths) & "'"
            ' b has no lower date bound, so records from before the range can also attach to a
            ' project that appears in the range.
            sql &= "and a.KLNum<>'' ) b on a.EngNum=b.EngNum " & vbNewLine
            Return GGL.dataset(sql).Tables(0)
        End Function

        ''' <summary>
        ''' Writes edited summary rows to TabScreenSum01 for the picker's month. It refuses to save
        ''' once any row of that month is checked out (Checkout='1'). Each changed row is matched on
        ''' EngNum, GroupB, DW and Monthly and becomes an UPDATE or an INSERT. All statements are
        ''' sent as one batch.
        ''' </summary>
        Public Sub SaveScreenSum(ByVal u As UltraGrid, ByVal DateMonths As DateTimePicker, ByVal UserLog As String)
            Dim Dt As DataTable = u.DataSource
            Dim sql As String = ""
            ' With no pending edits there is nothing to write, and no message is shown.
            If Dt.GetChanges Is Nothing Then
                Exit Sub
            End If
            Dim Monthly As String '月
            Dim Monthly1 As String = "" '月
            Monthly1 = DateMonths.Value.Month
            If Monthly1.Length < 2 Then
                Monthly1 = "0" & Monthly1
            End If
            Monthly = DateMonths.Value.Year & Monthly1
            Dim str As String '结算
            str = "select * from TabScreenSum01 where Monthly='" & Monthly & "'and [Checkout]='1'"
            ' A non-Nothing result from the lookup is treated as a settled month, and the save
            ' stops with a message.
            If GGL.ExcScalar(str) IsNot Nothing Then
                MsgBox("此单已经结账", MsgBoxStyle.Information, GGL.Company)
                Exit Sub
            End If
            ' GetChanges returns a copy holding only added or modified rows. The zero defaults
            ' written below therefore go into the SQL but not back into the grid's rows.
            For Each dr As DataRow In Dt.GetChanges.Rows '遍历datatable
                Dim str1 As String '结算
                str1 = ""
                str1 &= "select * from TabScreenSum01 where EngNum='" & SqlText(dr("EngNum").ToString) & "'and GroupB='" & SqlText(dr("GroupB").ToString) & "' AND DW='" & SqlText(dr("DW").ToString) & "' and [Monthly]='" & Monthly & "'" & vbNewLine
                If GGL.ExcScalar(str1) IsNot Nothing Then

                    If Not IsNumeric(dr("KLNum")) Then
                        dr("KLNum") = 0
                    End If
                    If Not IsNumeric(dr("G_Price")) Then
                        dr("G_Price") = 0
                    End If
                    ' The UPDATE sets All_GX, AllLink, G_Price, CreatePsn, Monthly and DW, but not
                    ' KLNum. KLNum is written only when a row is first inserted.
                    sql &= "UPDATE [TabScreenSum01]" & vbNewLine
                    sql &= "SET [All_GX]='" & SqlText(dr("All_GX").ToString) & "',[AllLink]='" & SqlText(dr("AllLink").ToString) & "',[G_Price]='" & SqlText(dr("G_Price").ToString) & "',[CreatePsn]='" & SqlText(UserLog) & "',[Monthly]='" & Monthly & "'," & vbNewLine
                    sql &= "[DW]='" & SqlText(dr("DW").ToString) & "'" & vbNewLine
                    sql &= "WHERE [EngNum]='" & SqlText(dr("EngNum").ToString) & "' and[GroupB]='" & SqlText(dr("GroupB").ToString) & "'and [DW]='" & SqlText(dr("DW").ToString) & "'and [Monthly]='" & Monthly & "';" & vbNewLine
                Else

                    If Not IsNumeric(dr("KLNum")) Then
                        dr("KLNum") = 0
                    End If
                    If Not IsNumeric(dr("G_Price")) Then
                        dr("G_Price") = 0
                    End If
                    sql &= "INSERT INTO [TabScreenSum01]" & vbNewLine
                    sql &= "(" & vbNewLine
                    sql &= "[EngNum],[KLNum],[All_GX],[AllLink], [G_Price],[GroupB],[CreatePsn],[Monthly],[DW]" & vbNewLine
                    sql &= ")" & vbNewLine
                    sql &= "VALUES(" & vbNewLine
                    sql &= "'" & SqlText(dr("EngNum").ToString) & "','" & SqlText(dr("KLNum").ToString) & "','" & SqlText(dr("All_GX").ToString) & "','" & SqlText(dr("AllLink").ToString) & "','" & SqlText(dr("G_Price").ToString) & "','" & SqlText(dr("GroupB").ToString) & "','" & SqlText(UserLog) & "','" & Monthly & "'," & vbNewLine
                    sql &= "'" & SqlText(dr("DW").ToString) & "'" & vbNewLine
                    sql &= ");" & vbNewLine

                End If
            Next
            ' AcceptChanges runs only after a successful batch. A failed save leaves the edits
            ' pending, so saving again resends them.
            If GGL.ExcQSQL(sql) Then
                MsgBox("保存成功", MsgBoxStyle.Information, GGL.Company)
                Dt.AcceptChanges()
            Else
                MsgBox("保存失败", MsgBoxStyle.Information, GGL.Company)
            End If

        End Sub

#End Region

#Region "生产任务分配明细表"
        ''' <summary>
        ''' Loads the task allocation grid for the picker's month. It pivots TabTaskArrangement's
        ''' daily CreateNumber into columns named 1 through the last day of the month, and joins
        ''' them to TabTaskAgt on project, group and month. The inner join drops TabTaskAgt rows
        ''' that have no arrangement rows for that month.
        ''' </summary>
        Public Sub loadTaskAgt(ByVal u As UltraGrid, ByVal DaysMonth As DateTimePicker)
            Dim CD As Integer = DateTime.DaysInMonth(DaysMonth.Value.Year, DaysMonth.Value.Month)
            Dim str As String = ""
            Dim strday As String = ""
            ' Each day i matches the zero-padded PdtDate but is named with the bare number. For
            ' example, day 7 sums rows with PdtDate '07' into column [7]. SaveTask reads these
            ' same bare-number columns back.
            For i As Integer = 1 To CD
                strday = i.ToString
                If strday.Length < 2 Then
                    strday = "0" & strday
                End If
                str &= "sum(case PdtDate when '" & strday & "' then CreateNumber else 0 end)[" & i & "] ," & vbNewLine
            Next
            Dim sql As String = ""
            ' b.* repeats EngNum and GroupB from a, so the result carries them twice. The second
            ' copies are the EngNum1 and GroupB1 columns that loadTaskWidth hides.
            sql &= "SELECT a.Id,a.[Documentary],a.[EngNum],a.[WPX_Name],a.[GroupB],a.[G_X],b.*" & vbNewLine
            sql &= "FROM [TabTaskAgt] a inner join (" & vbNewLine
            sql &= "select" & vbNewLine
            sql &= str & vbNewLine
            sql &= "[EngNum],GroupB,TaskMonth from TabTaskArrangement " & vbNewLine
            sql &= " where TaskMonth='" & DaysMonth.Value.ToString("yyyyMM") & "' group by EngNum,GroupB,TaskMonth" & vbNewLine
            sql &= ") b " & vbNewLine
            sql &= "on a.EngNum=b.EngNum and a.GroupB=b.GroupB and a.TaskMonth=b.TaskMonth" & vbNewLine
            sql &= "where a.TaskMonth='" & DaysMonth.Value.ToString("yyyyMM") & "'" & vbNewLine
            Dim Dt As DataTable = GGL.dataset(sql).Tables(0)
            GGL.LoadUGrid(u)
            u.DataSource = GGL.HasTab(Dt, hasTask)
            ' Cell clicks enter edit mode so the daily quantities and task fields can be typed
            ' directly. SaveTask then collects those edits.
            u.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.Edit
            Me.loadTaskWidth(u)
        End Sub

        ''' <summary>
        ''' Pairs the fixed task columns with Chinese captions. The day columns keep their numeric
        ''' names.
        ''' </summary>
        Private Function hasTask() As Hashtable
            Dim exitems As New Hashtable
            exitems.Add("Documentary", "跟单")
            exitems.Add("EngNum", "工程单")
            exitems.Add("WPX_Name", "品名")
            exitems.Add("GroupB", "组别")
            exitems.Add("G_X", "工序")
            Return exitems
        End Function

        ''' <summary>
        ''' Every column, including the day columns, first gets width 50. The fixed columns are then
        ''' widened, and the join keys and Id are hidden. The hidden names must exist in
        ''' loadTaskAgt's result.
        ''' </summary>
        Private Sub loadTaskWidth(ByVal u As UltraGrid)
            Dim b As UltraGridBand = u.DisplayLayout.Bands(0)
            Dim cols As ColumnEnumerator = b.Columns.GetEnumerator
            Dim col As UltraGridColumn
            While cols.MoveNext
                col = cols.Current
                col.Width = 50
            End While
            b.Columns("Documentary").Width = 50
            b.Columns("EngNum").Width = 66
            b.Columns("WPX_Name").Width = 98
            b.Columns("GroupB").Width = 66
            b.Columns("G_X").Width = 88

            b.Columns("EngNum1").Hidden = True
            b.Columns("GroupB1").Hidden = True
            b.Columns("TaskMonth").Hidden = True
            b.Columns("Id").Hidden = True
            b = Nothing
        End Sub
        ''' <summary>
        ''' Saves the edited task rows for the picker's month. Each changed row gets an upsert into
        ''' TabTaskAgt, followed by one upsert per day of the month into TabTaskArrangement.
        ''' Everything is sent as a single batch, and on success the grid is reloaded from the
        ''' database.
        ''' </summary>
        Public Sub SaveTask(ByVal u As UltraGrid, ByVal DaysMonth As DateTimePicker, ByVal UserLog As String)
            Dim str As String = vbNewLine
            Dim Dt As DataTable = u.DataSource
            If Dt.GetChanges Is Nothing Then
                Exit Sub
            End If
            For Each dr As DataRow In Dt.GetChanges.Rows '遍历datatable
                ' A newly added row has no id yet, so this existence test fails and the INSERT
                ' branch runs. The UPDATE branch is keyed by Id alone.
                str &= "if exists (select * from TabTaskAgt where id='" & SqlText(dr("id").ToString) & "'and TaskMonth='" & DaysMonth.Value.ToString("yyyyMM") & "')" & vbNewLine
                str &= "begin " & vbNewLine
                str &= "UPDATE [TabTaskAgt]" & vbNewLine
                str &= "SET [G_X]='" & SqlText(dr("G_X").ToString.Trim) & "', [Documentary]='" & SqlText(dr("Documentary").ToString.Trim) & "', [GroupB]='" & SqlText(dr("GroupB").ToString.Trim) & "'," & "  [CreatePsn]='" & SqlText(UserLog) & "'" & vbNewLine
                str &= "WHERE [Id]='" & SqlText(dr("Id").ToString.Trim) & "' " & vbNewLine
                str &= " end else begin" & vbNewLine
                str &= "INSERT INTO [TabTaskAgt](" & vbNewLine
                str &= "[EngNum], [WPX_Name], [G_X], [Documentary]," & vbNewLine
                str &= "[GroupB], [TaskMonth], [CreatePsn]" & vbNewLine
                str &= ")" & vbNewLine
                str &= "VALUES( " & vbNewLine
                str &= "'" & SqlText(dr("EngNum").ToString.Trim) & "','" & SqlText(dr("WPX_Name").ToString.Trim) & "','" & SqlText(dr("G_X").ToString.Trim) & "','" & SqlText(dr("Documentary").ToString.Trim) & "'," & vbNewLine
                str &= "'" & SqlText(dr("GroupB").ToString.Trim) & "','" & DaysMonth.Value.ToString("yyyyMM") & "','" & SqlText(UserLog) & "'" & vbNewLine
                str &= ")" & vbNewLine
                str &= "end ;" & vbNewLine
                Dim strday As String = ""

                ' The loop covers every day of the month, so unchanged days are rewritten with
                ' their current cell values too. Day i is read from the grid column named i and
                ' stored as zero-padded PdtDate, so day 5 reads column "5" and writes '05'. This
                ' mirrors the pivot in loadTaskAgt.
                For i As Integer = 1 To DateTime.DaysInMonth(DaysMonth.Value.Year, DaysMonth.Value.Month)
                    strday = ""
                    strday = i
                    If strday.Length < 2 Then
                        strday = "0" & strday
                    End If
                    ' Arrangement rows are keyed by day, project, month and the row's current
                    ' GroupB value.
                    str &= "if exists (select * from TabTaskArrangement where PdtDate='" & strday & "' AND EngNum='" & SqlText(dr("EngNum").ToString.Trim) & "'and TaskMonth='" & DaysMonth.Value.ToString("yyyyMM") & "' and [GroupB]='" & SqlText(dr("GroupB").ToString.Trim) & "')" & vbNewLine
                    str &= "begin " & vbNewLine
                    str &= "UPDATE [TabTaskArrangement]" & vbNewLine
                    str &= "SET [CreateNumber]='" & SqlText(dr("" & (i) & "").ToString.Trim) & "' " & vbNewLine

                    str &= "WHERE  PdtDate='" & strday & "' AND EngNum='" & SqlText(dr("EngNum").ToString.Trim) & "'and TaskMonth='" & DaysMonth.Value.ToString("yyyyMM") & "' and [GroupB]='" & SqlText(dr("GroupB").ToString.Trim) & "'" & vbNewLine
                    str &= "end else begin" & vbNewLine
                    str &= "INSERT INTO [TabTaskArrangement](" & vbNewLine
                    str &= "[EngNum], [GroupB], [PdtDate], [CreateNumber], " & vbNewLine
                    str &= "[TaskMonth], [CreatePsn]" & vbNewLine
                    str &= ")" & vbNewLine
                    str &= "VALUES(" & vbNewLine

                    str &= "'" & SqlText(dr("EngNum").ToString.Trim) & "','" & SqlText(dr("GroupB").ToString.Trim) & "','" & strday & "','" & SqlText(dr("" & (i) & "").ToString.Trim) & "'," & vbNewLine
                    str &= "'" & DaysMonth.Value.ToString("yyyyMM") & "','" & SqlText(UserLog) & "'" & vbNewLine
                    str &= ")" & vbNewLine
                    str &= "end ;" & vbNewLine
                Next
            Next
            If str <> "" Then
                ' Reloading on success rebuilds the grid from the database. New rows then pick up
                ' their generated Id, and the table no longer has pending changes.
                If GGL.ExcQSQL(str) > 0 Then
                    MsgBox("保存成功", MsgBoxStyle.Information, GGL.Company)
                    Me.loadTaskAgt(u, DaysMonth)
                Else
                    MsgBox("保存失败", MsgBoxStyle.Information, GGL.Company)
                End If
            End If

        End Sub

#End Region
    End Class

    Partial Public Class Procurement

    End Class
End Class
