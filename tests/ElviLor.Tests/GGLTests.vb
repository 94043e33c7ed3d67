''' <summary>
''' Jobs 2 to 7 and 13: the helpers that need no database, and the scheduling window.
''' </summary>
Public Class GGLTests

    ''' <summary>
    ''' Raises the protected OnKeyPress so a test can push one character through the handlers
    ''' attached to the box and read back whether any of them set Handled.
    ''' </summary>
    Private Class KeyBox
        Inherits TextBox
        Public Function Press(ByVal c As Char) As Boolean
            Dim e As New KeyPressEventArgs(c)
            OnKeyPress(e)
            Return e.Handled
        End Function
    End Class

    <Fact>
    Public Sub CaptionsShowAsGridHeadersAndStylesApply()
        Dim dt As New DataTable
        dt.Columns.Add("Code")
        dt.Columns.Add("Name")
        dt.Rows.Add("A1", "钢板")
        Dim caps As New Hashtable
        caps("Code") = "编码"
        ' Only the text before the comma becomes the header: "名称,0" shows as 名称.
        caps("Name") = "名称,0"
        GGL.HasTab(dt, caps)
        Dim grid As New UltraGrid
        grid.DataSource = dt
        GGL.LoadGridStyle(grid)
        GGL.UDisplayStyle(grid)
        GGL.LoadUGrid(grid)
        Assert.Equal("编码", grid.DisplayLayout.Bands(0).Columns("Code").Header.Caption)
        Assert.Equal("名称", grid.DisplayLayout.Bands(0).Columns("Name").Header.Caption)
        ' After HasTab and the three style calls, the grid's captions come from caps and clicking
        ' a cell edits and selects its text.
        Assert.Equal(CellClickAction.EditAndSelectText, grid.DisplayLayout.Override.CellClickAction)
    End Sub

    <Fact>
    Public Sub HasDateNormalisesEachSeparator()
        ' Inputs without a year take the current year, compared here as text.
        Dim y As String = Now.Year
        Assert.Equal(y & "-03-05", GGL.hasDate("3-5"))
        Assert.Equal("2024-01-05", GGL.hasDate("2024.1.5"))
        Assert.Equal("2024-01-05", GGL.hasDate("2024/1/5"))
        Assert.Equal(y & "-11-02", GGL.hasDate("11/2"))
        Assert.Equal(y & "-11-02", GGL.hasDate("11.2"))
        ' Text with no separator gives an empty string.
        Assert.Equal("", GGL.hasDate("20240105"))
    End Sub

    <Fact>
    Public Sub HasDateCompletesTheYearAndClampsMonthAndDay()
        Dim y As String = Now.Year
        ' A short year is padded with the leading digits of the current year: "24" takes the first
        ' two and "7" the first three. Month 13 becomes 12, and the five-digit year 20245 is
        ' replaced by the current year.
        Assert.Equal(y.Substring(0, 2) & "24-12-05", GGL.hasDate("24-13-5"))
        Assert.Equal(y.Substring(0, 3) & "7-02-03", GGL.hasDate("7-2-3"))
        Assert.Equal(y & "-02-03", GGL.hasDate("20245-2-3"))
        ' The day is capped at the month's length: 2024 is a leap year, so 31 gives 29, while 2023
        ' gives 28. "123" keeps only its first two digits, 12.
        Assert.Equal("2024-02-29", GGL.hasDate("2024-2-31"))
        Assert.Equal("2023-02-28", GGL.hasDate("2023/2/30"))
        Assert.Equal("2024-02-12", GGL.hasDate("2024-2-123"))
    End Sub

    <Fact>
    Public Sub NumberFiltersKeepTheirCharacters()
        ' getNumEqual keeps digits, '.', '+' and '='. getNumMulpt keeps digits, '.' and '*', so
        ' the trailing '+' goes. getNumAdd drops '=', so "1+2=3" becomes "1+23". Empty input gives
        ' "0" in each case.
        Assert.Equal("1.5+2=3", GGL.getNumEqual("a1.5+2=3元"))
        Assert.Equal("2*3.5", GGL.getNumMulpt("2*3.5kg+"))
        Assert.Equal("1+23", GGL.getNumAdd("1+2=3"))
        Assert.Equal("0", GGL.getNumEqual(""))
        Assert.Equal("0", GGL.getNumMulpt(""))
        Assert.Equal("0", GGL.getNumAdd(""))
    End Sub

    <Fact>
    Public Sub Md5IsLowerHex()
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", GGL.MD5("abc"))
    End Sub

    <Fact>
    Public Sub ApostropheIsBlockedInTheContainersInputs()
        Dim panel As New Panel
        Dim box As New KeyBox
        panel.Controls.Add(box)
        ' EMKeyPressText hooks the text boxes inside the container. An apostrophe is marked
        ' Handled, so it never reaches the box, while a letter passes through.
        GGL.EMKeyPressText(panel)
        Assert.True(box.Press("'"c))
        Assert.False(box.Press("a"c))
    End Sub

    <Fact>
    Public Sub NodeFindsTheRoot()
        Dim root As New TreeNode("公司")
        Dim child = root.Nodes.Add("部门")
        Dim leaf = child.Nodes.Add("班组")
        ' node walks up the parent chain, and a root returns itself.
        Assert.Same(root, GGL.node(leaf))
        Assert.Same(root, GGL.node(root))
        Assert.Same(root, New HZHRM.HRMCpyDpt().node(leaf))
    End Sub

    Private Shared Function Text(ByVal tile As Control, ByVal label As String) As String
        ' Searches child controls recursively by Name and takes the first match. It throws if
        ' nothing matches.
        Return tile.Controls.Find(label, True)(0).Text
    End Function

    <Fact>
    Public Sub MonthWindowShowsOneTilePerDayWithItsLunarDate()
        Using f As New GetMonthDay
            ' Show creates the handles, so each change of picker.Value rebuilds the tiles straight
            ' away.
            f.Show()
            Dim picker = CType(f.Controls.Find("GetDate", True)(0), DateTimePicker)
            Dim box = f.Controls.Find("UltraGroupBox2", True)(0)
            picker.Value = New Date(2026, 12, 15)
            ' There are 7 weekday header tiles plus one DateMonth tile per day of the chosen
            ' month.
            Assert.Equal(7, box.Controls.OfType(Of DateWeek).Count)
            Dim days = box.Controls.OfType(Of DateMonth).ToList
            Assert.Equal(31, days.Count)
            Dim d15 = days.First(Function(t) Text(t, "Label1") = "15")
            ' Label3 holds the lunar date: 15 December 2026 is 2026年11月7日.
            Assert.Equal("2026年11月7日", Text(d15, "Label3"))
            ' 15 December 2026 is a Tuesday and sits in column 1, so columns start on Monday. The
            ' 1st is also a Tuesday, two weeks and so two rows higher.
            Assert.Equal(1 * d15.Width, d15.Left)
            Dim d1 = days.First(Function(t) Text(t, "Label1") = "1")
            Assert.Equal(d15.Top - 2 * d15.Height, d1.Top)
            picker.Value = New Date(2025, 8, 20)
            ' The old tiles are replaced on each date change, so the list must be read again.
            days = box.Controls.OfType(Of DateMonth).ToList
            Assert.Equal("2025年6月27日", Text(days.First(Function(t) Text(t, "Label1") = "20"), "Label3"))
            picker.Value = New Date(2026, 2, 10)
            Assert.Equal(28, box.Controls.OfType(Of DateMonth).Count)
        End Using
    End Sub
End Class
