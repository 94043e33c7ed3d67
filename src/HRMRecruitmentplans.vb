Partial Public Class HZHRM
    Public Class HRMRecruitmentplans
        ''' <summary>
        ''' Lists every recruitment plan together with the date of its latest action in
        ''' TabHRMPlanCZ. The empty-string columns, whose names differ only in spaces and include 操作
        ''' (operation), give the caller blank columns to fill.
        ''' </summary>
        Public Function Planlist() As DataTable
            Try
                Dim Sql As String = "SELECT [IDII], [PostDP],[adress],[PostName], " + vbCrLf
                Sql += " [PsnNumber],[starDate], [EndDate],  b.CreateDate ,[PlanStatus],''as ' ','' as 操作,''as'  '  " + vbCrLf
                ' The plan's own CreateDate is returned as GetDate, because the name CreateDate is
                ' already used for b's latest action date.
                Sql += "  ,a.CreateDate as GetDate FROM [TabHRMPlan] a left join ( " + vbCrLf
                ' Subquery b takes each plan's latest CZdate, and d joins back on that date to
                ' pick up that action's row. Two actions sharing the latest date make the plan
                ' appear twice. A plan with no actions still appears, with null action fields.
                Sql += "  select  distinct PlanID, max(CZdate) as CreateDate from dbo.TabHRMPlanCZ " + vbCrLf
                Sql += "  group by PlanID ) b on a.IDII=b.PlanID  " + vbCrLf
                Sql += " left join TabHRMPlanCZ d on a.idii=d.PlanID and d.CZdate=b.CreateDate " + vbCrLf
                Return dataset(Sql).Tables(0)
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Information, GGL.Company)
                Return Nothing
            End Try

        End Function
        ''' <summary>
        ''' Lists candidates together with their plan's post and start date and their most recent
        ''' status change. Any error is shown and Nothing is returned.
        ''' </summary>
        Public Function talent() As DataTable
            Try
                Dim Sql As String = ""
                Sql += "SELECT [ZPPsnName],b.PostName,b.planygxs, [phone], [XL], "
                Sql += "  [WriteDate], [WritePsn],b.[starDate],[YPStaus], [CDPlans],[CDID],''as' ',''as '    ',''as'  ',''as'操作',''as'   ' FROM [TabHRMCandidates] a "
                Sql += " inner join TabHRMPlan b on a.CDPlans=b.IDII "

                ''这里是老数据
                Sql = "SELECT [ZPPsnName],b.PostName,b.planygxs, [phone], [XL],   [WriteDate], [WritePsn],b.[starDate],[YPStaus], " + vbCrLf
                Sql += "[CDPlans],[CDID],''as' ',''as '    ',''as'  ',''as'操作',''as'   ' ,c.PsnNewStadus" + vbCrLf
                Sql += " FROM [TabHRMCandidates] a  " + vbCrLf
                Sql += " inner join TabHRMPlan b on a.CDPlans=b.IDII " + vbCrLf
                Sql += "  left join (select PsnID,PsnNewStadus, CreateDate from TabHRMYPStatusCZ " + vbCrLf
                Sql += " group by PsnID,PsnNewStadus,CreateDate having CreateDate=max(CreateDate) ) " + vbCrLf
                Sql += "  c on a.CDID=c.psnid "

                ''这里是新数据
                Sql = "SELECT [ZPPsnName],b.PostName,b.planygxs, [phone], [XL],   [WriteDate], [WritePsn],b.[starDate],[YPStaus], " + vbCrLf
                Sql += " [CDPlans],[CDID],''as' ',''as '    ',''as'  ',''as'操作',''as'   ' ,d.PsnNewStadus " + vbCrLf
                Sql += "  FROM [TabHRMCandidates] a   " + vbCrLf
                ' This is an inner join, so a candidate whose CDPlans matches no plan's IDII is
                ' left out.
                Sql += "  inner join TabHRMPlan b on a.CDPlans=b.IDII  " + vbCrLf
                Sql += "  left join ( " + vbCrLf
                ' Subquery c finds each candidate's latest CreateDate in TabHRMYPStatusCZ, and d
                ' joins back on it to read PsnNewStadus at that moment. A candidate with no status
                ' rows gets a null PsnNewStadus. A tie on the latest date duplicates the
                ' candidate.
                Sql += " select  distinct PsnID, max(CreateDate) as CreateDate from TabHRMYPStatusCZ " + vbCrLf
                Sql += " group by PsnID ) c on a.CDID=c.PsnID " + vbCrLf
                Sql += " left  JOIN TabHRMYPStatusCZ d   " + vbCrLf
                Sql += "  on a.CDID=d.Psnid  and c.CreateDate=d.CreateDate " + vbCrLf
                Return dataset(Sql).Tables(0)
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Information, GGL.Company)
                Return Nothing
            End Try
        End Function
    End Class
End Class
