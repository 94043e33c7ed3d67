Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Partial Public Class HZStore
    Partial Public Class Warehouse


        ''' <summary>
        ''' 统计报表 
        ''' </summary>
        ''' <param name="Subject"></param>
        ''' <param name="U"></param>
        ''' <remarks></remarks>
        Public Sub SumStatistics(ByVal Subject As String, ByVal U As Infragistics.Win.UltraWinGrid.UltraGrid, Optional ByVal value As String = "")
            ' The query is built as one string. Every case below splices the caller's value text
            ' verbatim between FROM [TabProductionRecords] and the GROUP BY, or the end of the
            ' query. So value must be empty or a complete SQL fragment that fits there, such as a
            ' WHERE clause.
            Dim sqlText As String = ""
            ' Unbinding first drops the previous report's rows, so a Subject that matches none of
            ' the cases below leaves the grid empty rather than showing the last report.
            U.DataSource = Nothing
            GGL.UDisplayStyle(U)
            ' D holds the first table of the result set. Each case binds it through GGL.HasTab
            ' with the caption map whose keys must equal that query's column aliases.
            Dim D As DataTable
            Select Case Subject
                ' One row per Production and StartDate, with every figure cast to float before
                ' aggregating. G_Money sums per-record products, while G_Price is a plain average
                ' of rates. For example, records (Create_Number 10, G_Price 2.5) and (4, 3.0) give
                ' Create_Number 14, G_Money 10*2.5+4*3=37 and G_Price (2.5+3)/2=2.75, not 37/14.
                Case "按生产部门统计（区分日期)"
                    ' Style 120 cut to varchar(10) keeps only the year-month-day part of StartDate
                    ' and drops the time.
                    sqlText += "SELECT  [Production],convert(varchar(10),[StartDate],120) as StartDate," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)) as Create_Number,avg(cast(G_Price as float))as G_Price," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)* cast([G_Price] as float)) as G_Money" & vbCrLf
                    sqlText += ",sum( cast(H_Money as float)) as H_Money," & vbCrLf
                    ' Inside the aggregate, G_Money names the table's stored G_Money column, not
                    ' the product aliased just above. ALlMoney is therefore stored G_Money plus
                    ' H_Money summed over the group, then cast to decimal(38,2) for two decimals,
                    ' e.g. 12.5 and 7.25 give 19.75.
                    sqlText += "cast(sum(cast(G_Money as float) + cast(H_Money as float)) as decimal(38,2)) as ALlMoney" & vbCrLf
                    sqlText += "FROM [TabProductionRecords]" & vbCrLf
                    ' The fragment lands before GROUP BY, so any filter it carries restricts
                    ' records before they are aggregated.
                    sqlText += value + vbCrLf
                    sqlText += "group by Production,StartDate order by StartDate" & vbCrLf
                    D = GGL.dataset(sqlText).Tables(0)
                    U.DataSource = GGL.HasTab(D, Has01())
                    ' Totals are added only after binding, because sumcolumn looks up the bound
                    ' band's G_Money, H_Money and ALlMoney columns by name.
                    sumcolumn(U)
                    loadWidth01(U)
                ' Same figures as the dated case, but with one row per Production covering every
                ' date in the filtered set.
                Case "按生产部门统计（不区分日期)"
                    sqlText += "SELECT  [Production]," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)) as Create_Number,avg(cast(G_Price as float))as G_Price," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)* cast([G_Price] as float)) as G_Money" & vbCrLf
                    sqlText += ",sum( cast(H_Money as float)) as H_Money," & vbCrLf
                    sqlText += "cast(sum(cast(G_Money as float) + cast(H_Money as float)) as decimal(38,2)) as ALlMoney" & vbCrLf
                    sqlText += "FROM [TabProductionRecords]" & vbCrLf
                    sqlText += value + vbCrLf
                    sqlText += "group by Production" & vbCrLf
                    D = GGL.dataset(sqlText).Tables(0)
                    U.DataSource = GGL.HasTab(D, Has02())
                    sumcolumn(U)
                    loadWidth02(U)
                ' One row per StartDate across all departments, ordered by date.
                Case "统计全部生产部门(区分日期）"
                    sqlText += "SELECT convert(varchar(10),[StartDate],120) as StartDate," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)) as Create_Number,avg(cast(G_Price as float))as G_Price," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)* cast([G_Price] as float)) as G_Money" & vbCrLf
                    sqlText += ",sum( cast(H_Money as float)) as H_Money," & vbCrLf
                    sqlText += "cast(sum(cast(G_Money as float) + cast(H_Money as float)) as decimal(38,2)) as ALlMoney" & vbCrLf
                    sqlText += "FROM [TabProductionRecords]" & vbCrLf
                    sqlText += value + vbCrLf
                    sqlText += "group by StartDate order by StartDate" & vbCrLf
                    D = GGL.dataset(sqlText).Tables(0)
                    U.DataSource = GGL.HasTab(D, Has03())
                    sumcolumn(U)
                    loadWidth03(U)
                ' With no GROUP BY, the aggregates collapse all filtered records into a single
                ' row. If nothing matches, that one row still comes back, with NULL in every sum
                ' and average.
                Case "统计全部生产部门(不区分日期）"
                    ' G_Money is listed first here. Column order doesn't matter to the caption map
                    ' or widths, which both go by name.
                    sqlText += "SELECT sum(cast([Create_Number] as float)* cast([G_Price] as float)) as G_Money," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)) as Create_Number,avg(cast(G_Price as float))as G_Price," & vbCrLf
                    sqlText += "sum( cast(H_Money as float)) as H_Money," & vbCrLf
                    sqlText += "cast(sum(cast(G_Money as float) + cast(H_Money as float)) as decimal(38,2)) as ALlMoney" & vbCrLf
                    sqlText += "FROM [TabProductionRecords]" & vbCrLf
                    sqlText += value + vbCrLf
                    D = GGL.dataset(sqlText).Tables(0)
                    U.DataSource = GGL.HasTab(D, Has04())
                    loadWidth04(U)
                    sumcolumn(U)
                ' One row per StartDate, Production, EngNum and WPX_Name combination. There is no
                ' ORDER BY, so row order is whatever the server returns.
                Case "按工程单统计(区分部门时间)"
                    sqlText += "SELECT convert(varchar(10),[StartDate],120) as StartDate,Production,EngNum,WPX_Name," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)) as Create_Number,avg(cast(G_Price as float))as G_Price," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)* cast([G_Price] as float)) as G_Money" & vbCrLf
                    sqlText += ",sum( cast(H_Money as float)) as H_Money," & vbCrLf
                    sqlText += "cast(sum(cast(G_Money as float) + cast(H_Money as float)) as decimal(38,2)) as ALlMoney" & vbCrLf
                    sqlText += "FROM [TabProductionRecords]" & vbCrLf
                    sqlText += value + vbCrLf
                    sqlText += "group by StartDate,EngNum,WPX_Name,Production" & vbCrLf
                    D = GGL.dataset(sqlText).Tables(0)
                    U.DataSource = GGL.HasTab(D, Has05())
                    loadWidth05(U)
                    sumcolumn(U)
                ' As the case above but without the date, so all dates of one EngNum, WPX_Name and
                ' Production combination merge into a single row.
                Case "按工程单统计(区分部门)"
                    sqlText += "SELECT Production,EngNum,WPX_Name," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)) as Create_Number,avg(cast(G_Price as float))as G_Price," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)* cast([G_Price] as float)) as G_Money" & vbCrLf
                    sqlText += ",sum( cast(H_Money as float)) as H_Money," & vbCrLf
                    sqlText += "cast(sum(cast(G_Money as float) + cast(H_Money as float)) as decimal(38,2)) as ALlMoney" & vbCrLf
                    sqlText += "FROM [TabProductionRecords]" & vbCrLf
                    sqlText += value + vbCrLf
                    sqlText += "group by EngNum,WPX_Name,Production" & vbCrLf
                    D = GGL.dataset(sqlText).Tables(0)
                    U.DataSource = GGL.HasTab(D, Has06())
                    loadWidth06(U)
                    sumcolumn(U)
                ' Grouped by EngNum and WPX_Name only, so the same EngNum produced in several
                ' departments collapses into one row.
                Case "按工程单统计"
                    sqlText += "SELECT EngNum,WPX_Name," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)) as Create_Number,avg(cast(G_Price as float))as G_Price," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)* cast([G_Price] as float)) as G_Money" & vbCrLf
                    sqlText += ",sum( cast(H_Money as float)) as H_Money," & vbCrLf
                    sqlText += "cast(sum(cast(G_Money as float) + cast(H_Money as float)) as decimal(38,2)) as ALlMoney" & vbCrLf
                    sqlText += "FROM [TabProductionRecords]" & vbCrLf
                    sqlText += value + vbCrLf
                    sqlText += "group by EngNum,WPX_Name" & vbCrLf
                    D = GGL.dataset(sqlText).Tables(0)
                    U.DataSource = GGL.HasTab(D, Has07())
                    loadWidth07(U)
                    sumcolumn(U)
                ' One row per WPX_Name over the whole filtered set.
                Case "按品名统计"
                    sqlText += "SELECT WPX_Name," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)) as Create_Number,avg(cast(G_Price as float))as G_Price," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)* cast([G_Price] as float)) as G_Money" & vbCrLf
                    sqlText += ",sum( cast(H_Money as float)) as H_Money," & vbCrLf
                    sqlText += "cast(sum(cast(G_Money as float) + cast(H_Money as float)) as decimal(38,2)) as ALlMoney" & vbCrLf
                    sqlText += "FROM [TabProductionRecords]" & vbCrLf
                    sqlText += value + vbCrLf
                    sqlText += "group by WPX_Name" & vbCrLf
                    D = GGL.dataset(sqlText).Tables(0)
                    U.DataSource = GGL.HasTab(D, Has08())
                    loadWidth08(U)
                    sumcolumn(U)
                ' One row per WPX_Name and StartDate; the date column shows only the day part.
                Case "按品名统计(区分时间)"
                    sqlText += "SELECT convert(varchar(10),[StartDate],120) as StartDate,WPX_Name," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)) as Create_Number,avg(cast(G_Price as float))as G_Price," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)* cast([G_Price] as float)) as G_Money" & vbCrLf
                    sqlText += ",sum( cast(H_Money as float)) as H_Money," & vbCrLf
                    sqlText += "cast(sum(cast(G_Money as float) + cast(H_Money as float)) as decimal(38,2)) as ALlMoney" & vbCrLf
                    sqlText += "FROM [TabProductionRecords]" & vbCrLf
                    sqlText += value + vbCrLf
                    sqlText += "group by WPX_Name,StartDate" & vbCrLf
                    D = GGL.dataset(sqlText).Tables(0)
                    U.DataSource = GGL.HasTab(D, Has09())
                    loadWidth09(U)
                    sumcolumn(U)
                ' Compares quoted revenue with production cost per EngNum, WPX_Name and
                ' Production. Subquery a aggregates the production records. TabEngNum b supplies
                ' DD_Number, matched on EngNum. TabItemsPrice c supplies B_Price, matched on
                ' product name and on Dpt equal to the department.
                Case "盈利分析"
                    ' B_Money is DD_Number times B_Price. The column aliased as a single space is
                    ' B_Money minus ALlMoney after ALlMoney is cast to two decimals. For example,
                    ' DD_Number 100 and B_Price 5 give B_Money 500, and with ALlMoney 420.25 that
                    ' column shows 79.75.
                    sqlText += "select a.Production,a.EngNum,a.WPX_Name,b.DD_Number,c.B_Price," & vbCrLf
                    sqlText += "b.DD_Number * c.B_Price as B_Money,a.Create_Number,a.G_Price," & vbCrLf
                    ' Both joins are left joins, so every aggregated row is kept. When no
                    ' TabEngNum or price row matches, DD_Number or B_Price is NULL, and so are
                    ' B_Money and the difference column.
                    sqlText += "a.G_Money,a.H_Money,a.ALlMoney ,b.DD_Number * c.B_Price-cast(ALlMoney as decimal(38,2))as ' '" & vbCrLf
                    sqlText += "from (SELECT Production,EngNum,WPX_Name," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)) as Create_Number,avg(cast(G_Price as float))as G_Price," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)* cast([G_Price] as float)) as G_Money," & vbCrLf
                    sqlText += "sum( cast(H_Money as float)) as H_Money," & vbCrLf
                    ' Here ALlMoney is recomputed per record as Create_Number times G_Price plus
                    ' H_Money, not taken from a stored G_Money column. It stays unrounded until
                    ' the difference is taken.
                    sqlText += "sum(cast([Create_Number] as float)* cast([G_Price] as float) + cast(H_Money as float))  as ALlMoney" & vbCrLf
                    sqlText += "FROM [TabProductionRecords]" & vbCrLf
                    sqlText += value + vbCrLf
                    sqlText += "group by EngNum,WPX_Name,Production ) a " & vbCrLf
                    sqlText += "left join TabEngNum b on a.EngNum=b.EngNum " & vbCrLf
                    sqlText += "left join TabItemsPrice c" & vbCrLf
                    sqlText += "on b.WPX_Name=c.WPX_Name and c.Dpt=a.Production" & vbCrLf
                    D = GGL.dataset(sqlText).Tables(0)
                    U.DataSource = GGL.HasTab(D, Has10())
                    loadWidth10(U)
                    sumcolumn(U)
                ' Per EngNum and WPX_Name report that adds quoted revenue, the quote-minus-cost
                ' difference and that difference as a percentage of the quote.
                Case "盈利分析二"
                    sqlText += "select C.EngNum,c.WPX_Name,avg(a.DD_Number) as DD_Number,sum(b.B_Price)AS B_Price ," & vbCrLf
                    sqlText += "sum(a.DD_Number * b.B_Price) as B_Money,c.Create_Number,c.G_Price," & vbCrLf
                    sqlText += "c.G_Money,c.H_Money,c.ALlMoney,sum(a.DD_Number * b.B_Price-c.ALlMoney) as ' '," & vbCrLf
                    sqlText += "cast(cast((sum(a.DD_Number * b.B_Price)-sum(c.ALlMoney))/" & vbCrLf
                    sqlText += "replace(REPLACE((sum(a.DD_Number * b.B_Price)),0.0,1),0,1) *100 as decimal(38,2)) as varchar)+'%' as '  '" & vbCrLf
                    sqlText += "from TabEngNum  a left join TabItemsPrice b on a.WPX_Name=b.WPX_Name " & vbCrLf
                    sqlText += "right join (" & vbCrLf
                    sqlText += "SELECT EngNum,WPX_Name," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)) as Create_Number,Avg(cast(G_Price as float))as G_Price," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)* cast([G_Price] as float)) as G_Money," & vbCrLf
                    sqlText += "sum( cast(H_Money as float)) as H_Money," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)* cast([G_Price] as float) + cast(H_Money as float))  as ALlMoney" & vbCrLf
                    sqlText += "FROM [TabProductionRecords]" & vbCrLf
                    sqlText += value + vbCrLf
                    sqlText += "group by EngNum,WPX_Name" & vbCrLf
                    sqlText += ") c on a.EngNum=c.EngNum" & vbCrLf
                    sqlText += "group by c.EngNum,c.WPX_Name,c.Create_Number,c.G_Price," & vbCrLf
                    sqlText += "c.G_Money,c.H_Money,c.ALlMoney" & vbCrLf
                    sqlText += "order by c.EngNum asc" & vbCrLf
                    ' The executed query wraps derived table a and adds two columns. ' ' (one
                    ' space) is B_Money minus ALlMoney. '  ' (two spaces) is that difference as a
                    ' percentage of B_Money, formatted as text with two decimals and a % sign. For
                    ' example, B_Money 500 and ALlMoney 420 give 80 and '16.00%'.
                    sqlText = "select a.*,a.B_Money-a.ALlMoney as ' '," & vbCrLf
                    ' A B_Money of zero is divided by 1 instead, so the text becomes the raw
                    ' difference times 100. For example, B_Money 0 with ALlMoney 30 gives
                    ' '-3000.00%' rather than a division-by-zero error. A NULL B_Money matches no
                    ' WHEN, so both derived columns come out NULL.
                    sqlText += "'  '=case a.B_Money when '0' then " & vbCrLf
                    sqlText += "cast(cast((a.B_Money-a.ALlMoney)/1 * 100 as decimal(38,2))as varchar)+'%'" & vbCrLf
                    sqlText += "when '0.0' then " & vbCrLf
                    sqlText += "cast(cast((a.B_Money-a.ALlMoney)/1 * 100 as decimal(38,2))as varchar)+'%'" & vbCrLf
                    sqlText += "else" & vbCrLf
                    sqlText += "cast(cast((a.B_Money-a.ALlMoney)/a.B_Money * 100 as decimal(38,2))as varchar)+'%'" & vbCrLf
                    sqlText += "end" & vbCrLf
                    ' TabEngNum is left-joined to TabItemsPrice on WPX_Name, then right-joined to
                    ' the aggregated production c on EngNum. Every c row survives even without an
                    ' order or price. Grouping by c's columns folds repeats: DD_Number is
                    ' averaged, B_Price summed, and B_Money summed row by row. So DD_Number 100
                    ' with two price rows 5 and 6 gives B_Price 11 and B_Money 1100.
                    sqlText += "from (select C.EngNum,c.WPX_Name,avg(a.DD_Number) as DD_Number,sum(b.B_Price)AS B_Price ," & vbCrLf
                    sqlText += "sum(a.DD_Number * b.B_Price) as B_Money,c.Create_Number,c.G_Price," & vbCrLf
                    sqlText += "c.G_Money,c.H_Money,c.ALlMoney" & vbCrLf
                    ' This price join ignores department, so every TabItemsPrice row with the same
                    ' WPX_Name contributes. The join in the 盈利分析 case also matches on Dpt.
                    sqlText += "from TabEngNum  a left join TabItemsPrice b on a.WPX_Name=b.WPX_Name " & vbCrLf
                    sqlText += "right join (" & vbCrLf
                    sqlText += "SELECT EngNum,WPX_Name," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)) as Create_Number,Avg(cast(G_Price as float))as G_Price," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)* cast([G_Price] as float)) as G_Money," & vbCrLf
                    sqlText += "sum( cast(H_Money as float)) as H_Money," & vbCrLf
                    sqlText += "sum(cast([Create_Number] as float)* cast([G_Price] as float) + cast(H_Money as float))  as ALlMoney" & vbCrLf
                    sqlText += "FROM [TabProductionRecords]" & vbCrLf
                    ' The caller's fragment filters only the production records inside c.
                    ' TabEngNum and TabItemsPrice rows are not restricted by it.
                    sqlText += value + vbCrLf
                    sqlText += "group by EngNum,WPX_Name" & vbCrLf
                    sqlText += ") c on a.EngNum=c.EngNum" & vbCrLf
                    sqlText += "group by c.EngNum,c.WPX_Name,c.Create_Number,c.G_Price," & vbCrLf
                    sqlText += "c.G_Money,c.H_Money,c.ALlMoney) a" & vbCrLf
                    sqlText += "order by a.EngNum asc" & vbCrLf
                    D = GGL.dataset(sqlText).Tables(0)
                    U.DataSource = GGL.HasTab(D, Has11())
                    loadWidth11(U)
                    ' sumcolumnA is used because this result has the single-space difference
                    ' column that it also totals.
                    sumcolumnA(U)
            End Select
        End Sub
        ''' <summary>
        ''' 求和函数
        ''' </summary>
        ''' <param name="UGrid"></param>
        ''' <remarks></remarks>
        Public Sub sumcolumn(ByVal UGrid As Infragistics.Win.UltraWinGrid.UltraGrid, Optional ByVal Bnum As Int32 = 0)
            ' Adds Sum totals for G_Money, H_Money and ALlMoney on band Bnum, the top band by
            ' default. A Nothing grid is ignored. The band must already contain all three columns,
            ' and every SumStatistics query supplies them.
            If UGrid Is Nothing Then Exit Sub
            ' Clearing first leaves only this call's summaries. Switching reports on the same grid
            ' doesn't pile up totals from earlier calls, and the same keys can be added again.
            UGrid.DisplayLayout.Bands(Bnum).Summaries.Clear()
            ' The setting goes on the layout-wide Override, so the fixed bottom summary area
            ' applies to every band, not only Bnum.
            UGrid.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.BottomFixed
            ' UseSummaryPositionColumn places each total under its own source column.
            Dim Stot As Infragistics.Win.UltraWinGrid.SummarySettings = UGrid.DisplayLayout.Bands(Bnum).Summaries.Add("总金", Infragistics.Win.UltraWinGrid.SummaryType.Sum, UGrid.DisplayLayout.Bands(Bnum).Columns("G_Money"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn)
            ' The argument is the header caption, a string, so the :c specifier has no effect. The
            ' tooltip reads 总金额: followed by the caption text.
            Stot.ToolTipText = String.Format("总金额:{0:c}", Stot.SourceColumn.Header.Caption)
            Stot.DisplayFormat = "{0:c}"   ' 三个数字一组，每组用逗号分隔，保留两位小数
            Dim Stota As Infragistics.Win.UltraWinGrid.SummarySettings = UGrid.DisplayLayout.Bands(Bnum).Summaries.Add("总金02", Infragistics.Win.UltraWinGrid.SummaryType.Sum, UGrid.DisplayLayout.Bands(Bnum).Columns("H_Money"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn)
            Stota.ToolTipText = String.Format("总金额:{0:c}", Stota.SourceColumn.Header.Caption)
            Stota.DisplayFormat = "{0:c}"   ' 三个数字一组，每组用逗号分隔，保留两位小数
            Dim Stota1 As Infragistics.Win.UltraWinGrid.SummarySettings = UGrid.DisplayLayout.Bands(Bnum).Summaries.Add("总金03", Infragistics.Win.UltraWinGrid.SummaryType.Sum, UGrid.DisplayLayout.Bands(Bnum).Columns("ALlMoney"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn)
            Stota1.ToolTipText = String.Format("总金额:{0:c}", Stota1.SourceColumn.Header.Caption)
            Stota1.DisplayFormat = "{0:c}"   ' 三个数字一组，每组用逗号分隔，保留两位小数

        End Sub
        ''' <summary>
        ''' 求和函数
        ''' </summary>
        ''' <param name="UGrid"></param>
        ''' <remarks></remarks>
        Public Sub sumcolumnA(ByVal UGrid As Infragistics.Win.UltraWinGrid.UltraGrid, Optional ByVal Bnum As Int32 = 0)
            ' Same three totals as sumcolumn, plus a fourth Sum over the column named with exactly
            ' one space. That name must stay identical to the SQL alias, or the Columns lookup
            ' fails.
            If UGrid Is Nothing Then Exit Sub
            UGrid.DisplayLayout.Bands(Bnum).Summaries.Clear()
            UGrid.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.BottomFixed
            Dim Stot As Infragistics.Win.UltraWinGrid.SummarySettings = UGrid.DisplayLayout.Bands(Bnum).Summaries.Add("总金", Infragistics.Win.UltraWinGrid.SummaryType.Sum, UGrid.DisplayLayout.Bands(Bnum).Columns("G_Money"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn)
            Stot.ToolTipText = String.Format("总金额:{0:c}", Stot.SourceColumn.Header.Caption)
            Stot.DisplayFormat = "{0:c}"   ' 三个数字一组，每组用逗号分隔，保留两位小数
            Dim Stota As Infragistics.Win.UltraWinGrid.SummarySettings = UGrid.DisplayLayout.Bands(Bnum).Summaries.Add("总金02", Infragistics.Win.UltraWinGrid.SummaryType.Sum, UGrid.DisplayLayout.Bands(Bnum).Columns("H_Money"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn)
            Stota.ToolTipText = String.Format("总金额:{0:c}", Stota.SourceColumn.Header.Caption)
            Stota.DisplayFormat = "{0:c}"   ' 三个数字一组，每组用逗号分隔，保留两位小数
            Dim Stota1 As Infragistics.Win.UltraWinGrid.SummarySettings = UGrid.DisplayLayout.Bands(Bnum).Summaries.Add("总金03", Infragistics.Win.UltraWinGrid.SummaryType.Sum, UGrid.DisplayLayout.Bands(Bnum).Columns("ALlMoney"), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn)
            Stota1.ToolTipText = String.Format("总金额:{0:c}", Stota1.SourceColumn.Header.Caption)
            Stota1.DisplayFormat = "{0:c}"   ' 三个数字一组，每组用逗号分隔，保留两位小数
            Dim Stota3 As Infragistics.Win.UltraWinGrid.SummarySettings = UGrid.DisplayLayout.Bands(Bnum).Summaries.Add("总金04", Infragistics.Win.UltraWinGrid.SummaryType.Sum, UGrid.DisplayLayout.Bands(Bnum).Columns(" "), Infragistics.Win.UltraWinGrid.SummaryPosition.UseSummaryPositionColumn)
            ' The 利润 prefix labels this total as profit; as above, :c does not format the caption
            ' string.
            Stota3.ToolTipText = String.Format("利润:{0:c}", Stota3.SourceColumn.Header.Caption)
            Stota3.DisplayFormat = "{0:c}"   ' 三个数字一组，每组用逗号分隔，保留两位小数

        End Sub
        ''' <summary>
        ''' Maps each column alias of the per-department, per-date query to its displayed caption.
        ''' Keys must match the SQL aliases letter for letter, including ALlMoney. Hashtable.Add
        ''' throws on a repeated key, so each alias appears once.
        ''' </summary>
        Private Function Has01() As Hashtable
            Dim tab As New Hashtable
            tab.Add("Production", "生产部")
            tab.Add("StartDate", "生产日期")
            tab.Add("G_Money", "生产金额")
            tab.Add("H_Money", "打版金额")
            tab.Add("ALlMoney", "总金额")
            tab.Add("Create_Number", "生产数量")
            tab.Add("G_Price", "工价")
            Return tab
        End Function

        ''' <summary>
        ''' Sets widths on the top band, and every name must be a column of the bound table.
        ''' Create_Number and G_Price are not listed and keep the grid's own width.
        ''' </summary>
        Private Sub loadWidth01(ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
            With u.DisplayLayout.Bands(0)
                .Columns("Production").Width = 88
                .Columns("StartDate").Width = 95
                .Columns("G_Money").Width = 100
                .Columns("H_Money").Width = 150
                .Columns("ALlMoney").Width = 150
            End With
        End Sub
        ''' <summary>
        ''' Same aliases as Has01 without StartDate. G_Money gets the caption 生产工价金额 here instead of
        ''' 生产金额.
        ''' </summary>
        Private Function Has02() As Hashtable
            Dim tab As New Hashtable
            tab.Add("Production", "生产部")
            tab.Add("G_Money", "生产工价金额")
            tab.Add("H_Money", "打版金额")
            tab.Add("ALlMoney", "总金额")
            tab.Add("Create_Number", "生产数量")
            tab.Add("G_Price", "工价")
            Return tab
        End Function
        ''' <summary>
        ''' Same widths as loadWidth01, minus StartDate.
        ''' </summary>
        Private Sub loadWidth02(ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
            With u.DisplayLayout.Bands(0)
                .Columns("Production").Width = 88
                .Columns("G_Money").Width = 100
                .Columns("H_Money").Width = 150
                .Columns("ALlMoney").Width = 150
            End With
        End Sub
        ''' <summary>
        ''' Captions for the all-departments-by-date report, keyed on StartDate instead of
        ''' Production.
        ''' </summary>
        Private Function Has03() As Hashtable
            Dim tab As New Hashtable
            tab.Add("StartDate", "生产日期")
            tab.Add("G_Money", "生产金额")
            tab.Add("H_Money", "打版金额")
            tab.Add("ALlMoney", "总金额")
            tab.Add("Create_Number", "生产数量")
            tab.Add("G_Price", "工价")
            Return tab
        End Function
        ''' <summary>
        ''' Date width 95 matches loadWidth01, so the same column looks alike across reports.
        ''' </summary>
        Private Sub loadWidth03(ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
            With u.DisplayLayout.Bands(0)
                .Columns("StartDate").Width = 95
                .Columns("G_Money").Width = 100
                .Columns("H_Money").Width = 150
                .Columns("ALlMoney").Width = 150
            End With
        End Sub
        ''' <summary>
        ''' Captions for the single-row total report, which has no grouping column.
        ''' </summary>
        Private Function Has04() As Hashtable
            Dim tab As New Hashtable
            tab.Add("G_Money", "生产金额")
            tab.Add("H_Money", "打版金额")
            tab.Add("ALlMoney", "总金额")
            tab.Add("Create_Number", "生产数量")
            tab.Add("G_Price", "工价")
            Return tab
        End Function
        ''' <summary>
        ''' Only the three money columns get widths, since the single-row report has no key column.
        ''' </summary>
        Private Sub loadWidth04(ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
            With u.DisplayLayout.Bands(0)
                .Columns("G_Money").Width = 100
                .Columns("H_Money").Width = 150
                .Columns("ALlMoney").Width = 150
            End With
        End Sub
        ''' <summary>
        ''' Captions for the report grouped by date, department, EngNum and WPX_Name. Production is
        ''' captioned 生产部门 here, not 生产部 as in Has01.
        ''' </summary>
        Private Function Has05() As Hashtable
            Dim tab As New Hashtable
            tab.Add("StartDate", "生产日期")
            tab.Add("Production", "生产部门")
            tab.Add("EngNum", "工程单")
            tab.Add("WPX_Name", "品名")
            tab.Add("G_Money", "生产金额")
            tab.Add("H_Money", "打版金额")
            tab.Add("ALlMoney", "总金额")
            tab.Add("Create_Number", "生产数量")
            tab.Add("G_Price", "工价")
            Return tab
        End Function
        ''' <summary>
        ''' WPX_Name gets the widest key width, 118; the money columns reuse the 100/150/150 pattern
        ''' of every other loadWidth.
        ''' </summary>
        Private Sub loadWidth05(ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
            With u.DisplayLayout.Bands(0)
                .Columns("StartDate").Width = 95
                .Columns("Production").Width = 88
                .Columns("EngNum").Width = 88
                .Columns("WPX_Name").Width = 118
                .Columns("G_Money").Width = 100
                .Columns("H_Money").Width = 150
                .Columns("ALlMoney").Width = 150
            End With
        End Sub
        ''' <summary>
        ''' Same as Has05 without StartDate, matching the query grouped by EngNum, WPX_Name and
        ''' Production.
        ''' </summary>
        Private Function Has06() As Hashtable
            Dim tab As New Hashtable
            tab.Add("Production", "生产部门")
            tab.Add("EngNum", "工程单")
            tab.Add("WPX_Name", "品名")
            tab.Add("G_Money", "生产金额")
            tab.Add("H_Money", "打版金额")
            tab.Add("ALlMoney", "总金额")
            tab.Add("Create_Number", "生产数量")
            tab.Add("G_Price", "工价")
            Return tab
        End Function
        ''' <summary>
        ''' Same widths as loadWidth05, minus StartDate.
        ''' </summary>
        Private Sub loadWidth06(ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
            With u.DisplayLayout.Bands(0)
                .Columns("Production").Width = 88
                .Columns("EngNum").Width = 88
                .Columns("WPX_Name").Width = 118
                .Columns("G_Money").Width = 100
                .Columns("H_Money").Width = 150
                .Columns("ALlMoney").Width = 150
            End With
        End Sub
        ''' <summary>
        ''' Captions for the EngNum and WPX_Name report; neither department nor date appears.
        ''' </summary>
        Private Function Has07() As Hashtable
            Dim tab As New Hashtable
            tab.Add("EngNum", "工程单")
            tab.Add("WPX_Name", "品名")
            tab.Add("G_Money", "生产金额")
            tab.Add("H_Money", "打版金额")
            tab.Add("ALlMoney", "总金额")
            tab.Add("Create_Number", "生产数量")
            tab.Add("G_Price", "工价")
            Return tab
        End Function
        ''' <summary>
        ''' Only EngNum and WPX_Name as keys, then the standard money widths.
        ''' </summary>
        Private Sub loadWidth07(ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
            With u.DisplayLayout.Bands(0)
                .Columns("EngNum").Width = 88
                .Columns("WPX_Name").Width = 118
                .Columns("G_Money").Width = 100
                .Columns("H_Money").Width = 150
                .Columns("ALlMoney").Width = 150
            End With
        End Sub
        ''' <summary>
        ''' Captions for the WPX_Name-only report.
        ''' </summary>
        Private Function Has08() As Hashtable
            Dim tab As New Hashtable
            tab.Add("WPX_Name", "品名")
            tab.Add("G_Money", "生产金额")
            tab.Add("H_Money", "打版金额")
            tab.Add("ALlMoney", "总金额")
            tab.Add("Create_Number", "生产数量")
            tab.Add("G_Price", "工价")
            Return tab
        End Function
        ''' <summary>
        ''' A single key column at width 118, then the money columns.
        ''' </summary>
        Private Sub loadWidth08(ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
            With u.DisplayLayout.Bands(0)
                .Columns("WPX_Name").Width = 118
                .Columns("G_Money").Width = 100
                .Columns("H_Money").Width = 150
                .Columns("ALlMoney").Width = 150
            End With
        End Sub
        ''' <summary>
        ''' Captions for the WPX_Name-by-date report.
        ''' </summary>
        Private Function Has09() As Hashtable
            Dim tab As New Hashtable
            tab.Add("StartDate", "生产日期")
            tab.Add("WPX_Name", "品名")
            tab.Add("G_Money", "生产金额")
            tab.Add("H_Money", "打版金额")
            tab.Add("ALlMoney", "总金额")
            tab.Add("Create_Number", "生产数量")
            tab.Add("G_Price", "工价")
            Return tab
        End Function
        ''' <summary>
        ''' Date width 95 and name width 118, as in the other reports that show these columns.
        ''' </summary>
        Private Sub loadWidth09(ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
            With u.DisplayLayout.Bands(0)
                .Columns("StartDate").Width = 95
                .Columns("WPX_Name").Width = 118
                .Columns("G_Money").Width = 100
                .Columns("H_Money").Width = 150
                .Columns("ALlMoney").Width = 150
            End With
        End Sub
        ''' <summary>
        ''' Captions for the 盈利分析 result: the production aliases plus DD_Number, B_Price and B_Money
        ''' from the joined tables.
        ''' </summary>
        Private Function Has10() As Hashtable
            Dim tab As New Hashtable
            tab.Add("Production", "生产部门")
            tab.Add("EngNum", "工程单")
            tab.Add("WPX_Name", "品名")
            tab.Add("DD_Number", "订单数量")
            tab.Add("B_Price", "报价单价")
            tab.Add("B_Money", "报价金额")
            tab.Add("Create_Number", "生产数量")
            tab.Add("G_Price", "工价")

            ' G_Money is captioned 工价金额 here, a different label from the 生产金额 used in most other
            ' maps.
            tab.Add("G_Money", "工价金额")
            tab.Add("H_Money", "打版金额")
            tab.Add("ALlMoney", "总金额")
            Return tab
        End Function

    End Class

End Class
