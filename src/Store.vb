' Builds the query listing EngNum and WPX_Name from TabEngNum and binds its result to an UltraGrid
' with captions and fixed column widths.
Imports Infragistics.Win.UltraWinGrid
Public Class Store

    Public Structure MySqlString '进销存模块
        Dim str As String
#Region "工程单号"
        Function RecordsEngNum() As String
            Dim strResult As String
            strResult = ""
            strResult = "SELECT [EngNum],[WPX_Name]FROM [TabEngNum]"
            Return strResult
        End Function
        ''' <summary>
        ''' Binding must precede loadRecordsEngNum, which looks up both columns in band 0; unlike
        ''' the HRM grids, no shared grid style is applied.
        ''' </summary>
        Sub RecordsEngNumTab(ByVal u As UltraGrid, ByVal Tab As DataTable)
            u.DataSource = GGL.HasTab(Tab, hasRecordsEngNum)
            loadRecordsEngNum(u)
        End Sub
        Private Function hasRecordsEngNum() As Hashtable
            Dim s As Hashtable = New Hashtable
            s.Add("EngNum", "工程单号")
            s.Add("WPX_Name", "品名")

            Return s
        End Function
        Private Sub loadRecordsEngNum(ByVal U As UltraGrid)
            With U.DisplayLayout.Bands(0)

                .Columns("EngNum").Width = 86
                .Columns("WPX_Name").Width = 166
            End With
        End Sub
#End Region

    End Structure

End Class
