Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Partial Public Class HZHRM
    ''' <summary>
    ''' The header properties below must be set before SavePayRoll is called. DNum is the key that
    ''' ties the payslip header, the per-employee pay rows and the wage rows together.
    ''' </summary>
    Public Class HRMPayroll
        ''发放日期
        Public Property DDate As String
        ''发放编号
        Public Property DNum As String
        ''发放标题
        Public Property DTitle As String
        ''工资月份
        Public Property PayMonths As String
        ''工资类别
        Public Property PayLb As String
        Public Property Mark As String
        Public Property User As String

        ''' <summary>
        ''' Returns one payroll batch as a pivot. It creates one column per distinct SubjectName
        ''' found under WageId = key, sums Money per JobNum, and joins the result to TabHRMPay for
        ''' the employee id, name, department and remark of the same DNum.
        ''' </summary>
        Public Function loadPayRoll(Optional ByVal key As String = "001") As DataTable
            Try
                Dim sql = "select distinct SubjectName from TabHrmWage where WageId='" & Replace(key, "'", "''") & "'"
                Dim savesubject As DataTable = dataset(sql).Tables(0)
                Dim savesubjectA As String = ""
                For Each rowsave As DataRow In savesubject.Rows
                    ' For subjects Base and Bonus, this yields two fragments of the form sum(case
                    ' SubjectName when 'Base' then Money else 0 end) [Base] , each followed by a
                    ' line break. A ] inside a name is doubled so it stays within the bracketed
                    ' column name.
                    savesubjectA += "sum(case SubjectName when '" & rowsave("SubjectName").ToString.Replace("'", "''") & "' then Money else 0 end) [" & rowsave("SubjectName").ToString.Replace("]", "]]") & "] ," + vbCrLf
                Next


                ' Each fragment ends in comma, space, line break, so this Trim finds no comma at
                ' either end. The last comma stays, and that is what lets "a.JobNum" follow
                ' directly in the select list.
                savesubjectA = savesubjectA.Trim(",")
                Dim Sql1 As String = "select b.Emid,b.EmName,b.EmDpt,a.*,b.Mark" + vbCrLf
                Sql1 += "from " + vbCrLf
                Sql1 += "(" + vbCrLf
                Sql1 += "select " + vbCrLf
                Sql1 += savesubjectA
                ' When the batch has no subjects, the inner select is just "select a.JobNum", so
                ' the employees are still listed, with no pay columns.
                Sql1 += "a.JobNum from TabHrmWage a where WageId='" & Replace(key, "'", "''") & "'group by a.JobNum )a " + vbCrLf
                ' This is an inner join, so a JobNum without a TabHRMPay row under the same DNum
                ' is left out of the result.
                Sql1 += "inner join TabHRMPay b on a.jobnum =b.EmId and Dnum='" & Replace(key, "'", "''") & "'" + vbCrLf
                Return dataset(Sql1).Tables(0)
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Information, GGL.Company)
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Saves a payroll batch as one script with three parts. First, one TabHRMPayslip header
        ''' built from the properties. Second, one TabHRMPay row per row of Tab. Third, one
        ''' TabHrmWage row for each checked subject of each employee. All three share DNum.
        ''' </summary>
        Public Sub SavePayRoll(ByVal Tab As DataTable, ByVal CheckedItems As CheckedListBox)
            Dim Sql As String = ""
            Sql += "INSERT INTO [TabHRMPayslip]" + vbCrLf
            Sql += "(" + vbCrLf
            Sql += "[DDate], [DNum], [DTitle], [PayMonths]," + vbCrLf
            Sql += "[PayLb], [Mark], [CreatePsn]" + vbCrLf
            Sql += ")" + vbCrLf
            Sql += "VALUES(" + vbCrLf
            Sql += "'" & Replace(DDate, "'", "''") & "','" & Replace(DNum, "'", "''") & "','" & Replace(DTitle, "'", "''") & "','" & Replace(PayMonths, "'", "''") & "'," + vbCrLf
            Sql += "'" & Replace(PayLb, "'", "''") & "','" & Replace(Mark, "'", "''") & "','" & Replace(User, "'", "''") & "'" + vbCrLf
            Sql += ");" + vbCrLf
            Dim Sql2 As String
            ' Tab must contain the columns 工号 (job number), 部门 (department), 姓名 (name) and 备注
            ' (remark). A missing column throws before anything is sent.
            For Each row1 As Object In Tab.Rows
                Sql += "INSERT INTO [TabHRMPay]" + vbCrLf
                Sql += "(" + vbCrLf
                Sql += "[EmId], [EmDpt], [EmName],[DNum],[Mark], [CreatePsn]" + vbCrLf
                Sql += ")" + vbCrLf
                Sql += "VALUES(" + vbCrLf
                Sql += "'" & row1("工号").ToString.Replace("'", "''") & "','" & row1("部门").ToString.Replace("'", "''") & "','" & row1("姓名").ToString.Replace("'", "''") & "','" & Replace(DNum, "'", "''") & "','" & row1("备注").ToString.Replace("'", "''") & "','" & Replace(User, "'", "''") & "'" + vbCrLf
                Sql += ");" + vbCrLf
            Next

            ' Each checked item's text is split on "-", and its third part is used both as the
            ' subject name and as the Tab column that holds the amount. For example, "01-Pay-Base"
            ' stores the value of column Base under subject Base. Text with fewer than two dashes
            ' throws an index error.
            For Each row As Object In CheckedItems.CheckedItems
                For Each row1 As DataRow In Tab.Rows
                    Sql2 = row1("姓名") & "--" & row1(row.ToString.Split("-")(2)) & "--" & row.ToString.Split("-")(2)
                    Sql += "INSERT INTO [TabHrmWage]" + vbCrLf
                    Sql += "(" + vbCrLf
                    Sql += "[JobNum], [SubjectName], [Money],[WageId]" + vbCrLf
                    Sql += ")" + vbCrLf
                    Sql += "VALUES(" + vbCrLf
                    ' The amount is stored as the text of the Tab cell, and its quotes are doubled
                    ' like every other value.
                    Sql += "'" & row1("工号").ToString.Replace("'", "''") & "','" & row.ToString.Split("-")(2).Replace("'", "''") & "','" & row1(row.ToString.Split("-")(2)).ToString.Replace("'", "''") & "','" & Replace(DNum, "'", "''") & "'" + vbCrLf
                    Sql += ");" + vbCrLf
                Next

            Next
            If Sql.Trim <> "" Then
                ' The ExcQSQL result is converted to Boolean here, so any nonzero value counts as
                ' success.
                If ExcQSQL(Sql) Then
                    MsgBox("保存成功", MsgBoxStyle.Information, GGL.Company)
                Else
                    MsgBox("保存失败", MsgBoxStyle.Information, GGL.Company)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Summarises every payroll batch as one row per WageId, with one column per subject from
        ''' TabHRMWageSubject plus a grand total. Each row is joined to its TabHRMPayslip header for
        ''' PayMonths and DDate. Any error is shown and Nothing is returned.
        ''' </summary>
        Public Function CpyPayMonth() As DataTable
            Dim Sqla As String
            Try
                Sqla = ""
                Dim sql1 As String = "SELECT [SubjectName]FROM [TabHRMWageSubject]"
                Dim Tablesubject As DataTable = GGL.dataset(sql1).Tables(0)
                Dim subjectstring As String = ""
                For Each subject As DataRow In Tablesubject.Rows
                    ' Subjects come from the master subject list, not from the wages. A subject
                    ' with no wage rows in a batch therefore shows 0 for that batch.
                    subjectstring += "sum(case SubjectName when '" & subject("SubjectName").ToString.Replace("'", "''") & "' then Money else 0 end) [" & subject("SubjectName").ToString.Replace("]", "]]") & "] ," + vbCrLf
                Next

                subjectstring = subjectstring.Trim(",")

                Sqla = "select a.PayMonths,a.DDate, b.* from TabHRMPayslip a inner join  (" + vbCrLf
                Sqla += "select distinct WageId," + vbCrLf
                Sqla += subjectstring & vbCrLf
                ' The grand total casts Money to decimal(38,2) before summing, while the
                ' per-subject sums use Money as stored. The total column is named with a single
                ' space.
                Sqla += "sum(cast(Money as decimal(38,2)))as ' 'from TabHrmWage " + vbCrLf
                ' This is an inner join, so a WageId without a matching payslip DNum does not
                ' appear, and neither does a header without wages.
                Sqla += "group by WageId) b on a.DNum=b.WageId" + vbCrLf
                Return dataset(Sqla).Tables(0)
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Information, GGL.Company)
                Return Nothing
            End Try

        End Function
    End Class
End Class
