' Records and shows warehouse stock counts for raw materials. CreatePd checks that the passed rows
' show receipt or issue activity, makes sure the current year's detail table exists, and rebuilds
' the UNION ALL view over every yearly table. It then runs one SQL batch. The batch stamps
' approved slips with the count ID, totals them per item and adds the previous count's closing
' figures as openings. It writes the rows through the view and inserts the TabPD header. loadPDWPX
' reads one count back through the same view into a grid captioned by haswpx, and the remaining
' helpers size and caption a grid of order, quote and labour amounts.
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win

Partial Public Class HZStore
    Partial Public Class Warehouse

        ''' <summary>
        ''' Sets fixed widths on the first band. It matches loadWidth11 except that it also sizes
        ''' Production, so every named column must exist in the bound data.
        ''' </summary>
        Private Sub loadWidth10(ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
            With u.DisplayLayout.Bands(0)
                .Columns("Production").Width = 66
                .Columns("EngNum").Width = 66
                .Columns("WPX_Name").Width = 98
                .Columns("DD_Number").Width = 55
                .Columns("B_Price").Width = 50
                .Columns("B_Money").Width = 55
                .Columns("Create_Number").Width = 50
                .Columns("G_Price").Width = 50
                .Columns("G_Money").Width = 55
                .Columns("H_Money").Width = 55

                .Columns("ALlMoney").Width = 55
            End With
        End Sub
        ''' <summary>
        ''' Maps each column key that loadWidth11 sizes to its Chinese caption. Every key is
        ''' distinct, so no Add call raises the Hashtable duplicate-key exception.
        ''' </summary>
        Private Function Has11() As Hashtable
            Dim Hash As New Hashtable
            Hash.Add("EngNum", "工程单")
            Hash.Add("WPX_Name", "品名")
            Hash.Add("DD_Number", "订单数量")
            Hash.Add("B_Price", "报价单价")
            Hash.Add("B_Money", "报价金额")
            Hash.Add("Create_Number", "生产数量")
            Hash.Add("G_Price", "工价")
            Hash.Add("G_Money", "工价金额")
            Hash.Add("H_Money", "打版金额")
            Hash.Add("ALlMoney", "总金额")
            Return Hash
        End Function
        Private Sub loadWidth11(ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
            With u.DisplayLayout.Bands(0)
                .Columns("EngNum").Width = 66
                .Columns("WPX_Name").Width = 98
                .Columns("DD_Number").Width = 55
                .Columns("B_Price").Width = 50
                .Columns("B_Money").Width = 55
                .Columns("Create_Number").Width = 50
                .Columns("G_Price").Width = 50
                .Columns("G_Money").Width = 55
                .Columns("H_Money").Width = 55
                .Columns("ALlMoney").Width = 55
            End With
        End Sub

        '单头加载仓库盘点数据
        Public Sub loadPDWPX(ByVal u As UltraGrid, Optional ByVal Key As String = "")
            Dim Sql As String = ""
            Sql = Sql & " SELECT a.[PD_ID], [WPX_ID], [WPX_Name], [CCR_Count], [CCC_Count], [PD_LastNumber],[CCR_Number], [CCC_Number],[PD_ThisNumber], [PD_LastMoney],[CCR_Money], [CCC_Money], [PD_ThisMoney], " & vbCrLf
            Sql = Sql & " c.LastName,b.PD_PsnII,b.PD_DateTime "
            Sql = Sql & "  FROM [VTabPDIIMXWPX] a inner join TabPD b on a.PD_ID=b.PD_ID inner join TabEmployees c on c.EmployeeID=b.PD_Psn where b.PD_ID='" & Replace(Key, "'", "''") & "' "

            ' Builds the query that is run: one row per item line of the count whose PD_ID equals
            ' Key. The counter's name, the supervisor and the time from the TabPD header repeat on
            ' every row. Left joins keep lines whose employee, item or type record is missing,
            ' with nulls in those columns. Doubling single quotes keeps Key a single string
            ' literal.
            Sql = "SELECT " & vbCrLf
            Sql += "E.WPL_Name, a.[WPX_ID], d.[WPX_Name]," & vbCrLf
            Sql += "d.WPX_GG,D.dw, a.[PD_LastNumber]," & vbCrLf
            Sql += "a.[PD_LastMoney],a.[CCR_Number],a.[CCR_Money]," & vbCrLf
            Sql += "a.[CCC_Number],  a.[CCC_Money], a.[PD_ThisNumber]," & vbCrLf
            Sql += "a.[PD_ThisMoney],a.[CCR_Count], a.[CCC_Count]," & vbCrLf
            Sql += "c.LastName,b.PD_PsnII,a.[PD_ID]," & vbCrLf
            Sql += "b.PD_DateTime   FROM [VTabPDIIMXWPX] a " & vbCrLf
            Sql += "inner join TabPD b on a.PD_ID=b.PD_ID " & vbCrLf
            Sql += "left join TabEmployees c on c.EmployeeID=b.PD_Psn " & vbCrLf
            Sql += "left join TabWP d on a.WPX_ID=d.WPX_ID" & vbCrLf
            Sql += "left join TabWPType e on d.WPL_ID=e.WPL_ID" & vbCrLf
            Sql += "where b.PD_ID='" & Replace(Key, "'", "''") & "'" & vbCrLf

            ' Only the first result table is used.
            Dim Dt As DataTable = GGL.DataSet(Sql).Tables(0)
            ' The grid's data comes from GGL.HasTab given the rows and the haswpx caption table.
            ' Every column key set below must still exist on band 0 of that result.
            u.DataSource = GGL.HasTab(Dt, haswpx)

            ' The detail tables store these counts as varchar, so the integer style only affects
            ' how the grid shows and edits them.
            u.DisplayLayout.Bands(0).Columns("CCR_Count").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Integer
            u.DisplayLayout.Bands(0).Columns("CCC_Count").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Integer
            u.DisplayLayout.Bands(0).Columns("PD_ID").Width = 80
            u.DisplayLayout.Bands(0).Columns("WPX_ID").Width = 88
            u.DisplayLayout.Bands(0).Columns("WPX_Name").Width = 158
            u.DisplayLayout.Bands(0).Columns("CCR_Count").Width = 20
            u.DisplayLayout.Bands(0).Columns("CCC_Count").Width = 20
            u.DisplayLayout.Bands(0).Columns("CCR_Number").Width = 77
            u.DisplayLayout.Bands(0).Columns("CCC_Number").Width = 77
            u.DisplayLayout.Bands(0).Columns("PD_LastNumber").Width = 77
            u.DisplayLayout.Bands(0).Columns("PD_ThisNumber").Width = 77
            u.DisplayLayout.Bands(0).Columns("PD_LastMoney").Width = 77
            u.DisplayLayout.Bands(0).Columns("CCR_Money").Width = 77
            u.DisplayLayout.Bands(0).Columns("CCC_Money").Width = 77


            ' This block runs after the widths above, so PD_ID ends up 55 wide, not 80.
            With u.DisplayLayout.Bands(0)
                .Columns("WPL_Name").Width = 66
                .Columns("WPX_GG").Width = 50
                .Columns("dw").Width = 45
                .Columns("LastName").Width = 55
                .Columns("PD_PsnII").Width = 55
                .Columns("PD_ID").Width = 55
                .Columns("PD_DateTime").Width = 85
            End With

            ' A click on any cell selects the whole row.
            u.DisplayLayout.Bands(0).Override.CellClickAction = CellClickAction.RowSelect

        End Sub
        ''' <summary>
        ''' Captions for the columns that loadPDWPX selects, keyed by column name.
        ''' </summary>
        Private Function haswpx() As Hashtable
            Dim hs As New Hashtable
            hs.Add("WPX_ID", "材料编号")
            hs.Add("CCR_Count", "入库次数")
            ' The key here ends in a space, so it differs from the plain CCC_Count key added
            ' further down, and both Add calls succeed.
            hs.Add("CCC_Count ", "出库次数")
            hs.Add("CCR_Number", "入库数量")
            hs.Add("CCC_Number", "出库数量")
            hs.Add("CCR_Money", "入库金额")
            hs.Add("CCC_Money", "出库金额")
            hs.Add("PD_LastNumber", "期初数量")
            hs.Add("PD_LastMoney", "期初金额")
            hs.Add("PD_ThisNumber", "期末数量")
            hs.Add("PD_ThisMoney", "期末金额")
            hs.Add("WPX_Name", "材料")
            hs.Add("PD_ID", "盘点ID")
            hs.Add("CCC_Count", "出库次数")
            hs.Add("LastName", "盘点人")
            hs.Add("PD_PsnII", "监盘人")
            hs.Add("PD_DateTime", "盘点时间")
            hs.Add("WPL_Name", "类别")
            hs.Add("WPX_GG", "规格")
            hs.Add("dw", "单位")

            Return hs
        End Function


        ''' <summary>
        ''' Creates the yearly detail table for fDateKey if it is missing, then creates or alters
        ''' VTabPDIIMXWPX so that it unions every table whose name starts with TabPDIIMXWPX.
        ''' CreatePd calls it before inserting through that view.
        ''' </summary>
        Public Sub CreateCCRMXWPXPd(ByVal fDateKey As String)
            Dim sqlUsed As String
            Dim sql As String
            Dim TabPrefix As String = "TabPDIIMXWPX"
            Dim newTabName As String = "TabPDIIMXWPX"
            Dim newVName As String = "VTabPDIIMXWPX"
            ' For a key K the table is named TabPDIIMXWPXK, one table per key.
            newTabName = newTabName & fDateKey
            sql = ""
            ' The sysobjects check for a user table of that name makes the call repeatable: a
            ' second call with the same key creates nothing.
            sql = sql & "if not exists ( select name from sysobjects where name=N'" & newTabName & "' and type ='u' ) " & vbCrLf
            sql = sql & "  begin  " & vbCrLf
            sql = sql & "  CREATE TABLE[" & newTabName & "] (  " & vbCrLf
            sql = sql & " [fDateKey] [varchar](100)  COLLATE Chinese_PRC_CI_AS NOT NULL,  " & vbCrLf
            sql = sql & " [PDMX_ID] [varchar](200) COLLATE Chinese_PRC_CI_AS NOT NULL," & vbCrLf
            sql = sql & " [PD_ID] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL , " & vbCrLf
            sql = sql & " [WPX_ID] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [WPX_Name] [varchar] (500) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [CCR_Count] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [CCC_Count] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [CCR_Number] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [CCC_Number] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [CCR_Money] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [CCC_Money] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [PD_LastNumber] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [PD_ThisNumber] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [PD_LastMoney] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [PD_ThisMoney] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            ' The primary key pairs the newid-generated PDMX_ID with fDateKey, so the partitioning
            ' column is part of the key as SQL Server partitioned views require.
            sql = sql & " PRIMARY KEY  CLUSTERED " & vbCrLf
            sql = sql & " (" & vbCrLf
            sql = sql & " [PDMX_ID]," & vbCrLf
            sql = sql & " [fDateKey]" & vbCrLf
            sql = sql & " )  ON [PRIMARY] , " & vbCrLf
            ' The CHECK pins fDateKey to this table's single value. Through the UNION ALL view,
            ' SQL Server then sends each inserted row to the table whose constraint matches its
            ' fDateKey.
            sql = sql & " check ([fDateKey]='" & fDateKey & "') " & vbCrLf
            sql = sql & " ) ON [PRIMARY] " & vbCrLf
            sql = sql & " end  ; " & vbCrLf
            If GGL.ExcQSQL(sql) = -1 Then

            Else

            End If
            '重建视图
            Dim sqlstr As String = ""
            ' An empty scalar result is taken to mean the view does not exist yet.
            sqlUsed = "select name from sysobjects where name=N'" & newVName & "' and type ='V'"
            If GGL.ExcScalar(sqlUsed) = "" Then
                Dim tabSql As String
                Dim objectQuery As String = ""
                ' This LIKE also matches the table just created, so the rebuilt view includes it.
                ' The view name itself starts with V, so it never matches.
                tabSql = "select name from sysobjects where name like '" & TabPrefix & "%'"
                sqlstr = sqlstr & ""
                sqlstr = sqlstr & " create view [" & newVName & "] "
                sqlstr = sqlstr & "  as "
                ' row(0) is the table name. Every matched table must have the same column layout
                ' for the union of SELECT * to work.
                For Each row In GGL.DataSet(tabSql).Tables(0).Rows
                    objectQuery = objectQuery + ("select * from " & row(0))
                    objectQuery = objectQuery & " union all "
                Next
                ' Removes the trailing " union all ", which is exactly 11 characters (space,
                ' union, space, all, space). With no matched tables the string would be empty and
                ' Remove would throw.
                objectQuery = objectQuery.Remove(objectQuery.Length - 11, 11)
                sqlstr = sqlstr & objectQuery
            Else
                ' ALTER re-lists all yearly tables, so a table created for a new year joins an
                ' existing view.
                sqlstr = " ALTER  view [" & newVName & "]  as  "
                Dim objectQuery As String = ""
                Dim tabSql As String
                tabSql = "select name from sysobjects where name like '" & TabPrefix & "%'"
                For Each row In GGL.DataSet(tabSql).Tables(0).Rows
                    objectQuery = objectQuery + ("select * from " & row(0))
                    objectQuery = objectQuery & " union all "
                Next
                objectQuery = objectQuery.Remove(objectQuery.Length - 11, 11)
                sqlstr = sqlstr & objectQuery
            End If
            If GGL.ExcQSQL(sqlstr) = -1 Then

            End If
        End Sub
        ''' <summary>
        ''' Stamps all approved slips that have no PDID yet with pdID, records one count from the
        ''' slips that carry pdID, and carries forward the latest count's closing balances.
        ''' </summary>
        Public Sub CreatePd(ByVal sql As String, ByVal Tab As DataTable, ByVal pdID As String, ByVal userLog As String, ByVal Juser As String, ByVal PDDate As String)

            ' Counts rows of Tab that show at least one receipt or issue. CCCount is checked only
            ' when CCRCount reads as zero, so a row with both is counted once.
            Dim CountableRows As Integer = 0
            For Each row In Tab.Rows
                ' After trimming and removing spaces only the exact text 0 counts as none. An
                ' empty value or 0.0 counts as activity.
                If row("CCRCount").ToString.Trim.Replace(" ", "") <> "0" Then
                    '存在入库单据
                    CountableRows = CountableRows + 1
                Else
                    If row("CCCount").ToString.Trim.Replace(" ", "") <> "0" Then
                        '存在出库单据
                        CountableRows = CountableRows + 1
                    End If
                End If
            Next
            Dim fDateKey As String
            ' With no countable rows nothing is written and no slip is stamped.
            If CountableRows = 0 Then
                MsgBox("请确定是否有可盘点的原材料/或已盘点过", MsgBoxStyle.Information, GGL.Company)
                Exit Sub
            Else
                ' Now.Year is converted to text, so each calendar year's rows go to that year's
                ' table and must pass its CHECK.
                fDateKey = Now.Year
                ' Must run before the batch, because the INSERT into VTabPDIIMXWPX needs the
                ' year's table to be inside the view.
                CreateCCRMXWPXPd(fDateKey)

                ' Builds the per-item totals into the temp table #VTabPDIIMXWPX.
                sql = ""
                ' fullName joins name, GG, YS and TM, each stripped of spaces with null read as
                ' empty, separated by single spaces. For example "A B" with GG "10" and empty YS
                ' and TM gives "AB 10" plus two trailing spaces.
                sql = sql & " select replace(isnull(dd.wpx_name,''),' ','')+' '+replace(isnull(dd.WPX_GG,''),' ','')+' '+ replace(isnull(dd.WPX_YS,''),' ','') +' '+replace(isnull(dd.WPX_TM,''),' ','')   " & vbCrLf
                ' Closing = opening + received − issued. For example, 10 opening, 5 received and 3
                ' issued gives PD_ThisNumber 12, and the money columns work the same way.
                sql = sql & "  as fullName,cast(pd_LastNumber as numeric(18,4)) + cast(CCR_Number as numeric(18,4)) - cast(CCC_Number as numeric(18,4)) as PD_ThisNumber ,Pd_LastMoney +CCR_Money -CCC_Money as PD_ThisMoney , " & vbCrLf
                sql = sql & " bb.* ,'" & Replace(pdID, "'", "''") & "'as PDID ,newid() as  PDMX_ID ,'" & fDateKey & "' as fDateKey " & vbCrLf
                sql = sql & " into #VTabPDIIMXWPX "
                sql = sql & " from ( " & vbCrLf
                ' Sums the three branches below per item, so an item with only receipts, only
                ' issues or only an opening balance still gets one row with zeros for the rest.
                sql = sql & "  select DIstinct wpx_id ,sum(CCRCount) as CCRCount, sum(CCCCount) as CCCount, " & vbCrLf
                sql = sql & "  sum(CCR_Number) as CCR_Number ,sum(CCC_Number) as CCC_Number,sum(CCR_Money) as CCR_Money," & vbCrLf
                sql = sql & "  sum(CCC_Money) as CCC_Money,sum(PD_LastNumber) as pd_LastNumber ,sum(PD_LastMoney) as Pd_LastMoney " & vbCrLf
                sql = sql & "   from ( " & vbCrLf
                ' Receipt branch: per item, the slip-line count, quantity and amount, with zeros
                ' in the issue and opening columns.
                sql = sql & "  select distinct WPX_ID, sum(CCRCount)as CCRCount  ,CCCCount=0,sum(CCR_Number) as CCR_Number ,CCC_Number=0, " & vbCrLf
                sql = sql & "  sum(ALLMoney) as CCR_Money , CCC_Money=0 , PD_LastNumber=0 , PD_LastMoney =0 " & vbCrLf
                sql = sql & "  from ( " & vbCrLf
                ' Each group's amount is summed quantity times that unit price. For example, 4
                ' units at 2.5 gives 10.
                sql = sql & "  select distinct WPX_ID,COUNT (wpx_id) as CCRCount,sum(cast(SH_Number as numeric(18,4))) as CCR_Number,cast(SH_Price as money) as CCR_Price ," & vbCrLf
                sql = sql & " sum(cast(SH_Number as numeric(18,4))) * cast(SH_Price as money) as ALLMoney  from VTabCCRMXWPX a " & vbCrLf
                sql = sql & " inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID " & vbCrLf
                ' Only the slips that the UPDATEs at the start stamped with pdID are counted, so
                ' nothing is counted twice and nothing is stamped uncounted.
                sql = sql & " where pdid='" & Replace(pdID, "'", "''") & "' and b.SH_Staus='已审核'" & vbCrLf
                sql = sql & "  group by CCR_Number,WPX_ID,CCR_Price,SH_Price  ) a group by wpx_id " & vbCrLf

                sql = sql & "  union all " & vbCrLf
                ' Issue branch, built the same way from the issue slips stamped with pdID.
                sql = sql & "  select distinct WPX_ID,  CRCount=0, sum(CCCCount) as CCCCount ,CCR_Number=0 ,sum(CCC_Number) as CCC_Number ," & vbCrLf
                sql = sql & "  CCR_Money =0,sum(ALLMoney) as CCC_Money , PD_LastNumber=0 , PD_LastMoney=0 from " & vbCrLf
                sql = sql & "  ( " & vbCrLf
                sql = sql & " select distinct WPX_ID,count(wpx_id) as CCCCount , " & vbCrLf
                sql = sql & " sum(cast(SH_Number as numeric(18,4))) as CCC_Number,cast(SH_Price as money) as CCC_Price ,sum(cast(SH_Number as numeric(18,4))) * cast(SH_Price as money) as ALLMoney " & vbCrLf
                sql = sql & "  from VTabCCCMXWPX a " & vbCrLf
                sql = sql & " inner join VTabCCCDJ b on a.CCC_ID=b.CCC_ID " & vbCrLf
                sql = sql & "  where pdid='" & Replace(pdID, "'", "''") & "' and b.SH_Staus='已审核'" & vbCrLf
                sql = sql & "  group by WPX_ID,CCC_Number,CCC_Price,SH_Price " & vbCrLf
                sql = sql & " ) b group by wpx_id " & vbCrLf
                sql = sql & "  union all  " & vbCrLf
                ' Opening branch: counts and flows are zero text, and the closing figures of the
                ' last count become this count's openings.
                sql = sql & "  SELECT  [WPX_ID], [CCR_Count]='0',[CCC_Count]='0',[CCR_Number]='0',[CCC_Number]='0',[CCR_Money]='0',[CCC_Money]='0', " & vbCrLf
                ' Opening values are the closing values of the newest TabPD row. This runs before
                ' the new TabPD row is inserted, so it reads the previous count. With no earlier
                ' count it returns no rows and the opening is zero.
                sql = sql & "  cast([PD_ThisNumber] as numeric(18,4)) as PD_ThisNumber ,cast([PD_ThisMoney] as money)as PD_ThisMoney  FROM [VTabPDIIMXWPX] where PD_ID=(select top 1 PD_ID from dbo.TabPD order by  pd_Datetime desc ) " & vbCrLf
                sql = sql & "  ) cc " & vbCrLf
                ' The inner join with TabWP drops any item that has no TabWP row, so it gets no
                ' detail line.
                sql = sql & "  group by cc.wpx_id ) bb inner join TabWP dd on bb.wpx_id=dd.wpx_id  " & vbCrLf
                Dim str As String = ""

                str = str & sql & ";"
                ' The temp table's columns map by position: fullName, the two closing values, the
                ' nine bb columns, PDID, PDMX_ID and fDateKey fill these fifteen columns in order.
                str = str & " insert into VTabPDIIMXWPX (WPX_Name,PD_ThisNumber,PD_ThisMoney, " & vbCrLf
                str = str & " WPX_ID,CCR_Count,CCC_Count,CCR_Number,CCC_Number,CCR_Money, " & vbCrLf
                str = str & " CCC_Money,pd_LastNumber,Pd_LastMoney ,PD_ID,PDMX_ID,fDateKey) " & vbCrLf
                str = str & " select *  from  #VTabPDIIMXWPX ;"
                ' The temp table is dropped in the same batch, so the next call can create it
                ' again.
                str = str & " drop table #VTabPDIIMXWPX ;"
                Dim sql2 As String = ""
                ' Header row: PD_Psn takes userLog and PD_PsnII takes Juser.
                sql2 = sql2 & " INSERT INTO [TabPD]([PD_ID], [PD_Psn], [PD_PsnII], [PD_DateTime]) " & vbCrLf
                sql2 = sql2 & " VALUES( '" & Replace(pdID, "'", "''") & "','" & Replace(userLog, "'", "''") & "','" & Replace(Juser, "'", "''") & "','" & Replace(PDDate, "'", "''") & "') ;" & vbCrLf
                str = str & sql2 & vbCrLf

                Dim updateCCR_Count As String = " " & vbCrLf
                ' Stamping comes first and the totals read the stamped slips, so a slip approved
                ' while the batch runs is left whole for the next count.
                updateCCR_Count = updateCCR_Count & " UPDATE [VTabCCRDJ] SET [PDID]='" & Replace(pdID, "'", "''") & "' WHERE  pdid is null and SH_Staus='已审核' ;" & vbCrLf
                updateCCR_Count = updateCCR_Count & " UPDATE [VTabCCCDJ] SET [PDID]= '" & Replace(pdID, "'", "''") & "' WHERE  pdid is null and SH_Staus='已审核' ;" & vbCrLf

                str = updateCCR_Count & str
                ' A positive return from GGL.ExcQSQL is taken as success. Only then are the
                ' caller's rows cleared.
                If GGL.ExcQSQL(str) > 0 Then
                    MsgBox("盘点成功", MsgBoxStyle.Information, GGL.Company)
                    Tab.Rows.Clear()
                Else
                    MsgBox("盘点失败", MsgBoxStyle.Information, GGL.Company)
                End If
            End If
        End Sub


    End Class
End Class
