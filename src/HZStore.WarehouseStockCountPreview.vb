' Builds SQL Server queries for a warehouse stock count and for a per-order material cost
' statistic, runs them through GGL.dataset, and binds the results to Infragistics UltraGrid
' controls. LoadPd works out a total for each item: the stock left by the newest stocktake, plus
' audited inbound lines, minus audited outbound lines, counting only lines not yet tied to a
' stocktake. This gives the new balance. NotPbPD_IDRWPX, NotPbPD_IDWPX and PDCCCWPXDJ list the
' single document lines for one item under similar conditions. loadMaterielStatII turns each
' quotation subject row into a pair of pivot columns, keeps only orders in the month of a picker's
' date, then sets grid captions and widths. Text values are spliced into SQL with each ' doubled,
' and bracketed names have ] doubled.
Imports Microsoft.VisualBasic
Imports System.Data
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports System.Windows.Forms
Partial Public Class HZStore
    '--------仓库类-------------
    Partial Public Class Warehouse

#Region "仓库"

#Region "库存盘点"
        ''' <summary>
        ''' Returns one row per item id with its opening balance, inbound and outbound totals and
        ''' closing balance. Each row is stamped with pdID, a fresh PDMX_ID and the year key. The
        ''' same table is returned and bound to u as its data source, with the two count columns
        ''' shown as buttons.
        ''' </summary>
        Function LoadPd(ByVal sql As String, ByVal pdID As String, ByVal Tab As System.Data.DataTable, ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid) As System.Data.DataTable
            ' Holds the current year as text. It is passed to CreateCCRMXWPXPd before the query is
            ' built, and it is written as a literal fDateKey column on every row.
            Dim fDateKey As String
            fDateKey = Now.Year
            CreateCCRMXWPXPd(fDateKey)
            sql = sql & "  select replace(isnull(dd.wpx_name,''),' ','')+' '+replace(isnull(dd.WPX_GG,''),' ','')+' '+ replace(isnull(dd.WPX_YS,''),' ','') +' '+replace(isnull(dd.WPX_TM,''),' ','') " & vbCrLf
            sql = sql & "   as fullName,cast(pd_LastNumber as float) + cast(CCR_Number as float) - cast(CCC_Number as float) as PD_ThisNumber ,cast(Pd_LastMoney as money) +cast(CCR_Money as money)-cast(CCC_Money as money) as PD_ThisMoney ," & vbCrLf
            sql = sql & "  bb.* ,'" & Replace(pdID, "'", "''") & "'as PDID ,newid() as  PDMX_ID ,'" & fDateKey & "' as fDateKey " & vbCrLf
            sql = sql & "  from ( " & vbCrLf

            sql = sql & "  select DIstinct wpx_id ,sum(CCRCount) as CCRCount, sum(CCCCount) as CCCount, " & vbCrLf
            sql = sql & "  sum(CCR_Number) as CCR_Number ,sum(CCC_Number) as CCC_Number,sum(CCR_Money) as CCR_Money," & vbCrLf
            sql = sql & "  sum(CCC_Money) as CCC_Money,sum(PD_LastNumber) as pd_LastNumber ,sum(PD_LastMoney) as Pd_LastMoney " & vbCrLf
            sql = sql & "   from ( " & vbCrLf
            sql = sql & "  select distinct WPX_ID, sum(CCRCount)as CCRCount  ,CCCCount=0,sum(CCR_Number) as CCR_Number ,CCC_Number=0, " & vbCrLf
            sql = sql & "  sum(ALLMoney) as CCR_Money , CCC_Money=0 , PD_LastNumber=0 , PD_LastMoney =0 " & vbCrLf
            sql = sql & "  from ( " & vbCrLf
            sql = sql & "  select distinct WPX_ID,COUNT (wpx_id) as CCRCount,sum(cast(SH_Number as numeric(18,4))) as CCR_Number,cast(SH_Price as money) as CCR_Price ," & vbCrLf
            sql = sql & " sum(cast(SH_Number as numeric(18,4))) * cast(SH_Price as money) as ALLMoney  from VTabCCRMXWPX a " & vbCrLf
            sql = sql & " inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID " & vbCrLf
            sql = sql & " where pdid is null and b.SH_Staus='已审核'" & vbCrLf
            sql = sql & "  group by CCR_Number,WPX_ID,CCR_Price,SH_Price  ) a group by wpx_id " & vbCrLf
            sql = sql & "  union all " & vbCrLf
            sql = sql & "  select distinct WPX_ID,  CRCount=0, sum(CCCCount) as CCCCount ,CCR_Number=0 ,sum(CCC_Number) as CCC_Number ," & vbCrLf
            sql = sql & "  CCR_Money =0,sum(ALLMoney) as CCC_Money , PD_LastNumber=0 , PD_LastMoney=0 from " & vbCrLf
            sql = sql & "  ( " & vbCrLf
            sql = sql & " select distinct WPX_ID,count(wpx_id) as CCCCount , " & vbCrLf
            sql = sql & " sum(cast(SH_Number as numeric(18,4))) as CCC_Number,cast(SH_Price as money) as CCC_Price ,sum(cast(SH_Number as numeric(18,4))) * cast(SH_Price as money) as ALLMoney " & vbCrLf
            sql = sql & "  from VTabCCCMXWPX a " & vbCrLf
            sql = sql & " inner join VTabCCCDJ b on a.CCC_ID=b.CCC_ID " & vbCrLf
            sql = sql & "  where pdid is null and b.SH_Staus='已审核'" & vbCrLf
            sql = sql & "  group by WPX_ID,CCC_Number,CCC_Price,SH_Price " & vbCrLf
            sql = sql & " ) b group by wpx_id " & vbCrLf
            sql = sql & "  union all  " & vbCrLf
            sql = sql & "  SELECT  [WPX_ID], [CCR_Count]='0',[CCC_Count]='0',[CCR_Number]='0',[CCC_Number]='0',[CCR_Money]='0',[CCC_Money]='0', " & vbCrLf
            sql = sql & "  cast([PD_ThisNumber] as numeric(18,4)) as PD_ThisNumber ,cast([PD_ThisMoney] as money)as PD_ThisMoney  FROM [VTabPDIIMXWPX] where PD_ID=(select top 1 PD_ID from dbo.TabPD order by  pd_Datetime desc ) " & vbCrLf
            sql = sql & "  ) cc " & vbCrLf
            sql = sql & "  group by cc.wpx_id ) bb inner join TabWP dd on bb.wpx_id=dd.wpx_id  " & vbCrLf
            ' Selects item identity from TabWP and category from TabWPType, then the aggregated
            ' figures from subquery bb.
            sql = " select TT.WPL_Name,bb.WPX_ID,dd.WPX_Name," & vbCrLf
            sql = sql & "dd.WPX_GG,dd.dw,bb.pd_LastNumber," & vbCrLf
            sql = sql & "bb.Pd_LastMoney,bb.CCR_Number,bb.CCR_Money," & vbCrLf
            sql = sql & "bb.CCC_Number,bb.CCC_Money," & vbCrLf
            ' Closing balance = opening + inbound − outbound, in quantity and in money. For
            ' example, if the newest stocktake left 10 units worth 50, inbound was 5 worth 20 and
            ' outbound was 3 worth 12, then PD_ThisNumber is 12 and PD_ThisMoney is 58.
            sql = sql & "cast(pd_LastNumber as float) + cast(CCR_Number as float) - cast(CCC_Number as float) as PD_ThisNumber ," & vbCrLf
            sql = sql & "cast(Pd_LastMoney as money) +cast(CCR_Money as money)-cast(CCC_Money as money) as PD_ThisMoney ," & vbCrLf
            sql = sql & "bb.CCRCount,bb.CCCount," & vbCrLf

            ' pdID is embedded as a string literal with each ' doubled, so a'b becomes a''b.
            ' newid() gives every row its own GUID.
            sql = sql & "'" & Replace(pdID, "'", "''") & "'as PDID ,newid() as  PDMX_ID ,'" & fDateKey & "' as fDateKey " & vbCrLf

            sql = sql & "  from ( " & vbCrLf
            ' This is the outer level of bb. Each of the three union branches fills only its own
            ' columns and puts zero in the rest, so summing per wpx_id merges them into one row
            ' per item. An item found only in the stocktake branch still gets a row, with zero
            ' movements.
            sql = sql & "select DIstinct wpx_id ,sum(CCRCount) as CCRCount, sum(CCCCount) as CCCount, " & vbCrLf
            sql = sql & "sum(CCR_Number) as CCR_Number ,sum(CCC_Number) as CCC_Number,sum(CCR_Money) as CCR_Money," & vbCrLf
            sql = sql & "sum(CCC_Money) as CCC_Money,sum(PD_LastNumber) as pd_LastNumber ,sum(PD_LastMoney) as Pd_LastMoney " & vbCrLf
            sql = sql & "from ( " & vbCrLf
            ' Inbound branch. The column names of the whole union come from this first branch, so
            ' later branches must keep the same column order. The stocktake branch's PD_ThisNumber
            ' and PD_ThisMoney land in PD_LastNumber and PD_LastMoney by position.
            sql = sql & "select distinct WPX_ID, sum(CCRCount)as CCRCount  ,CCCCount=0,sum(CCR_Number) as CCR_Number ,CCC_Number=0, " & vbCrLf
            sql = sql & "sum(ALLMoney) as CCR_Money , CCC_Money=0 , PD_LastNumber=0 , PD_LastMoney =0 " & vbCrLf
            sql = sql & " from ( " & vbCrLf
            ' The innermost level groups audited lines by item, price and CCR_Number. For each
            ' group, the quantity sum times SH_Price gives its money, and COUNT gives its line
            ' count. The level above adds these per item: 2 units at 4 and 3 units at 5, in
            ' separate groups, give CCR_Money 8 + 15 = 23 and CCRCount 2.
            sql = sql & "select distinct WPX_ID,COUNT (wpx_id) as CCRCount,sum(cast(SH_Number as numeric(18,4))) as CCR_Number,cast(SH_Price as money) as CCR_Price ," & vbCrLf
            sql = sql & "sum(cast(SH_Number as numeric(18,4))) * cast(SH_Price as money) as ALLMoney  from VTabCCRMXWPX a " & vbCrLf
            sql = sql & " inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID " & vbCrLf
            ' Only lines whose header status is 已审核 and that carry no PDID are counted.
            ' NotPbPD_IDRWPX and NotPbPD_IDWPX list lines for one item under the same two
            ' conditions.
            sql = sql & " where pdid is null and b.SH_Staus='已审核'" & vbCrLf
            sql = sql & "group by CCR_Number,WPX_ID,CCR_Price,SH_Price  ) a group by wpx_id " & vbCrLf
            sql = sql & " union all " & vbCrLf
            ' Outbound branch, built the same way from VTabCCCMXWPX and VTabCCCDJ; it fills
            ' CCCCount, CCC_Number and CCC_Money.
            sql = sql & "select distinct WPX_ID,  CRCount=0, sum(CCCCount) as CCCCount ,CCR_Number=0 ,sum(CCC_Number) as CCC_Number ," & vbCrLf
            sql = sql & " CCR_Money =0,sum(ALLMoney) as CCC_Money , PD_LastNumber=0 , PD_LastMoney=0 from " & vbCrLf
            sql = sql & " ( " & vbCrLf
            sql = sql & " select distinct WPX_ID,count(wpx_id) as CCCCount , " & vbCrLf
            sql = sql & " sum(cast(SH_Number as numeric(18,4))) as CCC_Number,cast(SH_Price as money) as CCC_Price ,sum(cast(SH_Number as numeric(18,4))) * cast(SH_Price as money) as ALLMoney " & vbCrLf
            sql = sql & "  from VTabCCCMXWPX a " & vbCrLf
            sql = sql & " inner join VTabCCCDJ b on a.CCC_ID=b.CCC_ID " & vbCrLf
            sql = sql & " where pdid is null and b.SH_Staus='已审核'" & vbCrLf
            sql = sql & " group by WPX_ID,CCC_Number,CCC_Price,SH_Price " & vbCrLf
            sql = sql & " ) b group by wpx_id " & vbCrLf
            sql = sql & " union all  " & vbCrLf
            ' Opening balance branch: the closing quantity and money of each item in the TabPD
            ' stocktake with the latest pd_Datetime. The union converts the '0' strings to the
            ' numeric types of the first branch. If TabPD is empty, the subquery yields NULL, no
            ' rows match, and every opening balance is zero.
            sql = sql & " SELECT  [WPX_ID], [CCR_Count]='0',[CCC_Count]='0',[CCR_Number]='0',[CCC_Number]='0',[CCR_Money]='0',[CCC_Money]='0', " & vbCrLf
            sql = sql & " cast([PD_ThisNumber] as numeric(18,4)) as PD_ThisNumber ,cast([PD_ThisMoney] as money)as PD_ThisMoney  FROM [VTabPDIIMXWPX] " & vbCrLf
            sql = sql & "where PD_ID=(select top 1 PD_ID from dbo.TabPD order by  pd_Datetime desc )" & vbCrLf
            sql = sql & " ) cc" & vbCrLf
            ' Left joins keep items that have movements but no TabWP or TabWPType row; their name,
            ' spec, unit and category come back NULL.
            sql = sql & " group by cc.wpx_id ) bb left join TabWP dd on bb.wpx_id=dd.wpx_id  " & vbCrLf
            sql = sql & "left join TabWPType TT on dd.WPL_ID=TT.WPL_ID" & vbCrLf
            sql = sql & "" & vbCrLf
            sql = sql & "" & vbCrLf
            '------------------
            Tab = GGL.dataset(sql).Tables(0).Copy
            GGL.dataset(sql).Tables(0).Dispose()
            ' hasPd supplies the column-to-caption map, which is passed with the table to
            ' GGL.HasTab.
            U.DataSource = GGL.HasTab(Tab, hasPd)
            ' Column keys must match the query aliases exactly: the outbound count is aliased
            ' CCCount, one C fewer than the inner CCCCount. CellClickAction.RowSelect makes a cell
            ' click select its whole row.
            U.DisplayLayout.Bands(0).Columns("CCCount").Style() = UltraWinGrid.ColumnStyle.Button
            U.DisplayLayout.Bands(0).Columns("CCRCount").Style() = UltraWinGrid.ColumnStyle.Button
            U.DisplayLayout.Bands(0).Override.CellClickAction = CellClickAction.RowSelect
            '------------
            Return Tab
        End Function

        ''' <summary>
        ''' Maps query column names to Chinese grid captions. Hashtable keys are case-sensitive, so
        ''' they follow the exact casing of the aliases, such as pd_LastNumber and Pd_LastMoney. Add
        ''' throws on a repeated key; "CCCount " with its trailing space and "CCCount" are distinct
        ''' keys, so both adds succeed.
        ''' </summary>
        Private Function hasPd() As Hashtable

            '得到中文列名互换
            Dim s As New Hashtable
            s.Add("WPX_ID", "材料编号")
            s.Add("CCRCount", "入库次数")
            s.Add("CCCount ", "出库次数")
            s.Add("CCR_Number", "入库数量")
            s.Add("CCC_Number", "出库数量")
            s.Add("CCR_Money", "入库金额")
            s.Add("CCC_Money", "出库金额")
            s.Add("pd_LastNumber", "期初结存")
            s.Add("Pd_LastMoney", "期初金额")
            s.Add("PD_ThisNumber", "结余数量")
            s.Add("PD_ThisMoney", "结余金额")
            s.Add("WPX_Name", "品名")
            s.Add("PDID", "盘点ID")
            s.Add("CCCount", "出库次数")
            s.Add("WPL_Name", "类别")
            s.Add("WPX_GG", "规格")
            s.Add("dw", "单位")
            Return s

        End Function
        ''' <summary>
        ''' Pivots TabDptQuote by department: each TabProductiondp name becomes a summed price
        ''' column and a summed money column. These are joined to TabEngNum orders with their
        ''' production totals, and the result is held in Tab2.
        ''' </summary>
        Private Sub loadMaterielStat()
            Dim sql As String
            sql = "SELECT [DP_Name]FROM [TabProductiondp]"

            Dim Tab, Tab2 As DataTable

            Tab = GGL.dataset(sql).Tables(0)
            Dim QuoteColumns As String
            QuoteColumns = ""

            Dim r As DataRow
            For Each r In Tab.Rows
                ' The name is escaped twice: ' is doubled for the string literal compared with
                ' Dpt, and ] is doubled for the bracketed column alias. A name such as a]b'
                ' therefore stays valid in both places.
                Dim dpLiteral As String = Replace(r("DP_Name").ToString(), "'", "''")
                Dim dpIdent As String = Replace(r("DP_Name").ToString(), "]", "]]")
                QuoteColumns += "sum(case Dpt when '" & dpLiteral & "' then B_Price else 0 end) [" & dpIdent & "报价] ," & vbCrLf
                QuoteColumns += "sum(case Dpt when '" & dpLiteral & "' then B_Money else 0 end) [" & dpIdent & "报价金额] ," & vbCrLf
            Next
            ' Each entry ends with " ," and CR LF, so Trim(",") stops at the line break and the
            ' last comma stays. The query needs that comma, because sum(B_Money)
            ' follows QuoteColumns directly.
            QuoteColumns = QuoteColumns.Trim(",")
            sql = ""
            sql = sql & "select a.[EngNum], a.[WPX_Name],a.[DD_Number],b.*" & vbCrLf
            sql = sql & "from TabEngNum a inner join (" & vbCrLf
            sql = sql & "SELECT " & vbCrLf
            sql = sql & QuoteColumns & vbCrLf
            sql = sql & "sum(B_Money)[总金额]," & vbCrLf
            sql = sql & "[EngNum], [WPX_Name],[DD_Number]" & vbCrLf
            sql = sql & "FROM [TabDptQuote] " & vbCrLf
            sql = sql & "group by [EngNum], [WPX_Name],[DD_Number]" & vbCrLf
            sql = sql & ")b on a.EngNum=b.EngNum" & vbCrLf

            ' Each order row gets its production algorithm figures, the TotalConsumption of its
            ' Ingredients='1' row, and the department pivot c. All three are left joins, so an
            ' order lacking any of them keeps NULLs there.
            sql = "select a.EngNum,a.WPX_Name,d.TotalConsumption,a.DD_Number,b.TotalAllNum,b.price," & vbCrLf
            ' Over-production cost: (TotalAllNum − DD_Number) × price, to two decimals. For
            ' example, 110 made for 100 ordered at 2.5 gives 25.00.
            sql = sql & "cast((b.TotalAllNum-a.DD_Number)*b.price as decimal(38,2))as '超出金额', " & vbCrLf
            ' Percentage column with a blank alias: (TotalAllNum/DD_Number × 0.1 − 0.1) rounded to
            ' two decimals, times 100, as text plus %. A ratio of 1.1 gives 0.01, shown as 1.00%.
            ' A DD_Number of zero makes the division fail under default SQL Server settings.
            sql = sql & "cast(cast(((b.TotalAllNum/a.DD_Number) *0.1-0.1) as decimal(38,2)) *100 as varchar) + '%'as ' ',c.*" & vbCrLf
            sql = sql & "from TabEngNum a " & vbCrLf
            sql = sql & "left join TabEngNumAlgorithm b " & vbCrLf
            sql = sql & "on a.EngNum=b.EngNum " & vbCrLf
            sql = sql & "left join (select * from  TabEngNumWPX " & vbCrLf
            sql = sql & "where Ingredients='1') d on a.EngNum=d.EngNum " & vbCrLf
            sql = sql & "left join (" & vbCrLf
            sql = sql & "SELECT " & vbCrLf
            sql = sql & QuoteColumns & vbCrLf
            sql = sql & "sum(B_Money)[总金额],[EngNum], [WPX_Name]" & vbCrLf
            sql = sql & "FROM [TabDptQuote] " & vbCrLf
            sql = sql & "group by [EngNum], [WPX_Name],[DD_Number] ) c" & vbCrLf
            sql = sql & "on a.EngNum=c.EngNum " & vbCrLf
            sql = sql & "order by a.EngNum" & vbCrLf
            Tab2 = GGL.dataset(sql).Tables(0)

        End Sub
        ''' <summary>
        ''' Fills u with one row per order whose StartDate falls in the calendar month of the
        ''' picker's value. Each row shows order quantity, production totals, over-cost, a price and
        ''' an amount column per quotation subject, and the sum of those amounts as 总金额.
        ''' </summary>
        Public Sub loadMaterielStatII(ByVal u As UltraGrid, ByVal StartDate As DateTimePicker)
            Dim sql As String
            ' At least one subject row is needed here. With none, QuoteTotal stays empty and the 总金额
            ' alias has no expression in front of it.
            sql = "SELECT [DP_Name]FROM [TabQuotationSubject]"

            Dim Tab As DataTable

            Tab = GGL.dataset(sql).Tables(0)
            Dim QuoteColumns, QuoteTotal As String

            QuoteColumns = "" : QuoteTotal = ""

            ' For each subject, two columns are summed per order: a price column (B_Price where
            ' Dpt matches) and an amount column (DD_Number × B_Price, to two decimals). The amount
            ' column's name is also appended to QuoteTotal.
            For Each r As DataRow In Tab.Rows
                Dim dpLiteral As String = Replace(r("DP_Name").ToString(), "'", "''")
                Dim dpIdent As String = Replace(r("DP_Name").ToString(), "]", "]]")
                QuoteColumns += "sum(case Dpt when '" & dpLiteral & "' then B_Price else 0 end) [" & dpIdent & "报价] ," & vbCrLf
                QuoteColumns += "sum(case Dpt when '" & dpLiteral & "' then cast(cast(a.DD_Number as float) * b.B_Price as decimal(38,2)) else 0 end) [" & dpIdent & "报价金额] ," & vbCrLf
                QuoteTotal += "c.[" & dpIdent & "报价金额] + " & vbCrLf
            Next
            ' As in loadMaterielStat, the trailing comma survives this Trim because the text ends
            ' with a line break. a.EngNum follows QuoteColumns directly and needs that comma.
            QuoteColumns = QuoteColumns.Trim(",")
            ' Trim removes the final line break and space, which leaves + as the last character
            ' for TrimEnd to strip. Two subjects A and B give c.[A报价金额] + c.[B报价金额], with a line
            ' break after the +.
            QuoteTotal = QuoteTotal.Trim().TrimEnd("+")

            sql = ""
            ' StartDate is shown as yyyy-mm-dd through convert style 120. 超出金额 and the blank-named
            ' percentage column use the same formulas as in loadMaterielStat.
            sql = "select convert(varchar(10),a.StartDate,120)as StartDate,a.EngNum,a.WPX_Name,d.TotalConsumption,a.DD_Number,b.TotalAllNum,b.price," & vbCrLf
            sql = sql & "cast((b.TotalAllNum-a.DD_Number)*b.price as decimal(38,2))as '超出金额', " & vbCrLf
            sql = sql & "cast(cast(((b.TotalAllNum/a.DD_Number) *0.1-0.1) as decimal(38,2)) *100 as varchar) + '%'as ' ',c.*," & vbCrLf
            ' Adds up all per-subject amount columns from c; the next line aliases the sum as 总金额.
            sql = sql & QuoteTotal & vbCrLf
            sql = sql & " as '总金额'" & vbCrLf
            sql = sql & "from TabEngNum a left join TabEngNumAlgorithm b  " & vbCrLf
            sql = sql & "on a.EngNum=b.EngNum left join (select * from  TabEngNumWPX " & vbCrLf
            ' Inner join to c. Because c is grouped from TabEngNum itself, every order id has a
            ' matching pivot row.
            sql = sql & "where Ingredients='1') d on a.EngNum=d.EngNum inner join ( " & vbCrLf
            sql = sql & "SELECT " & vbCrLf
            sql = sql & QuoteColumns & vbCrLf
            sql = sql & "a.EngNum" & vbCrLf
            ' Pivot source: each order is joined by product name to TabItemsPrice. An order with
            ' no priced item still forms one group, and its case expressions add zero.
            sql = sql & "FROM TabEngNum a left join TabItemsPrice b" & vbCrLf
            sql = sql & "on a.WPX_Name=b.WPX_Name " & vbCrLf
            sql = sql & "group by a.[EngNum]" & vbCrLf
            sql = sql & ") c on a.EngNum=c.EngNum" & vbCrLf
            ' The range runs from day 01 to the month's last day. DaysInMonth gives the last day,
            ' which is spliced into the format string as literal digits; a February in a leap year
            ' gives days 01 to 29. Only the picker's year and month matter.
            sql = sql & " where a.StartDate between '" & StartDate.Value.ToString("yyyy-MM-01") & "' and '" & StartDate.Value.ToString("yyyy-MM-" & System.DateTime.DaysInMonth(StartDate.Value.Year, StartDate.Value.Month) & "") & "'" & vbCrLf
            sql = sql & "order by a.StartDate,a.EngNum" & vbCrLf
            Tab = GGL.dataset(sql).Tables(0)
            ' Columns exist only after binding, so the data source and GGL.LoadUGrid must come
            ' before loadWidthMaterielStat.
            u.DataSource = GGL.HasTab(Tab, hasMaterielStat)
            GGL.LoadUGrid(u)
            loadWidthMaterielStat(U)
            '----------------
            GGL.UDisplayStyle(U)
        End Sub
        ''' <summary>
        ''' Captions for the fixed columns only; the pivot columns already carry Chinese names from
        ''' their SQL aliases.
        ''' </summary>
        Private Function hasMaterielStat() As Hashtable
            Dim s As New Hashtable
            s.Add("EngNum", "工程单")
            s.Add("WPX_Name", "品名")
            s.Add("DD_Number", "订单数量")
            s.Add("TotalConsumption", "用料")
            s.Add("TotalAllNum", "生产总数")
            s.Add("price", "货价")
            s.Add("StartDate", "下单日期")
            Return s
        End Function

        ''' <summary>
        ''' Every column is first set to width 70, then a few are widened or narrowed. Each key
        ''' looked up here must exist in the bound band.
        ''' </summary>
        Private Sub loadWidthMaterielStat(ByVal u As UltraGrid)
            With u.DisplayLayout.Bands(0)
                Dim c As UltraGridColumn
                For Each c In .Columns
                    c.Width = 70
                Next
                .Columns("EngNum").Width = 80
                .Columns("WPX_Name").Width = 118
                .Columns("DD_Number").Width = 66
                .Columns("总金额").Width = 88
                ' c.* repeats a.EngNum. When a DataAdapter fills a table, a repeated column name
                ' gets a numeric suffix, which is where EngNum1 comes from; that duplicate is
                ' hidden here.
                .Columns("EngNum1").Hidden = True
            End With
        End Sub

        ''' <summary>
        ''' Lists the audited outbound lines for one item id that are not yet assigned to a
        ''' stocktake, oldest LL_Date first. Each line carries item name, spec, unit, department and
        ''' the name of the person in Psn_ID2. The result is returned by assigning to the function
        ''' name.
        ''' </summary>
        Function NotPbPD_IDWPX(ByVal NotPbPD_IDWPX_ID As String) As System.Data.DataTable
            Dim sql As String
            sql = ""
            sql = sql & " select '未盘点',a.[CCC_ID],  a.[WPX_ALLName], a.[CCC_Number],a.[CCC_Price], a.[CCC_Number] * a.[CCC_Price] as ALLmoney ,b.*  from VTabCCCMXWPX a inner join VTabCCCDJ b  "
            sql = sql & " on a.CCC_ID=b.CCC_ID where a.WPX_ID='" & Replace(NotPbPD_IDWPX_ID, "'", "''") & "' and PDID is null "
            sql = ""
            sql = sql & "  select b.SH_Staus as' ',a.[CCC_ID],  a.[WPX_ALLName], a.[SH_Number], " & vbCrLf
            sql = sql & "  a.[SH_Price], cast(a.[SH_Number]as float) * cast(a.[SH_Price] as float)as ALLmoney ," & vbCrLf
            sql = sql & " b.Psn_ID2 ,c.LastName as jsPsn,b. Psn_ID3,cc.LastName as Psn_ID3II,b.GC_ID,b.LL_Date," & vbCrLf
            sql = sql & "  b.SH_Psn ,n.LastName as SH_PsnII,b.SH_Date ,b.CreatePsn,m.LastName as CreatePsnII," & vbCrLf
            sql = sql & " b.DP_ID ,aa.DP_Name,b.CreateDate from VTabCCCMXWPX a " & vbCrLf
            sql = sql & "  inner join VTabCCCDJ b   on a.CCC_ID=b.CCC_ID " & vbCrLf
            sql = sql & "  left join TabEmployees c on b.Psn_ID2=c.EmployeeID " & vbCrLf
            sql = sql & "  left join TabEmployees cc on b.Psn_ID3=cc.EmployeeID " & vbCrLf
            sql = sql & "  left join TabEmployees n on b.SH_Psn=n.EmployeeID " & vbCrLf
            sql = sql & " left join TabEmployees m on b.SH_Psn=m.EmployeeID " & vbCrLf
            sql = sql & " left join TabDepatement aa on b.dp_id=aa.DP_ID " & vbCrLf
            sql = sql & "  where a.WPX_ID='" & Replace(NotPbPD_IDWPX_ID, "'", "''") & "' and PDID is null and b.SH_Staus='已审核'" & vbCrLf
            sql = "SELECT " & vbCrLf
            sql = sql & "b.LL_Date,b.LL_ID,a.WPX_ID," & vbCrLf
            sql = sql & "d.WPX_Name,d.WPX_GG,d.dw," & vbCrLf
            sql = sql & "a.SH_Number ,a.SH_Price," & vbCrLf
            ' Line amount = SH_Number × SH_Price, the same product that LoadPd's outbound totals
            ' are built from.
            sql = sql & "cast(SH_Number as float) * cast(SH_Price as money) as AllHMoney, " & vbCrLf
            sql = sql & "e.DP_Name,Em.LastName,b.GC_ID," & vbCrLf
            sql = sql & "b.CC_Mark,b.SH_Staus,a.CCC_Number," & vbCrLf
            sql = sql & "a.CCC_Price" & vbCrLf
            sql = sql & "FROM [VTabCCCMXWPX] a inner join VTabCCCDJ b on a.CCc_ID=b.ccc_id " & vbCrLf
            sql = sql & "left join TabWP d on a.WPX_ID=d.wpx_id" & vbCrLf
            sql = sql & "left join TabWPType c on d.WPL_ID=c.WPL_ID" & vbCrLf
            sql = sql & "left join TabDepatement e on b.DP_ID=e.DP_ID" & vbCrLf
            sql = sql & "left join TabEmployees Em on b.psn_id2=Em.EmployeeID " & vbCrLf
            ' The id is quoted with each ' doubled. b.PDID is null keeps only lines not yet
            ' counted, alongside the 已审核 status check.
            sql = sql & "where a.WPX_ID='" & Replace(NotPbPD_IDWPX_ID, "'", "''") & "' and b.PDID is null and SH_Staus='已审核'" & vbCrLf
            sql = sql & "order by b.LL_Date  " & vbCrLf
            NotPbPD_IDWPX = GGL.dataset(sql).Tables(0)
        End Function


        ''' <summary>
        ''' Inbound counterpart of NotPbPD_IDWPX: the audited VTabCCRMXWPX lines of one item with no
        ''' PDID, oldest CCR_date first.
        ''' </summary>
        Function NotPbPD_IDRWPX(ByVal NotPbPD_IDWPX_ID As String) As System.Data.DataTable
            Dim sql As String
            sql = ""
            sql = sql & " select '未盘点',a.[CCR_ID],  a.[WPX_ALLName], a.[CCR_Number],a.[CCR_Price], a.[CCR_Number] * a.[CCR_Price] as ALLmoney ,b.*  from VTabCCRMXWPX a inner join VTabCCRDJ b  "
            sql = sql & " on a.CCR_ID=b.CCR_ID where a.WPX_ID='" & Replace(NotPbPD_IDWPX_ID, "'", "''") & "' and PDID is null "
            sql = ""
            sql = sql & "  select b.SH_Staus as' ',a.[CCR_ID],  a.[WPX_ALLName], a.[SH_Number]," & vbCrLf
            sql = sql & " a.[SH_Price], cast(a.[SH_Number] as float) * cast(a.[SH_Price] as float) as ALLmoney ," & vbCrLf
            sql = sql & " b.Psn_ID,b.Psn_ID2 ,c.LastName as jsPsn,b. Psn_ID3,b.GC_ID,b.CCR_date," & vbCrLf
            sql = sql & " b.SH_Psn ,n.LastName as SH_PsnII,b.SH_Date ,b.CreatePsn,m.LastName as CreatePsnII,b.CreateDate from VTabCCRMXWPX a " & vbCrLf
            sql = sql & " inner join VTabCCRDJ b   on a.CCR_ID=b.CCR_ID " & vbCrLf
            sql = sql & " left join TabEmployees c on b.Psn_ID2=c.EmployeeID " & vbCrLf
            sql = sql & " left join TabEmployees n on b.SH_Psn=n.EmployeeID " & vbCrLf
            sql = sql & " left join TabEmployees m on b.SH_Psn=m.EmployeeID " & vbCrLf
            sql = sql & " where a.WPX_ID='" & Replace(NotPbPD_IDWPX_ID, "'", "''") & "' and PDID is null and b.SH_Staus='已审核' " & vbCrLf
            sql = "select" & vbCrLf
            sql = sql & "b.CCR_date,b.Psn_ID3," & vbCrLf
            sql = sql & "c.WPL_Name,a.WPX_ID," & vbCrLf
            sql = sql & "d.WPX_Name,d.WPX_GG,d.dw," & vbCrLf
            sql = sql & "a.SH_Price,a.SH_Number," & vbCrLf
            ' RMoney rounds price × quantity to two decimals, while the inbound money summed in
            ' LoadPd is not rounded.
            sql = sql & "cast(cast(a.SH_Price as float) * cast(a.SH_Number as float) as decimal(38,2)) as RMoney," & vbCrLf
            sql = sql & "b.PoNum,b.Psn_ID,au.AU_jName," & vbCrLf
            sql = sql & "b.GC_ID,e.LastName,b.CCR_Mark," & vbCrLf
            sql = sql & "b.SH_Staus,Em.LastName as AU_Name" & vbCrLf
            sql = sql & "from VTabCCRMXWPX a " & vbCrLf
            sql = sql & "inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID" & vbCrLf
            sql = sql & "left join TabWP d on a.WPX_ID=d.wpx_id" & vbCrLf
            sql = sql & "left join TabWPType c on d.WPL_ID=c.WPL_ID" & vbCrLf
            sql = sql & "left join dbo.TabEmployees e on b.Psn_ID2=e.EmployeeID" & vbCrLf
            sql = sql & "left join dbo.TabEmployees Em on b.SH_Psn=Em.EmployeeID" & vbCrLf
            ' Psn_ID is matched to TabAuthors.QY_ID to get AU_jName. Psn_ID2 and SH_Psn resolve to
            ' employee names, and the SH_Psn name is aliased AU_Name.
            sql = sql & "left join dbo.TabAuthors au on b.Psn_ID=au.QY_ID" & vbCrLf
            sql = sql & " where a.WPX_ID='" & Replace(NotPbPD_IDWPX_ID, "'", "''") & "' and b.PDID is null and SH_Staus='已审核'" & vbCrLf
            sql = sql & " order by b.CCR_date asc "

            NotPbPD_IDRWPX = GGL.dataset(sql).Tables(0)
        End Function

        ''' <summary>
        ''' Returns the same outbound columns as NotPbPD_IDWPX, but for audited lines of one item
        ''' already tied to the stocktake PbPD_ID.
        ''' </summary>
        Function PDCCCWPXDJ(ByVal PbPD_IDWPX_ID As String, ByVal PbPD_ID As String) As System.Data.DataTable
            Dim sql As String
            sql = ""
            sql = sql & " select b.[PDID],a.[CCC_ID],  a.[WPX_ALLName], a.[SH_Number],a.[SH_Price], cast(a.[SH_Number] as float) * cast(a.[SH_Price] as float) as ALLmoney ,b.*  from VTabCCCMXWPX a inner join VTabCCCDJ b  "
            sql = sql & " on a.CCC_ID=b.CCC_ID where a.WPX_ID='" & Replace(PbPD_IDWPX_ID, "'", "''") & "' and b.PDID='" & Replace(PbPD_ID, "'", "''") & "'and SH_Staus='已审核' "
            sql = "SELECT " & vbCrLf
            sql = sql & "b.LL_Date,b.LL_ID,a.WPX_ID," & vbCrLf
            sql = sql & "d.WPX_Name,d.WPX_GG,d.dw," & vbCrLf
            sql = sql & "a.SH_Number ,a.SH_Price," & vbCrLf
            sql = sql & "cast(SH_Number as float) * cast(SH_Price as money) as AllHMoney, " & vbCrLf
            sql = sql & "e.DP_Name,Em.LastName,b.GC_ID," & vbCrLf
            sql = sql & "b.CC_Mark,b.SH_Staus,a.CCC_Number," & vbCrLf
            sql = sql & "a.CCC_Price" & vbCrLf
            sql = sql & "FROM [VTabCCCMXWPX] a inner join VTabCCCDJ b on a.CCc_ID=b.ccc_id " & vbCrLf
            sql = sql & "left join TabWP d on a.WPX_ID=d.wpx_id" & vbCrLf
            sql = sql & "left join TabWPType c on d.WPL_ID=c.WPL_ID" & vbCrLf
            sql = sql & "left join TabDepatement e on b.DP_ID=e.DP_ID" & vbCrLf
            sql = sql & "left join TabEmployees Em on b.psn_id2=Em.EmployeeID " & vbCrLf
            ' Both ids are quoted with each ' doubled. The closing quote of the PDID literal lets
            ' "and" follow without a space.
            sql = sql & "where a.WPX_ID='" & Replace(PbPD_IDWPX_ID, "'", "''") & "' and b.PDID='" & Replace(PbPD_ID, "'", "''") & "'and SH_Staus='已审核'" & vbCrLf
            sql = sql & "order by b.LL_Date  " & vbCrLf
            PDCCCWPXDJ = GGL.dataset(sql).Tables(0)
        End Function

#End Region

#End Region

    End Class

End Class
