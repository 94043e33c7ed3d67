' Draws a month calendar in UltraGroupBox2: seven weekday header tiles, then one DateMonth tile
' per day of the month chosen in GetDate, showing its day number and Chinese lunisolar date.
' loadTime rebuilds the grid on form load, on Button1 clicks and on each GetDate change, and every
' caller shows any exception in a message box. Tiles sit in their weekday's column, Monday first.
Imports System.Data.OleDb
Imports System.Globalization

Public Class GetMonthDay


    ''' <summary>
    ''' Builds the grid for the picker's initial date as the form opens.
    ''' </summary>
    Private Sub GetMonthDay_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            loadTime()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "")
            Exit Sub
        End Try
    End Sub

    Private Sub loadTime()
        ' Each rebuild starts from an empty box, so tiles from the previous month do not remain;
        ' they are disposed, which takes them out of the box and frees their handles.
        For Each Tile As Control In UltraGroupBox2.Controls.Cast(Of Control).ToArray()
            Tile.Dispose()
        Next
        UltraGroupBox2.Controls.Clear()

        ' Running x offset, so each header tile is placed right after the previous one's width.
        Dim lefts As Int32 = 0

        Dim day As String = ""

        Dim weekday As Int32 = 1

        For weekday = 1 To 7

            Dim DateWeek1 As New DateWeek
            DateWeek1.Name = weekday
            DateWeek1.Label1.Text = "星期" & weekday
            DateWeek1.Visible = True
            DateWeek1.Location = New Point(lefts, 0)
            lefts = lefts + DateWeek1.Width
            UltraGroupBox2.Controls.Add(DateWeek1)

        Next

        ' Y of the current week row; day rows start 20 pixels down, below the headers.
        Dim tops As Int32 = 20


        For i As Int32 = 1 To Date.DaysInMonth(GetDate.Value.Year, GetDate.Value.Month)

            Dim rights As Int32 = 0

            Dim DateMonth1 As New DateMonth
            DateMonth1.Name = i
            DateMonth1.Label1.Text = i
            DateMonth1.Visible = True

            Dim isSunday As Int32 = 0
            Dim lunar As New ChineseLunisolarCalendar
            Dim nowdate As Date = CDate(GetDate.Value.ToString("yyyy-MM") & "-" & i)
            Dim daymonths As Int32 = 0

            daymonths = lunar.GetDaysInMonth(GetDate.Value.Year, GetDate.Value.Month)

            day = lunar.GetYear(nowdate) & "年" & lunar.GetMonth(nowdate) & "月" & lunar.GetDayOfMonth(nowdate) & "日"
            ' GetMonth numbers a leap month as its own slot, so from the leap slot on each month
            ' reads one higher. Subtracting 1 restores the usual number and gives the leap month
            ' its predecessor's number. If GetLeapMonth returns 5, slot 5 shows as 4 and slot 6 as
            ' 5.
            If lunar.GetLeapMonth(lunar.GetYear(nowdate)) > 0 AndAlso lunar.GetMonth(nowdate) >= lunar.GetLeapMonth(lunar.GetYear(nowdate)) Then
                day = lunar.GetYear(nowdate) & "年" & (lunar.GetMonth(nowdate) - 1) & "月" & lunar.GetDayOfMonth(nowdate) & "日"

            End If



            Dim convdate As Date

            convdate = Convert.ToDateTime(GetDate.Value.Year & "-" & GetDate.Value.Month & "-" & i)

            ' The column is the weekday index times the tile width, with Monday as 0 and Sunday as
            ' 6, so a Wednesday lands at 2 × Width.
            Select Case convdate.DayOfWeek
                Case DayOfWeek.Monday
                    rights = 0

                Case DayOfWeek.Tuesday
                    rights = 1 * DateMonth1.Width

                Case DayOfWeek.Wednesday
                    rights = 2 * DateMonth1.Width

                Case DayOfWeek.Thursday
                    rights = 3 * DateMonth1.Width

                Case DayOfWeek.Friday
                    rights = 4 * DateMonth1.Width

                Case DayOfWeek.Saturday
                    rights = 5 * DateMonth1.Width

                Case DayOfWeek.Sunday
                    rights = 6 * DateMonth1.Width
                    tops = tops + DateMonth1.Height
                    isSunday = 1

            End Select

            ' Sunday already moved tops to the next week, so it is drawn one row up, closing its
            ' own week. A 1st falling on a Sunday sits at y 20, and the Monday 2nd at 20 plus one
            ' tile height.
            If isSunday = 1 Then
                DateMonth1.Location = New Point(rights, tops - DateMonth1.Height)
            Else
                DateMonth1.Location = New Point(rights, tops)
            End If

            DateMonth1.Label3.Text = day

            UltraGroupBox2.Controls.Add(DateMonth1)

        Next

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            loadTime()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "")
            Exit Sub
        End Try
    End Sub

    Private Sub GetDate_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GetDate.ValueChanged
        Try
            loadTime()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "")
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Shows the lunisolar year, month and day of a fixed sample date in a message box.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim lunar As New ChineseLunisolarCalendar
        Dim nowdate As Date = CDate("2010-01-14")
        Dim Days As Int32 = lunar.GetDayOfMonth(nowdate)
        Dim Years As Int32 = lunar.GetDaysInYear(nowdate.Year)
        Dim Months As Int32 = lunar.GetDaysInMonth(nowdate.Year, nowdate.Month)
        MsgBox("阳历" & lunar.GetYear(nowdate) & "年" & lunar.GetMonth(nowdate) & "月" & lunar.GetDayOfMonth(nowdate) & "日")
    End Sub
End Class
