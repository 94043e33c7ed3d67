Partial Public Class HZHRM
    Public Class HRMAttendance
        ''' <summary>
        ''' Holds the fields of one overtime type and reads and writes the TabHRMOvertimeType table.
        ''' Of the properties, only CreatePsn is read by the save method, so id, Coding, Name, Mark
        ''' and CreateDate set on an instance do not affect what is saved.
        ''' </summary>
        Public Class OvertimeType
            Public Property id As String
            Public Property Coding As String
            Public Property Name As String
            Public Property Mark As String

            ''' <summary>
            ''' Set this before calling NewchangesOvertimeType, because the same value is written as
            ''' CreatePsn on every row updated or inserted in that batch.
            ''' </summary>
            Public Property CreatePsn As String
            Public Property CreateDate As String

            ''' <summary>
            ''' Returns Id, Coding, Name and Mark for every overtime type, with the oldest
            ''' CreateDate first. CreateDate only sets the order and is not a returned column.
            ''' </summary>
            Public Function HrmOvertimeType() As DataTable
                Dim Sql As String = ""
                sql += "SELECT " + vbCrLf
                sql += "[Id],[Coding],[Name],[Mark] " + vbCrLf
                sql += "FROM [TabHRMOvertimeType]" + vbCrLf
                sql += " order by CreateDate asc" + vbCrLf
                Return GGL.dataset(sql).Tables(0)
            End Function
            ''' <summary>
            ''' Upserts every row of DTab in one round trip. For each row it appends an IF EXISTS …
            ''' UPDATE … ELSE INSERT block keyed on the row's id, then sends the whole script in a
            ''' single ExcQSQL call.
            ''' </summary>
            Public Sub NewchangesOvertimeType(ByVal DTab As DataTable)
                If DTab Is Nothing Then Return
                Dim savest As Boolean = False
                If savest Then MsgBox("编码不能为空", MsgBoxStyle.Information, GGL.Company) : Return
                Dim Sql As String = ""
                For Each row As DataRow In DTab.Rows
                    ' A blank or whitespace Coding on any row shows the message and returns before
                    ' anything is sent. Earlier valid rows in the same table are therefore not
                    ' saved either.
                    If row("Coding").ToString.Trim = "" Then MsgBox("编码不能为空", MsgBoxStyle.Information, GGL.Company) : Return
                    ' Every value has its single quotes doubled so it stays inside its SQL string
                    ' literal. For example, the Name O'Neil is written as 'O''Neil'.
                    Sql += "if exists (SELECT * FROM [TabHRMOvertimeType] where Id='" & row("id").ToString.Replace("'", "''") & "')" + vbCrLf
                    Sql += "begin" + vbCrLf
                    Sql += "UPDATE [TabHRMOvertimeType]" + vbCrLf
                    Sql += "SET [Coding]='" & row("Coding").ToString.Replace("'", "''") & "', [Name]='" & row("Name").ToString.Replace("'", "''") & "'," + vbCrLf
                    Sql += "[Mark]='" & row("Mark").ToString.Replace("'", "''") & "', [CreatePsn]='" & Replace(CreatePsn, "'", "''") & "'" + vbCrLf
                    Sql += "WHERE [Id]='" & row("id").ToString.Replace("'", "''") & "'" + vbCrLf
                    Sql += "end else begin " + vbCrLf
                    ' The insert supplies no Id or CreateDate. A row whose id is not in the table
                    ' is therefore stored without the id held in DTab.
                    Sql += "INSERT INTO [TabHRMOvertimeType](" + vbCrLf
                    Sql += "[Coding], [Name], [Mark], [CreatePsn]" + vbCrLf
                    Sql += ")" + vbCrLf
                    Sql += "VALUES(" + vbCrLf
                    Sql += "'" & row("Coding").ToString.Replace("'", "''") & "','" & row("Name").ToString.Replace("'", "''") & "','" & row("Mark").ToString.Replace("'", "''") & "','" & Replace(CreatePsn, "'", "''") & "'" + vbCrLf
                    Sql += ")end" + vbCrLf
                Next
                ' An empty DTab leaves Sql empty, so nothing is sent and no message is shown.
                If Sql = "" Then Exit Sub
                ' Only a positive result from ExcQSQL counts as success. Zero or a negative value
                ' shows the failure message, 保存失败 (save failed).
                If ExcQSQL(Sql) > 0 Then
                    MsgBox("保存成功", MsgBoxStyle.Information, GGL.Company)
                Else
                    MsgBox("保存失败", MsgBoxStyle.Information, GGL.Company)
                End If
            End Sub
        End Class
        ''' <summary>
        ''' Works the same way as OvertimeType, but against the TabHRMFileType table. A change to
        ''' one class's save or load logic usually needs the same change in the other.
        ''' </summary>
        Public Class FileType
            Public Property id As String
            Public Property Coding As String
            Public Property Name As String
            Public Property Mark As String
            Public Property CreatePsn As String
            Public Property CreateDate As String
            ''' <summary>
            ''' Returns Id, Coding, Name and Mark for every file type, with the oldest CreateDate
            ''' first.
            ''' </summary>
            Public Function HrmFileType() As DataTable
                Dim Sql As String = ""
                sql += "SELECT " + vbCrLf
                sql += "[Id],[Coding],[Name],[Mark] " + vbCrLf
                sql += "FROM [TabHRMFileType]" + vbCrLf
                sql += " order by CreateDate asc" + vbCrLf
                Return GGL.dataset(sql).Tables(0)
            End Function
            ''' <summary>
            ''' Builds one IF EXISTS … UPDATE … ELSE INSERT block per row of DTab, keyed on the
            ''' row's id, and sends them all in one call. CreatePsn must already be set, because it
            ''' is stamped on every saved row.
            ''' </summary>
            Public Sub NewchangesFileType(ByVal DTab As DataTable)
                If DTab Is Nothing Then Return
                Dim savest As Boolean = False
                If savest Then MsgBox("编码不能为空", MsgBoxStyle.Information, GGL.Company) : Return
                Dim Sql As String = ""
                For Each row As DataRow In DTab.Rows
                    ' A single blank Coding aborts the whole batch before any SQL runs.
                    If row("Coding").ToString.Trim = "" Then MsgBox("编码不能为空", MsgBoxStyle.Information, GGL.Company) : Return
                    Sql += "if exists (SELECT * FROM [TabHRMFileType] where Id='" & row("id").ToString.Replace("'", "''") & "')" + vbCrLf
                    Sql += "begin" + vbCrLf
                    Sql += "UPDATE [TabHRMFileType]" + vbCrLf
                    Sql += "SET [Coding]='" & row("Coding").ToString.Replace("'", "''") & "', [Name]='" & row("Name").ToString.Replace("'", "''") & "'," + vbCrLf
                    Sql += "[Mark]='" & row("Mark").ToString.Replace("'", "''") & "', [CreatePsn]='" & Replace(CreatePsn, "'", "''") & "'" + vbCrLf
                    Sql += "WHERE [Id]='" & row("id").ToString.Replace("'", "''") & "'" + vbCrLf
                    Sql += "end else begin " + vbCrLf
                    Sql += "INSERT INTO [TabHRMFileType](" + vbCrLf
                    Sql += "[Coding], [Name], [Mark], [CreatePsn]" + vbCrLf
                    Sql += ")" + vbCrLf
                    Sql += "VALUES(" + vbCrLf
                    Sql += "'" & row("Coding").ToString.Replace("'", "''") & "','" & row("Name").ToString.Replace("'", "''") & "','" & row("Mark").ToString.Replace("'", "''") & "','" & Replace(CreatePsn, "'", "''") & "'" + vbCrLf
                    Sql += ")end" + vbCrLf
                Next
                ' An empty DTab produces no script, so the method returns silently.
                If Sql = "" Then Exit Sub
                If ExcQSQL(Sql) > 0 Then
                    MsgBox("保存成功", MsgBoxStyle.Information, GGL.Company)
                Else
                    MsgBox("保存失败", MsgBoxStyle.Information, GGL.Company)
                End If
            End Sub
        End Class
    End Class
End Class
