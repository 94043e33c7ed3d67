Partial Public Class HZStore
    Partial Public Class Cptalone

        Public Sub SaveCptalone(ByVal NewCptalone As HZStore.Cptalone)
            Try
                Dim str As String = ""
                str &= "if exists (SELECT * FROM [TabCptalone] where CptaloneNum='" & NewCptalone.CptaloneNum & "')" & vbCrLf
                str &= "begin" & vbCrLf
                str &= "UPDATE [TabCptalone]" & vbCrLf
                str &= "SET " & vbCrLf
                str &= "[StartDate]='" & NewCptalone.StartDate & "',[Customer]='" _
                    & NewCptalone.Customer & "',[CptaloneNum]='" _
                    & NewCptalone.CptaloneNum & "', " & vbCrLf
                str &= "[WPX_Name]='" & NewCptalone.WPX_Name & "', [Number]='" _
                    & NewCptalone.Number & "', [Price]='" _
                    & NewCptalone.Price & "', " & vbCrLf
                str &= "[Money]='" & NewCptalone.Money & "', [Dty]='" _
                    & NewCptalone.Dty & "', [Groupb]='" _
                    & NewCptalone.Groupb & "', " & vbCrLf

                str &= "[Reason]='" & NewCptalone.Reason & "', [Responsible]='" _
                    & NewCptalone.Responsible & "', [Materials]='" _
                    & NewCptalone.Materials & "', " & vbCrLf
                str &= "[MaterialNum]='" & NewCptalone.MaterialNum & "', [MtlPrice]='" _
                    & NewCptalone.MtlPrice & "', [Stainmoney]='" _
                    & NewCptalone.Stainmoney & "', " & vbCrLf
                str &= "[MaterialsMoney]='" & NewCptalone.MaterialsMoney & "', [Mpl]='" _
                    & NewCptalone.Mpl & "',[MplMoney]='" _
                    & NewCptalone.MplMoney & "', " & vbCrLf
                str &= "[CreatePsn]='" & NewCptalone.CreatePsn & "',[EngNum]='" & NewCptalone.EngNum & "' WHERE [CptaloneNum]='" & NewCptalone.CptaloneNum & "'" & vbCrLf
                str &= "end else begin " & vbCrLf
                str &= "INSERT INTO [TabCptalone]" & vbCrLf
                str &= "(" & vbCrLf
                str &= "[StartDate], [Customer], [CptaloneNum]," & vbCrLf
                str &= "[WPX_Name], [Number], [Price], " & vbCrLf
                str &= "[Money], [Dty], [Groupb], " & vbCrLf

                str &= "[Reason], [Responsible], [Materials]," & vbCrLf
                str &= "[MaterialNum], [MtlPrice], [Stainmoney], " & vbCrLf
                str &= "[MaterialsMoney], [Mpl], [MplMoney], " & vbCrLf
                str &= "[CreatePsn],[EngNum])" & vbCrLf

                str &= "VALUES(" & vbCrLf
                str &= "'" & NewCptalone.StartDate & "','" _
                    & NewCptalone.Customer & "','" _
                    & NewCptalone.CptaloneNum & "'," & vbCrLf
                str &= "'" & NewCptalone.WPX_Name & "','" _
                    & NewCptalone.Number & "','" _
                    & NewCptalone.Price & "'," & vbCrLf
                str &= "'" & NewCptalone.Money & "','" _
                    & NewCptalone.Dty & "','" _
                    & NewCptalone.Groupb & "'," & vbCrLf
                str &= "'" & NewCptalone.Reason & "','" _
                    & NewCptalone.Responsible & "','" _
                    & NewCptalone.Materials & "'," & vbCrLf
                str &= "'" & NewCptalone.MaterialNum & "','" _
                    & NewCptalone.MtlPrice & "','" _
                    & NewCptalone.Stainmoney & "'," & vbCrLf
                str &= "'" & NewCptalone.MaterialsMoney & "','" _
                    & NewCptalone.Mpl & "','" _
                    & NewCptalone.MplMoney & "'," & vbCrLf
                str &= "'" & NewCptalone.CreatePsn & "','" & NewCptalone.EngNum & "'" & vbCrLf
                str &= ") end" & vbCrLf
                If GGL.ExcQSQL(str) > 0 Then
                    MsgBox("保存成功", MsgBoxStyle.Information, GGL.Company)
                    NewCptalone.bln = True

                Else
                    MsgBox("保存失败", MsgBoxStyle.Information, GGL.Company)
                    NewCptalone.bln = False
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Information, GGL.Company)
                NewCptalone.bln = False
            End Try
        End Sub

    End Class
    Public Class Mtlt
        Public Function SaveMtlt(ByVal DTab As DataTable, _
            ByVal uaser As String, _
            ByVal WPX_ID As String, _
            ByVal wpx_name As String, _
            ByVal DnumA As String) As Boolean
            If DTab Is Nothing Then Exit Function
            Dim str As String = ""
            For Each RowX As DataRow In DTab.Rows
                str &= "if exists (SELECT * FROM [TabMtlt] where Id='" & RowX("Id").ToString & "')" & vbCrLf
                str &= "begin" & vbCrLf
                str &= "UPDATE [TabMtlt]" & vbCrLf
                str &= "SET " & vbCrLf
                str &= "[StartDate]='" & RowX("StartDate").ToString & "',[EngNum]='" _
                    & RowX("EngNum").ToString & "',[WPX_id]='" _
                    & WPX_ID & "', " & vbCrLf
                str &= "[WPX_Name]='" & wpx_name & "', [Dnum]='" _
                    & RowX("Dnum").ToString & "', [DnumA]='" _
                    & DnumA & "', " & vbCrLf
                str &= "[Number]='" & RowX("Number").ToString & "', [NumY]='" _
                    & RowX("NumY").ToString & "', [Mark]='" _
                    & RowX("Mark").ToString & "', " & vbCrLf
                str &= "[CreatePsn]='" & uaser & "'" & vbCrLf
                str &= "WHERE [id]='" & RowX("id").ToString & "'" & vbCrLf
                str &= "end else begin " & vbCrLf
                str &= "INSERT INTO [TabMtlt]" & vbCrLf
                str &= "(" & vbCrLf
                str &= "[StartDate], [EngNum], [WPX_id], " & vbCrLf
                str &= "[WPX_Name], [Dnum], [DnumA]," & vbCrLf
                str &= "[Number], [NumY], [Mark]," & vbCrLf
                str &= "[CreatePsn])" & vbCrLf
                str &= "VALUES(" & vbCrLf
                str &= "'" & RowX("StartDate").ToString & "','" _
                    & RowX("EngNum").ToString & "','" _
                    & WPX_ID & "'," & vbCrLf
                str &= "'" & wpx_name & "','" _
                    & RowX("Dnum").ToString & "','" _
                    & DnumA & "'," & vbCrLf
                str &= "'" & RowX("Number").ToString & "','" _
                    & RowX("NumY").ToString & "','" _
                    & RowX("Mark").ToString & "'," & vbCrLf
                str &= "'" & uaser & "'" & vbCrLf
                str &= ") end;" & vbCrLf
            Next
            If GGL.ExcQSQL(str) > 0 Then
                Return True
            Else
                Return False
            End If


        End Function
        Function SaveMpt(ByVal StartDate As String, _
            ByVal EngNum As String, _
            ByVal WPX_id As String, _
            ByVal WPX_Name As String, _
            ByVal Number As String, _
            ByVal NumY As String, _
            ByVal CreatePsn As String, _
            ByVal Dnum As String) As Boolean
            Dim str As String = ""
            str &= "if exists (SELECT * FROM [TabMpt] where Dnum='" & Dnum & "')" & vbCrLf
            str &= "begin" & vbCrLf
            str &= "UPDATE [TabMpt]" & vbCrLf
            str &= "SET " & vbCrLf
            str &= "[StartDate]='" & StartDate & "',[EngNum]='" _
                & EngNum & "',[WPX_id]='" _
                & WPX_id & "', " & vbCrLf
            str &= "[WPX_Name]='" & WPX_Name & "', [Number]='" _
                & Number & "', [NumY]='" _
                & NumY & "', " & vbCrLf
            str &= "[CreatePsn]='" & CreatePsn & "', [Dnum]='" & Dnum & "'" & vbCrLf
            str &= "WHERE [Dnum]='" & Dnum & "'" & vbCrLf
            str &= "end else begin " & vbCrLf
            str &= "INSERT INTO [TabMpt]" & vbCrLf
            str &= "(" & vbCrLf
            str &= "[StartDate], [EngNum], [WPX_id]," & vbCrLf
            str &= "[WPX_Name], [Number], [NumY], " & vbCrLf
            str &= "[CreatePsn],Dnum" & vbCrLf
            str &= ")" & vbCrLf
            str &= "VALUES(" & vbCrLf
            str &= "'" & StartDate & "','" _
                & EngNum & "','" _
                & WPX_id & "'," & vbCrLf
            str &= "'" & WPX_Name & "','" _
                & Number & "','" _
                & NumY & "'," & vbCrLf
            str &= "'" & CreatePsn & "','" & Dnum & "'" & vbCrLf
            str &= ") end;" & vbCrLf
            If GGL.ExcQSQL(str) > 0 Then
                Return True
            Else
                Return False
            End If
        End Function
    End Class
    Public Class Sales
        Function SaveSalesSingle(ByVal Num As String, _
            ByVal Customer As String, _
            ByVal StartDate As String, _
            ByVal ATTN As String, _
            ByVal DeliveryStaff As String, _
            ByVal BillingStaff As String, _
            ByVal Statistician As String, _
            ByVal user As String) As Boolean

            Dim str As String = ""
            str &= "if exists (SELECT * FROM [TabSalessingle] where Num='" & Num & "')" & vbCrLf
            str &= "begin" & vbCrLf
            str &= "UPDATE [TabSalessingle]" & vbCrLf
            str &= "SET " & vbCrLf
            str &= "[Customer]='" & Customer & "',[StartDate]='" _
                & StartDate & "',[ATTN]='" _
                & ATTN & "'," & vbCrLf
            str &= "[DeliveryStaff]='" & DeliveryStaff & "',[BillingStaff]='" _
                & BillingStaff & "',[Statistician]='" _
                & Statistician & "'," & vbCrLf
            str &= "[CreatePsn]='" & user & "'" & vbCrLf
            str &= "WHERE [Num]='" & Num & "'" & vbCrLf
            str &= "end else begin " & vbCrLf
            str &= "INSERT INTO [TabSalessingle]" & vbCrLf
            str &= "(" & vbCrLf
            str &= "[Num], [Customer], [StartDate]," & vbCrLf
            str &= "[ATTN], [DeliveryStaff], [BillingStaff]," & vbCrLf
            str &= "[Statistician], [CreatePsn]" & vbCrLf
            str &= ")" & vbCrLf
            str &= "VALUES(" & vbCrLf
            str &= "'" & Num & "','" _
                & Customer & "','" _
                & StartDate & "'," & vbCrLf
            str &= "'" & ATTN & "','" _
                & DeliveryStaff & "','" _
                & BillingStaff & "'," & vbCrLf
            str &= "'" & Statistician & "','" & user & "'" & vbCrLf
            str &= ") end;" & vbCrLf
            If GGL.ExcQSQL(str) > 0 Then
                Return True
            Else
                Return False
            End If

        End Function
        Function SaveSalesDetail(ByVal DTab As DataTable, ByVal Num As String) As Boolean
            If DTab Is Nothing Then Exit Function
            Dim str As String = ""
            For Each RowX As DataRow In DTab.Rows
                str &= "if exists (SELECT * FROM [TabSalesDetail] where Id='" & RowX("Id").ToString & "')" & vbCrLf
                str &= "begin" & vbCrLf
                str &= "UPDATE [TabSalesDetail]" & vbCrLf
                str &= "SET " & vbCrLf
                str &= "[Num]='" & Num & "', [EngNum]='" _
                    & RowX("EngNum").ToString & "'," & vbCrLf
                str &= "[SalesOrder]='" & RowX("SalesOrder").ToString & "', [WPX_Name]='" _
                    & RowX("WPX_Name").ToString & "', [dw]='" _
                    & RowX("dw").ToString & "', " & vbCrLf
                str &= "[Number]='" & RowX("Number").ToString & "', [Price]='" _
                    & RowX("Price").ToString & "', [Money]='" _
                    & RowX("Money").ToString & "', " & vbCrLf
                str &= "[PriceType]='" & RowX("PriceType").ToString & "', [Sore]='" _
                    & RowX("Sore").ToString & "', [Mark]='" _
                    & RowX("Mark").ToString & "'," & vbCrLf
                str &= "[CreatePsn]=null" & vbCrLf
                str &= "WHERE [id]='" & RowX("id").ToString & "'" & vbCrLf
                str &= "end else begin " & vbCrLf
                str &= "INSERT INTO [TabSalesDetail]" & vbCrLf
                str &= "(" & vbCrLf
                str &= "[Num], [EngNum]," & vbCrLf
                str &= "[SalesOrder],[WPX_Name],[dw]," & vbCrLf
                str &= "[Number], [Price], [Money], " & vbCrLf
                str &= "[PriceType], [Sore], [Mark], " & vbCrLf
                str &= "[CreatePsn]" & vbCrLf
                str &= ")" & vbCrLf
                str &= "VALUES(" & vbCrLf
                str &= "'" & Num & "','" _
                    & RowX("EngNum").ToString & "'," & vbCrLf
                str &= "'" & RowX("SalesOrder").ToString & "','" _
                    & RowX("WPX_Name").ToString & "','" _
                    & RowX("dw").ToString & "'," & vbCrLf
                str &= "'" & RowX("Number").ToString & "','" _
                    & RowX("Price").ToString & "','" _
                    & RowX("Money").ToString & "'," & vbCrLf
                str &= "'" & RowX("PriceType").ToString & "','" _
                    & RowX("Sore").ToString & "','" _
                    & RowX("Mark").ToString & "'," & vbCrLf
                str &= "null" & vbCrLf
                str &= ") end;" & vbCrLf
            Next
            If GGL.ExcQSQL(str) > 0 Then
                Return True
            Else
                Return False
            End If
        End Function


    End Class
    Partial Public Class Warehouse
        Public Function CCCDJ(ByVal StartDate As String, ByVal EndDate As String, ByVal value As String)
            Dim sql As String
            sql = "SELECT " & vbCrLf
            sql &= "b.LL_Date,b.LL_ID,a.WPX_ID," & vbCrLf
            sql &= "d.WPX_Name,d.WPX_GG,d.dw," & vbCrLf
            sql &= "a.SH_Number ,a.SH_Price," & vbCrLf
            sql &= "cast(SH_Number as float) * cast(SH_Price as money) as AllHMoney, " & vbCrLf
            sql &= "e.DP_Name,Em.LastName,b.GC_ID," & vbCrLf
            sql &= "b.CC_Mark,b.SH_Staus,a.CCC_Number," & vbCrLf
            sql &= "a.CCC_Price" & vbCrLf
            sql &= "FROM [VTabCCCMXWPX] a inner join VTabCCCDJ b on a.CCc_ID=b.ccc_id " & vbCrLf
            sql &= "left join TabWP d on a.WPX_ID=d.wpx_id" & vbCrLf
            sql &= "left join TabWPType c on d.WPL_ID=c.WPL_ID" & vbCrLf
            sql &= "left join TabDepatement e on b.DP_ID=e.DP_ID" & vbCrLf
            sql &= "left join TabEmployees Em on b.psn_id2=Em.EmployeeID " & vbCrLf
            sql &= value & vbCrLf
            sql &= "order by b.LL_Date  " & vbCrLf
            Dim DtalSJ As DataTable = dataset(sql).Tables(0)
            Return DtalSJ
        End Function

        Function CCCDJEdit(ByVal value As String) As DataTable


            Dim sql As String = ""
            sql &= " SELECT b.LL_Date,b.CCC_ID,a.WPX_ID,a.WPX_ALLName ,a.CCC_Number," & vbCrLf
            sql &= "  a.CCC_Price,a.CCC_Number * a.CCC_Price as allmoney ," & vbCrLf
            sql &= "  a.SH_Number ,a.SH_Price,cast(SH_Number as float) * cast(SH_Price as money) as AllHMoney, b.CC_Mark," & vbCrLf
            sql &= " b.LL_ID,n.DP_Name,GC_ID,d.LastName as psn_id3II ,c.LastName as psn_id2II,b.psn_id2 ,b.psn_id3,b.DP_ID,b.SH_Staus " & vbCrLf
            sql &= "  FROM [HZstore].[dbo].[VTabCCCMXWPX] a " & vbCrLf
            sql &= " inner join VTabCCCDJ b on a.CCc_ID=b.ccc_id" & vbCrLf
            sql &= " inner join TabEmployees c on b.psn_id2=c.EmployeeID " & vbCrLf
            sql &= " inner join TabEmployees d on b.psn_id3=d.EmployeeID" & vbCrLf
            sql &= " inner join TabDepatement n on b.DP_ID=n.DP_ID" & vbCrLf
            sql &= value & vbCrLf
            sql &= "  order by b.CCC_ID " & vbCrLf
            Dim DtalDJs As DataTable = dataset(sql).Tables(0)
            Return DtalDJs
        End Function

        Function CCCDTab(ByVal Key As String) As DataTable

            Dim sql As String
            sql = "Select distinct 'False'as '主料',a.WPX_ID,replace(isnull(b.wpx_name,''),' ','') +'  '+replace(isnull(b.WPX_GG,''),' ','') +' '+ replace(isnull(b.WPX_YS,''),' ','') +' '+replace(isnull(b.WPX_TM,''),' ','') as fullName,b.dw, " & vbCrLf
            sql &= " isnull(c.CCCun_Number,'0') as kcun ,cast(sum(a.SGM_HNumber) as varchar) as SGM_HNumber ,a.SGM_HPrice, " & vbCrLf
            sql &= " cast(sum(a.SGM_HNumber) * a.SGM_HPrice as varchar) as AllMoney ,'' as CKName " & vbCrLf
            sql &= " from VTabSGM a inner join  TabWP b on a.wpx_id=b.wpx_id " & vbCrLf
            sql &= " left join (select a.wpx_id,isnull(a.wpx_name,'')+isnull(a.WPX_TM,'')+isnull(a.WPX_GG,'')+isnull(a.WPX_YS,'')  as fullName ," & vbCrLf
            sql &= " b.CCR_Number,b.CCC_Number,b.CCCun_Number from TabWP a inner join " & vbCrLf
            sql &= " (select wpx_id,sum(SH_Number)as CCR_Number,sum(CCC_Number)    as CCC_Number, " & vbCrLf
            sql &= " sum(SH_Number-CCC_Number) as CCCun_Number from " & vbCrLf
            sql &= " (select wpx_id,SH_Number,CCC_Number=0 from VTabCCRMXWPX " & vbCrLf
            sql &= " union all select wpx_id,CCR_Number=0,SH_Number FROM VTabCCCMXWPX )a " & vbCrLf
            sql &= " group by wpx_id  ) b " & vbCrLf
            sql &= " on a.wpx_id=b.wpx_id ) c on a.wpx_id =c.wpx_id " & vbCrLf
            sql &= " where  a.SG_ID in  (select distinct SG_ID from VTabSGDJ " & vbCrLf
            sql &= " where SG_GID='" & Key & "' and SH_title='已审核') " & vbCrLf
            sql &= " group by a.wpx_id,b.wpx_name ,b.WPX_TM,b.WPX_GG ,a.SGM_HPrice,b.dw,b.WPX_YS, c.CCCun_Number " & vbCrLf
            sql &= ""
            Dim DtalDJs As DataTable = dataset(sql).Tables(0)
            Return DtalDJs
        End Function

    End Class


End Class
