Partial Public Class HZStore
    '采购申购专用表
    Partial Public Class Procurement


        '查看原材料计划数据集
        Public Function Plan(ByVal key As String) As DataSet
            ' Returns open plan rows for material key, each with its outstanding quantity, plus a
            ' second result table holding the total of those quantities.
            Dim sqlstr As String = ""
            ' Quotes are doubled once, and the escaped key is reused in both filters below.
            key = Replace(key, "'", "''")
            sqlstr = sqlstr & "SELECT a.[id],a.[StartDate], a.[EngNum]," & vbCrLf
            sqlstr = sqlstr & "a.[WPX_Name],a.[MaterialId], a.[Materials], " & vbCrLf
            sqlstr = sqlstr & "a.[Sfts],a.[Customer],a.[Number], " & vbCrLf
            sqlstr = sqlstr & "b.SH_Number," & vbCrLf
            ' ctynum is the planned Number minus the quantity already issued for the same material
            ' and order. For example, a plan of 500 with 120 issued gives 380, and a plan with no
            ' issues keeps 500 through isnull. The empty ' ' column is blank in every row.
            sqlstr = sqlstr & "(cast(a.Number as float)-isnull(b.SH_Number,0)) as ctynum ,a.[Staus],'' AS ' '" & vbCrLf
            sqlstr = sqlstr & " FROM [TabEngNumPlan] a " & vbCrLf
            sqlstr = sqlstr & "left join (" & vbCrLf
            ' Issues are summed per material and GC_ID, and each plan row takes the sum whose
            ' GC_ID equals its EngNum.
            sqlstr = sqlstr & "select a.WPX_ID,b.GC_ID,sum(cast(a.SH_Number as float)) as SH_Number" & vbCrLf
            sqlstr = sqlstr & "from VTabCCCMXWPX a inner join VTabCCCDJ b" & vbCrLf
            sqlstr = sqlstr & "on a.CCC_ID=b.CCC_ID where a.WPX_ID='" & key & "'" & vbCrLf
            sqlstr = sqlstr & "group by a.WPX_ID,b.GC_ID" & vbCrLf
            sqlstr = sqlstr & ") b on a.MaterialId=b.WPX_ID and a.EngNum=b.GC_ID" & vbCrLf
            ' Plans with Staus '已取消' or '已完成' are left out.
            sqlstr = sqlstr & " where MaterialId='" & key & "'and a.Staus<>'已取消'and a.Staus<>'已完成'" & vbCrLf
            sqlstr = sqlstr & " order by a.StartDate asc" & vbCrLf
            ' COMPUTE adds a separate result set with the grand total. This is why the whole
            ' DataSet is returned instead of one table.
            sqlstr = sqlstr & " compute sum(cast(a.Number as float)-isnull(b.SH_Number,0)) " & vbCrLf
            Return GGL.dataset(sqlstr)
        End Function
        Public Function WPX_KC(ByVal key As String) As DataTable
            Dim sql As String = ""
            key = Replace(key, "'", "''")
            ' Stock figures for the single item key. Receipts and issues count only when their
            ' header's SH_Staus is '已审核'.
            sql = sql & "select a.wpx_id,replace(isnull(a.wpx_name,''),' ','')+' '+replace(isnull(a.WPX_GG,''),' ','')+' '+ replace(isnull(a.WPX_YS,''),' ','') +' '+replace(isnull(a.WPX_TM,''),' ','') as fullName ," & vbCrLf
            sql = sql & " a.dw,isnull(b.CCR_Number,'0') as CCR_Number ," & vbCrLf
            sql = sql & " isnull(b.CCC_Number,'0') as CCC_Number,isnull(b.CCCun_Number,'0') as CCCun_Number " & vbCrLf

            sql = sql & " from TabWP a " & vbCrLf
            sql = sql & " left join   ( " & vbCrLf
            sql = sql & " select wpx_id,sum(SH_Number)as CCR_Number,sum(CCC_Number) " & vbCrLf
            ' The union carries receipts as CCR_Number with 0 issued and issues as CCC_Number with
            ' 0 received. One group by then gives in, out and balance. For example, 80 received
            ' and 25 issued leave 55.
            sql = sql & "as CCC_Number,sum(SH_Number-CCC_Number) as CCCun_Number from " & vbCrLf
            sql = sql & " ( " & vbCrLf
            sql = sql & "select wpx_id,SH_Number,CCC_Number=0 from VTabCCRMXWPX  a " & vbCrLf
            sql = sql & " inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID where b.SH_Staus='已审核' " & vbCrLf
            sql = sql & " union all" & vbCrLf
            sql = sql & "select wpx_id,CCR_Number=0,SH_Number FROM VTabCCCMXWPX a " & vbCrLf
            sql = sql & " inner join VTabCCCDJ b on a.CCC_ID=b.CCC_ID where b.SH_Staus='已审核'  )a " & vbCrLf
            ' The left join keeps the item even with no reviewed movement, and its three figures
            ' come back as '0'.
            sql = sql & "group by wpx_id ) b  on a.wpx_id=b.wpx_id  where a.WPX_ID='" & key & "'" & vbCrLf
            Return GGL.dataset(sql).Tables(0)
        End Function
        '查看原材料采购中的数据集
        Public Function PlanEngNum(ByVal key As String) As DataSet
            Dim sqlstr As String = ""
            key = Replace(key, "'", "''")
            sqlstr = sqlstr & "select CG_id,CGX_GetDate,wpx_id,CG_WPFullName," & vbCrLf
            sqlstr = sqlstr & "dw,CGX_Number,Staus ,''as ' ' from VTabCGMXWP where WPX_ID='" & key & "' and staus<>'已取消'and staus<>'任务完成';" & vbCrLf
            sqlstr = sqlstr & "select sum(cast(CGX_Number as float))  as CGX_Number " & vbCrLf
            sqlstr = sqlstr & "from VTabCGMXWP where WPX_ID='" & key & "'" & vbCrLf
            ' Lists open purchase lines for material key with the quantity still to arrive. Lines
            ' with Staus '已取消' or '任务完成' are excluded.
            sqlstr = "select " & vbCrLf
            sqlstr = sqlstr & "a.CG_ID,b.DD_ID,a.CGX_GetDate,a.wpx_id," & vbCrLf
            sqlstr = sqlstr & "a.CG_WPFullName,a.dw,a.CGX_Number,c.SH_Number," & vbCrLf
            ' Num is ordered CGX_Number minus received SH_Number. For example, 200 ordered and 150
            ' received leave 50. With no receipts, isnull gives 0 and Num equals the order
            ' quantity.
            sqlstr = sqlstr & "cast(a.CGX_Number as float)-cast(isnull(c.SH_Number,0) as float) as Num," & vbCrLf
            sqlstr = sqlstr & "a.Staus ,''as ' ' from VTabCGMXWP a" & vbCrLf
            sqlstr = sqlstr & "inner join VTabCGDJ b on a.CG_ID=b.CG_ID " & vbCrLf
            sqlstr = sqlstr & "left join (" & vbCrLf
            ' Receipts of this material are summed per PoNum and matched to the purchase header's
            ' DD_ID.
            sqlstr = sqlstr & "select a.PoNum,b.WPX_ID,Sum(cast(SH_Number as float))as SH_Number" & vbCrLf
            sqlstr = sqlstr & "from VTabCCRDJ a inner join VTabCCRMXWPX b" & vbCrLf
            sqlstr = sqlstr & "on a.CCR_ID=b.CCR_ID and b.WPX_ID='" & key & "'" & vbCrLf
            sqlstr = sqlstr & "group by a.PoNum,b.WPX_ID" & vbCrLf
            sqlstr = sqlstr & ") c on b.DD_ID=c.PoNum where a.WPX_id='" & key & "'" & vbCrLf
            sqlstr = sqlstr & " and staus<>'已取消'and staus<>'任务完成'" & vbCrLf
            Return GGL.dataset(sqlstr)
        End Function

        Public Function SGWP(ByVal value As String) As DataTable
            ' Purchase-request lines with request date, applicant name and reviewer name.
            Dim sql As String = "select aa.SG_DateTime,aa.LastName,aa.SG_ID,aa.GHPsn,aa.WPX_FullName,aa.dw,aa.SGM_Number,aa.SGM_HNumber,aa.SG_GID,aa.bCG,aa.SH_title,dd.LastName as SHPsn  " & vbCrLf
            sql = sql & "   from (SELECT convert(varchar(10),b.SG_DateTime,120) as SG_DateTime,c.LastName, " & vbCrLf
            sql = sql & "  b.[SG_ID],b.GHPsn, a.WPX_FullName,a.dw,    a.SGM_Number, " & vbCrLf
            sql = sql & " convert(varchar(10),a.SGM_GetDate,120) as SGM_GetDate,b.SG_GID , " & vbCrLf
            ' A bCG of '0' is shown as '未进采购单'. Any other value is shown unchanged.
            sql = sql & " case b.[bCG] when '0' then '未进采购单'else b.[bCG] end as bCG,b.SH_title,b.SH_Psn,a.SGM_HNumber FROM [VTabSGM] a  " & vbCrLf
            ' The inner join to TabEmployees drops request lines whose EM_ID has no employee row.
            ' The reviewer join below is a left join, so a missing reviewer only leaves SHPsn
            ' null.
            sql = sql & "  inner join VTabSGDJ b on a.SG_ID=b.SG_ID  inner join TabEmployees c on b.EM_ID=c.EmployeeID ) aa  " & vbCrLf
            sql = sql & " left join TabEmployees dd on aa.SH_Psn=dd.EmployeeID  " & vbCrLf
            ' value is appended unchanged. It must be empty or a clause on the derived columns of
            ' aa and dd.
            sql = sql & value
            Return GGL.dataset(sql).Tables(0)
        End Function

        Public Sub CreateSGDJTab(ByVal fDateKey As String)
            Dim sql As String = ""
            Dim TabPrefix As String = "TabSGDJ"
            Dim Tab As String = "TabSGDJ"
            Dim VTab As String = "VTabSGDJ"
            ' The yearly table's name is the prefix followed by fDateKey. Each key gets its own
            ' table.
            Tab = "TabSGDJ" & fDateKey
            sql = ""
            ' The guard makes a repeat call for the same key skip creation, so this can run at
            ' every start.
            sql = sql & "if not exists ( select name from sysobjects where name=N'" & Tab & "' and type ='u' ) " & vbCrLf
            sql = sql & "  begin  " & vbCrLf
            sql = sql & "  CREATE TABLE [" & Tab & "] (  " & vbCrLf
            sql = sql & " [fDateKey] [varchar](100)  COLLATE Chinese_PRC_CI_AS NOT NULL,  " & vbCrLf
            sql = sql & " [SG_ID] [char] (20) COLLATE Chinese_PRC_CI_AS NOT NULL , " & vbCrLf
            sql = sql & " [SG_GID] [char] (20) COLLATE Chinese_PRC_CI_AS NOT NULL , " & vbCrLf
            sql = sql & " [GHPsn] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL , " & vbCrLf
            sql = sql & " [DP_ID] [char] (20) COLLATE Chinese_PRC_CI_AS NOT NULL , " & vbCrLf
            sql = sql & " [EM_ID] [char] (20) COLLATE Chinese_PRC_CI_AS NOT NULL , " & vbCrLf
            sql = sql & " [SG_DateTime] [datetime] NOT NULL , " & vbCrLf
            ' New requests default to SH_title '未审核', and bCG defaults to 0.
            sql = sql & " [SH_title] [char] (20) COLLATE Chinese_PRC_CI_AS NOT NULL  DEFAULT ('未审核'), " & vbCrLf
            sql = sql & " [SH_Psn] [char] (20) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [SG_Mark] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL , " & vbCrLf
            sql = sql & " [bCG] [varchar] (200) COLLATE Chinese_PRC_CI_AS NOT NULL  DEFAULT (0)," & vbCrLf
            sql = sql & " [CreatePsn] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [CreateDate] [datetime] NULL ," & vbCrLf
            '设置主键
            sql = sql & " PRIMARY KEY  CLUSTERED " & vbCrLf
            sql = sql & " (" & vbCrLf
            sql = sql & " [SG_ID]," & vbCrLf
            sql = sql & "[fDateKey]" & vbCrLf
            sql = sql & " )  ON [PRIMARY] , " & vbCrLf

            ' The check pins every row of this table to its own fDateKey, and fDateKey is part of
            ' the primary key. The union view below can then tell the yearly tables apart by that
            ' column.
            sql = sql & " check ([fDateKey]='" & fDateKey & "') " & vbCrLf
            sql = sql & " ) ON [PRIMARY] " & vbCrLf
            sql = sql & " end  ;" & vbCrLf
            If GGL.ExcQSQL(sql) = -1 Then
            Else
            End If
            '创建视图
            Dim sqlvw As String
            ' Looks for the view by exact name and type V. An empty lookup result means the view
            ' does not exist yet.
            sqlvw = "select name from sysobjects where name=N'" & VTab & "' and type ='V'" & vbCrLf
            Dim strSQL As String = ""
            If GGL.ExcScalar(sqlvw) = "" Then
                Dim tabSql As String
                ' Matches every table whose name starts with TabSGDJ, so each yearly table created
                ' so far joins the union.
                tabSql = "select name from sysobjects where name like '" & TabPrefix & "%'" & vbCrLf
                strSQL = strSQL & ""
                strSQL = strSQL & "create view [" & VTab & "] "
                strSQL = strSQL & "  as " & vbCrLf
                Dim union As String = ""
                For Each ROW In GGL.dataset(tabSql).Tables(0).Rows
                    ' Each table contributes select * in the view, so all matching tables need the
                    ' same columns in the same order for union all to work.
                    union += "select * from " & ROW(0) & vbCrLf
                    union += " union all " & vbCrLf
                Next
                union = union.Remove(union.Length - 11, 11)
                strSQL += union
            Else
                ' An existing view is rebuilt with ALTER from the current table list, so a newly
                ' created year appears in VTabSGDJ.
                strSQL = "ALTER  view [" & VTab & "]   as  "
                Dim union As String = ""
                Dim sql1 As String

                sql1 = "select name from sysobjects where name like '" & TabPrefix & "%'" & vbCrLf
                For Each ROW In GGL.dataset(sql1).Tables(0).Rows
                    union += "select * from " & ROW(0) & vbCrLf
                    union += " union all " & vbCrLf
                Next
                union = union.Remove(union.Length - 11, 11)
                strSQL += union
            End If
            If GGL.ExcQSQL(strSQL) = -1 Then
            Else
            End If
        End Sub
        Public Sub CreateSGDWPXZ(ByVal fDateKey As String)
            Dim sql As String = ""

            Dim TabPrefix As String = "TabSGMXWP"
            Dim Tab As String = "TabSGMXWP"
            Dim VTab As String = "VTabSGM"
            ' Same scheme as CreateSGDJTab: a yearly TabSGMXWP table with a per-key check, then
            ' the VTabSGM view over every TabSGMXWP table.
            Tab = "TabSGMXWP" & fDateKey
            sql = ""
            sql = sql & "if not exists ( select name from sysobjects where name=N'" & Tab & "' and type ='u' ) " & vbCrLf
            sql = sql & "  begin  " & vbCrLf
            sql = sql & "  CREATE TABLE[" & Tab & "] (  " & vbCrLf
            sql = sql & " [fDateKey] [varchar](100)  COLLATE Chinese_PRC_CI_AS NOT NULL,  " & vbCrLf
            sql = sql & " [SGM_ID] [varchar](200) COLLATE Chinese_PRC_CI_AS NOT NULL ," & vbCrLf
            sql = sql & " [SG_ID] [char] (20) COLLATE Chinese_PRC_CI_AS NOT NULL  ," & vbCrLf
            sql = sql & " [WPX_ID] [char] (20) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [WPX_FullName] [varchar] (100) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [dw] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [SGM_KCun] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL  DEFAULT (0), " & vbCrLf
            sql = sql & " [SGM_Number] [numeric](18, 2) NULL ," & vbCrLf
            sql = sql & " [SGM_HNumber] [numeric](18, 2) NULL ," & vbCrLf
            sql = sql & " [SGM_Price] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            sql = sql & " [SGM_HPrice] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            ' SGM_YB holds binary data in an image column.
            sql = sql & "[SGM_YB] [image] NULL ," & vbCrLf
            sql = sql & "[SGM_GetDate] [datetime] NULL ," & vbCrLf
            '设置主键
            sql = sql & " PRIMARY KEY  CLUSTERED " & vbCrLf
            sql = sql & " (" & vbCrLf
            sql = sql & " [SGM_ID]," & vbCrLf
            sql = sql & "[fDateKey]" & vbCrLf
            sql = sql & " )  ON [PRIMARY] , " & vbCrLf

            sql = sql & " check ([fDateKey]='" & fDateKey & "') " & vbCrLf
            sql = sql & " ) ON [PRIMARY] " & vbCrLf
            sql = sql & " end  ; " & vbCrLf
            If GGL.ExcQSQL(sql) = -1 Then
            Else
            End If
            Dim strSQL As String = ""
            Dim sqlvw As String
            sqlvw = "select name from sysobjects where name=N'" & VTab & "' and type ='V'" & vbCrLf
            ' Chooses between create view and alter view, as in CreateSGDJTab.
            If GGL.ExcScalar(sqlvw) = "" Then
                Dim tabSql As String
                tabSql = "select name from sysobjects where name like '" & TabPrefix & "%'" & vbCrLf
                strSQL = strSQL & ""
                strSQL = strSQL & " create view [" & VTab & "] "
                strSQL = strSQL & "  as " & vbCrLf
                Dim union As String = ""
                For Each ROW In GGL.dataset(tabSql).Tables(0).Rows
                    union += "select * from " & ROW(0) & vbCrLf
                    union += " union all " & vbCrLf
                Next
                union = union.Remove(union.Length - 11, 11)
                strSQL += union

            Else
                strSQL = " ALTER  view [" & VTab & "]  as  " & vbCrLf
                Dim union As String = ""
                Dim sql1 As String
                sql1 = "select name from sysobjects where name like '" & TabPrefix & "%'" & vbCrLf
                For Each ROW In GGL.dataset(sql1).Tables(0).Rows
                    union += "select * from " & ROW(0) & vbCrLf
                    union += " union all " & vbCrLf
                Next
                union = union.Remove(union.Length - 11, 11)
                strSQL += union
            End If
            If GGL.ExcQSQL(strSQL) = -1 Then
            Else

            End If

        End Sub

        Public Function SGWPMX(ByVal VALUE As String) As DataTable
            Dim sql As String = ""


            ' Same query as SGWP. The only difference is a line break after VALUE, so VALUE can
            ' end with a line comment.
            sql = sql & "select aa.SG_DateTime,aa.LastName,aa.SG_ID,aa.GHPsn,aa.WPX_FullName,aa.dw,aa.SGM_Number,aa.SGM_HNumber,aa.SG_GID,aa.bCG,aa.SH_title,dd.LastName as SHPsn  " & vbCrLf
            sql = sql & "   from (SELECT convert(varchar(10),b.SG_DateTime,120) as SG_DateTime,c.LastName, " & vbCrLf
            sql = sql & "  b.[SG_ID],b.GHPsn, a.WPX_FullName,a.dw,    a.SGM_Number, " & vbCrLf
            sql = sql & " convert(varchar(10),a.SGM_GetDate,120) as SGM_GetDate,b.SG_GID , " & vbCrLf
            sql = sql & " case b.[bCG] when '0' then '未进采购单'else b.[bCG] end as bCG,b.SH_title,b.SH_Psn,a.SGM_HNumber FROM [VTabSGM] a  " & vbCrLf
            sql = sql & "  inner join VTabSGDJ b on a.SG_ID=b.SG_ID  inner join TabEmployees c on b.EM_ID=c.EmployeeID ) aa  " & vbCrLf
            sql = sql & " left join TabEmployees dd on aa.SH_Psn=dd.EmployeeID " & vbCrLf
            sql = sql & VALUE & vbCrLf
            Return GGL.dataset(sql).Tables(0)
        End Function

        Public Function SGWPSP(ByVal value As String) As DataTable

            Dim SQL As String
            SQL = "select a.wpx_id,replace(isnull(a.wpx_name,''),' ','')+' '+replace(isnull(a.WPX_GG,''),' ','')+' '+ replace(isnull(a.WPX_YS,''),' ','') +' '+replace(isnull(a.WPX_TM,''),' ','') as fullName ,a.dw,isnull(b.CCR_Number,'0') as CCR_Number ,isnull(b.CCC_Number,'0') as CCC_Number,isnull(b.CCCun_Number,'0') as CCCun_Number,a.* "
            SQL = SQL & " from TabWP a left join   (select wpx_id,sum(CCR_Number)as CCR_Number,sum(CCC_Number) "
            SQL = SQL & " as CCC_Number,sum(CCR_Number-CCC_Number) as CCCun_Number from "
            SQL = SQL & "  (select wpx_id,CCR_Number,CCC_Number=0 from VTabCCRMXWPX   union all  "
            SQL = SQL & " select wpx_id,CCR_Number=0,CCC_Number FROM VTabCCCMXWPX )a "
            SQL = SQL & "  group by wpx_id ) b  on a.wpx_id=b.wpx_id  "


            ' Stock figures for every item in TabWP, counting only movements whose header is
            ' '已审核'. Items with none get '0'.
            SQL = " select a.wpx_id,replace(isnull(a.wpx_name,''),' ','')+' '+replace(isnull(a.WPX_GG,''),' ','')+' '+ replace(isnull(a.WPX_YS,''),' ','') +' '+replace(isnull(a.WPX_TM,''),' ','') as fullName ," & vbCrLf
            SQL = SQL & " a.dw,isnull(b.CCR_Number,'0') as CCR_Number ," & vbCrLf
            SQL = SQL & " isnull(b.CCC_Number,'0') as CCC_Number,isnull(b.CCCun_Number,'0') as CCCun_Number " & vbCrLf

            SQL = SQL & "  from TabWP a " & vbCrLf
            SQL = SQL & " left join   ( " & vbCrLf
            SQL = SQL & " select wpx_id,sum(SH_Number)as CCR_Number,sum(CCC_Number) " & vbCrLf
            SQL = SQL & "  as CCC_Number,sum(SH_Number-CCC_Number) as CCCun_Number from " & vbCrLf
            SQL = SQL & " ( " & vbCrLf
            SQL = SQL & " select wpx_id,SH_Number,CCC_Number=0 from VTabCCRMXWPX  a " & vbCrLf
            SQL = SQL & "  inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID where b.SH_Staus='已审核' " & vbCrLf
            SQL = SQL & " union all  " & vbCrLf
            SQL = SQL & " select wpx_id,CCR_Number=0,SH_Number FROM VTabCCCMXWPX a " & vbCrLf
            SQL = SQL & " inner join VTabCCCDJ b on a.CCC_ID=b.CCC_ID where b.SH_Staus='已审核' "
            SQL = SQL & " )a " & vbCrLf
            SQL = SQL & "  group by wpx_id ) b  on a.wpx_id=b.wpx_id " & vbCrLf
            ' value is appended unchanged. It must be empty or a where/order by clause on aliases
            ' a and b.
            SQL = SQL & value
            Return GGL.dataset(SQL).Tables(0)
        End Function

        Public Sub loadView(ByVal ListView As ListView, ByVal SQL As String) '加载原材料数量视图
            Dim ReturnValue As DataTable
            Dim sqlstr As String
            ' The list query must run before the loop. Its SQL parameter is placed inside IN ( ),
            ' so it must be a comma list of quoted item IDs or a subquery.
            sqlstr = "select a.wpx_id,replace(isnull(a.wpx_name,''),' ','') +'  '+replace(isnull(a.WPX_GG,''),' ','') +' '+ replace(isnull(a.WPX_YS,''),' ','') +' '+replace(isnull(a.WPX_TM,''),' ','')  as fullName ,b.CCR_Number,b.CCC_Number,b.CCCun_Number from TabWP a inner join  "
            sqlstr = sqlstr & " (select wpx_id,sum(CCR_Number)as CCR_Number,sum(CCC_Number)  "
            sqlstr = sqlstr & "  as CCC_Number,sum(CCR_Number-CCC_Number) as CCCun_Number from  "
            sqlstr = sqlstr & "  (select wpx_id,CCR_Number,CCC_Number=0 from VTabCCRMXWPX  "
            sqlstr = sqlstr & " union all select wpx_id,CCR_Number=0,CCC_Number FROM VTabCCCMXWPX )a  "
            sqlstr = sqlstr & "  where wpx_id in(" & SQL & ") group by wpx_id ) b  "
            sqlstr = sqlstr & " on a.wpx_id=b.wpx_id "
            Try
                ' The inner join lists only items with at least one reviewed movement among the
                ' requested IDs.
                sqlstr = " select a.wpx_id,replace(isnull(a.wpx_name,''),' ','') " _
             & vbCrLf & " +'  '+replace(isnull(a.WPX_GG,''),' ','') +' '+ replace(isnull(a.WPX_YS,''),' ','') " _
             & vbCrLf & " +' '+replace(isnull(a.WPX_TM,''),' ','')  as fullName ," _
             & vbCrLf & " b.CCR_Number,b.CCC_Number,b.CCCun_Number from TabWP a " _
             & vbCrLf & " inner join   (" _
             & vbCrLf & " select wpx_id,sum(SH_Number)as CCR_Number,sum(CCC_Number) as CCC_Number," _
             & vbCrLf & " sum(SH_Number-CCC_Number) as CCCun_Number from " _
             & vbCrLf & " ( " _
             & vbCrLf & " select wpx_id,SH_Number,CCC_Number=0 from VTabCCRMXWPX a " _
             & vbCrLf & " inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID and b.SH_Staus='已审核' " _
             & vbCrLf & " union all " _
             & vbCrLf & " select wpx_id,CCR_Number=0,SH_Number FROM VTabCCCMXWPX a " _
             & vbCrLf & " inner join VTabCCCDJ b on a.CCC_ID=b.CCC_ID and b.SH_Staus='已审核' " _
             & vbCrLf & ")a   " _
             & vbCrLf & " where wpx_id in(" & SQL & ") group by wpx_id ) b   on a.wpx_id=b.wpx_id " & vbCrLf
                ReturnValue = GGL.dataset(sqlstr).Tables(0)
                If ReturnValue.Rows.Count > 0 Then

                    Dim lv As ListViewItem
                    For Each readerA In ReturnValue.Rows
                        ' Result columns are 0 wpx_id, 1 fullName, 2 received, 3 issued and 4
                        ' balance. The item shows ID, name, balance, received, then issued.
                        lv = New ListViewItem(readerA(0).ToString.Trim)
                        With lv
                            lv.SubItems.Add(readerA(1).ToString.Trim)
                            lv.SubItems.Add(readerA(4).ToString.Trim)
                            ' A null received total is shown as "0". Issued and balance are shown
                            ' as returned.
                            If readerA(2) Is DBNull.Value Then
                                lv.SubItems.Add("0")
                            Else
                                lv.SubItems.Add(readerA(2).ToString.Trim)
                            End If
                            lv.SubItems.Add(readerA(3).ToString.Trim)
                        End With

                        ListView.Items.Add(lv)
                    Next

                Else
                    ' When no requested item has a reviewed movement, one placeholder row is
                    ' shown.
                    Dim Lv As New ListViewItem("所申购原材料")
                    Lv.SubItems.Add("从来没申购过")
                    ListView.Items.Add(Lv)
                End If


            Catch ex As Exception
                ' Errors while querying or filling the list are shown in a message box, and any
                ' items already added remain.
                MsgBox(ex.ToString, MsgBoxStyle.Information, GGL.Company)
            End Try
        End Sub

        Public Function Statistics(ByVal KEY As String) As DataSet
            Dim sqlstr As String = ""
            KEY = Replace(KEY, "'", "''")
            ' Returns three result tables for item KEY in this order: open purchase lines with the
            ' quantity still due, open plan rows with outstanding quantity, then the stock totals.
            sqlstr = sqlstr & "select " & vbCrLf
            sqlstr = sqlstr & "a.CG_ID,b.DD_ID,a.CGX_GetDate,a.wpx_id," & vbCrLf
            sqlstr = sqlstr & "a.CG_WPFullName,a.dw,a.CGX_Number,c.SH_Number," & vbCrLf
            sqlstr = sqlstr & "cast(a.CGX_Number as float)-cast(isnull(c.SH_Number,0) as float) as Num," & vbCrLf
            sqlstr = sqlstr & "a.Staus ,''as ' ' from VTabCGMXWP a" & vbCrLf
            sqlstr = sqlstr & "inner join VTabCGDJ b on a.CG_ID=b.CG_ID " & vbCrLf
            sqlstr = sqlstr & "left join (" & vbCrLf
            sqlstr = sqlstr & "select a.PoNum,b.WPX_ID,Sum(cast(SH_Number as float))as SH_Number" & vbCrLf
            sqlstr = sqlstr & "from VTabCCRDJ a inner join VTabCCRMXWPX b" & vbCrLf
            sqlstr = sqlstr & "on a.CCR_ID=b.CCR_ID and b.WPX_ID='" & KEY & "'" & vbCrLf
            sqlstr = sqlstr & "group by a.PoNum,b.WPX_ID" & vbCrLf
            sqlstr = sqlstr & ") c on b.DD_ID=c.PoNum where a.WPX_id='" & KEY & "'" & vbCrLf
            ' The semicolons end each query, so the DataSet holds one table per query in this
            ' order.
            sqlstr = sqlstr & " and staus<>'已取消'and staus<>'任务完成';" & vbCrLf
            sqlstr = sqlstr & "" & vbCrLf
            sqlstr = sqlstr & "SELECT a.[id],a.[StartDate], a.[EngNum]," & vbCrLf
            sqlstr = sqlstr & "a.[WPX_Name],a.[MaterialId], a.[Materials], " & vbCrLf
            sqlstr = sqlstr & "a.[Sfts],a.[Customer],a.[Number], " & vbCrLf
            sqlstr = sqlstr & "b.SH_Number," & vbCrLf
            sqlstr = sqlstr & "(cast(a.Number as float)-isnull(b.SH_Number,0)) as ctynum ,a.[Staus],'' AS ' '" & vbCrLf
            sqlstr = sqlstr & " FROM [TabEngNumPlan] a " & vbCrLf
            sqlstr = sqlstr & "left join (" & vbCrLf
            sqlstr = sqlstr & "select a.WPX_ID,b.GC_ID,sum(cast(a.SH_Number as float)) as SH_Number" & vbCrLf
            sqlstr = sqlstr & "from VTabCCCMXWPX a inner join VTabCCCDJ b" & vbCrLf
            sqlstr = sqlstr & "on a.CCC_ID=b.CCC_ID where a.WPX_ID='" & KEY & "'" & vbCrLf
            sqlstr = sqlstr & "group by a.WPX_ID,b.GC_ID" & vbCrLf
            sqlstr = sqlstr & ") b on a.MaterialId=b.WPX_ID and a.EngNum=b.GC_ID" & vbCrLf
            ' The plan query filters the same way as Plan but omits its COMPUTE total.
            sqlstr = sqlstr & " where MaterialId='" & KEY & "'and a.Staus<>'已取消'and a.Staus<>'已完成'" & vbCrLf
            sqlstr = sqlstr & " order by a.StartDate asc;" & vbCrLf
            sqlstr = sqlstr & "" & vbCrLf
            sqlstr = sqlstr & "select a.wpx_id,replace(isnull(a.wpx_name,''),' ','')+' '+replace(isnull(a.WPX_GG,''),' ','')+' '+ replace(isnull(a.WPX_YS,''),' ','') +' '+replace(isnull(a.WPX_TM,''),' ','') as fullName ," & vbCrLf
            sqlstr = sqlstr & " a.dw,isnull(b.CCR_Number,'0') as CCR_Number ," & vbCrLf
            sqlstr = sqlstr & " isnull(b.CCC_Number,'0') as CCC_Number,isnull(b.CCCun_Number,'0') as CCCun_Number " & vbCrLf

            sqlstr = sqlstr & " from TabWP a " & vbCrLf
            sqlstr = sqlstr & " left join   ( " & vbCrLf
            sqlstr = sqlstr & " select wpx_id,sum(SH_Number)as CCR_Number,sum(CCC_Number) " & vbCrLf
            sqlstr = sqlstr & "as CCC_Number,sum(SH_Number-CCC_Number) as CCCun_Number from " & vbCrLf
            sqlstr = sqlstr & " ( " & vbCrLf
            sqlstr = sqlstr & "select wpx_id,SH_Number,CCC_Number=0 from VTabCCRMXWPX  a " & vbCrLf
            sqlstr = sqlstr & " inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID where b.SH_Staus='已审核' " & vbCrLf
            sqlstr = sqlstr & " union all" & vbCrLf
            sqlstr = sqlstr & "select wpx_id,CCR_Number=0,SH_Number FROM VTabCCCMXWPX a " & vbCrLf
            sqlstr = sqlstr & " inner join VTabCCCDJ b on a.CCC_ID=b.CCC_ID where b.SH_Staus='已审核'  )a " & vbCrLf
            sqlstr = sqlstr & "group by wpx_id ) b  on a.wpx_id=b.wpx_id  where a.WPX_ID='" & KEY & "'" & vbCrLf

            ' Callers index the returned tables by position, so reordering the three queries
            ' changes what each table holds.
            Return GGL.dataset(sqlstr)
        End Function

    End Class

    Public Class Base
    End Class

End Class

Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        ''' <summary>
        ''' Created on first use by ResourceManager and reused after that.
        ''' </summary>
        Private resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>
        ''' Nothing means lookups use the current thread's UI culture.
        ''' </summary>
        Private resourceCulture As Global.System.Globalization.CultureInfo

        '<summary>
        '  返回此类使用的缓存的 ResourceManager 实例。
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' Lazy creation: the first read builds the manager, and later reads return the
                ' same instance.
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    ' Resources are looked up under the base name ElviLor.Resources in this
                    ' module's assembly.
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ElviLor.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '<summary>
        '  使用此强类型资源类，为所有资源查找
        '  重写当前线程的 CurrentUICulture 属性。
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                ' Setting a culture makes lookups that pass this value use it instead of the
                ' thread's UI culture.
                resourceCulture = value
            End Set
        End Property
    End Module
End Namespace
