Partial Public Class HZStore
    Partial Public Class Cptalone

        ''' <summary>
        ''' Builds one SQL batch that updates the TabCptalone row with the same CptaloneNum if it
        ''' exists and inserts it otherwise, so calling it twice with the same number keeps one row.
        ''' The outcome goes into NewCptalone.bln and is also shown in a message box, so callers
        ''' read bln after the call instead of a return value.
        ''' </summary>
        Public Sub SaveCptalone(ByVal NewCptalone As HZStore.Cptalone)
            Try
                Dim str As String = ""
                ' The existence test and the UPDATE's WHERE both key on CptaloneNum, so the UPDATE
                ' also sets CptaloneNum to the value it matched on and leaves the key unchanged.
                str &= "if exists (SELECT * FROM [TabCptalone] where CptaloneNum=@CptaloneNum)" & vbCrLf
                str &= "begin" & vbCrLf
                str &= "UPDATE [TabCptalone]" & vbCrLf
                str &= "SET " & vbCrLf
                str &= "[StartDate]=@StartDate,[Customer]=@Customer,[CptaloneNum]=@CptaloneNum, " & vbCrLf
                str &= "[WPX_Name]=@WPX_Name, [Number]=@Number, [Price]=@Price, " & vbCrLf
                str &= "[Money]=@Money, [Dty]=@Dty, [Groupb]=@Groupb, " & vbCrLf

                str &= "[Reason]=@Reason, [Responsible]=@Responsible, [Materials]=@Materials, " & vbCrLf
                str &= "[MaterialNum]=@MaterialNum, [MtlPrice]=@MtlPrice, [Stainmoney]=@Stainmoney, " & vbCrLf
                str &= "[MaterialsMoney]=@MaterialsMoney, [Mpl]=@Mpl,[MplMoney]=@MplMoney, " & vbCrLf
                str &= "[CreatePsn]=@CreatePsn,[EngNum]=@EngNum WHERE [CptaloneNum]=@CptaloneNum" & vbCrLf
                str &= "end else begin " & vbCrLf
                ' The INSERT lists the same nineteen columns as the UPDATE, in the same order, and
                ' the VALUES list below follows that order. A column added to one branch must be
                ' added to the other and to the parameter list.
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
                str &= "@StartDate,@Customer,@CptaloneNum," & vbCrLf
                str &= "@WPX_Name,@Number,@Price," & vbCrLf
                str &= "@Money,@Dty,@Groupb," & vbCrLf
                str &= "@Reason,@Responsible,@Materials," & vbCrLf
                str &= "@MaterialNum,@MtlPrice,@Stainmoney," & vbCrLf
                str &= "@MaterialsMoney,@Mpl,@MplMoney," & vbCrLf
                str &= "@CreatePsn,@EngNum" & vbCrLf
                str &= ") end" & vbCrLf
                ' Each value is concatenated with an empty string, so a Nothing field is sent as
                ' "" and every parameter is passed as a string. Success means GGL.ExcQSQL returned
                ' a positive number; zero or less goes to the failure branch.
                If GGL.ExcQSQL(str, New SqlParameter("@StartDate", NewCptalone.StartDate & ""), New SqlParameter("@Customer", NewCptalone.Customer & ""), New SqlParameter("@CptaloneNum", NewCptalone.CptaloneNum & ""), _
                    New SqlParameter("@WPX_Name", NewCptalone.WPX_Name & ""), New SqlParameter("@Number", NewCptalone.Number & ""), New SqlParameter("@Price", NewCptalone.Price & ""), _
                    New SqlParameter("@Money", NewCptalone.Money & ""), New SqlParameter("@Dty", NewCptalone.Dty & ""), New SqlParameter("@Groupb", NewCptalone.Groupb & ""), _
                    New SqlParameter("@Reason", NewCptalone.Reason & ""), New SqlParameter("@Responsible", NewCptalone.Responsible & ""), New SqlParameter("@Materials", NewCptalone.Materials & ""), _
                    New SqlParameter("@MaterialNum", NewCptalone.MaterialNum & ""), New SqlParameter("@MtlPrice", NewCptalone.MtlPrice & ""), New SqlParameter("@Stainmoney", NewCptalone.Stainmoney & ""), _
                    New SqlParameter("@MaterialsMoney", NewCptalone.MaterialsMoney & ""), New SqlParameter("@Mpl", NewCptalone.Mpl & ""), New SqlParameter("@MplMoney", NewCptalone.MplMoney & ""), _
                    New SqlParameter("@CreatePsn", NewCptalone.CreatePsn & ""), New SqlParameter("@EngNum", NewCptalone.EngNum & "")) > 0 Then
                    MsgBox("保存成功", MsgBoxStyle.Information, GGL.Company)
                    NewCptalone.bln = True

                Else
                    MsgBox("保存失败", MsgBoxStyle.Information, GGL.Company)
                    NewCptalone.bln = False
                End If
            Catch ex As Exception
                ' Any exception, such as a failed conversion or connection error raised inside
                ' GGL.ExcQSQL, is shown to the user as full text and recorded as a failed save
                ' through bln.
                MsgBox(ex.ToString, MsgBoxStyle.Information, GGL.Company)
                NewCptalone.bln = False
            End Try
        End Sub

    End Class
    Public Class Mtlt
        ''' <summary>
        ''' Saves every row of DTab to TabMtlt in one batch, updating rows whose Id already exists
        ''' and inserting the rest. The four scalar arguments are shared by all rows; each row
        ''' supplies its own Id, StartDate, EngNum, Dnum, Number, NumY and Mark.
        ''' </summary>
        Public Function SaveMtlt(ByVal DTab As DataTable, _
            ByVal uaser As String, _
            ByVal WPX_ID As String, _
            ByVal wpx_name As String, _
            ByVal DnumA As String) As Boolean
            ' A Nothing table leaves the function without an explicit Return, so the caller gets
            ' False, the Boolean default.
            If DTab Is Nothing Then Exit Function
            Dim str As String = ""
            ' The shared parameters are added once, before the loop, because every per-row
            ' statement refers to the same @WPX_ID, @wpx_name, @DnumA and @uaser names.
            Dim Parms As New List(Of SqlParameter) From {New SqlParameter("@WPX_ID", WPX_ID & ""), New SqlParameter("@wpx_name", wpx_name & ""), _
                New SqlParameter("@DnumA", DnumA & ""), New SqlParameter("@uaser", uaser & "")}
            For k As Integer = 0 To DTab.Rows.Count - 1
                Dim RowX As DataRow = DTab.Rows(k)
                ' Per-row parameter names take the row index as a suffix, so the names stay unique
                ' within the single command. For example, row 0 gives @Id0 and @Mark0, and row 2
                ' gives @Id2 and @Mark2. The table must contain all seven listed columns, or
                ' RowX(Col) throws.
                For Each Col As String In {"Id", "StartDate", "EngNum", "Dnum", "Number", "NumY", "Mark"}
                    Parms.Add(New SqlParameter("@" & Col & k, RowX(Col).ToString))
                Next
                ' Id is used only to find an existing row. The INSERT branch does not write Id, so
                ' a row whose Id is not found is stored without the Id value the table supplied.
                str &= "if exists (SELECT * FROM [TabMtlt] where Id=@Id" & k & ")" & vbCrLf
                str &= "begin" & vbCrLf
                str &= "UPDATE [TabMtlt]" & vbCrLf
                str &= "SET " & vbCrLf
                str &= "[StartDate]=@StartDate" & k & ",[EngNum]=@EngNum" & k & ",[WPX_id]=@WPX_ID, " & vbCrLf
                str &= "[WPX_Name]=@wpx_name, [Dnum]=@Dnum" & k & ", [DnumA]=@DnumA, " & vbCrLf
                str &= "[Number]=@Number" & k & ", [NumY]=@NumY" & k & ", [Mark]=@Mark" & k & ", " & vbCrLf
                str &= "[CreatePsn]=@uaser" & vbCrLf
                str &= "WHERE [id]=@Id" & k & vbCrLf
                str &= "end else begin " & vbCrLf
                str &= "INSERT INTO [TabMtlt]" & vbCrLf
                str &= "(" & vbCrLf
                str &= "[StartDate], [EngNum], [WPX_id], " & vbCrLf
                str &= "[WPX_Name], [Dnum], [DnumA]," & vbCrLf
                str &= "[Number], [NumY], [Mark]," & vbCrLf
                str &= "[CreatePsn])" & vbCrLf
                str &= "VALUES(" & vbCrLf
                str &= "@StartDate" & k & ",@EngNum" & k & ",@WPX_ID," & vbCrLf
                str &= "@wpx_name,@Dnum" & k & ",@DnumA," & vbCrLf
                str &= "@Number" & k & ",@NumY" & k & ",@Mark" & k & "," & vbCrLf
                str &= "@uaser" & vbCrLf
                ' The semicolon ends each row's if/else block, so the appended statements run one
                ' after another in a single call. With zero rows the loop never runs and the SQL
                ' text stays empty.
                str &= ") end;" & vbCrLf
            Next
            ' A positive result counts as success even if only some of the row statements affected
            ' rows.
            If GGL.ExcQSQL(str, Parms.ToArray) > 0 Then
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
            str &= "if exists (SELECT * FROM [TabMpt] where Dnum=@Dnum)" & vbCrLf
            str &= "begin" & vbCrLf
            str &= "UPDATE [TabMpt]" & vbCrLf
            str &= "SET " & vbCrLf
            str &= "[StartDate]=@StartDate,[EngNum]=@EngNum,[WPX_id]=@WPX_id, " & vbCrLf
            str &= "[WPX_Name]=@WPX_Name, [Number]=@Number, [NumY]=@NumY, " & vbCrLf
            str &= "[CreatePsn]=@CreatePsn, [Dnum]=@Dnum" & vbCrLf
            str &= "WHERE [Dnum]=@Dnum" & vbCrLf
            str &= "end else begin " & vbCrLf
            str &= "INSERT INTO [TabMpt]" & vbCrLf
            str &= "(" & vbCrLf
            str &= "[StartDate], [EngNum], [WPX_id]," & vbCrLf
            str &= "[WPX_Name], [Number], [NumY], " & vbCrLf
            ' Dnum is inserted here because the key comes from the caller, not from the table.
            str &= "[CreatePsn],Dnum" & vbCrLf
            str &= ")" & vbCrLf
            str &= "VALUES(" & vbCrLf
            str &= "@StartDate,@EngNum,@WPX_id," & vbCrLf
            str &= "@WPX_Name,@Number,@NumY," & vbCrLf
            str &= "@CreatePsn,@Dnum" & vbCrLf
            str &= ") end;" & vbCrLf
            ' All eight arguments are passed as strings, with Nothing turned into "". Any type
            ' conversion to the column types happens on the server when the statement runs.
            If GGL.ExcQSQL(str, New SqlParameter("@StartDate", StartDate & ""), New SqlParameter("@EngNum", EngNum & ""), New SqlParameter("@WPX_id", WPX_id & ""), _
                New SqlParameter("@WPX_Name", WPX_Name & ""), New SqlParameter("@Number", Number & ""), New SqlParameter("@NumY", NumY & ""), _
                New SqlParameter("@CreatePsn", CreatePsn & ""), New SqlParameter("@Dnum", Dnum & "")) > 0 Then
                Return True
            Else
                Return False
            End If
        End Function
    End Class
    Public Class Sales
        ''' <summary>
        ''' Upserts the TabSalessingle header keyed on Num. It returns True when GGL.ExcQSQL reports
        ''' a positive result, and the caller then saves the lines through SaveSalesDetail with the
        ''' same Num.
        ''' </summary>
        Function SaveSalesSingle(ByVal Num As String, _
            ByVal Customer As String, _
            ByVal StartDate As String, _
            ByVal ATTN As String, _
            ByVal DeliveryStaff As String, _
            ByVal BillingStaff As String, _
            ByVal Statistician As String, _
            ByVal user As String) As Boolean

            Dim str As String = ""
            str &= "if exists (SELECT * FROM [TabSalessingle] where Num=@Num)" & vbCrLf
            str &= "begin" & vbCrLf
            str &= "UPDATE [TabSalessingle]" & vbCrLf
            str &= "SET " & vbCrLf
            str &= "[Customer]=@Customer,[StartDate]=@StartDate,[ATTN]=@ATTN," & vbCrLf
            str &= "[DeliveryStaff]=@DeliveryStaff,[BillingStaff]=@BillingStaff,[Statistician]=@Statistician," & vbCrLf
            ' The CreatePsn column is filled from the user argument in both branches, so every
            ' save overwrites it with the current caller's value.
            str &= "[CreatePsn]=@user" & vbCrLf
            str &= "WHERE [Num]=@Num" & vbCrLf
            str &= "end else begin " & vbCrLf
            str &= "INSERT INTO [TabSalessingle]" & vbCrLf
            str &= "(" & vbCrLf
            str &= "[Num], [Customer], [StartDate]," & vbCrLf
            str &= "[ATTN], [DeliveryStaff], [BillingStaff]," & vbCrLf
            str &= "[Statistician], [CreatePsn]" & vbCrLf
            str &= ")" & vbCrLf
            str &= "VALUES(" & vbCrLf
            str &= "@Num,@Customer,@StartDate," & vbCrLf
            str &= "@ATTN,@DeliveryStaff,@BillingStaff," & vbCrLf
            str &= "@Statistician,@user" & vbCrLf
            str &= ") end;" & vbCrLf
            If GGL.ExcQSQL(str, New SqlParameter("@Num", Num & ""), New SqlParameter("@Customer", Customer & ""), New SqlParameter("@StartDate", StartDate & ""), _
                New SqlParameter("@ATTN", ATTN & ""), New SqlParameter("@DeliveryStaff", DeliveryStaff & ""), New SqlParameter("@BillingStaff", BillingStaff & ""), _
                New SqlParameter("@Statistician", Statistician & ""), New SqlParameter("@user", user & "")) > 0 Then
                Return True
            Else
                Return False
            End If

        End Function
        ''' <summary>
        ''' Saves the line items of the sales document Num, one upsert per DTab row keyed on the
        ''' row's Id. Parameter names are suffixed with the row index, as in SaveMtlt, and all rows
        ''' run as one batch.
        ''' </summary>
        Function SaveSalesDetail(ByVal DTab As DataTable, ByVal Num As String) As Boolean
            ' A Nothing table ends the function with the Boolean default False.
            If DTab Is Nothing Then Exit Function
            Dim str As String = ""
            Dim Parms As New List(Of SqlParameter) From {New SqlParameter("@Num", Num & "")}
            For k As Integer = 0 To DTab.Rows.Count - 1
                Dim RowX As DataRow = DTab.Rows(k)
                ' DTab must contain all eleven named columns. Each value is converted with
                ' ToString, so a DBNull cell is sent as an empty string.
                For Each Col As String In {"Id", "EngNum", "SalesOrder", "WPX_Name", "dw", "Number", "Price", "Money", "PriceType", "Sore", "Mark"}
                    Parms.Add(New SqlParameter("@" & Col & k, RowX(Col).ToString))
                Next
                str &= "if exists (SELECT * FROM [TabSalesDetail] where Id=@Id" & k & ")" & vbCrLf
                str &= "begin" & vbCrLf
                str &= "UPDATE [TabSalesDetail]" & vbCrLf
                str &= "SET " & vbCrLf
                ' Num comes from the method argument, not from the row, so every saved line is
                ' attached to the same document whatever the table holds.
                str &= "[Num]=@Num, [EngNum]=@EngNum" & k & "," & vbCrLf
                str &= "[SalesOrder]=@SalesOrder" & k & ", [WPX_Name]=@WPX_Name" & k & ", [dw]=@dw" & k & ", " & vbCrLf
                str &= "[Number]=@Number" & k & ", [Price]=@Price" & k & ", [Money]=@Money" & k & ", " & vbCrLf
                str &= "[PriceType]=@PriceType" & k & ", [Sore]=@Sore" & k & ", [Mark]=@Mark" & k & "," & vbCrLf
                ' Both the UPDATE and the INSERT set CreatePsn to SQL null, so detail rows carry
                ' no creator after any save through this method.
                str &= "[CreatePsn]=null" & vbCrLf
                str &= "WHERE [id]=@Id" & k & vbCrLf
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
                str &= "@Num,@EngNum" & k & "," & vbCrLf
                str &= "@SalesOrder" & k & ",@WPX_Name" & k & ",@dw" & k & "," & vbCrLf
                str &= "@Number" & k & ",@Price" & k & ",@Money" & k & "," & vbCrLf
                str &= "@PriceType" & k & ",@Sore" & k & ",@Mark" & k & "," & vbCrLf
                str &= "null" & vbCrLf
                str &= ") end;" & vbCrLf
            Next
            If GGL.ExcQSQL(str, Parms.ToArray) > 0 Then
                Return True
            Else
                Return False
            End If
        End Function


    End Class
    Partial Public Class Warehouse
        ''' <summary>
        ''' Returns the first table of a query that joins issue-detail lines to their issue headers,
        ''' item data, department and employee names, ordered by LL_Date. value is inserted as raw
        ''' SQL text between the joins and the ORDER BY, so it must be empty or a complete WHERE
        ''' clause using the aliases a, b, d, e and Em.
        ''' </summary>
        Public Function CCCDJ(ByVal StartDate As String, ByVal EndDate As String, ByVal value As String)
            Dim sql As String
            sql = "SELECT " & vbCrLf
            sql &= "b.LL_Date,b.LL_ID,a.WPX_ID," & vbCrLf
            sql &= "d.WPX_Name,d.WPX_GG,d.dw," & vbCrLf
            sql &= "a.SH_Number ,a.SH_Price," & vbCrLf
            ' AllHMoney is the line amount, with the quantity cast to float and the price to money
            ' before multiplying. For example, 2.5 × 4 gives 10.
            sql &= "cast(SH_Number as float) * cast(SH_Price as money) as AllHMoney, " & vbCrLf
            sql &= "e.DP_Name,Em.LastName,b.GC_ID," & vbCrLf
            sql &= "b.CC_Mark,b.SH_Staus,a.CCC_Number," & vbCrLf
            sql &= "a.CCC_Price" & vbCrLf
            sql &= "FROM [VTabCCCMXWPX] a inner join VTabCCCDJ b on a.CCc_ID=b.ccc_id " & vbCrLf
            ' Left joins keep a detail line even when its item, item type, department or employee
            ' has no matching row; those columns then come back null.
            sql &= "left join TabWP d on a.WPX_ID=d.wpx_id" & vbCrLf
            sql &= "left join TabWPType c on d.WPL_ID=c.WPL_ID" & vbCrLf
            sql &= "left join TabDepatement e on b.DP_ID=e.DP_ID" & vbCrLf
            sql &= "left join TabEmployees Em on b.psn_id2=Em.EmployeeID " & vbCrLf
            sql &= value & vbCrLf
            sql &= "order by b.LL_Date  " & vbCrLf
            Return dataset(sql).Tables(0)
        End Function

        ''' <summary>
        ''' Loads issue lines with both employee names and department for editing, ordered by
        ''' CCC_ID. value, like in CCCDJ, must be empty or a full WHERE clause using the aliases a,
        ''' b, c, d and n.
        ''' </summary>
        Function CCCDJEdit(ByVal value As String) As DataTable


            Dim sql As String = ""
            sql &= " SELECT b.LL_Date,b.CCC_ID,a.WPX_ID,a.WPX_ALLName ,a.CCC_Number," & vbCrLf
            ' allmoney multiplies CCC_Number and CCC_Price without casts, unlike AllHMoney next to
            ' it, so its type follows the stored column types.
            sql &= "  a.CCC_Price,a.CCC_Number * a.CCC_Price as allmoney ," & vbCrLf
            sql &= "  a.SH_Number ,a.SH_Price,cast(SH_Number as float) * cast(SH_Price as money) as AllHMoney, b.CC_Mark," & vbCrLf
            sql &= " b.LL_ID,n.DP_Name,GC_ID,d.LastName as psn_id3II ,c.LastName as psn_id2II,b.psn_id2 ,b.psn_id3,b.DP_ID,b.SH_Staus " & vbCrLf
            sql &= "  FROM [HZstore].[dbo].[VTabCCCMXWPX] a " & vbCrLf
            sql &= " inner join VTabCCCDJ b on a.CCc_ID=b.ccc_id" & vbCrLf
            ' Inner joins drop any line whose psn_id2, psn_id3 or DP_ID has no match, so this can
            ' return fewer rows than CCCDJ for the same filter.
            sql &= " inner join TabEmployees c on b.psn_id2=c.EmployeeID " & vbCrLf
            sql &= " inner join TabEmployees d on b.psn_id3=d.EmployeeID" & vbCrLf
            sql &= " inner join TabDepatement n on b.DP_ID=n.DP_ID" & vbCrLf
            sql &= value & vbCrLf
            sql &= "  order by b.CCC_ID " & vbCrLf
            Return dataset(sql).Tables(0)
        End Function

        ''' <summary>
        ''' Lists the items of the SG records under group Key whose SH_title matches the fixed
        ''' status literal. Each item comes with its total quantity, price, amount and current
        ''' stock, ready to be shown as a grid with an unchecked '主料' column and an empty CKName
        ''' column.
        ''' </summary>
        Function CCCDTab(ByVal Key As String) As DataTable

            Dim sql As String
            ' fullName joins name, spec, colour and the WPX_TM field with every space removed from
            ' each part, and isnull turns a missing part into an empty string.
            sql = "Select distinct 'False'as '主料',a.WPX_ID,replace(isnull(b.wpx_name,''),' ','') +'  '+replace(isnull(b.WPX_GG,''),' ','') +' '+ replace(isnull(b.WPX_YS,''),' ','') +' '+replace(isnull(b.WPX_TM,''),' ','') as fullName,b.dw, " & vbCrLf
            ' kcun falls back to '0' for an item with no inbound or outbound lines at all, since
            ' the left join then yields null.
            sql &= " isnull(c.CCCun_Number,'0') as kcun ,cast(sum(a.SGM_HNumber) as varchar) as SGM_HNumber ,a.SGM_HPrice, " & vbCrLf
            sql &= " cast(sum(a.SGM_HNumber) * a.SGM_HPrice as varchar) as AllMoney ,'' as CKName " & vbCrLf
            sql &= " from VTabSGM a inner join  TabWP b on a.wpx_id=b.wpx_id " & vbCrLf
            sql &= " left join (select a.wpx_id,isnull(a.wpx_name,'')+isnull(a.WPX_TM,'')+isnull(a.WPX_GG,'')+isnull(a.WPX_YS,'')  as fullName ," & vbCrLf
            sql &= " b.CCR_Number,b.CCC_Number,b.CCCun_Number from TabWP a inner join " & vbCrLf
            ' Stock is computed by union all of inbound lines (SH_Number as the received count, 0
            ' issued) and outbound lines (0 received, SH_Number as the issued count), summed per
            ' item. For example, receipts of 10 and 5 and an issue of 3 give CCR_Number 15,
            ' CCC_Number 3 and CCCun_Number 12.
            sql &= " (select wpx_id,sum(SH_Number)as CCR_Number,sum(CCC_Number)    as CCC_Number, " & vbCrLf
            sql &= " sum(SH_Number-CCC_Number) as CCCun_Number from " & vbCrLf
            sql &= " (select wpx_id,SH_Number,CCC_Number=0 from VTabCCRMXWPX " & vbCrLf
            sql &= " union all select wpx_id,CCR_Number=0,SH_Number FROM VTabCCCMXWPX )a " & vbCrLf
            sql &= " group by wpx_id  ) b " & vbCrLf
            sql &= " on a.wpx_id=b.wpx_id ) c on a.wpx_id =c.wpx_id " & vbCrLf
            sql &= " where  a.SG_ID in  (select distinct SG_ID from VTabSGDJ " & vbCrLf
            sql &= " where SG_GID=@Key and SH_title='已审核') " & vbCrLf
            ' Grouping includes SGM_HPrice and the stock value, so one item recorded at two prices
            ' returns two rows. Each row sums its own SGM_HNumber and shows the same kcun.
            sql &= " group by a.wpx_id,b.wpx_name ,b.WPX_TM,b.WPX_GG ,a.SGM_HPrice,b.dw,b.WPX_YS, c.CCCun_Number " & vbCrLf
            sql &= ""
            ' Key is the only external input, and it is passed as a parameter; a Nothing Key
            ' becomes "".
            Return dataset(sql, New SqlParameter("@Key", Key & "")).Tables(0)
        End Function

    End Class


End Class
