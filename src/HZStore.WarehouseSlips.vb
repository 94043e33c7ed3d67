Partial Public Class HZStore

    Partial Public Class Warehouse
        '创建出入仓单据表
        Public Sub CreateCCCDJ(ByVal fDateKey As String)
            ' Ensures the per-key outbound header table TabCCCDJ plus fDateKey exists, then
            ' creates or alters the VTabCCCDJ view over every TabCCCDJ-prefixed object. For key K1
            ' the table is TabCCCDJK1.
            Dim sql1 As String
            Dim sqlex As String
            Dim TabName As String
            Dim VTabName As String = "VTabCCCDJ"

            '新建出仓单据表
            TabName = "TabCCCDJ"
            TabName += fDateKey

            '判断表是否存在
            sqlex = ""
            sqlex = sqlex + "if not exists ( " 'not exists 不存在
            ' The name sits inside an N'...' string literal here, so single quotes are doubled.
            sqlex = sqlex + "select name from sysobjects " _
             + "where name=N'" + Replace(TabName, "'", "''") + "' and type ='u' " _
             + ") " + vbCrLf
            sqlex += "  begin  " + vbCrLf

            ' Here the same name is a bracketed identifier, so ] is doubled instead: a]b becomes
            ' [a]]b].
            sqlex = sqlex + "  CREATE TABLE [" + Replace(TabName, "]", "]]") + "] (  " + vbCrLf
            sqlex += " [fDateKey] [varchar](100)  COLLATE Chinese_PRC_CI_AS NOT NULL,  " + vbCrLf

            sqlex += " [CCC_ID] [varchar] (200) COLLATE Chinese_PRC_CI_AS NOT NULL ," + vbCrLf
            sqlex += " [Psn_ID] [varchar] (200) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [Psn_ID2] [varchar] (200) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [Psn_ID3] [varchar] (200) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf


            sqlex += " [LL_ID] [varchar] (200) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [DP_ID] [varchar] (200) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [LL_Date] [datetime] NULL ," + vbCrLf
            sqlex += " [GC_ID] [varchar] (200) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [CC_Mark] [varchar] (500) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [PDID] [varchar] (100) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [SH_Staus] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf

            sqlex += " [SH_Psn] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [SH_Date] [datetime] null," + vbCrLf

            sqlex += " [CreatePsn] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [CreateDate] [datetime] NULL ," + vbCrLf

            sqlex += " PRIMARY KEY  CLUSTERED " + vbCrLf
            sqlex += " (" + vbCrLf
            ' The primary key is CCC_ID plus fDateKey, so a slip id only has to be unique within
            ' one key's table.
            sqlex += " [CCC_ID]," + vbCrLf
            sqlex += "[fDateKey]" + vbCrLf
            sqlex += " )  ON [PRIMARY] , " + vbCrLf


            ' The key is quote-escaped before going into the CHECK literal. The constraint keeps
            ' every row of this table at this one key, so the tables in the view never overlap.
            sqlex = sqlex + " check ([fDateKey]='" + Replace(fDateKey, "'", "''") + "') " + vbCrLf
            sqlex += " ) ON [PRIMARY] " + vbCrLf

            sqlex += " end  ;" + vbCrLf

            ' The result is compared with -1, but the view step runs either way.
            If ExcQSQL(sqlex) = -1 Then
            End If

            sql1 = "select name from sysobjects where name=N'" + VTabName + "' and type ='V'"


            Dim sqlstr As String = ""
            ' An empty scalar result means VTabCCCDJ does not exist yet, which selects CREATE
            ' VIEW; otherwise the view is altered.
            If ExcScalar(sql1) = "" Then
                '新建视图：
                Dim sql2 As String

                ' The vbCrLf lies outside the quoted pattern, so it only adds trailing whitespace
                ' to the lookup query.
                sql2 = "select name from sysobjects where name like '" + "TabCCCDJ" + "%'" + vbCrLf

                sqlstr += ""
                sqlstr += "create view [" + VTabName + "] " + vbCrLf
                sqlstr += "  as " + vbCrLf
                Dim union As String = ""

                For Each ccRow In dataset(sql2).Tables(0).Rows

                    ' Each matching object adds a select line followed by a separate " union all "
                    ' line, with line breaks between them.
                    union += "select * from " & ccRow(0) & vbCrLf
                    union += " union all " + vbCrLf
                Next
                union = union.Remove(union.Length - 11, 11)
                sqlstr += union
            Else
                ' Rebuilds the same table list as the create branch, behind ALTER VIEW.
                sqlstr = "ALTER  view [" + VTabName + "]   as  " + vbCrLf
                Dim union As String = ""
                Dim sql2 As String
                sql2 = "select name from sysobjects where name like '" + "TabCCCDJ" + "%'" + vbCrLf

                For Each ccRow In dataset(sql2).Tables(0).Rows

                    union += "select * from " & ccRow(0) & vbCrLf
                    union += " union all " + vbCrLf
                Next
                union = union.Remove(union.Length - 11, 11)
                sqlstr += union
            End If

            If ExcQSQL(sqlstr) <> -1 Then
            End If
        End Sub

        '创建出仓明细表
        Public Sub CreateCCCMXWPX(ByVal fDateKey As String)
            ' Ensures the per-key outbound detail table TabCCCMXWPX plus fDateKey exists, then
            ' creates or alters VTabCCCMXWPX over every TabCCCMXWPX-prefixed object. Rows are
            ' keyed by CCCWPX_ID plus fDateKey.
            Dim sql1 As String
            Dim sqlex As String
            Dim TabName As String
            Dim VTabName As String = "VTabCCCMXWPX"

            TabName = "TabCCCMXWPX"
            TabName += fDateKey

            '判断表是否存在
            sqlex = ""
            sqlex = sqlex + "if not exists ( " 'not exists 不存在
            sqlex = sqlex + "select name from sysobjects " _
             + "where name=N'" + Replace(TabName, "'", "''") + "' and type ='u' " _
             + ") " + vbCrLf
            sqlex += "  begin  " + vbCrLf

            ' ] is doubled because the name is written as a bracketed identifier; the
            ' quote-doubling above applies to the string-literal copy of the name.
            sqlex = sqlex + "  CREATE TABLE[" + Replace(TabName, "]", "]]") + "] (  " + vbCrLf
            sqlex += " [fDateKey] [varchar](100)  COLLATE Chinese_PRC_CI_AS NOT NULL,  " + vbCrLf


            sqlex += " [CCCWPX_ID]  [varchar](200) COLLATE Chinese_PRC_CI_AS NOT NULL," + vbCrLf
            sqlex += " [CCC_ID] [varchar] (100) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            ' WPX_ID is char(20) here, so values are space-padded. SQL Server's = comparison
            ' ignores trailing spaces, so joins to varchar WPX_ID columns still match.
            sqlex += " [WPX_ID] [char] (20) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [WPX_ALLName] [varchar] (100) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [Igd] [real] NULL ," + vbCrLf
            ' CCC_Number is float, while SH_Number and SH_Price are varchar; the report queries
            ' cast them before doing arithmetic.
            sqlex += " [CCC_Number] [float] NULL ," + vbCrLf
            sqlex += " [CCC_Price] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [CK_ID] [char] (20) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [SH_Number] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [SH_Price] [varchar] (100) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf

            sqlex += " PRIMARY KEY  CLUSTERED " + vbCrLf
            sqlex += " (" + vbCrLf
            sqlex += " [CCCWPX_ID]," + vbCrLf
            sqlex += "[fDateKey]" + vbCrLf
            sqlex += " )  ON [PRIMARY] , " + vbCrLf


            sqlex = sqlex + " check ([fDateKey]='" + Replace(fDateKey, "'", "''") + "') " + vbCrLf
            sqlex += " ) ON [PRIMARY] " + vbCrLf

            sqlex += " end  ; " + vbCrLf

            ' Neither outcome of the comparison changes the flow.
            If ExcQSQL(sqlex) <> -1 Then
            End If


            Dim sqlstr As String = ""


            sql1 = "select name from sysobjects where name=N'" + VTabName + "' and type ='V'"

            If ExcScalar(sql1) = "" Then
                Dim sql2 As String

                ' This prefix pattern has no type filter, and it does not match the view's name,
                ' which starts with V.
                sql2 = "select name from sysobjects where name like '" + "TabCCCMXWPX" + "%'"


                sqlstr += ""
                sqlstr += " create view [" + VTabName + "] " + vbCrLf
                sqlstr += "  as " + vbCrLf
                Dim union As String = ""

                For Each ccRow In dataset(sql2).Tables(0).Rows

                    union += "select * from " & ccRow(0) & vbCrLf
                    union += " union all " + vbCrLf
                Next
                union = union.Remove(union.Length - 11, 11)
                sqlstr += union
            Else
                sqlstr = " ALTER  view [" + VTabName + "]  as  " + vbCrLf
                Dim union As String = ""

                Dim sql2 As String

                sql2 = "select name from sysobjects where name like '" + "TabCCCMXWPX" + "%'"


                For Each ccRow In dataset(sql2).Tables(0).Rows

                    union += "select * from " & ccRow(0) & vbCrLf
                    union += " union all " + vbCrLf
                Next
                union = union.Remove(union.Length - 11, 11)
                sqlstr += union
            End If

            If ExcQSQL(sqlstr) = -1 Then
            End If
        End Sub

        ''' <summary>
        ''' Lists outbound lines for one GC_ID, ordered by LL_Date. Detail rows are joined to their
        ''' header through CCC_ID, with item, department and employee lookups added through left
        ''' joins.
        ''' </summary>
        Public Function CCCPlanDJ(ByVal Key As String) As DataTable
            Dim Sql As String = ""
            Sql = "SELECT " + vbCrLf
            Sql += "b.LL_Date,b.LL_ID,a.WPX_ID," + vbCrLf
            Sql += "d.WPX_Name,d.WPX_GG,d.dw," + vbCrLf
            Sql += "a.SH_Number ,a.SH_Price," + vbCrLf
            ' SH_Number is cast to float and SH_Price to money before multiplying: '4' and '2.50'
            ' give 10.00.
            Sql += "cast(SH_Number as float) * cast(SH_Price as money) as AllHMoney, " + vbCrLf
            Sql += "e.DP_Name,Em.LastName,b.GC_ID," + vbCrLf
            Sql += "b.CC_Mark,b.SH_Staus,a.CCC_Number," + vbCrLf
            Sql += "a.CCC_Price" + vbCrLf

            Sql += "FROM [VTabCCCMXWPX] a inner join VTabCCCDJ b on a.CCc_ID=b.ccc_id " + vbCrLf
            Sql += "left join TabWP d on a.WPX_ID=d.wpx_id" + vbCrLf
            Sql += "left join TabWPType c on d.WPL_ID=c.WPL_ID" + vbCrLf
            ' DP_ID resolves to DP_Name, and psn_id2 resolves to the employee's LastName.
            Sql += "left join TabDepatement e on b.DP_ID=e.DP_ID" + vbCrLf
            Sql += "left join TabEmployees Em on b.psn_id2=Em.EmployeeID " + vbCrLf
            ' The quote-doubled Key must equal the header's GC_ID exactly.
            Sql += " where b.GC_ID='" + Replace(Key, "'", "''") + "'" + vbCrLf
            Sql += "order by b.LL_Date  " + vbCrLf
            Return dataset(Sql).Tables(0)
        End Function

        ''' <summary>
        ''' For each GC_ID and item, returns the total inbound SH_Number next to the total outbound
        ''' SH_Number for the same GC_ID and item. No audit-status filter is applied on either side.
        ''' </summary>
        Public Function CCCRRR() As DataTable
            Dim mysql As String = ""


            mysql = " SELECT  distinct c.GC_ID, a.[WPX_ID], a.[WPX_ALLName],sum( cast(SH_Number as float)) as CCR_Number ," + vbCrLf
            mysql += " isnull(b.CCC_Number,'0') as CCC_Number " + vbCrLf
            mysql += "  FROM [VTabCCRMXWPX] a inner join VTabCCRDJ c on a.CCR_ID=c.CCR_ID " + vbCrLf
            mysql += " left join (" + vbCrLf
            ' The subquery totals outbound quantities per GC_ID and item, so it yields at most one
            ' row per pair.
            mysql += "select distinct m.GC_ID,wpx_id ,sum(cast(SH_Number as float)) as CCC_Number  " + vbCrLf
            mysql += " from  VTabCCCMXWPX n inner join  VTabCCCDJ m on n.CCC_ID=m.CCC_ID group by n.wpx_id ,m.GC_ID) b" + vbCrLf
            ' The join matches on both item and GC_ID, so issues under one GC_ID never offset
            ' receipts under another. Inbound 10 and 5 against outbound 6 gives CCR_Number 15 and
            ' CCC_Number 6; a pair with no outbound rows gets '0'.
            mysql += " on a.wpx_id =b.wpx_id and c.GC_ID=b.GC_ID " + vbCrLf
            ' b.CCC_Number can be grouped on because the subquery gives a single value per GC_ID
            ' and item.
            mysql += " group by a.wpx_id ,a.WPX_ALLName,b.CCC_Number,c.GC_ID  " + vbCrLf

            Return dataset(mysql).Tables(0)

        End Function

        ''' <summary>
        ''' Declared without As, so callers receive the DataTable typed as Object. Returns the same
        ''' inbound columns as CCRPlanDJ, but selected by a CCR_date range instead of an order and
        ''' item.
        ''' </summary>
        Public Function CCCRDJ(ByVal StartDate As String, ByVal EndDate As String, ByVal value As String)
            Dim mysql As String

            mysql = "select" + vbCrLf
            mysql += "b.CCR_date,b.Psn_ID3," + vbCrLf
            mysql += "c.WPL_Name,a.WPX_ID," + vbCrLf
            mysql += "d.WPX_Name,d.WPX_GG,d.dw," + vbCrLf
            mysql += "a.SH_Price,a.SH_Number," + vbCrLf
            mysql += "cast(cast(a.SH_Price as float) * cast(a.SH_Number as float) as decimal(38,2)) as RMoney," + vbCrLf
            mysql += "b.PoNum,b.Psn_ID,au.AU_jName," + vbCrLf
            mysql += "b.GC_ID,e.LastName,b.CCR_Mark," + vbCrLf
            mysql += "b.SH_Staus,Em.LastName as AU_Name" + vbCrLf
            mysql += "from VTabCCRMXWPX a " + vbCrLf
            mysql += "inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID" + vbCrLf
            mysql += "left join TabWP d on a.WPX_ID=d.wpx_id" + vbCrLf
            mysql += "left join TabWPType c on d.WPL_ID=c.WPL_ID" + vbCrLf
            mysql += "left join dbo.TabEmployees e on b.Psn_ID2=e.EmployeeID" + vbCrLf
            mysql += "left join dbo.TabEmployees Em on b.SH_Psn=Em.EmployeeID" + vbCrLf
            mysql += "left join dbo.TabAuthors au on b.Psn_ID=au.QY_ID" + vbCrLf
            ' value is inserted after the date range and before ORDER BY, so it must begin with
            ' AND or be empty.
            mysql += " where b.CCR_date between '" + Replace(StartDate, "'", "''") + "' and '" + Replace(EndDate, "'", "''") + " ' " + value + vbCrLf
            mysql += " order by b.CCR_date asc "

            Return dataset(mysql).Tables(0)

        End Function

        ''' <summary>
        ''' Lists inbound lines in a date range for editing, ordered by CCR_ID. Both the entered
        ''' figures and the audited SH_ figures are included.
        ''' </summary>
        Public Function CCRDJEdit(ByVal StartDate As String, ByVal EndDate As String, ByVal value As String) As DataTable
            Dim StrSql As String
            ' CCR_Number is float and CCR_Price is varchar, so the varchar price is converted
            ' implicitly when they are multiplied.
            StrSql = "SELECT b.CCR_date,b.CCR_ID,a.wpx_id,a.wpx_allname ,a.CCR_Number,a.CCR_Price,a.CCR_Number * a.CCR_Price as allmoney ," + vbCrLf
            StrSql += " a.SH_Number ,a.SH_Price,cast(SH_Number as float) * cast(SH_Price as money) as AllHMoney," + vbCrLf
            StrSql += "GC_ID,b.psn_id,c.LastName ,b.CCR_Mark ,b.psn_id2,b.psn_id3,b.SH_Staus" + vbCrLf
            ' The view is addressed by a three-part name, which fixes the database name to
            ' HZstore.
            StrSql += "FROM [HZstore].[dbo].[VTabCCRMXWPX] a inner join VTabCCRDJ b on a.CCR_ID=b.ccr_id " + vbCrLf

            ' This is an inner join, so headers whose psn_id2 has no TabEmployees row are left
            ' out.
            StrSql += " inner join TabEmployees c on b.psn_id2=c.EmployeeID " + vbCrLf
            ' value goes between the date range and ORDER BY, so any extra condition must start
            ' with AND.
            StrSql += " where b.CCR_date between '" + Replace(StartDate, "'", "''") + "' and '" + Replace(EndDate, "'", "''") + " ' " + value + " order by b.CCR_ID    " + vbCrLf
            Return dataset(StrSql).Tables(0)
        End Function

        '入仓管理//单据(辅助信息)
        Public Function CRRDJII(Optional ByVal value As String = "") As DataTable
            ' Lists inbound slip headers with employee names resolved for the receiver (Psn_ID2),
            ' the creator and the auditor (SH_Psn).
            Dim StrSql As String
            StrSql = ""
            StrSql += " select [SH_Staus],[CCR_ID],a.[PoNum], b.LastName as jsPsn ,[Psn_ID], [Psn_ID2], [Psn_ID3],  " + vbCrLf
            StrSql += " [GC_ID], [CCR_date], [CCR_Mark], d.LastName as shPsn, [SH_Date],[PDID], " + vbCrLf
            StrSql += "  c.LastName as CreatePsn, [CreateDate] from dbo.VTabCCRDJ a " + vbCrLf
            StrSql += " left join TabEmployees b on a.Psn_ID2=b.EmployeeID " + vbCrLf
            ' The creator join is an inner join, so a header whose CreatePsn is missing from
            ' TabEmployees is left out. The receiver and auditor joins are left joins and yield
            ' NULL names instead.
            StrSql += " inner join TabEmployees c  on a.CreatePsn=c.EmployeeID " + vbCrLf
            StrSql += " left join TabEmployees d  on a.SH_Psn=d.EmployeeID " + vbCrLf

            ' With the default empty value, every header is returned in no particular order.
            StrSql += value
            Return dataset(StrSql).Tables(0)
        End Function
        '入仓管理//单据物品表
        Public Function CRRDJWP(Optional ByVal value As String = "") As DataTable
            Dim StrSql As String

            ' Lists inbound detail lines with their warehouse name from TabCKS; value supplies the
            ' WHERE or ORDER BY tail.
            StrSql = " SELECT " + vbCrLf
            StrSql += "a.[CCRWPX_ID], a.[CCR_ID], a.[WPX_ID], " + vbCrLf
            ' decimal with no precision given is decimal(18,0), so the quantities shown here have
            ' no fractional digits.
            StrSql += "a.[WPX_ALLName],  cast(a.CCR_Number as decimal) as CCR_Number, cast( a.CCR_Price as money) as CCR_Price ," + vbCrLf
            ' allmoney multiplies the raw float quantity by the varchar price, not the cast
            ' columns, so it can differ from the product of the CCR_Number and CCR_Price shown.
            StrSql += "a.CCR_Number * a.CCR_Price as allmoney ,b.CK_Name ,cast(a.SH_Number as decimal) as SH_Number , " + vbCrLf
            StrSql += "cast(a.SH_Price as money)as SH_Price ,cast(a.SH_Number as decimal) * cast(a.SH_Price as money) as SHallmoney" + vbCrLf
            StrSql += "from VTabCCRMXWPX a left join TabCKS b on a.CK_ID=b.CK_ID" + vbCrLf
            StrSql += value + vbCrLf
            Return dataset(StrSql).Tables(0)
        End Function

        ''' <summary>
        ''' Declared without As, so the DataTable is returned as Object. Totals request lines per
        ''' item and price across all request headers in one SG_GID group.
        ''' </summary>
        Public Function CCRWP(ByVal key As String)

            Dim StrSql As String
            StrSql = "Select distinct a.WPX_ID,replace(isnull(b.wpx_name,''),' ','') +'  '+replace(isnull(b.WPX_GG,''),' ','') +' '+ replace(isnull(b.WPX_YS,''),' ','') +' '+replace(isnull(b.WPX_TM,''),' ','') as fullName,b.dw," + vbCrLf
            ' CKName is an empty placeholder column. Quantities and amounts are returned as
            ' varchar.
            StrSql += " cast(sum(a.SGM_HNumber) as varchar) as SGM_HNumber ,a.SGM_HPrice,cast(sum(a.SGM_HNumber) * a.SGM_HPrice as varchar)as AllMoney ,'' as CKName " + vbCrLf
            StrSql += " from VTabSGM a inner join  TabWP b on a.wpx_id=b.wpx_id where  a.SG_ID in " + vbCrLf
            ' Only headers with SH_title equal to the audited-status literal and bcg other than
            ' '0' contribute lines.
            StrSql += " (select distinct SG_ID from VTabSGDJ where SG_GID='" + Replace(key, "'", "''") + "' and SH_title='已审核' and bcg<>'0') " + vbCrLf
            ' Price is part of the grouping, so one item bought at two prices yields two rows.
            StrSql += "  group by a.wpx_id,b.wpx_name ,b.WPX_TM,b.WPX_GG ,a.SGM_HPrice,b.dw,b.WPX_YS" + vbCrLf
            Return dataset(StrSql).Tables(0)


        End Function

        ''' <summary>
        ''' Ensures the per-key inbound header table TabCCRDJ plus fDateKey exists, then creates or
        ''' alters VTabCCRDJ over every TabCCRDJ-prefixed object. Rows are keyed by CCR_ID plus
        ''' fDateKey.
        ''' </summary>
        Public Sub CreateCCRDJ(ByVal fDateKey As String)
            Dim sql1 As String
            Dim sqlex As String
            Dim TabName As String
            Dim VTabName As String = "VTabCCRDJ"

            TabName = "TabCCRDJ"
            TabName += fDateKey

            '判断表是否存在
            sqlex = ""
            sqlex = sqlex + "if not exists ( " 'not exists 不存在
            sqlex = sqlex + "select name from sysobjects " _
             + "where name=N'" + Replace(TabName, "'", "''") + "' and type ='u' " _
             + ") " + vbCrLf
            sqlex += "  begin  " + vbCrLf

            sqlex = sqlex + "  CREATE TABLE [" + Replace(TabName, "]", "]]") + "] (  " + vbCrLf
            sqlex += " [fDateKey] [varchar](100)  COLLATE Chinese_PRC_CI_AS NOT NULL,  " + vbCrLf

            sqlex += " [CCR_ID] [varchar] (500) COLLATE Chinese_PRC_CI_AS NOT NULL ," + vbCrLf
            sqlex += " [Psn_ID] [varchar] (200) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [Psn_ID2] [varchar] (200) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [Psn_ID3] [varchar] (200) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf


            sqlex += " [GC_ID] [varchar] (200) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf

            sqlex += " [CCR_date] [datetime] NULL ," + vbCrLf
            sqlex += " [CCR_Mark] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [PoNum] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [PDID] [varchar] (100) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [SH_Staus] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf

            sqlex += " [SH_Psn] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [SH_Date] [datetime] null," + vbCrLf

            sqlex += " [CreatePsn] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," + vbCrLf
            sqlex += " [CreateDate] [datetime] NULL ," + vbCrLf

            sqlex += " PRIMARY KEY  CLUSTERED " + vbCrLf
            sqlex += " (" + vbCrLf
            sqlex += " [CCR_ID]," + vbCrLf
            sqlex += "[fDateKey]" + vbCrLf
            sqlex += " )  ON [PRIMARY] , " + vbCrLf


            ' The key is quote-escaped inside the CHECK literal, which holds every row of this
            ' table to this one key.
            sqlex = sqlex + " check ([fDateKey]='" + Replace(fDateKey, "'", "''") + "') " + vbCrLf
            sqlex += " ) ON [PRIMARY] " + vbCrLf

            sqlex += " end  ;" + vbCrLf

            ' Only this creator wraps table creation in Try: an exception is shown in a message
            ' box titled with Company, and the view step is then skipped.
            Try
                If ExcQSQL(sqlex) = -1 Then
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, Company)
                Exit Sub
            End Try

            sql1 = "select name from sysobjects where name=N'" + VTabName + "' and type ='V'"


            Dim sqlstr As String = ""

            ' An empty scalar result means VTabCCRDJ does not exist yet, so it is created;
            ' otherwise it is altered.
            If ExcScalar(sql1) = "" Then
                '新建视图：
                Dim sql2 As String

                sql2 = "select name from sysobjects where name like '" + "TabCCRDJ" + "%'"

                sqlstr += ""
                sqlstr += "create view [" + VTabName + "] "
                sqlstr += "  as "
                Dim union As String = ""

                For Each ccRow In dataset(sql2).Tables(0).Rows

                    ' No line breaks are added here, so each separator is exactly the 11
                    ' characters of " union all ".
                    union += "select * from " & ccRow(0)
                    union += " union all "
                Next
                ' Removes the final " union all ". This needs at least one matching table; the
                ' table ensured above supplies it when its creation succeeded.
                union = union.Remove(union.Length - 11, 11)
                sqlstr += union


            Else
                sqlstr = "ALTER  view [" + VTabName + "]   as  "
                Dim union As String = ""
                Dim sql2 As String
                sql2 = "select name from sysobjects where name like '" + "TabCCRDJ" + "%'"

                For Each ccRow In dataset(sql2).Tables(0).Rows

                    union += "select * from " & ccRow(0)
                    union += " union all "
                Next
                union = union.Remove(union.Length - 11, 11)
                sqlstr += union

            End If

            If ExcQSQL(sqlstr) <> -1 Then
            End If
        End Sub

    End Class

End Class
