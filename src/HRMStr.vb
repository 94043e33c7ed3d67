' Generates T-SQL text for saving, listing and deleting trip-type and leave-type lookup rows, and
' binds a query result to an UltraGrid. Each save builder updates the row matching its key, or
' inserts a new one when none matches. Every caller-supplied value passes through SqlText before
' being placed inside quotes. Grid setup must run on a table from the matching select, because the
' width steps look columns up by name.
Imports Infragistics.Win.UltraWinGrid
Public Class HRMStr
    ''' <summary>
    ''' The builders read and write no instance state, so a default instance can call any of them in
    ''' any order.
    ''' </summary>
    Public Structure MySqlString '人力资源
        Dim str As String
        ''' <summary>
        ''' Doubles each single quote so the value stays inside its quoted SQL literal, for example
        ''' O'Neil becomes O''Neil; nothing else is escaped.
        ''' </summary>
        Private Shared Function SqlText(ByVal value As String) As String
            Return Replace(value, "'", "''")
        End Function
#Region ""
#Region ""
        ''' <summary>
        ''' Returns one IF/ELSE batch keyed on IdII. With idII left at its empty default, the check
        ''' matches only a row whose IdII is an empty string, so a new record normally takes the
        ''' insert branch, which writes no IdII value.
        ''' </summary>
        Function SqlAddUpdateTripType(ByVal id As String, ByVal TipName As String, ByVal Mark As String, ByVal user As String, Optional ByVal idII As String = "") As String
            Dim strSql As String = ""
            strSql &= "if exists (select * from TabHRMTripType where IdII='" & SqlText(idII) & "')" & vbCrLf
            strSql &= "begin" & vbCrLf
            strSql &= "UPDATE [TabHRMTripType]" & vbCrLf
            strSql &= "SET [Id]='" & SqlText(id) & "',[TipName]='" & SqlText(TipName) & "',[Mark]='" & SqlText(Mark) & "', [CreatePsn]='" & SqlText(user) & "'" & vbCrLf
            strSql &= "WHERE [IdII]='" & SqlText(idII) & "' " & vbCrLf
            strSql &= "end else begin " & vbCrLf
            strSql &= "INSERT INTO [TabHRMTripType](" & vbCrLf
            strSql &= "[Id], [TipName], [Mark], [CreatePsn])" & vbCrLf
            strSql &= "VALUES(" & vbCrLf
            strSql &= "'" & SqlText(id) & "','" & SqlText(TipName) & "','" & SqlText(Mark) & "','" & SqlText(user) & "'" & vbCrLf
            strSql &= ")end" & vbCrLf
            Return strSql
        End Function
        ''' <summary>
        ''' IdII is selected because loadTripTypeWidth addresses it by name, and it is the key that
        ''' deleteTripType and SqlAddUpdateTripType expect.
        ''' </summary>
        Function loadTripType() As String
            Dim strSql As String = vbCrLf
            strSql &= "SELECT [Id], [TipName], [Mark],[IdII] FROM [TabHRMTripType]" & vbCrLf
            strSql &= " order by CreateDate asc " & vbCrLf
            strSql &= vbCrLf
            strSql &= vbCrLf
            strSql &= vbCrLf
            strSql &= vbCrLf
            strSql &= vbCrLf
            strSql &= vbCrLf
            strSql &= vbCrLf
            strSql &= vbCrLf
            Return strSql
        End Function
        Function deleteTripType(ByVal IdII As String) As String
            Dim strSql As String = vbCrLf
            strSql &= "delete from TabHRMTripType where IdII='" & SqlText(IdII) & "'" & vbCrLf
            Return strSql
        End Function
        ''' <summary>
        ''' Binds first, then sets widths, then applies the shared style; the width step must follow
        ''' the binding because it looks columns up in band 0 of the new data source.
        ''' </summary>
        Sub loadUTab(ByVal u As UltraGrid, ByVal Tab As DataTable)
            u.DataSource = GGL.HasTab(Tab, hasTripType())
            loadTripTypeWidth(u)
            GGL.LoadGridStyle(u)
        End Sub
        ''' <summary>
        ''' Maps column names to the captions passed to GGL.HasTab; IdII has no entry.
        ''' </summary>
        Private Function hasTripType() As Hashtable
            Dim has As New Hashtable
            has.Add("Id", "编码")
            has.Add("TipName", "名称")
            has.Add("Mark", "说明")
            Return has
        End Function
        Private Sub loadTripTypeWidth(ByVal u As UltraGrid)
            With u.DisplayLayout.Bands(0)
                .Columns("Id").Width = 88
                .Columns("TipName").Width = 118
                .Columns("Mark").Width = 166

                ' IdII stays in the grid as a hidden column, so the row key remains on each row
                ' without being displayed.
                .Columns("IdII").Hidden = True

            End With
        End Sub
#End Region
#Region ""
        ''' <summary>
        ''' Same upsert pattern keyed on Id instead of IdII; an empty Id matches only a row whose Id
        ''' is an empty string, and the insert writes no Id value.
        ''' </summary>
        Function SqlAddUpdateLeaveType(ByVal Coding As String, ByVal LeaveName As String, ByVal Mark As String, ByVal user As String, Optional ByVal Id As String = "") As String
            Dim strSql As String = ""
            strSql &= "if exists (SELECT * FROM [TabHRMLeaveType] where Id='" & SqlText(Id) & "')" & vbCrLf
            strSql &= "begin" & vbCrLf
            strSql &= "UPDATE [TabHRMLeaveType]" & vbCrLf
            strSql &= "SET [Coding]='" & SqlText(Coding) & "', [LeaveName]='" & SqlText(LeaveName) & "'," & vbCrLf
            strSql &= "[Mark]='" & SqlText(Mark) & "', [CreatePsn]='" & SqlText(user) & "'" & vbCrLf
            strSql &= "WHERE [Id]='" & SqlText(Id) & "'" & vbCrLf
            strSql &= "end else begin " & vbCrLf
            strSql &= "INSERT INTO [TabHRMLeaveType](" & vbCrLf
            strSql &= "[Coding], [LeaveName], [Mark], [CreatePsn]" & vbCrLf
            strSql &= ")" & vbCrLf
            strSql &= "VALUES(" & vbCrLf
            strSql &= "'" & SqlText(Coding) & "','" & SqlText(LeaveName) & "','" & SqlText(Mark) & "','" & SqlText(user) & "'" & vbCrLf
            strSql &= ")end" & vbCrLf
            Return strSql
        End Function
        ''' <summary>
        ''' Id is returned as the key that deleteLeaveType and SqlAddUpdateLeaveType take.
        ''' </summary>
        Function loadLeaveType() As String
            Dim strSql As String = vbCrLf
            strSql &= "SELECT [Id],[Coding],[LeaveName],[Mark]FROM [TabHRMLeaveType]" & vbCrLf
            strSql &= " order by CreateDate asc " & vbCrLf
            strSql &= vbCrLf
            strSql &= vbCrLf
            strSql &= vbCrLf
            strSql &= vbCrLf
            strSql &= vbCrLf
            strSql &= vbCrLf
            strSql &= vbCrLf
            strSql &= vbCrLf
            Return strSql
        End Function
        Function deleteLeaveType(ByVal id As String) As String
            Dim strSql As String = vbCrLf
            strSql &= "delete from TabHRMLeaveType where id='" & SqlText(id) & "'" & vbCrLf
            Return strSql
        End Function
        ''' <summary>
        ''' Same order as loadUTab: data source, then widths, then shared style.
        ''' </summary>
        Sub loadULeaveTypeTab(ByVal u As UltraGrid, ByVal Tab As DataTable)
            u.DataSource = GGL.HasTab(Tab, hasLeaveType())
            loadLeaveTypeWidth(u)
            GGL.LoadGridStyle(u)
        End Sub
        Private Function hasLeaveType() As Hashtable
            Dim has As New Hashtable
            has.Add("Coding", "编码")
            has.Add("LeaveName", "名称")
            has.Add("Mark", "说明")
            Return has
        End Function
        Private Sub loadLeaveTypeWidth(ByVal u As UltraGrid)
            With u.DisplayLayout.Bands(0)
                .Columns("Coding").Width = 88
                .Columns("LeaveName").Width = 118
                .Columns("Mark").Width = 166

                .Columns("id").Hidden = True

            End With
        End Sub
#End Region

#End Region


#Region ""
    End Structure
#End Region


End Class
