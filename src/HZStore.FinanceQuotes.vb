Imports System.Data
Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid

Partial Public Class HZStore
    Partial Public Class Warehouse
        ''原材料对应的加工单
        Function PDCCRWPXDJ(ByVal PbPD_IDWPX_ID As String, ByVal PbPD_ID As String) As DataTable
            Dim Sql As String = ""
            Sql += " select b.[PDID],a.[CCR_ID], " _
                        & " a.[WPX_ALLName], a.[SH_Number],a.[SH_Price]," _
                        & " cast(a.[SH_Number] as float) * cast(a.[SH_Price] as float) as ALLmoney" _
                        & " ,b.*  from VTabCCRMXWPX a inner join VTabCCRDJ b  " _
                        & " on a.CCR_ID=b.CCR_ID where a.WPX_ID='" & Replace(PbPD_IDWPX_ID, "'", "''") & "'" _
                        & " and b.PDID='" & Replace(PbPD_ID, "'", "''") & "' and SH_Staus='已审核' "
            ' Lists each receipt line of material PbPD_IDWPX_ID whose receipt header has PDID
            ' PbPD_ID and SH_Staus '已审核', oldest CCR_date first. The inner join to VTabCCRDJ keeps
            ' only lines that have a header. The left joins only add names for the item, its type,
            ' the people and Psn_ID, leaving nulls where a lookup row is missing, so they never
            ' drop a line.
            Sql = "select" & vbCrLf
            Sql += "b.CCR_date,b.Psn_ID3," & vbCrLf
            Sql += "c.WPL_Name,a.WPX_ID," & vbCrLf
            Sql += "d.WPX_Name,d.WPX_GG,d.dw," & vbCrLf
            Sql += "a.SH_Price,a.SH_Number," & vbCrLf
            ' Price and quantity are each cast to float, multiplied, then rounded to two places.
            ' For example, price 2.5 and quantity 4 give RMoney 10.00. A value that cannot be cast
            ' to float makes the whole query fail.
            Sql += "cast(cast(a.SH_Price as float) * cast(a.SH_Number as float) as decimal(38,2)) as RMoney," & vbCrLf
            Sql += "b.PoNum,b.Psn_ID,au.AU_jName," & vbCrLf
            Sql += "b.GC_ID,e.LastName,b.CCR_Mark," & vbCrLf
            Sql += "b.SH_Staus,Em.LastName as AU_Name" & vbCrLf
            Sql += "from VTabCCRMXWPX a " & vbCrLf
            Sql += "inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID" & vbCrLf
            Sql += "left join TabWP d on a.WPX_ID=d.wpx_id" & vbCrLf
            Sql += "left join TabWPType c on d.WPL_ID=c.WPL_ID" & vbCrLf
            ' TabEmployees is joined twice. e is keyed by Psn_ID2 and supplies LastName. Em is
            ' keyed by SH_Psn and is renamed AU_Name, so the two LastName columns do not clash.
            Sql += "left join dbo.TabEmployees e on b.Psn_ID2=e.EmployeeID" & vbCrLf
            Sql += "left join dbo.TabEmployees Em on b.SH_Psn=Em.EmployeeID" & vbCrLf
            Sql += "left join dbo.TabAuthors au on b.Psn_ID=au.QY_ID" & vbCrLf
            ' Single quotes in both keys are doubled so each value stays inside its T-SQL string
            ' literal. The status filter uses the header's SH_Staus.
            Sql += " where a.WPX_ID='" & Replace(PbPD_IDWPX_ID, "'", "''") & "' and b.PDID='" & Replace(PbPD_ID, "'", "''") & "' and SH_Staus='已审核'" & vbCrLf
            Sql += " order by b.CCR_date asc "
            ' Only the first table of the returned DataSet is used.
            PDCCRWPXDJ = GGL.dataset(Sql).Tables(0)
        End Function
        Function WPXMatrix(ByVal value As String) As DataTable
            Dim Sql As String = ""
            Sql += "select" & vbCrLf
            Sql += "b.CCR_date,b.Psn_ID3,c.WPL_Name," & vbCrLf
            Sql += "a.WPX_ID,d.WPX_Name,d.WPX_GG," & vbCrLf
            Sql += "d.dw,a.SH_Price,a.SH_Number," & vbCrLf
            Sql += "cast(cast(a.SH_Price as float) * cast(a.SH_Number as float) as decimal(38,2)) as RMoney," & vbCrLf
            Sql += "m.LL_ID,m.LL_Date,n.SH_Number as CSH_Number,n.SH_Price AS CSH_Price," & vbCrLf
            Sql += "cast(cast(n.SH_Price as float) * cast(n.SH_Number as float) as decimal(38,2)) as CMoney," & vbCrLf
            Sql += "mm.DP_Name,Em.LastName,b.Psn_ID,m.GC_ID" & vbCrLf
            Sql += "from VTabCCRMXWPX a " & vbCrLf
            Sql += "inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID" & vbCrLf
            Sql += "left join TabWP d on a.WPX_ID=d.wpx_id" & vbCrLf
            Sql += "left join TabWPType c on d.WPL_ID=c.WPL_ID" & vbCrLf
            Sql += "left join VTabCCCMXWPX n on a.WPX_ID=n.WPX_ID" & vbCrLf
            Sql += "left join VTabCCCDJ M on n.CCC_ID=M.CCC_ID" & vbCrLf
            Sql += "left join TabDepatement mm on m.DP_ID=mm.DP_ID" & vbCrLf
            Sql += "left join TabEmployees Em on m.psn_id3=Em.EmployeeID" & vbCrLf

            ' Pairs each receipt line (a, b) with the issue lines (j) of the same material under
            ' the same GC_ID. A receipt line with several matching issue lines appears once per
            ' issue line. One with none keeps its receipt columns and gets nulls for all j
            ' columns.
            Sql = "select " & vbCrLf
            Sql += "b.CCR_date,b.Psn_ID3," & vbCrLf
            Sql += "c.WPL_Name,a.WPX_ID," & vbCrLf
            Sql += "d.WPX_Name,d.WPX_GG,d.dw," & vbCrLf
            Sql += "a.SH_Price,a.SH_Number," & vbCrLf
            Sql += "cast(cast(a.SH_Price as float) * cast(a.SH_Number as float) as decimal(38,2)) as RMoney," & vbCrLf
            ' These j values come from the issue side. Issue amounts sit next to the receipt
            ' amounts of the same line.
            Sql += "j.SH_Price,j.SH_Number,j.AllHMoney," & vbCrLf
            Sql += "b.Psn_ID,au.AU_jName," & vbCrLf
            Sql += "j.DP_Name,j.LastName,j.CCC_Number," & vbCrLf
            Sql += "j.CCC_Price,j.GC_ID,j.LL_Id,j.LL_Date,b.PoNum," & vbCrLf
            Sql += "j.SH_Staus" & vbCrLf
            Sql += "from VTabCCRMXWPX a " & vbCrLf
            Sql += "inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID" & vbCrLf
            Sql += "left join TabWP d on a.WPX_ID=d.wpx_id" & vbCrLf
            Sql += "left join TabWPType c on d.WPL_ID=c.WPL_ID" & vbCrLf
            Sql += "left join dbo.TabEmployees e on b.Psn_ID2=e.EmployeeID" & vbCrLf
            Sql += "left join dbo.TabEmployees Em on b.SH_Psn=Em.EmployeeID" & vbCrLf
            Sql += "left join dbo.TabAuthors au on b.Psn_ID=au.QY_ID" & vbCrLf
            Sql += "left join " & vbCrLf
            Sql += "(" & vbCrLf
            Sql += "SELECT" & vbCrLf
            Sql += "b.LL_Date,b.LL_ID,a.WPX_ID," & vbCrLf
            Sql += "d.WPX_Name,d.WPX_GG,d.dw," & vbCrLf
            Sql += "a.SH_Number ,a.SH_Price," & vbCrLf
            ' AllHMoney multiplies issued quantity (float) by issue price (money). For example, 3
            ' × 1.50 gives 4.50 per issue line.
            Sql += "cast(SH_Number as float) * cast(SH_Price as money) as AllHMoney, " & vbCrLf
            Sql += "e.DP_Name,Em.LastName,b.GC_ID," & vbCrLf
            Sql += "b.CC_Mark,b.SH_Staus,a.CCC_Number," & vbCrLf
            Sql += "a.CCC_Price" & vbCrLf
            Sql += "FROM [VTabCCCMXWPX] a inner join VTabCCCDJ b on a.CCc_ID=b.ccc_id " & vbCrLf
            Sql += "left join TabWP d on a.WPX_ID=d.wpx_id" & vbCrLf
            Sql += "left join TabWPType c on d.WPL_ID=c.WPL_ID" & vbCrLf
            Sql += "left join TabDepatement e on b.DP_ID=e.DP_ID" & vbCrLf
            Sql += "left join TabEmployees Em on b.psn_id2=Em.EmployeeID " & vbCrLf
            ' Both keys must match. An issue under another GC_ID is never paired, even for the
            ' same material.
            Sql += " ) j on a.WPX_ID=j.WPX_Id and b.GC_ID=j.GC_ID" & vbCrLf
            Sql += vbCrLf
            Sql += vbCrLf
            Sql += vbCrLf
            Sql += vbCrLf
            Sql += vbCrLf
            Sql += vbCrLf
            Sql += vbCrLf
            Sql += vbCrLf
            ' value is appended unchanged after the joins. It must be empty or a complete
            ' where/order by clause written against the aliases a, b, c, d, e, Em, au and j.
            Sql += value
            WPXMatrix = GGL.dataset(Sql).Tables(0)
        End Function
        Function toalarm(ByVal value As String) As DataTable
            Dim Sql As String = "" & vbCrLf

            ' fullName strips every space inside the item name, spec, WPX_YS and WPX_TM, then
            ' joins them with two spaces after the name and one space between the others. Null
            ' parts become empty. For example, name 'Blue Cap' and spec '5 cm' give 'BlueCap  5cm
            ' '.
            Sql += "select a.wpx_id,replace(isnull(a.wpx_name,''),' ','') +'  '+replace(isnull(a.WPX_GG,''),' ','') +' '+ replace(isnull(a.WPX_YS,''),' ','') +' '+replace(isnull(a.WPX_TM,''),' ','') as fullName ,a.dw,isnull(b.CCR_Number,'0') as CCR_Number ," & vbCrLf
            Sql += " isnull(b.CCC_Number,'0') as CCC_Number," & vbCrLf
            Sql += "isnull(b.CCCun_Number,'0') as CCCun_Number,a.UpNumber,a.DownNumber" & vbCrLf
            ' The left join keeps every item in TabWP. Items that never moved get '0' through
            ' isnull, and UpNumber and DownNumber are returned next to the balance for comparison
            ' by the caller.
            Sql += " from TabWP a left join  " & vbCrLf
            ' Totals per item come from one grouped union. Receipt lines carry their SH_Number as
            ' received with 0 issued, and issue lines carry 0 received with their SH_Number as
            ' issued. For example, 100 received and 30 issued give CCR_Number 100, CCC_Number 30
            ' and CCCun_Number 70. No review status is checked here, so unreviewed documents count
            ' too.
            Sql += " (select wpx_id,sum(SH_Number)as CCR_Number,sum(CCC_Number)  " & vbCrLf
            Sql += "  as CCC_Number,sum(SH_Number-CCC_Number) as CCCun_Number from " & vbCrLf
            Sql += " (select wpx_id,SH_Number,CCC_Number=0 from VTabCCRMXWPX   union all  " & vbCrLf
            Sql += " select wpx_id,CCR_Number=0,SH_Number FROM VTabCCCMXWPX )a  " & vbCrLf
            Sql += " group by wpx_id ) b  on a.wpx_id=b.wpx_id  " & vbCrLf
            ' value is appended as is. It must be empty or a where/order by clause on aliases a
            ' and b.
            Sql += value
            Return GGL.dataset(Sql).Tables(0)
        End Function
    End Class
    Public Class DailyAgt
        '获取日常代货数据
        Sub LoadDailyAgt(ByVal u As UltraGrid, ByVal StartDate As String, ByVal EndDate As String)
            ' Loads planned production rows whose combined TaskMonth+PdtDate falls between
            ' StartDate and EndDate, binds them to u with headings, then sets column widths.
            Dim str As String = ""
            str += "SELECT  " & vbCrLf
            str += "b.Documentary,a.[EngNum],b.WPX_Name, b.[GroupB]," & vbCrLf
            ' ActualNum is an empty text column kept only so the grid shows it. PdtDate is
            ' TaskMonth and PdtDate joined as text, so it sorts and filters as a string.
            str += "b.G_X,a.[CreateNumber],''as ActualNum,a.[TaskMonth]+a.[PdtDate] as PdtDate FROM" & vbCrLf
            str += "[TabTaskArrangement] a inner join TabTaskAgt b " & vbCrLf
            ' Task rows match agent rows on all three of EngNum, GroupB and TaskMonth. A task
            ' without its agent row is left out.
            str += "on a.EngNum=b.EngNum and a.GroupB=b.GroupB and a.TaskMonth=b.TaskMonth" & vbCrLf
            ' between compares the concatenated text, not dates, so StartDate and EndDate must use
            ' the same format as TaskMonth+PdtDate.
            str += "where a.[TaskMonth]+a.[PdtDate] between '" & Replace(StartDate, "'", "''") & "' and '" & Replace(EndDate, "'", "''") & "'" & vbCrLf
            ' Rows with an empty or '0' planned quantity are skipped.
            str += " and a.CreateNumber<>'' and a.CreateNumber<>'0'" & vbCrLf
            str += "order by a.TaskMonth,a.PdtDate asc" & vbCrLf
            Dim DTab As DataTable = GGL.dataset(str).Tables(0)
            ' The grid is prepared before its DataSource is set.
            GGL.LoadUGrid(u)
            ' The data table is handed to GGL.HasTab together with the field-to-heading map built
            ' by hasDailyAgt.
            u.DataSource = GGL.HasTab(DTab, hasDailyAgt)
            ' This calls the private one-argument overload. It runs after binding because it looks
            ' up the bound columns by key.
            LoadDailyAgt(u)
        End Sub

        Private Function hasDailyAgt() As Hashtable
            ' Keys are the query's field names and values are the Chinese headings. Hashtable.Add
            ' throws on a repeated key, so each field may appear once.
            Dim has As New Hashtable
            has.Add("Documentary", "跟单")
            has.Add("EngNum", "工程单")
            has.Add("WPX_Name", "品名")
            has.Add("GroupB", "组别")
            has.Add("G_X", "工序")
            has.Add("CreateNumber", "安排生产数量")
            has.Add("ActualNum", "实际生产数量")
            has.Add("PdtDate", "生产日期")
            Return has
        End Function

        ''' <summary>
        ''' Widths are keyed by the query's field names. A field renamed or removed in the SQL must
        ''' also change here, or the column lookup fails.
        ''' </summary>
        Private Sub LoadDailyAgt(ByVal u As UltraGrid)
            With u.DisplayLayout.Bands(0)
                .Columns("Documentary").Width = 66
                .Columns("EngNum").Width = 66
                .Columns("WPX_Name").Width = 118
                .Columns("GroupB").Width = 66
                .Columns("G_X").Width = 100
                .Columns("CreateNumber").Width = 88
                .Columns("ActualNum").Width = 88
                .Columns("PdtDate").Width = 85
            End With
        End Sub
    End Class

    Partial Public Class Finance
        Public Function DptQuote(ByVal AddEngNum As String) As DataTable
            Dim Sql As String = ""
            Sql += "select b.EngNum,b.WPX_Name,a.DP_Name,b.DD_Number," & vbCrLf
            Sql += "c.B_Price,c.B_Money,c.Mark " & vbCrLf
            Sql += "from TabProductiondp a left join TabEngNum b" & vbCrLf
            Sql += "left join TabDptQuote c on b.EngNum=c.EngNum" & vbCrLf
            Sql += "on a.DP_Name=c.Dpt where b.EngNum='" & Replace(AddEngNum, "'", "''") & "'" & vbCrLf
            Sql = "select a.EngNum,a.WPX_Name,b.DP_Name," & vbCrLf
            Sql += "a.DD_Number,b.B_Price,cast(b.B_Money as decimal(38,2))as B_Money,b.Mark " & vbCrLf
            Sql += "from TabEngNum a inner join(" & vbCrLf
            Sql += "select b.EngNum,b.WPX_Name,a.DP_Name,b.DD_Number," & vbCrLf
            Sql += "b.B_Price,b.B_Money,b.Mark " & vbCrLf
            Sql += "from TabProductiondp a " & vbCrLf
            Sql += "left join (" & vbCrLf
            Sql += "select a.EngNum,a.WPX_Name,b.Dpt,b.DD_Number," & vbCrLf
            Sql += "b.B_Price,b.[DD_Number]*b.[B_Price]as B_Money,b.Mark " & vbCrLf
            Sql += "from TabEngNum a left join " & vbCrLf
            Sql += "TabDptQuote b on a.EngNum=b.EngNum" & vbCrLf
            Sql += "where a.EngNum='" & Replace(AddEngNum, "'", "''") & "'" & vbCrLf
            Sql += ") b on a.DP_Name=b.Dpt ) b on a.EngNum='" & Replace(AddEngNum, "'", "''") & "'" & vbCrLf
            ' Builds one row per department listed in TabQuotationSubject, with DD_Number
            ' multiplied by that department's price for the order's product. For example, 120 ×
            ' 0.35 gives B_Money 42.00. A department with no price row gets null B_Price and
            ' B_Money.
            Sql = "select a.*,b.B_Price,cast(a.DD_Number* b.B_Price as decimal(38,2)) as B_Money,b.Mark from (" & vbCrLf
            Sql += "select b.EngNum,b.WPX_Name,b.DD_Number,a.Dp_Name from TabQuotationSubject a" & vbCrLf
            ' The left join to TabEngNum matches only on the literal order number, so every
            ' subject row gets the same order row. If the order does not exist, the subject rows
            ' still appear with null order fields.
            Sql += "left join TabEngNum b on b.EngNum='" & Replace(AddEngNum, "'", "''") & "')a left join TabItemsPrice b" & vbCrLf
            ' Prices come from TabItemsPrice by product name and department, not by order. Two
            ' orders of the same product therefore share one price.
            Sql += "on a.WPX_Name=b.WPX_Name and a.DP_Name=b.Dpt" & vbCrLf
            DptQuote = GGL.dataset(Sql).Tables(0)
        End Function


        ''' <summary>
        ''' The DELETE of a quote row deleted in the grid, by the order and department the row had; its
        ''' two values are added to Parms.
        ''' </summary>
        Private Function DeleteQuote(ByVal Table As String, ByVal row As DataRow, ByVal Parms As List(Of SqlParameter)) As String
            ' k is read once before both adds, so each deleted row gets a distinct pair. The first
            ' call uses @EngNum0 and @Dpt0, and the next call sees Count 2 and uses @EngNum2 and
            ' @Dpt2.
            Dim k As Integer = Parms.Count
            ' Deleted rows only expose their Original version. Reading the current value of a
            ' deleted DataRow throws.
            Parms.Add(New SqlParameter("@EngNum" & k, row("EngNum", DataRowVersion.Original).ToString))
            Parms.Add(New SqlParameter("@Dpt" & k, row("DP_Name", DataRowVersion.Original).ToString))
            Return "DELETE FROM [" & Table & "] WHERE [EngNum]=@EngNum" & k & " and [Dpt]=@Dpt" & k & ";" & vbCrLf
        End Function

        Sub SaveQuote(ByVal DTab As DataTable, ByVal AddEngNum As String, _
                               ByVal UserLog As String)
            ' Turns each pending row of DTab into SQL, runs the whole text as one batch, and
            ' accepts the changes only when the batch reports rows affected.
            Try
                If DTab Is Nothing Then
                    Exit Sub
                End If
                ' Nothing is sent when the table has no added, modified or deleted rows.
                If DTab.GetChanges Is Nothing Then
                    Exit Sub
                End If

                Dim Sql As String = ""
                ' Only the DELETE statements use parameters. Every other value is written into the
                ' text with its quotes doubled.
                Dim Parms As New List(Of SqlParameter)
                ' GetChanges yields Added, Modified and Deleted rows. Added and Modified rows take
                ' the same upsert path below.
                For Each row As DataRow In DTab.GetChanges.Rows
                    ' A deleted row takes the order's quote for that department away.
                    If row.RowState = DataRowState.Deleted Then
                        Sql += DeleteQuote("TabDptQuote", row, Parms)
                        Continue For
                    End If
                    ' The existence test for TabDptQuote runs immediately, one query per row,
                    ' before the batch is sent. It uses AddEngNum and the row's DP_Name.
                    Dim CodTab As String = "SELECT [EngNum],[WPX_Name],[Dpt] FROM [TabDptQuote]" & vbCrLf & _
                             "where [EngNum]='" & Replace(AddEngNum, "'", "''") & "'and [Dpt]='" & row("DP_Name").ToString.Replace("'", "''") & "'" & vbCrLf
                    If GGL.ExcScalar(CodTab) <> Nothing Then
                        '修改记录
                        Sql += "UPDATE [TabDptQuote]" & vbCrLf
                        ' DD_Number, B_Price and Mark are written as quoted strings, and the
                        ' database converts them to the column types.
                        Sql += "SET [DD_Number]='" & row("DD_Number").ToString.Replace("'", "''") & "'," & _
                                "[B_Price]='" & row("B_Price").ToString.Replace("'", "''") & "'," & _
                                " [Mark]='" & row("Mark").ToString.Replace("'", "''") & "'" & vbCrLf
                        Sql += "WHERE [EngNum]='" & row("EngNum").ToString.Replace("'", "''") & "' and [Dpt]='" & row("DP_Name").ToString.Replace("'", "''") & "';" & vbCrLf
                    Else
                        '新增记录
                        Sql += "INSERT INTO [TabDptQuote]" & vbCrLf
                        Sql += "(" & vbCrLf
                        Sql += "[EngNum]," & _
                                " [WPX_Name]," & _
                                " [Dpt]," & _
                                "[DD_Number]," & vbCrLf
                        Sql += "[B_Price]," & _
                                "[Mark]," & _
                                " [CreatePsn]" & vbCrLf
                        Sql += ")" & vbCrLf
                        Sql += "VALUES(" & vbCrLf
                        Sql += "'" & row("EngNum").ToString.Replace("'", "''") & "','" & row("WPX_Name").ToString.Replace("'", "''") & "','" & row("DP_Name").ToString.Replace("'", "''") & "','" & row("DD_Number").ToString.Replace("'", "''") & "'," & vbCrLf
                        Sql += "'" & row("B_Price").ToString.Replace("'", "''") & "','" & row("Mark").ToString.Replace("'", "''") & "','" & Replace(UserLog, "'", "''") & "'" & vbCrLf
                        Sql += ");" & vbCrLf
                    End If

                    '更新工序单价表
                    Sql += "if exists (SELECT * FROM [TabItemsPrice] where WPX_Name='" & row("WPX_Name").ToString.Trim.Replace("'", "''") & "' and Dpt='" & row("DP_Name").ToString.Trim.Replace("'", "''") & "') " & vbCrLf
                    Sql += "begin " & vbCrLf
                    ' Each saved row also upserts the product's price per department in
                    ' TabItemsPrice, keyed by the trimmed WPX_Name and DP_Name. DptQuote,
                    ' DptQuoteII and PriceDetails read this table. This existence test runs inside
                    ' the batch on the server.
                    Sql += "UPDATE [TabItemsPrice]" & vbCrLf
                    ' B_Money is stored as the grid row's own value and is not recomputed here.
                    Sql += "SET [B_Price]='" & row("B_Price").ToString.Trim.Replace("'", "''") & "'," & _
                            "[B_Money]='" & row("B_Money").ToString.Trim.Replace("'", "''") & "'," & _
                            " [Mark]='" & row("Mark").ToString.Trim.Replace("'", "''") & "'," & _
                               "[CreatePsn]='" & Replace(UserLog, "'", "''") & "'" & vbCrLf
                    Sql += "WHERE [WPX_Name]='" & row("WPX_Name").ToString.Trim.Replace("'", "''") & "' and [Dpt]='" & row("DP_Name").ToString.Trim.Replace("'", "''") & "'" & vbCrLf
                    Sql += "end else " & vbCrLf
                    Sql += "begin " & vbCrLf
                    '新增记录
                    Sql += "INSERT INTO [TabItemsPrice](" & vbCrLf
                    Sql += "[WPX_Name]," & _
                            " [Dpt]," & _
                            " [B_Price]," & vbCrLf
                    Sql += "[B_Money]," & _
                            " [Mark]," & _
                            " [CreatePsn]" & vbCrLf
                    Sql += ")" & vbCrLf
                    Sql += "VALUES(" & vbCrLf
                    Sql += "'" & row("WPX_Name").ToString.Trim.Replace("'", "''") & "','" & row("DP_Name").ToString.Trim.Replace("'", "''") & "','" & row("B_Price").ToString.Trim.Replace("'", "''") & "'," & vbCrLf
                    Sql += "'" & row("B_Money").ToString.Trim.Replace("'", "''") & "','" & row("Mark").ToString.Trim.Replace("'", "''") & "','" & Replace(UserLog, "'", "''") & "'" & vbCrLf
                    Sql += ") end ;" & vbCrLf

                Next

                ' A nonzero result counts as success. AcceptChanges then clears the pending
                ' states, so the next save sends only newer edits. On zero the changes stay
                ' pending and a retry sends them again.
                If GGL.ExcQSQL(Sql, Parms.ToArray) <> 0 Then
                    MsgBox("保存成功", vbInformation, GGL.Company)
                    DTab.AcceptChanges()
                Else
                    MsgBox("保存失败", vbInformation, GGL.Company)
                End If

            Catch ex As Exception
                ' Any exception, while building or running the batch, is shown in full, and the
                ' changes stay pending.
                MsgBox(ex.ToString, vbInformation, GGL.Company)
            End Try
        End Sub

        Function DptQuoteG(ByVal AddEngNum As String) As DataTable
            Dim Sql As String = ""
            Sql = "select a.EngNum,a.WPX_Name,b.DP_Name," & vbCrLf
            Sql += "a.DD_Number,b.B_Price,b.B_Money,b.Mark " & vbCrLf
            Sql += "from TabEngNum a inner join(" & vbCrLf
            Sql += "select b.EngNum,b.WPX_Name,a.DP_Name,b.DD_Number," & vbCrLf
            Sql += "b.B_Price,b.B_Money,b.Mark " & vbCrLf
            Sql += "from TabProductiondp a " & vbCrLf
            Sql += "left join (" & vbCrLf
            Sql += "select a.EngNum,a.WPX_Name,b.Dpt,b.DD_Number," & vbCrLf
            Sql += "b.B_Price,b.[DD_Number]*b.[B_Price]as B_Money,b.Mark " & vbCrLf
            Sql += "from TabEngNum a left join " & vbCrLf
            Sql += "TabDptQuote b on a.EngNum=b.EngNum" & vbCrLf
            Sql += "where a.EngNum='" & Replace(AddEngNum, "'", "''") & "'" & vbCrLf
            Sql += ") b on a.DP_Name=b.Dpt ) b on a.EngNum='" & Replace(AddEngNum, "'", "''") & "'" & vbCrLf
            ' Yields one row per department in TabProductiondp for the given order, with the
            ' worker quote's B_Price and Mark from TabDptQuoteWorkers where one exists and nulls
            ' otherwise.
            Sql = "select a.EngNum,a.WPX_Name,b.DP_Name," & vbCrLf
            Sql += "b.B_Price,b.Mark " & vbCrLf
            Sql += "from TabEngNum a inner join(" & vbCrLf
            Sql += "select b.EngNum,b.WPX_Name,a.DP_Name," & vbCrLf
            Sql += "b.B_Price,b.Mark " & vbCrLf
            Sql += "from TabProductiondp a " & vbCrLf
            Sql += "left join (" & vbCrLf
            Sql += "select a.EngNum,a.WPX_Name,b.Dpt," & vbCrLf
            Sql += "b.B_Price,b.Mark " & vbCrLf
            Sql += "from TabEngNum a left join " & vbCrLf
            ' Worker quotes live in their own table. The order-level quotes in TabDptQuote are not
            ' read here.
            Sql += "TabDptQuoteWorkers b on a.EngNum=b.EngNum" & vbCrLf
            Sql += "where a.EngNum='" & Replace(AddEngNum, "'", "''") & "'" & vbCrLf
            ' The outer inner join matches on the literal order number. An unknown order returns
            ' no rows, and each TabEngNum row with that number repeats the department list.
            Sql += ") b on a.DP_Name=b.Dpt ) b on a.EngNum='" & Replace(AddEngNum, "'", "''") & "'" & vbCrLf
            Sql += vbCrLf
            Sql += vbCrLf
            Sql += vbCrLf
            Sql += vbCrLf
            Sql += vbCrLf

            ' Only the first result table is returned.
            DptQuoteG = GGL.dataset(Sql).Tables(0)
        End Function

        Sub SaveQuoteG(ByVal DTab As DataTable, ByVal AddEngNum As String, _
                               ByVal UserLog As String)
            ' Same change-to-SQL flow as SaveQuote, against TabDptQuoteWorkers, without DD_Number
            ' and without touching TabItemsPrice.
            Try
                If DTab Is Nothing Then
                    Exit Sub
                End If
                If DTab.GetChanges Is Nothing Then
                    Exit Sub
                End If

                Dim Sql As String = ""
                Dim Parms As New List(Of SqlParameter)
                For Each row As DataRow In DTab.GetChanges.Rows
                    ' A deleted row takes the order's quote for that department away.
                    If row.RowState = DataRowState.Deleted Then
                        Sql += DeleteQuote("TabDptQuoteWorkers", row, Parms)
                        Continue For
                    End If
                    ' Here the update-or-insert choice is made on the server inside the batch,
                    ' keyed by AddEngNum and the row's DP_Name.
                    Sql += "if exists(SELECT [EngNum],[WPX_Name],[Dpt] FROM " & vbCrLf
                    Sql += "[TabDptQuoteWorkers] where [EngNum]='" & Replace(AddEngNum, "'", "''") & "'and [Dpt]='" & row("DP_Name").ToString.Replace("'", "''") & "') " & vbCrLf
                    Sql += "begin " & vbCrLf
                    '修改记录
                    Sql += "UPDATE [TabDptQuoteWorkers]" & vbCrLf
                    ' Only price and note change on update. EngNum, WPX_Name and CreatePsn keep
                    ' their first values.
                    Sql += "SET [B_Price]='" & row("B_Price").ToString.Replace("'", "''") & "'," & _
                          " [Mark]='" & row("Mark").ToString.Replace("'", "''") & "'" & vbCrLf
                    Sql += "WHERE [EngNum]='" & row("EngNum").ToString.Replace("'", "''") & "' and [Dpt]='" & row("DP_Name").ToString.Replace("'", "''") & "'" & vbCrLf
                    Sql += "end else begin " & vbCrLf
                    '新增记录
                    Sql += "INSERT INTO [TabDptQuoteWorkers]" & vbCrLf
                    Sql += "(" & vbCrLf
                    Sql += "[EngNum]," & _
                            " [WPX_Name]," & _
                            " [Dpt]," & vbCrLf
                    Sql += "[B_Price]," & _
                            "[Mark]," & _
                            " [CreatePsn]" & vbCrLf
                    Sql += ")" & vbCrLf
                    Sql += "VALUES(" & vbCrLf
                    Sql += "'" & row("EngNum").ToString.Replace("'", "''") & "','" & row("WPX_Name").ToString.Replace("'", "''") & "','" & row("DP_Name").ToString.Replace("'", "''") & "'," & vbCrLf
                    Sql += "'" & row("B_Price").ToString.Replace("'", "''") & "','" & row("Mark").ToString.Replace("'", "''") & "','" & Replace(UserLog, "'", "''") & "'" & vbCrLf
                    Sql += ");" & vbCrLf
                    Sql += "end ;" & vbCrLf
                Next

                ' Same outcome handling as SaveQuote: nonzero accepts the changes, and zero or an
                ' exception leaves them pending.
                If GGL.ExcQSQL(Sql, Parms.ToArray) <> 0 Then
                    MsgBox("保存成功", vbInformation, GGL.Company)
                    DTab.AcceptChanges()
                Else
                    MsgBox("保存失败", vbInformation, GGL.Company)
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, vbInformation, GGL.Company)
            End Try
        End Sub

        Function PriceDetails(ByVal value As String) As DataTable
            Dim Sql As String = "" & vbCrLf
            Sql += "select convert(varchar(10),a.StartDate,120) as StartDate," & vbCrLf
            Sql += "a.EngNum,a.WPX_Name,b.Dpt,a.DD_Number," & vbCrLf
            Sql += "b.B_Price," & vbCrLf
            Sql += "cast(b.B_Money as decimal(38,2))as B_Money from TabEngNum a " & vbCrLf
            Sql += "left join TabDptQuote b on a.EngNum=b.EngNum" & vbCrLf
            Sql += value & vbCrLf
            Sql += " order by a.StartDate,a.EngNum" & vbCrLf

            ' Lists orders with each department price of their product, dates cut to yyyy-mm-dd by
            ' style 120, and B_Money = DD_Number × B_Price rounded to two places.
            Sql = "select convert(varchar(10),a.StartDate,120) as StartDate," & vbCrLf
            Sql += "a.EngNum,a.WPX_Name,b.Dpt,a.DD_Number,b.B_Price," & vbCrLf
            Sql += "cast(a.DD_Number* b.B_Price as decimal(38,2)) as B_Money," & vbCrLf
            Sql += "b.Mark from  TabEngNum a left join TabItemsPrice b " & vbCrLf
            ' The join is by product name only. An order repeats once per department priced for
            ' its product, and an unpriced product gives one row with null price fields.
            Sql += "on a.WPX_Name=b.WPX_Name" & vbCrLf
            ' value comes before the order by, so it must be empty or a where clause on aliases a
            ' and b.
            Sql += value & vbCrLf
            ' CreateDate breaks ties between orders that share a StartDate.
            Sql += " order by a.StartDate,a.CreateDate,a.EngNum" & vbCrLf
            Return GGL.dataset(Sql).Tables(0)
        End Function

        Function DptQuoteII(ByVal EngNum As String) As DataTable
            Dim Sql As String = ""
            Sql += "select b.EngNum,b.WPX_Name,a.DP_Name,b.DD_Number," & vbCrLf
            Sql += "c.B_Price,c.B_Money,c.Mark " & vbCrLf
            Sql += "from TabProductiondp a left join TabEngNum b" & vbCrLf
            Sql += "left join TabDptQuote c on b.EngNum=c.EngNum" & vbCrLf
            Sql += "on a.DP_Name=c.Dpt where b.EngNum='" & Replace(EngNum, "'", "''") & "'" & vbCrLf
            Sql = "select a.EngNum,a.WPX_Name,b.DP_Name," & vbCrLf
            Sql += "a.DD_Number,b.B_Price,cast(b.B_Money as decimal(38,2))as B_Money,b.Mark " & vbCrLf
            Sql += "from TabEngNum a inner join(" & vbCrLf
            Sql += "select b.EngNum,b.WPX_Name,a.DP_Name,b.DD_Number," & vbCrLf
            Sql += "b.B_Price,b.B_Money,b.Mark " & vbCrLf
            Sql += "from TabProductiondp a " & vbCrLf
            Sql += "left join (" & vbCrLf
            Sql += "select a.EngNum,a.WPX_Name,b.Dpt,b.DD_Number," & vbCrLf
            Sql += "b.B_Price,b.[DD_Number]*b.[B_Price]as B_Money,b.Mark " & vbCrLf
            Sql += "from TabEngNum a left join " & vbCrLf
            Sql += "TabDptQuote b on a.EngNum=b.EngNum" & vbCrLf
            Sql += "where a.EngNum='" & Replace(EngNum, "'", "''") & "'" & vbCrLf
            Sql += ") b on a.DP_Name=b.Dpt ) b on a.EngNum='" & Replace(EngNum, "'", "''") & "'" & vbCrLf
            ' Same result as DptQuote: one row per TabQuotationSubject department for order
            ' EngNum, priced from TabItemsPrice by product name and department.
            Sql = "select a.*,b.B_Price,cast(a.DD_Number* b.B_Price as decimal(38,2)) as B_Money,b.Mark from (" & vbCrLf
            Sql += "select b.EngNum,b.WPX_Name,b.DD_Number,a.Dp_Name from TabQuotationSubject a" & vbCrLf
            Sql += "left join TabEngNum b on b.EngNum='" & Replace(EngNum, "'", "''") & "')a left join TabItemsPrice b" & vbCrLf
            Sql += "on a.WPX_Name=b.WPX_Name and a.DP_Name=b.Dpt" & vbCrLf
            DptQuoteII = GGL.dataset(Sql).Tables(0)
        End Function

    End Class
End Class
