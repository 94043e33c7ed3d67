Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports System.Data.sqlclient
Imports System.Text
Imports System.Security.Cryptography
Imports System.Math

''' <summary>
''' Shared helpers for a WinForms program: they run SQL through the connection string in strCon,
''' style Infragistics UltraGrids, turn loosely typed dates into year-month-day text, filter
''' characters out of strings and build sequential document numbers. Each database helper opens its
''' own SqlConnection from strCon inside a Using block, so strCon must be set before the first call
''' and nothing stays open between calls. The three ID builders read the current highest numeric
''' suffix through ExcScalar, add one and zero-pad it. Failures are handled locally: some helpers
''' show the exception in a message box titled with Company, others return a fallback such as False,
''' 0, Nothing or an empty DataSet.
''' </summary>
Public Module GGL
    ''' <summary>
    ''' Title text for every message box this module shows.
    ''' </summary>
    Public Company As String = "示例企业有限公司"
    ''' <summary>
    ''' Empty until the program assigns it; while it is empty conn.Open throws in every database
    ''' helper, which then falls back to its error result.
    ''' </summary>
    Public strCon As String = ""

    ''' <summary>
    ''' Meant for a count query: a scalar above zero gives False and anything else gives True, e.g.
    ''' a COUNT of 3 returns False and 0 returns True. Any exception, including a failed connection,
    ''' also returns False, so False covers both a positive count and a failure.
    ''' </summary>
    Public Function eixtsDP(ByVal SQLstring As String) As Boolean
        Try
            Using conn As New SqlConnection(strCon)
                If conn.State = ConnectionState.Closed Then conn.Open()
                Dim cmd As SqlCommand = New SqlCommand(SQLstring, conn)
                If cmd.ExecuteScalar() > 0 Then
                    Return False
                End If
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Fills a fresh DataSet with every result set cmdSQL returns, binding any SqlParameter values
    ''' passed after the SQL text. It never returns Nothing: on failure it shows the exception and
    ''' returns the DataSet as it stood, which may hold no tables, so callers must check
    ''' Tables.Count before reading Tables(0).
    ''' </summary>
    Public Function dataset(ByVal cmdSQL As String, ByVal ParamArray Parms() As SqlParameter) As DataSet
        Dim ds As New DataSet()
        Try
            Using conn As New SqlConnection(strCon)
                If conn.State = ConnectionState.Closed Then conn.Open()
                Dim Oda As SqlDataAdapter = New SqlDataAdapter(cmdSQL, conn)
                ' With no extra arguments the ParamArray is an empty array, so AddRange adds
                ' nothing and plain SQL text works unchanged.
                Oda.SelectCommand.Parameters.AddRange(Parms)
                Oda.Fill(ds)
                conn.Close()
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Information, Company)
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Declared without a return type, so it returns Object: the first column of the first row,
    ''' DBNull.Value for a NULL cell, or Nothing when there is no row. On error it shows a message
    ''' box and returns Nothing; the ID builders call ToString on the result, so that Nothing
    ''' becomes an exception their own Catch turns into Nothing.
    ''' </summary>
    Public Function ExcScalar(ByVal cmdSQL As String)
        Try
            Using conn As New SqlConnection(strCon)
                If conn.State = ConnectionState.Closed Then conn.Open()
                Dim cmd As New SqlCommand(cmdSQL, conn)
                Return cmd.ExecuteScalar
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Information, Company)
            Return (Nothing)
        End Try
    End Function
    ''' <summary>
    ''' Returns ExecuteNonQuery's affected-row count, which is -1 for statements that report no
    ''' count; any exception is swallowed and reported as 0, the same value as a statement that
    ''' matched no rows.
    ''' </summary>
    Public Function ExcQSQL(ByVal cmdSQL As String, ByVal ParamArray Parms() As SqlParameter) As Integer
        Try
            Using conn As New SqlConnection(strCon)
                If conn.State = ConnectionState.Closed Then conn.Open()
                Dim cmd As New sqlCommand(cmdSQL, conn)
                cmd.Parameters.AddRange(Parms)
                Return cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Return (0)
        End Try
    End Function

    ''' <summary>
    ''' Sets captions in place and returns the same table. Only columns whose exact ColumnName is a
    ''' key in hasCption are touched; the rest keep their Caption. A value may hold comma-separated
    ''' fields, and only the first becomes the caption: "Name,120" yields "Name", while a value
    ''' without a comma is used whole.
    ''' </summary>
    Public Function HasTab(ByVal Tab As DataTable, ByVal hasCption As Hashtable) As DataTable
        Dim item As DataColumn
        For Each item In Tab.Columns
            Dim caption As String = item.ColumnName
            If hasCption.ContainsKey(caption) Then
                Dim cap As String = hasCption.Item(caption)
                If cap.Split(",").Length > 1 Then
                    cap = cap.Split(",")(0)
                End If
                item.Caption = cap
            End If
        Next
        Return Tab
    End Function

    '设置UltraGrid表头样式以及单元格点击行为
    Public Sub LoadGridStyle(ByVal UGrid As Infragistics.Win.UltraWinGrid.UltraGrid)
        ' Header colours and style are set layout-wide, but the click action only on band 0, the
        ' top-level rows; child bands keep their own click behaviour.
        UGrid.DisplayLayout.GroupByBox.Hidden = True 'Grid上面的分组条件栏是否显示
        UGrid.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        UGrid.DisplayLayout.Override.HeaderAppearance.BackColor = Color.White
        UGrid.DisplayLayout.CaptionAppearance.BackColor = Color.White
        UGrid.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsVista '设置表头显示形式
        UGrid.DisplayLayout.Bands(0).Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.Edit '单元格单击进入编辑
    End Sub
    ''' <summary>
    ''' Hashes the UTF-8 bytes of s and returns the digest as 32 lowercase hex characters, two per
    ''' byte.
    ''' </summary>
    Public Function MD5(ByVal s As String) As String
        Dim provider As System.Security.Cryptography.MD5 = New MD5CryptoServiceProvider
        Dim sb As StringBuilder
        Dim bytes As Byte() = provider.ComputeHash(System.Text.Encoding.GetEncoding("utf-8").GetBytes(s))

        sb = New StringBuilder(32)
        For i As Integer = 0 To bytes.Length - 1
            ' The "x" format drops a leading zero, so PadLeft restores it: byte 10 formats as "a"
            ' and is padded to "0a".
            sb.Append(bytes(i).ToString("x").PadLeft(2, "0"))
        Next

        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Turns a loosely typed date into "year-month-day" text, trying "-", "." and "/" in turn; two
    ''' parts mean month and day in the current year, three mean year, month and day, and any other
    ''' count or no separator leaves the result empty. The blocks run independently, so with mixed
    ''' separators the last block whose part count matches overwrites earlier results. There is no
    ''' Try: a year outside 1 to 9999, such as "0000", makes DaysInMonth throw to the caller.
    ''' </summary>
    Public Function hasDate(ByVal key As String) As String
        Dim result As String = ""
        '- 系列---------------------------------------------------------------------------------------------------
        If key.Contains("-") Then
            ' Month rules: non-numeric becomes the current month, above 12 becomes 12, a single
            ' digit gets a leading zero, and a zero, already padded to "00", becomes "01". The
            ' comparisons convert the strings to numbers, so "07" passes unchanged.
            If key.Split("-").Length = 2 Then '如果只有2个－说明没选年
                Dim SaveYear As String = Now.Year
                Dim SaveMonth As String = ""
                SaveMonth = key.Split("-")(0)
                If Not IsNumeric(SaveMonth) Then
                    SaveMonth = Now.Month
                End If
                If SaveMonth > 12 Then
                    SaveMonth = 12
                End If
                If SaveMonth.Length < 2 Then
                    SaveMonth = "0" & SaveMonth
                End If
                If SaveMonth <= 0 Then
                    SaveMonth = "01"
                End If

                Dim SaveD As String = ""
                SaveD = key.Split("-")(1)
                Dim yy As Integer = 0
                yy = DateTime.DaysInMonth(SaveYear, SaveMonth) '取得当月的天数
                If Not IsNumeric(SaveD) Then
                    SaveD = Now.Day
                End If
                ' The cap uses the already clamped month, e.g. "3-45" gives month "03" with 31
                ' days, so the day becomes "31" and the result is the current year followed by
                ' "-03-31".
                If SaveD > yy Then
                    SaveD = yy
                End If
                If SaveD.Length < 2 Then
                    SaveD = "0" & SaveD
                End If
                If SaveD <= 0 Then
                    SaveD = "0" & 1
                End If
                result = SaveYear & "-" & SaveMonth & "-" & SaveD
            ElseIf key.Split("-").Length = 3 Then
                Dim SaveYear As String = ""
                Dim SaveMonth As String = ""
                Dim SaveDay As String = ""
                SaveYear = key.Split("-")(0)
                SaveMonth = key.Split("-")(1)
                SaveDay = key.Split("-")(2)
                ' Only the first two characters of the day survive, so "15abc" is cut to "15"
                ' before the numeric checks.
                If SaveDay.Length > 2 Then
                    SaveDay = SaveDay.Remove(2, (SaveDay.Length - 2))
                End If
                If Not IsNumeric(SaveYear) Then
                    SaveYear = Now.Year
                End If
                ' Short years borrow the current year's leading digits (three for one digit, two
                ' for two, one for three), so with a current year starting "20", "25" becomes
                ' "2025"; a year longer than four digits is replaced by the current year.
                If SaveYear.Length = 2 Then
                    SaveYear = Now.Year.ToString.Remove(2, 2) & SaveYear
                ElseIf SaveYear.Length = 3 Then
                    SaveYear = Now.Year.ToString.Remove(1, 3) & SaveYear
                ElseIf SaveYear.Length > 4 Then
                    SaveYear = Now.Year
                ElseIf SaveYear.Length = 1 Then
                    SaveYear = Now.Year.ToString.Remove(3, 1) & SaveYear
                End If
                If Not IsNumeric(SaveMonth) Then
                    SaveMonth = Now.Month
                End If
                If SaveMonth > 12 Then
                    SaveMonth = 12
                End If
                If SaveMonth.Length < 2 Then
                    SaveMonth = "0" & SaveMonth
                End If
                ' Unlike the two-part "-" form, a zero month ends as the unpadded "1" rather than
                ' "01"; a zero day below likewise ends as "1".
                If SaveMonth <= 0 Then
                    SaveMonth = 1
                End If
                Dim yy As Integer = 0
                yy = DateTime.DaysInMonth(SaveYear, SaveMonth) '取得当月的天数
                If Not IsNumeric(SaveDay) Then
                    SaveDay = Now.Day
                End If
                If SaveDay > yy Then
                    SaveDay = yy
                End If
                If SaveDay.Length < 2 Then
                    SaveDay = "0" & SaveDay
                End If
                If SaveDay <= 0 Then
                    SaveDay = 1
                End If

                result = SaveYear & "-" & SaveMonth & "-" & SaveDay
            End If
        End If
        '. 系列---------------------------------------------------------------------------------------------------
        If key.Contains(".") Then
            ' Repeats the "-" logic with "." as separator, except that a zero month becomes "1"
            ' rather than "01"; "3.45" still yields "-03-31" after the current year.
            If key.Split(".").Length = 2 Then '如果只有2个－说明没选年
                Dim SaveYear As String = Now.Year
                Dim SaveMonth As String = ""
                Dim SaveDay As String = ""
                SaveMonth = key.Split(".")(0)
                SaveDay = key.Split(".")(1)
                If Not IsNumeric(SaveMonth) Then
                    SaveMonth = Now.Month
                End If
                If SaveMonth > 12 Then
                    SaveMonth = 12
                End If
                If SaveMonth.Length < 2 Then
                    SaveMonth = "0" & SaveMonth
                End If
                If SaveMonth <= 0 Then
                    SaveMonth = 1
                End If
                If Not IsNumeric(SaveDay) Then
                    SaveDay = Now.Day
                End If
                Dim yy As Integer = 0
                yy = DateTime.DaysInMonth(SaveYear, SaveMonth) '取得当月的天数
                If SaveDay > yy Then
                    SaveDay = yy
                End If
                If SaveDay.Length < 2 Then
                    SaveDay = "0" & SaveDay
                End If
                If SaveDay <= 0 Then
                    SaveDay = 1
                End If
                result = SaveYear & "-" & SaveMonth & "-" & SaveDay
            ElseIf key.Split(".").Length = 3 Then
                Dim SaveYear As String = ""
                Dim SaveMonth As String = ""
                Dim SaveDay As String = ""
                SaveYear = key.Split(".")(0)
                SaveMonth = key.Split(".")(1)
                SaveDay = key.Split(".")(2)
                If SaveDay.Length > 2 Then
                    SaveDay = SaveDay.Remove(2, (SaveDay.Length - 2))
                End If
                If Not IsNumeric(SaveYear) Then
                    SaveYear = Now.Year
                End If
                If SaveYear.Length = 2 Then
                    SaveYear = Now.Year.ToString.Remove(2, 2) & SaveYear
                ElseIf SaveYear.Length = 3 Then
                    SaveYear = Now.Year.ToString.Remove(1, 3) & SaveYear
                ElseIf SaveYear.Length > 4 Then
                    SaveYear = Now.Year
                ElseIf SaveYear.Length = 1 Then
                    SaveYear = Now.Year.ToString.Remove(3, 1) & SaveYear
                End If
                If Not IsNumeric(SaveMonth) Then
                    SaveMonth = Now.Month
                End If
                If SaveMonth > 12 Then
                    SaveMonth = 12
                End If
                If SaveMonth.Length < 2 Then
                    SaveMonth = "0" & SaveMonth
                End If
                If SaveMonth <= 0 Then
                    SaveMonth = 1
                End If
                Dim yy As Integer = 0
                yy = DateTime.DaysInMonth(SaveYear, SaveMonth) '取得当月的天数
                If Not IsNumeric(SaveDay) Then
                    SaveDay = Now.Day
                End If
                If SaveDay > yy Then
                    SaveDay = yy
                End If
                If SaveDay.Length < 2 Then
                    SaveDay = "0" & SaveDay
                End If
                If SaveDay <= 0 Then
                    SaveDay = 1
                End If

                result = SaveYear & "-" & SaveMonth & "-" & SaveDay
            End If
        End If
        '/ 系列---------------------------------------------------------------------------------------------------
        If key.Contains("/") Then
            ' Mirrors the "." form, so "12/5" yields the current year followed by "-12-05".
            If key.Split("/").Length = 2 Then '如果只有2个－说明没选年
                Dim SaveYear As String = Now.Year
                Dim SaveMonth As String = ""
                Dim SaveDay As String = ""
                SaveMonth = key.Split("/")(0)
                SaveDay = key.Split("/")(1)
                If Not IsNumeric(SaveMonth) Then
                    SaveMonth = Now.Month
                End If
                If SaveMonth > 12 Then
                    SaveMonth = 12
                End If
                If SaveMonth.Length < 2 Then
                    SaveMonth = "0" & SaveMonth
                End If
                If SaveMonth <= 0 Then
                    SaveMonth = 1
                End If
                If Not IsNumeric(SaveDay) Then
                    SaveDay = Now.Day
                End If
                Dim yy As Integer = 0
                yy = DateTime.DaysInMonth(SaveYear, SaveMonth) '取得当月的天数
                If SaveDay > yy Then
                    SaveDay = yy
                End If
                If SaveDay.Length < 2 Then
                    SaveDay = "0" & SaveDay
                End If
                If SaveDay <= 0 Then
                    SaveDay = 1
                End If

                result = SaveYear & "-" & SaveMonth & "-" & SaveDay
            ElseIf key.Split("/").Length = 3 Then
                Dim SaveYear As String = ""
                Dim SaveMonth As String = ""
                Dim SaveDay As String = ""
                SaveYear = key.Split("/")(0)
                SaveMonth = key.Split("/")(1)
                SaveDay = key.Split("/")(2)
                If SaveDay.Length > 2 Then
                    SaveDay = SaveDay.Remove(2, (SaveDay.Length - 2))
                End If
                If Not IsNumeric(SaveYear) Then
                    SaveYear = Now.Year
                End If
                If SaveYear.Length = 2 Then
                    SaveYear = Now.Year.ToString.Remove(2, 2) & SaveYear
                ElseIf SaveYear.Length = 3 Then
                    SaveYear = Now.Year.ToString.Remove(1, 3) & SaveYear
                ElseIf SaveYear.Length > 4 Then
                    SaveYear = Now.Year
                ElseIf SaveYear.Length = 1 Then
                    SaveYear = Now.Year.ToString.Remove(3, 1) & SaveYear
                End If
                If Not IsNumeric(SaveMonth) Then
                    SaveMonth = Now.Month
                End If
                If SaveMonth > 12 Then
                    SaveMonth = 12
                End If
                If SaveMonth.Length < 2 Then
                    SaveMonth = "0" & SaveMonth
                End If
                If SaveMonth <= 0 Then
                    SaveMonth = 1
                End If
                Dim yy As Integer = 0
                yy = DateTime.DaysInMonth(SaveYear, SaveMonth) '取得当月的天数
                If Not IsNumeric(SaveDay) Then
                    SaveDay = Now.Day
                End If
                If SaveDay > yy Then
                    SaveDay = yy
                End If
                If SaveDay.Length < 2 Then
                    SaveDay = "0" & SaveDay
                End If
                If SaveDay <= 0 Then
                    SaveDay = 1
                End If

                result = SaveYear & "-" & SaveMonth & "-" & SaveDay
            End If
        End If
        Return result
    End Function
    ''' <summary>
    ''' Attaches EMKeyPress only to direct children of p of the listed types; nested containers such
    ''' as panels are not entered, so their controls need a separate call with that container.
    ''' </summary>
    Public Sub EMKeyPressText(ByVal p As Windows.Forms.Control)
        Try
            If p IsNot Nothing AndAlso p.Controls.Count > 0 Then
                Dim item As Windows.Forms.Control
                For Each item In p.Controls
                    If TypeOf item Is TextBox OrElse TypeOf item Is UltraCombo OrElse TypeOf item Is DateTimePicker OrElse TypeOf item Is ComboBox OrElse TypeOf item Is Infragistics.Win.Misc.UltraButton OrElse TypeOf item Is RichTextBox Then
                        AddHandler item.KeyPress, AddressOf EMKeyPress
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Information, Company)
        End Try
    End Sub
    ''' <summary>
    ''' 不让文本输入有'
    ''' </summary>
    Private Sub EMKeyPress(ByVal sender As Object, ByVal e As Windows.Forms.KeyPressEventArgs)
        ' Marking the key handled keeps a typed single quote out of the control; text arriving by
        ' paste or from code raises no KeyPress and is not filtered.
        If e.KeyChar = "'" Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Follows Parent links recursively to the root; a top-level node is returned as is.
    ''' </summary>
    Public Function node(ByVal tree As TreeNode) As TreeNode
        If tree.Parent Is Nothing Then
            Return tree
        End If
        Return node(tree.Parent)
    End Function
    ''' <summary>
    ''' Keeps characters Char.IsNumber accepts, which includes other Unicode numerals such as
    ''' full-width digits, so "A1b2" gives "12". An empty input returns "0" (the Integer 0 as text),
    ''' while a non-empty string without digits returns "".
    ''' </summary>
    Private Function getNumber(ByVal str As String) As String
        If str.Length <= 0 Then Return 0
        Dim moneycontext As String = ""
        For i As Integer = 0 To str.Length - 1
            If Char.IsNumber(str, i) Then
                moneycontext += str.Substring(i, 1)
            End If
        Next
        Return moneycontext
    End Function
    ''' <summary>
    ''' Also keeps ".", "+" and "=", so "1.5 + 2 = 3.5" becomes "1.5+2=3.5".
    ''' </summary>
    Public Function getNumEqual(ByVal str As String) As String
        If str.Length <= 0 Then Return 0
        Dim moneycontext As String = ""
        For i As Integer = 0 To str.Length - 1
            If Char.IsNumber(str, i) Then
                moneycontext += str.Substring(i, 1)
            ElseIf str.Substring(i, 1) = "." Then
                moneycontext += str.Substring(i, 1)
            ElseIf str.Substring(i, 1) = "+" Then
                moneycontext += str.Substring(i, 1)
            ElseIf str.Substring(i, 1) = "=" Then
                moneycontext += str.Substring(i, 1)
            End If
        Next
        Return moneycontext
    End Function
    ''' <summary>
    ''' Keeps digits, "." and "*"; dropped spaces let neighbouring numbers merge, e.g. "2 x 3*4"
    ''' becomes "23*4".
    ''' </summary>
    Public Function getNumMulpt(ByVal str As String) As String
        If str.Length <= 0 Then Return 0
        Dim moneycontext As String = ""
        For i As Integer = 0 To str.Length - 1
            If Char.IsNumber(str, i) Then
                moneycontext += str.Substring(i, 1)
            ElseIf str.Substring(i, 1) = "." Then
                moneycontext += str.Substring(i, 1)
            ElseIf str.Substring(i, 1) = "*" Then
                moneycontext += str.Substring(i, 1)
            End If
        Next
        Return moneycontext
    End Function
    ''' <summary>
    ''' Keeps digits, "." and "+", e.g. "3 + 4.5kg" becomes "3+4.5".
    ''' </summary>
    Public Function getNumAdd(ByVal str As String) As String
        If str.Length <= 0 Then Return 0
        Dim moneycontext As String = ""
        For i As Integer = 0 To str.Length - 1
            If Char.IsNumber(str, i) Then
                moneycontext += str.Substring(i, 1)
            ElseIf str.Substring(i, 1) = "." Then
                moneycontext += str.Substring(i, 1)
            ElseIf str.Substring(i, 1) = "+" Then
                moneycontext += str.Substring(i, 1)
            End If
        Next
        Return moneycontext
    End Function
    ''' <summary>
    ''' Filter row and fixed-row style go to band 0 only; every other option goes to the layout-wide
    ''' Override, which child bands inherit unless they set their own.
    ''' </summary>
    Public Sub UDisplayStyle(ByVal u As Infragistics.Win.UltraWinGrid.UltraGrid)
        u.DisplayLayout.Bands(0).Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow '数据行最上面有个过滤行
        u.DisplayLayout.Bands(0).Override.FixedRowStyle = Infragistics.Win.UltraWinGrid.FixedRowStyle.Top   '每页显示锚定行
        u.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText '允许第一个单元格单击为编辑状态
        u.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True '显示行前选择框
        u.DisplayLayout.Scrollbars = Infragistics.Win.UltraWinGrid.Scrollbars.Both  '显示横竖滚动条
        u.DisplayLayout.Override.RowSelectorNumberStyle = CType(3, Infragistics.Win.UltraWinGrid.RowSelectorNumberStyle)  '行选择框显示计数
        u.DisplayLayout.Override.SequenceSummaryRow = 3
        u.DisplayLayout.Override.CellAppearance.BorderColor = Color.Black
        u.DisplayLayout.Override.SelectedRowAppearance.BackGradientStyle = CType(37, Infragistics.Win.GradientStyle)
        u.DisplayLayout.Override.AllowRowLayoutCellSizing = Infragistics.Win.UltraWinGrid.RowLayoutSizing.Both

        u.DisplayLayout.Override.RowSelectorHeaderStyle = CType(5, Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle)
        u.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
        u.DisplayLayout.Override.SummaryFooterCaptionVisible = Infragistics.Win.DefaultableBoolean.False
    End Sub
    '设置UltraGrid表头样式以及单元格点击行为
    Public Sub LoadUGrid(ByVal UGrid As Infragistics.Win.UltraWinGrid.UltraGrid)
        ' Like LoadGridStyle this hides the group-by box and whitens headers, but keeps the
        ' XP-command header style and sets the edit-and-select click action layout-wide instead of
        ' on band 0.
        UGrid.DisplayLayout.GroupByBox.Hidden = True 'Grid上面的分组条件栏是否显示
        UGrid.DisplayLayout.Bands(0).Override.SummaryFooterCaptionVisible = Infragistics.Win.DefaultableBoolean.False '统计行的类别是否显示
        UGrid.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        UGrid.DisplayLayout.Override.HeaderAppearance.BackColor = Color.White
        UGrid.DisplayLayout.CaptionAppearance.BackColor = Color.White
        UGrid.DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.AlignWithDataRows
        UGrid.DisplayLayout.Override.CellClickAction = CellClickAction.EditAndSelectText  '所有单元格直接可以编辑
    End Sub

    ''' <summary>
    ''' Returns the trimmed key followed by an eight-digit sequence: the highest
    ''' last-eight-character WPX_ID suffix among TabWP rows starting with the key, plus one, with
    ''' quotes in the key doubled to stay inside the SQL literal. E.g. key "WP" with highest suffix
    ''' "00000041" gives "WP00000042"; with no match MAX is NULL, ToString yields "", and the ID
    ''' ends in "00000000".
    ''' </summary>
    Public Function LoadWPX_ID(ByVal key As String) As String
        Try
            Dim str As String
            ' MAX compares suffixes as text, which agrees with numeric order as long as every
            ' suffix has eight digits.
            str = "SELECT max(right(replace([WPX_ID],'',''),8)) from [TabWP] where WPX_ID like '" & key.Trim.Replace("'", "''") & "%'"
            Dim rtvalue As String = ExcScalar(str).ToString.Trim()
            Dim result As String = ""
            If rtvalue.Length <= 0 Then
                rtvalue = "00000000"
            Else
                ' A non-numeric suffix makes Convert.ToInt32 throw and the function return
                ' Nothing; "99999999" plus one gives nine digits, which the padding leaves as is.
                rtvalue = Convert.ToInt32(rtvalue) + 1
            End If
            If rtvalue.Length < 8 Then
                For i As Integer = 1 To 8 - rtvalue.Length
                    rtvalue = "0" & rtvalue
                Next i
            End If
            result = key.Trim & rtvalue
            Return result
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends the date and time parts without zero padding, so the length varies: month 3, day 5
    ''' at 9:07:03 appends the year and then "3", "5", "9", "7", "3". The six-digit sequence is the
    ''' highest last-six-character CCR_ID in VTabCCRDJ plus one, taken over the whole view
    ''' regardless of prefix or date.
    ''' </summary>
    Public Function LOADRK_id(Optional ByVal CKDH As String = "CKRK") As String
        Try

            CKDH &= DateTime.Today().Year().ToString()
            CKDH &= DateTime.Today().Month().ToString()
            CKDH &= DateTime.Today().Day().ToString()
            CKDH &= DateTime.Now.Hour.ToString()
            CKDH &= DateTime.Now.Minute.ToString()
            CKDH &= DateTime.Now.Second.ToString()

            Dim rtvalue As String = ExcScalar("SELECT max(right(replace([CCR_ID],'',''),6)) from [VTabCCRDJ]").ToString.Trim()
            ' An empty view gives a NULL MAX, which ToString turns into "", so numbering starts at
            ' "000000"; any failure returns Nothing.
            If rtvalue.Length <= 0 Then
                rtvalue = "000000"
            Else
                rtvalue = Convert.ToInt32(rtvalue) + 1
            End If
            If rtvalue.Length < 6 Then
                For i As Integer = 1 To 6 - rtvalue.Length
                    rtvalue = "0" & rtvalue
                Next
            End If
            CKDH &= rtvalue


            Return CKDH
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same scheme as LOADRK_id with the "CKCK" default prefix, reading CCC_ID suffixes from
    ''' VTabCCCDJ, so the two sequences advance independently.
    ''' </summary>
    Public Function LOADCK_id(Optional ByVal CKDH As String = "CKCK") As String
        Try

            CKDH &= DateTime.Today().Year().ToString()
            CKDH &= DateTime.Today().Month().ToString()
            CKDH &= DateTime.Today().Day().ToString()
            CKDH &= DateTime.Now.Hour.ToString()
            CKDH &= DateTime.Now.Minute.ToString()
            CKDH &= DateTime.Now.Second.ToString()

            Dim rtvalue As String = ExcScalar("SELECT max(right(replace([CCC_ID],'',''),6)) from [VTabCCCDJ]").ToString.Trim()
            If rtvalue.Length <= 0 Then
                rtvalue = "000000"
            Else
                rtvalue = Convert.ToInt32(rtvalue) + 1
            End If
            If rtvalue.Length < 6 Then
                For i As Integer = 1 To 6 - rtvalue.Length
                    rtvalue = "0" & rtvalue
                Next
            End If
            CKDH &= rtvalue


            Return CKDH
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Module
