Partial Public Class HZStore
    Partial Class Warehouse
        ''' <summary>
        ''' Ensures a per-key detail table named TabCCRMXWPX plus fDateKey exists, then rebuilds the
        ''' VTabCCRMXWPX view as a UNION ALL over every object whose name starts with TabCCRMXWPX.
        ''' For fDateKey "K1" the table is TabCCRMXWPXK1. The table step runs first so that the new
        ''' table is already listed when the view text is built.
        ''' </summary>
        Public Sub CreateCCRMXWPX(ByVal fDateKey As String)
            ' CCRMXWPXtab keeps the bare prefix for the LIKE search further down, while
            ' CCRMXWPXtabName gets the key appended. Both must start with the same prefix or the
            ' view would not include the new table.
            Dim CCRMXWPXtab, CCRMXWPXtabName, CCRMXWPXSJ As String
            CCRMXWPXtab = "TabCCRMXWPX"
            CCRMXWPXtabName = "TabCCRMXWPX"
            Dim VCCRMXWPXtabName As String = "VTabCCRMXWPX"
            CCRMXWPXtabName = CCRMXWPXtabName + fDateKey
            CCRMXWPXSJ = ""
            ' The IF NOT EXISTS guard on sysobjects type 'u' makes the script repeatable: a second
            ' call with the same key leaves the existing table and its rows as they are.
            CCRMXWPXSJ = CCRMXWPXSJ + "if not exists ( select name from sysobjects where name=N'" & CCRMXWPXtabName & "' and type ='u' ) " & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + "  begin  " & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + "  CREATE TABLE[" & CCRMXWPXtabName & "] (  " & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " [fDateKey] [varchar](100)  COLLATE Chinese_PRC_CI_AS NOT NULL,  " & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " [CCRWPX_ID]  [varchar](200) COLLATE Chinese_PRC_CI_AS NOT NULL," & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " [CCR_ID] [varchar] (100) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " [WPX_ID] [varchar] (200) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " [WPX_ALLName] [varchar] (500) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " [CCR_Number] [float] NULL ," & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " [CCR_Price] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " [CK_ID] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " [SH_Number] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " [SH_Price] [varchar] (100) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            ' The clustered key pairs CCRWPX_ID with fDateKey, so a line id only has to be unique
            ' within one key's table.
            CCRMXWPXSJ = CCRMXWPXSJ + " PRIMARY KEY  CLUSTERED " & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " (" & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " [CCRWPX_ID]," & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + "[fDateKey]" & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " )  ON [PRIMARY] , " & vbCrLf
            ' The CHECK constraint ties every row of this table to the one key it was created for.
            ' The per-key tables therefore never share rows, and the UNION ALL view returns each
            ' row once.
            CCRMXWPXSJ = CCRMXWPXSJ + " check ([fDateKey]='" & fDateKey & "') " & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " ) ON [PRIMARY] " & vbCrLf
            CCRMXWPXSJ = CCRMXWPXSJ + " end  ; " & vbCrLf
            ' The result is compared with -1, but neither outcome changes the flow; execution
            ' always continues to the view step.
            If GGL.ExcQSQL(CCRMXWPXSJ) <> -1 Then
            End If
            Dim sqlstr As String = ""
            Dim SJ, wp As String
            Dim rows As Object
            SJ = "select name from sysobjects where name=N'" & VCCRMXWPXtabName & "' and type ='V'"
            ' An empty scalar result is read as "view absent" and selects CREATE VIEW. Any other
            ' result means the view exists, and it is redefined through ALTER VIEW with the
            ' current table list.
            If GGL.ExcScalar(SJ) = "" Then
                ' LIKE with only a trailing % is a prefix match with no type filter. The view's
                ' own name begins with V, so the view is not picked up as one of its sources.
                wp = "select name from sysobjects where name like '" & CCRMXWPXtab & "%'"
                sqlstr = sqlstr + ""
                sqlstr = sqlstr + " create view [" & VCCRMXWPXtabName & "] "
                sqlstr = sqlstr + "  as "
                Dim union As String
                union = ""
                For Each rows In GGL.dataset(wp).Tables(0).Rows
                    ' Each matching name adds "select * from <name> union all ". Keys K1 and K2
                    ' give "select * from TabCCRMXWPXK1 union all select * from TabCCRMXWPXK2
                    ' union all ". Using select * relies on every per-key table having the same
                    ' column list and order, which holds because they all come from the CREATE
                    ' TABLE text above.
                    union = union + ("select * from " & rows(0)) & " union all "
                Next
                ' " union all " is exactly 11 characters (space, union, space, all, space), so
                ' this strips the separator left after the last table. At least one matching name
                ' is needed here; with none, Length - 11 is negative and Remove throws.
                union = union.Remove(union.Length - 11, 11)
                sqlstr = sqlstr + union
            Else
                ' Builds the same table list as the create branch; only the leading CREATE or
                ' ALTER verb differs.
                sqlstr = " ALTER  view [" & VCCRMXWPXtabName & "]  as  "
                Dim unsql, unsqlstr As String
                unsql = ""
                unsqlstr = "select name from sysobjects where name like '" & CCRMXWPXtab & "%'"
                For Each rows In GGL.dataset(unsqlstr).Tables(0).Rows
                    unsql = unsql + ("select * from " & rows(0)) & " union all "
                Next
                unsql = unsql.Remove(unsql.Length - 11, 11)
                sqlstr = sqlstr + unsql
            End If
            If GGL.ExcQSQL(sqlstr) = -1 Then
            End If
        End Sub
        ''' <summary>
        ''' Lists inbound lines for one item on one order number. Detail rows from VTabCCRMXWPX are
        ''' joined to their header in VTabCCRDJ through CCR_ID, with item, type, employee and author
        ''' lookups added. The inner join drops detail rows that have no header, while the left
        ''' joins keep a line whose lookup row is missing and leave those columns NULL.
        ''' </summary>
        Public Function CCRPlanDJ(ByVal DD_ID As String, ByVal WPX_ID As String) As DataTable
            Dim sql As String = ""
            sql = "select" & vbCrLf
            sql = sql & "b.CCR_date,b.Psn_ID3," & vbCrLf '时间,部门
            sql = sql & "c.WPL_Name,a.WPX_ID," & vbCrLf '物品类别,编号
            sql = sql & "d.WPX_Name,d.WPX_GG,d.dw," & vbCrLf '物品名称,规格,单位
            sql = sql & "a.SH_Price,a.SH_Number," & vbCrLf '单价,数量
            ' SH_Price and SH_Number are stored as varchar, so both are cast to float before
            ' multiplying, and the product is cast to decimal(38,2). For example, '12.5' and '3'
            ' give 37.50.
            sql = sql & "cast(cast(a.SH_Price as float) * cast(a.SH_Number as float) as decimal(38,2)) as RMoney," & vbCrLf '金额
            sql = sql & "b.PoNum,b.Psn_ID,au.AU_jName," & vbCrLf '单号,申请编号,申请人
            sql = sql & "b.GC_ID,e.LastName,b.CCR_Mark," & vbCrLf '工程名称,编码,件数
            sql = sql & "b.SH_Staus,Em.LastName as AU_Name" & vbCrLf '审核状态,保管
            sql = sql & "from VTabCCRMXWPX a " & vbCrLf
            sql = sql & "inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID" & vbCrLf
            sql = sql & "left join TabWP d on a.WPX_ID=d.wpx_id" & vbCrLf
            sql = sql & "left join TabWPType c on d.WPL_ID=c.WPL_ID" & vbCrLf
            ' TabEmployees is joined twice under different aliases: e resolves Psn_ID2 to
            ' LastName, and Em resolves SH_Psn, whose LastName is returned as AU_Name.
            sql = sql & "left join dbo.TabEmployees e on b.Psn_ID2=e.EmployeeID" & vbCrLf
            sql = sql & "left join dbo.TabEmployees Em on b.SH_Psn=Em.EmployeeID" & vbCrLf
            sql = sql & "left join dbo.TabAuthors au on b.Psn_ID=au.QY_ID" & vbCrLf
            ' Single quotes in both arguments are doubled so each value stays inside its string
            ' literal. A row is returned only when PoNum and WPX_ID both match.
            sql = sql & " where  b.PoNum='" & Replace(DD_ID, "'", "''") & "' and a.WPX_ID='" & Replace(WPX_ID, "'", "''") & "' " & vbCrLf
            sql = sql & " order by b.CCR_date asc "
            Return GGL.dataset(sql).Tables(0)
        End Function
        ''' <summary>
        ''' Follows the same ensure-table-then-rebuild-view sequence as CreateCCRMXWPX, here for
        ''' header tables prefixed TabCGDJ and the view VTabCGDJ. The primary key is CG_ID plus
        ''' fDateKey.
        ''' </summary>
        Public Sub CreateCGDJTab(ByVal fDateKey As String)
            Dim CGDJtabmc, CGDJtabName, CGDJsj As String
            CGDJtabmc = "TabCGDJ"
            CGDJtabName = "TabCGDJ"
            Dim VCGDJtabName As String = "VTabCGDJ"
            CGDJtabName = CGDJtabName + fDateKey
            CGDJsj = ""
            CGDJsj = CGDJsj + "if not exists ( select name from sysobjects where name=N'" & CGDJtabName & "' and type ='u' ) " & vbCrLf
            CGDJsj = CGDJsj + "  begin  " & vbCrLf
            CGDJsj = CGDJsj + "  CREATE TABLE [" & CGDJtabName & "] (  " & vbCrLf
            CGDJsj = CGDJsj + " [fDateKey] [varchar](100)  COLLATE Chinese_PRC_CI_AS NOT NULL,  " & vbCrLf
            CGDJsj = CGDJsj + " [CG_ID] [varchar] (100) COLLATE Chinese_PRC_CI_AS NOT NULL ," & vbCrLf
            CGDJsj = CGDJsj + " [CG_Psn] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDJsj = CGDJsj + " [CG_PsnID] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDJsj = CGDJsj + " [phone] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDJsj = CGDJsj + " [phoneII] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDJsj = CGDJsj + " [DD_ID] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDJsj = CGDJsj + " [CG_JH] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDJsj = CGDJsj + " [CG_FK] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDJsj = CGDJsj + " [CG_GetDate] [datetime] NULL ," & vbCrLf
            ' This fragment and the next carry no vbCrLf, so they run into the PRIMARY KEY clause
            ' on one line; the trailing commas keep the column list valid.
            CGDJsj = CGDJsj + " [CreatePsn] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ,"
            CGDJsj = CGDJsj + " [CreateDate] [datetime] NULL ,"
            CGDJsj = CGDJsj + " PRIMARY KEY  CLUSTERED " & vbCrLf
            CGDJsj = CGDJsj + " (" & vbCrLf
            CGDJsj = CGDJsj + " [CG_ID]," & vbCrLf
            CGDJsj = CGDJsj + "[fDateKey]" & vbCrLf
            CGDJsj = CGDJsj + " )  ON [PRIMARY] , " & vbCrLf
            ' As in the other creators, the CHECK limits the table to rows of its own key, which
            ' is what lets the view union the tables without duplicates.
            CGDJsj = CGDJsj + " check ([fDateKey]='" & fDateKey & "') " & vbCrLf
            CGDJsj = CGDJsj + " ) ON [PRIMARY] " & vbCrLf
            CGDJsj = CGDJsj + " end  ;" & vbCrLf
            If GGL.ExcQSQL(CGDJsj) = -1 Then
            End If
            Dim SJ As String = ""
            Dim sqlstr As String = ""
            Dim rows As Object
            SJ = "select name from sysobjects where name=N'" & VCGDJtabName & "' and type ='V'"

            ' Same decision as in the other creators: an empty scalar result leads to CREATE VIEW,
            ' anything else to ALTER VIEW.
            If GGL.ExcScalar(SJ) = "" Then
                sqlstr = sqlstr + ""
                Dim TAB As String
                TAB = "select name from sysobjects where name like '" & CGDJtabmc & "%'"
                sqlstr = sqlstr + "create view [" & VCGDJtabName & "] "
                sqlstr = sqlstr + "  as "
                Dim union As String
                union = ""

                ' One "select * from <name> union all " is appended per TabCGDJ-prefixed object.
                ' The 11-character trim that follows removes the last separator.
                For Each rows In GGL.dataset(TAB).Tables(0).Rows
                    union = union + ("select * from " & rows(0)) & " union all "
                Next
                '去掉尾部多余的 " union all "
                union = union.Remove(union.Length - 11, 11)
                sqlstr = sqlstr + union
            Else
                sqlstr = "ALTER  view [" & VCGDJtabName & "]   as  "
                Dim unsql, tab As String
                unsql = ""
                tab = "select name from sysobjects where name like '" & CGDJtabmc & "%'"
                For Each rows In GGL.dataset(tab).Tables(0).Rows
                    unsql = unsql + ("select * from " & rows(0)) & " union all "
                Next
                '去掉尾部多余的 " union all "
                unsql = unsql.Remove(unsql.Length - 11, 11)
                sqlstr = sqlstr + unsql
            End If

            If GGL.ExcQSQL(sqlstr) <> -1 Then

            End If
        End Sub
        ''' <summary>
        ''' Applies the same table-then-view sequence to purchase detail tables prefixed TabCGMXWP
        ''' and the view VTabCGMXWP. Rows are keyed by CGX_ID plus fDateKey.
        ''' </summary>
        Public Sub CreateCGDWPXZ(ByVal fDateKey As String)
            Dim CGMXWPXtabmc, CGMXtabName, CGDMXWPsj As String
            CGMXWPXtabmc = "TabCGMXWP"
            CGMXtabName = "TabCGMXWP"
            Dim VCGMXWPtabName As String = "VTabCGMXWP"
            CGMXtabName = CGMXtabName + fDateKey
            CGDMXWPsj = ""
            CGDMXWPsj = CGDMXWPsj + "if not exists ( select name from sysobjects where name=N'" & CGMXtabName & "' and type ='u' ) " & vbCrLf
            CGDMXWPsj = CGDMXWPsj + "  begin  " & vbCrLf
            CGDMXWPsj = CGDMXWPsj + "  CREATE TABLE[" & CGMXtabName & "] (  " & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [fDateKey] [varchar](100)  COLLATE Chinese_PRC_CI_AS NOT NULL,  " & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [CGX_ID] [varchar](200) COLLATE Chinese_PRC_CI_AS NOT NULL," & vbCrLf
            ' CG_ID, CG_GCID and dw are char columns, so stored values are padded with spaces to
            ' their declared widths.
            CGDMXWPsj = CGDMXWPsj + " [CG_ID] [char] (200) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [CG_GCID] [char] (20) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [CG_WPFullName] [varchar] (200) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [dw] [char] (20) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [CGX_Number] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [CGX_Price] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            ' CGX_GetDate is the datetime that loadByDateWp filters and formats.
            CGDMXWPsj = CGDMXWPsj + " [CGX_GetDate] [datetime] NULL ," & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [Mark] [varchar] (100) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [WPX_ID] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [SG_ID] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [price] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [Staus] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [CreatePsn] [varchar] (50) COLLATE Chinese_PRC_CI_AS NULL ," & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [CreateDate] [datetime] NULL ," & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " PRIMARY KEY  CLUSTERED " & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " (" & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " [CGX_ID]," & vbCrLf
            CGDMXWPsj = CGDMXWPsj + "[fDateKey]" & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " )  ON [PRIMARY] , " & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " check ([fDateKey]='" & fDateKey & "') " & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " ) ON [PRIMARY] " & vbCrLf
            CGDMXWPsj = CGDMXWPsj + " end  ; " & vbCrLf
            If GGL.ExcQSQL(CGDMXWPsj) <> -1 Then
            End If
            Dim sqlstr As String = ""
            Dim SJ, wp As String
            Dim rows As Object
            SJ = "select name from sysobjects where name=N'" & VCGMXWPtabName & "' and type ='V'"
            ' An empty scalar result means VTabCGMXWP does not exist yet, so it is created;
            ' otherwise it is altered with the current table list.
            If GGL.ExcScalar(SJ) = "" Then
                wp = "select name from sysobjects where name like '" & CGMXWPXtabmc & "%'"
                sqlstr = sqlstr + ""
                sqlstr = sqlstr + " create view [" & VCGMXWPtabName & "] "
                sqlstr = sqlstr + "  as "
                Dim union As String
                union = ""
                For Each rows In GGL.dataset(wp).Tables(0).Rows
                    union = union + ("select * from " & rows(0)) & " union all "
                Next
                ' Strips the final 11-character " union all " separator, which requires at least
                ' one matching table.
                union = union.Remove(union.Length - 11, 11)
                sqlstr = sqlstr + union
            Else
                sqlstr = " ALTER  view [" & VCGMXWPtabName & "]  as  "
                Dim unsql, unsqlstr As String
                unsql = ""
                unsqlstr = "select name from sysobjects where name like '" & CGMXWPXtabmc & "%'"
                For Each rows In GGL.dataset(unsqlstr).Tables(0).Rows
                    unsql = unsql + ("select * from " & rows(0)) & " union all "
                Next
                unsql = unsql.Remove(unsql.Length - 11, 11)
                sqlstr = sqlstr + unsql
            End If
            If GGL.ExcQSQL(sqlstr) = -1 Then
            End If
        End Sub
        ''' <summary>
        ''' Summarises the lines of one request: VTabSGM rows whose header in VTabSGDJ has SG_ID
        ''' equal to key. Each distinct item and unit price becomes one row, with the item's master
        ''' data taken from TabWP through the inner join.
        ''' </summary>
        Public Function CGDM(ByVal key As String) As DataTable
            ' fullName removes all spaces inside each part, turns NULL into '' and joins the parts
            ' with two spaces, then one, then one. Name 'Steel pipe', spec '20 mm', YS NULL and TM
            ' 'T1' give 'Steelpipe  20mm  T1'.
            Dim sql As String = " Select distinct c.SG_GID,b.wpx_id,replace(isnull(b.wpx_name,''),' ','') +'  '+replace(isnull(b.WPX_GG,''),' ','') +' '+ replace(isnull(b.WPX_YS,''),' ','') +' '+replace(isnull(b.WPX_TM,''),' ','') as fullName,"
            ' HNumber is the summed quantity cast to varchar, and AllMoney multiplies that sum by
            ' the group's price. Quantities 2 and 3 at price 4 give HNumber '5' and AllMoney 20.
            sql = sql & "  b.dw,cast(sum(a.SGM_HNumber) as varchar) as HNumber ,a.SGM_HPrice,sum(a.SGM_HNumber) * a.SGM_HPrice as AllMoney from VTabSGM a inner join  TabWP b on a.wpx_id=b.wpx_id "
            sql = sql & " inner join VTabSGDJ c on a.SG_ID=c.SG_ID where c.SG_ID='" & Replace(key, "'", "''") & "' "
            ' SGM_HPrice is part of the grouping, so the same item bought at two prices produces
            ' two rows.
            sql = sql & " group by c.SG_GID,b.dw,b.wpx_name ,b.WPX_TM,b.WPX_GG,b.WPX_YS,a.SGM_HPrice,b.wpx_id "
            Return GGL.dataset(sql).Tables(0)
        End Function
        ''' <summary>
        ''' Returns one row per item in TabWP with its received, issued and remaining quantities.
        ''' Only the last assignment to sql below determines the query that runs.
        ''' </summary>
        Public Function CKCKWP(ByVal VALUE As String) As DataTable
            Dim sql As String = "select a.wpx_id,replace(isnull(a.wpx_name,''),' ','')+' '+replace(isnull(a.WPX_GG,''),' ','')+' '+ replace(isnull(a.WPX_YS,''),' ','') +' '+replace(isnull(a.WPX_TM,''),' ','') as fullName ,a.dw,isnull(b.CCR_Number,'0') as CCR_Number ,isnull(b.CCC_Number,'0') as CCC_Number,isnull(b.CCCun_Number,'0') as CCCun_Number,a.* "
            sql = sql & " from TabWP a left join   (select wpx_id,sum(CCR_Number)as CCR_Number,sum(CCC_Number) "
            sql = sql & " as CCC_Number,sum(CCR_Number-CCC_Number) as CCCun_Number from "
            sql = sql & "  (select wpx_id,CCR_Number,CCC_Number=0 from VTabCCRMXWPX   union all  "
            sql = sql & " select wpx_id,CCR_Number=0,CCC_Number FROM VTabCCCMXWPX )a "
            sql = sql & "  group by wpx_id ) b  on a.wpx_id=b.wpx_id  "
            '已过滤入库未审核和出库未审核数据
            sql = " select a.wpx_id,replace(isnull(a.wpx_name,''),' ','')+' '+replace(isnull(a.WPX_GG,''),' ','')+' '+ replace(isnull(a.WPX_YS,''),' ','') +' '+replace(isnull(a.WPX_TM,''),' ','') as fullName ," & vbCrLf
            sql = sql & " a.dw,isnull(b.CCR_Number,'0') as CCR_Number ," & vbCrLf
            sql = sql & " isnull(b.CCC_Number,'0') as CCC_Number,isnull(b.CCCun_Number,'0') as CCCun_Number " & vbCrLf
            sql = sql & "  from TabWP a " & vbCrLf
            sql = sql & " left join   ( " & vbCrLf
            ' UNION ALL takes its column names from the first branch, so the outer SH_Number holds
            ' received quantities and CCC_Number holds issued ones; the aliases written in the
            ' second branch are ignored.
            sql = sql & " select wpx_id,sum(SH_Number)as CCR_Number,sum(CCC_Number) " & vbCrLf
            sql = sql & "  as CCC_Number,sum(SH_Number-CCC_Number) as CCCun_Number from " & vbCrLf
            sql = sql & " ( " & vbCrLf
            ' Each inbound line contributes its SH_Number with 0 issued, and each outbound line
            ' contributes 0 received with its SH_Number. Received 10 and 5 with issued 4 gives
            ' CCR_Number 15, CCC_Number 4 and CCCun_Number 11.
            sql = sql & " select wpx_id,SH_Number,CCC_Number=0 from VTabCCRMXWPX  a " & vbCrLf
            sql = sql & "  inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID where b.SH_Staus='已审核' " & vbCrLf
            sql = sql & " union all  " & vbCrLf
            sql = sql & " select wpx_id,CCR_Number=0,SH_Number FROM VTabCCCMXWPX a " & vbCrLf
            sql = sql & " inner join VTabCCCDJ b on a.CCC_ID=b.CCC_ID where b.SH_Staus='已审核' "
            sql = sql & " )a " & vbCrLf
            ' The left join keeps items with no audited movement, and the isnull defaults report
            ' them as '0'.
            sql = sql & "  group by wpx_id ) b  on a.wpx_id=b.wpx_id " & vbCrLf
            ' VALUE is appended verbatim after the join, so the caller passes a complete trailing
            ' clause such as a WHERE or ORDER BY, or an empty string to get every item.
            sql = sql & VALUE
            Return GGL.dataset(sql).Tables(0)
        End Function
        ''' <summary>
        ''' Builds exactly the same query text as CKCKWP, so both return the same table for the same
        ''' value argument.
        ''' </summary>
        Public Function CKRKWP(ByVal value As String) As DataTable
            Dim sql As String = "select a.wpx_id,replace(isnull(a.wpx_name,''),' ','')+' '+replace(isnull(a.WPX_GG,''),' ','')+' '+ replace(isnull(a.WPX_YS,''),' ','') +' '+replace(isnull(a.WPX_TM,''),' ','') as fullName ,a.dw,isnull(b.CCR_Number,'0') as CCR_Number ,isnull(b.CCC_Number,'0') as CCC_Number,isnull(b.CCCun_Number,'0') as CCCun_Number,a.* "
            sql = sql & " from TabWP a left join   (select wpx_id,sum(CCR_Number)as CCR_Number,sum(CCC_Number) "
            sql = sql & " as CCC_Number,sum(CCR_Number-CCC_Number) as CCCun_Number from "
            sql = sql & "  (select wpx_id,CCR_Number,CCC_Number=0 from VTabCCRMXWPX   union all  "
            sql = sql & " select wpx_id,CCR_Number=0,CCC_Number FROM VTabCCCMXWPX )a "
            sql = sql & "  group by wpx_id ) b  on a.wpx_id=b.wpx_id  "
            '已过滤入库未审核和出库未审核数据
            sql = " select a.wpx_id,replace(isnull(a.wpx_name,''),' ','')+' '+replace(isnull(a.WPX_GG,''),' ','')+' '+ replace(isnull(a.WPX_YS,''),' ','') +' '+replace(isnull(a.WPX_TM,''),' ','') as fullName ," & vbCrLf
            sql = sql & " a.dw,isnull(b.CCR_Number,'0') as CCR_Number ," & vbCrLf
            sql = sql & " isnull(b.CCC_Number,'0') as CCC_Number,isnull(b.CCCun_Number,'0') as CCCun_Number " & vbCrLf
            sql = sql & "  from TabWP a " & vbCrLf
            sql = sql & " left join   ( " & vbCrLf
            sql = sql & " select wpx_id,sum(SH_Number)as CCR_Number,sum(CCC_Number) " & vbCrLf
            sql = sql & "  as CCC_Number,sum(SH_Number-CCC_Number) as CCCun_Number from " & vbCrLf
            sql = sql & " ( " & vbCrLf
            sql = sql & " select wpx_id,SH_Number,CCC_Number=0 from VTabCCRMXWPX  a " & vbCrLf
            sql = sql & "  inner join VTabCCRDJ b on a.CCR_ID=b.CCR_ID where b.SH_Staus='已审核' " & vbCrLf
            sql = sql & " union all  " & vbCrLf
            sql = sql & " select wpx_id,CCR_Number=0,SH_Number FROM VTabCCCMXWPX a " & vbCrLf
            sql = sql & " inner join VTabCCCDJ b on a.CCC_ID=b.CCC_ID where b.SH_Staus='已审核' "
            sql = sql & " )a " & vbCrLf
            sql = sql & "  group by wpx_id ) b  on a.wpx_id=b.wpx_id " & vbCrLf
            ' value is appended unchanged as the query's tail, as in CKCKWP.
            sql = sql & value
            Return GGL.dataset(sql).Tables(0)
        End Function
        ''' <summary>
        ''' Reads purchase detail lines from VTabCGMXWP for a date window. The caller can narrow the
        ''' result further through value.
        ''' </summary>
        Public Function loadByDateWp(ByVal value As String, ByVal startdate As String, ByVal EndDate As String) As DataTable
            Dim sql As String = ""
            ' Style 120 formats the date as yyyy-mm-dd hh:mi:ss, and varchar(10) keeps only the
            ' yyyy-mm-dd part.
            sql = sql & "select convert(varchar(10),[CGX_GetDate],120) as CGX_GetDate ,[CG_GCID],[WPX_ID],[CG_WPFullName],[dw],[CGX_Number] "
            ' Missing prices are shown as '0.00' rather than NULL.
            sql = sql & " ,isnull([price],'0.00') as price ,isnull([CGX_Price],'0.00') as CGX_Price from [VTabCGMXWP] "
            ' CGX_GetDate is a datetime, so comparing it with '' converts '' to 1900-01-01 00:00.
            ' Rows with no date, rows at that default date and rows inside the range are all
            ' returned.
            sql = sql & " where (CGX_GetDate is null or CGX_GetDate='' or CGX_GetDate between '" & Replace(startdate, "'", "''") & "' and '" & Replace(EndDate, "'", "''") & "')"
            ' value follows the closing parenthesis, so any extra condition must begin with AND;
            ' the text can also be an ORDER BY.
            sql = sql & value
            Return GGL.dataset(sql).Tables(0)
        End Function
    End Class
End Class
