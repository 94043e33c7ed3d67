' Stand-in for the Infragistics WinForms controls (no registry serves them): UltraGrid, drawn by
' a WinForms DataGridView with a summary line under it. The band-0 columns are made from the
' bound DataTable's columns as soon as DataSource is set, so they exist also while the grid is on
' no form; the DataGridView gets its rows once it has a BindingContext (on a form).
Imports System.ComponentModel
Imports System.Globalization

Namespace Infragistics.Win.UltraWinGrid

    Public Class UltraGrid
        Inherits Control
        Private ReadOnly _view As New DataGridView
        Private ReadOnly _footer As New Label
        Private ReadOnly _layout As UltraGridLayout
        Private _dataSource As Object
        Private _list As DataView
        Public Sub New()
            _view.Dock = DockStyle.Fill
            _view.AutoGenerateColumns = False
            _view.AllowUserToAddRows = False
            _footer.Name = "SummaryFooter"
            _footer.Dock = DockStyle.Bottom
            _footer.AutoSize = False
            _footer.Height = 22
            _footer.TextAlign = ContentAlignment.MiddleLeft
            _footer.Visible = False
            ' The Fill control goes first so that the footer is docked before it.
            Me.Controls.Add(_view)
            Me.Controls.Add(_footer)
            Me.Size = New Size(400, 250)
            AddHandler _view.DataError, AddressOf OnDataError
            AddHandler _view.CellClick, AddressOf OnCellClick
            AddHandler _view.CellEndEdit, AddressOf OnCellEndEdit
            AddHandler _view.CurrentCellDirtyStateChanged, AddressOf OnCurrentCellDirtyStateChanged
            AddHandler _view.CellContentClick, AddressOf OnCellContentClick
            AddHandler _view.EditingControlShowing, AddressOf OnEditingControlShowing
            AddHandler _view.RowPostPaint, AddressOf OnRowPostPaint
            _layout = New UltraGridLayout(Me)
            ApplyLayout()
        End Sub
        ''' <summary>
        ''' The bound DataTable. Setting it makes band 0's columns anew (dropping the old columns'
        ''' settings and the summaries); Nothing clears the grid.
        ''' </summary>
        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(ByVal value As Object)
                Bind(value)
            End Set
        End Property
        Public ReadOnly Property DisplayLayout As UltraGridLayout
            Get
                Return _layout
            End Get
        End Property
        ''' <summary>Ends the cell edit in progress, so the edit reaches the bound rows, and updates the summaries.</summary>
        Public Sub DataBind()
            CommitEdit()
            RefreshSummaries()
        End Sub
        Private Sub Bind(ByVal value As Object)
            Dim band As UltraGridBand = _layout.Bands(0)
            CommitEdit()
            If _list IsNot Nothing Then RemoveHandler _list.ListChanged, AddressOf OnListChanged
            _view.DataSource = Nothing
            _view.Columns.Clear()
            band.Columns.List.Clear()
            band.Summaries.List.Clear()
            _dataSource = value
            _list = Nothing
            If value IsNot Nothing Then
                ' Any DataSource other than a DataTable makes this cast throw, so a DataSet, a
                ' BindingSource or another list cannot be bound here, while the Infragistics grid
                ' binds all of these.
                _list = CType(value, DataTable).DefaultView
                For Each field As PropertyDescriptor In Fields(_list)
                    band.Columns.List.Add(New UltraGridColumn(Me, field, _list.Table.Columns(field.Name).Caption))
                Next
                For Each column As UltraGridColumn In band.Columns.List
                    _view.Columns.Add(MakeGridColumn(column))
                Next
                _view.DataSource = value
                AddHandler _list.ListChanged, AddressOf OnListChanged
            End If
            ApplyLayout()
            RefreshSummaries()
        End Sub
        Private Shared Function Fields(ByVal list As DataView) As List(Of PropertyDescriptor)
            Dim result As New List(Of PropertyDescriptor)
            For Each pd As PropertyDescriptor In CType(list, ITypedList).GetItemProperties(Nothing)
                ' A DataView also lists its child relations; only its table's columns are fields.
                If Not list.Table.Columns.Contains(pd.Name) Then Continue For
                result.Add(pd)
            Next
            Return result
        End Function
        ''' <summary>A DataGridView column of the kind the column's Style asks for.</summary>
        Private Function MakeGridColumn(ByVal column As UltraGridColumn) As DataGridViewColumn
            Dim gc As DataGridViewColumn
            If column.ShowsCheckBox Then
                Dim check As New DataGridViewCheckBoxColumn
                check.CellTemplate = New FlagCell
                check.ValueType = GetType(Boolean)
                gc = check
            ElseIf column.Style = ColumnStyle.Button Then
                gc = New DataGridViewButtonColumn
            Else
                gc = New DataGridViewTextBoxColumn
            End If
            gc.Name = column.Key
            gc.DataPropertyName = column.Key
            gc.Tag = column
            column.GridColumn = gc
            Return gc
        End Function
        ''' <summary>Puts a new DataGridView column in the place of the column's old one (after a Style change).</summary>
        Friend Sub ReplaceColumn(ByVal column As UltraGridColumn)
            If column.GridColumn Is Nothing Then Return
            Dim index As Integer = _view.Columns.IndexOf(column.GridColumn)
            If index < 0 Then Return
            CommitEdit()
            If _view.CurrentCell IsNot Nothing AndAlso _view.CurrentCell.ColumnIndex = index Then _view.CurrentCell = Nothing
            _view.Columns.RemoveAt(index)
            _view.Columns.Insert(index, MakeGridColumn(column))
        End Sub
        ''' <summary>Shows the current settings on the DataGridView.</summary>
        Friend Sub ApplyLayout()
            If _layout Is Nothing Then Return
            Dim grid As UltraGridOverride = _layout.Override
            Dim band As UltraGridOverride = _layout.Bands(0).Override
            Dim bandAction As CellClickAction = BandClickAction()
            _view.ReadOnly = (Pick(band.AllowUpdate, grid.AllowUpdate) = DefaultableBoolean.False)
            Dim mode As DataGridViewSelectionMode = DataGridViewSelectionMode.RowHeaderSelect
            If bandAction = CellClickAction.RowSelect Then mode = DataGridViewSelectionMode.FullRowSelect
            If _view.SelectionMode <> mode Then _view.SelectionMode = mode
            _view.RowHeadersVisible = (Pick(band.RowSelectors, grid.RowSelectors) <> DefaultableBoolean.False)
            Dim selectorWidth As Integer = If(band.RowSelectorWidth > 0, band.RowSelectorWidth, grid.RowSelectorWidth)
            If selectorWidth > 0 Then _view.RowHeadersWidth = Math.Max(4, selectorWidth)
            Dim headerBack As Color = PickColor(band.HeaderAppearance.BackColor, grid.HeaderAppearance.BackColor)
            If Not headerBack.IsEmpty Then
                _view.EnableHeadersVisualStyles = False
                _view.ColumnHeadersDefaultCellStyle.BackColor = headerBack
            End If
            Dim lines As Color = PickColor(band.CellAppearance.BorderColor, grid.CellAppearance.BorderColor)
            If Not lines.IsEmpty Then _view.GridColor = lines
            Dim cellBack As Color = PickColor(band.CellAppearance.BackColor, grid.CellAppearance.BackColor)
            If Not cellBack.IsEmpty Then _view.DefaultCellStyle.BackColor = cellBack
            For Each column As UltraGridColumn In _layout.Bands(0).Columns.List
                ApplyColumn(column, bandAction)
            Next
            _view.Invalidate()
        End Sub
        Private Sub ApplyColumn(ByVal column As UltraGridColumn, ByVal bandAction As CellClickAction)
            Dim gc As DataGridViewColumn = column.GridColumn
            If gc Is Nothing Then Return
            gc.HeaderText = column.Header.Caption
            gc.Width = Math.Max(gc.MinimumWidth, column.Width)
            If gc.Visible = column.Hidden Then
                If column.Hidden AndAlso _view.CurrentCell IsNot Nothing AndAlso _view.CurrentCell.OwningColumn Is gc Then
                    CommitEdit()
                    _view.CurrentCell = Nothing
                End If
                gc.Visible = Not column.Hidden
            End If
            Dim action As CellClickAction = ColumnClickAction(column, bandAction)
            gc.ReadOnly = (action = CellClickAction.RowSelect OrElse action = CellClickAction.CellSelect)
            gc.DefaultCellStyle.BackColor = column.CellAppearance.BackColor
            If column.Style = ColumnStyle.Integer Then gc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End Sub
        Private Function BandClickAction() As CellClickAction
            Dim action As CellClickAction = _layout.Bands(0).Override.CellClickAction
            If action = CellClickAction.Default Then action = _layout.Override.CellClickAction
            If action = CellClickAction.Default Then action = CellClickAction.Edit
            Return action
        End Function
        Private Shared Function ColumnClickAction(ByVal column As UltraGridColumn, ByVal bandAction As CellClickAction) As CellClickAction
            If column.CellClickAction = CellClickAction.Default Then Return bandAction
            Return column.CellClickAction
        End Function
        Private Shared Function Pick(ByVal band As DefaultableBoolean, ByVal grid As DefaultableBoolean) As DefaultableBoolean
            If band <> DefaultableBoolean.Default Then Return band
            Return grid
        End Function
        Private Shared Function PickColor(ByVal band As Color, ByVal grid As Color) As Color
            If Not band.IsEmpty Then Return band
            Return grid
        End Function
        ''' <summary>Writes the summary line under the grid: "caption: total" for each summary of band 0.</summary>
        Friend Sub RefreshSummaries()
            If _layout Is Nothing Then Return
            Dim parts As New List(Of String)
            ' Each summary is always given the column's sum from Total, whatever summary it stands
            ' for, while the Infragistics grid also computes counts, averages, minimums and
            ' maximums by summary type.
            For Each summary As SummarySettings In _layout.Bands(0).Summaries.List
                parts.Add(summary.SourceColumn.Header.Caption & ": " & summary.Text(Total(summary.SourceColumn)))
            Next
            _footer.Text = String.Join("    ", parts.ToArray())
            _footer.Visible = (parts.Count > 0)
        End Sub
        ''' <summary>Sum of a column over the bound rows in view order; empty and non-numeric values count as 0.</summary>
        Private Function Total(ByVal column As UltraGridColumn) As Decimal
            Dim sum As Decimal = 0
            If _list Is Nothing Then Return sum
            For Each item As Object In _list
                Dim value As Object = column.Field.GetValue(item)
                If value Is Nothing OrElse TypeOf value Is DBNull Then Continue For
                Dim number As Decimal
                If TypeOf value Is String Then
                    If Decimal.TryParse(CStr(value), NumberStyles.Any, CultureInfo.CurrentCulture, number) OrElse
                       Decimal.TryParse(CStr(value), NumberStyles.Any, CultureInfo.InvariantCulture, number) Then sum += number
                Else
                    Try
                        sum += Convert.ToDecimal(value, CultureInfo.InvariantCulture)
                    Catch ex As Exception
                        ' Not a number (or out of Decimal's range): left out of the total.
                    End Try
                End If
            Next
            Return sum
        End Function
        Private Sub OnListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            RefreshSummaries()
        End Sub
        ''' <summary>Ends the DataGridView's edit and the current row's edit, so the bound DataTable has the values.</summary>
        Private Sub CommitEdit()
            Try
                If _view.IsCurrentCellInEditMode Then _view.EndEdit()
                If _view.DataSource IsNot Nothing AndAlso _view.BindingContext IsNot Nothing Then
                    _view.BindingContext(_view.DataSource).EndCurrentEdit()
                End If
            Catch ex As Exception
                ' A value the column cannot take stays in the cell, as after a DataError.
            End Try
        End Sub
        Private Sub OnDataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs)
            e.ThrowException = False
        End Sub
        Private Sub OnCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            CommitEdit()
        End Sub
        ''' <summary>A ticked check box goes to the bound row at once.</summary>
        Private Sub OnCurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            If _view.IsCurrentCellDirty AndAlso TypeOf _view.CurrentCell Is FlagCell Then
                _view.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        End Sub
        ''' <summary>Mono toggles a check box without marking the cell dirty; the click ends the edit instead.</summary>
        Private Sub OnCellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            If TypeOf _view.Rows(e.RowIndex).Cells(e.ColumnIndex) Is FlagCell AndAlso _view.IsCurrentCellInEditMode Then CommitEdit()
        End Sub
        ''' <summary>Edit and EditAndSelectText start editing on a click; EditAndSelectText selects the text.</summary>
        Private Sub OnCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim column As UltraGridColumn = TryCast(_view.Columns(e.ColumnIndex).Tag, UltraGridColumn)
            If column Is Nothing OrElse column.ShowsCheckBox OrElse column.Style = ColumnStyle.Button Then Return
            Dim action As CellClickAction = ColumnClickAction(column, BandClickAction())
            If action <> CellClickAction.Edit AndAlso action <> CellClickAction.EditAndSelectText Then Return
            If _view.ReadOnly OrElse _view.Columns(e.ColumnIndex).ReadOnly OrElse _view.IsCurrentCellInEditMode Then Return
            Try
                _view.BeginEdit(action = CellClickAction.EditAndSelectText)
            Catch ex As InvalidOperationException
            End Try
        End Sub
        Private Sub OnEditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs)
            RemoveHandler e.Control.KeyPress, AddressOf OnEditKeyPress
            AddHandler e.Control.KeyPress, AddressOf OnEditKeyPress
        End Sub
        ''' <summary>An Integer column takes only digits and a minus sign.</summary>
        Private Sub OnEditKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            If _view.CurrentCell Is Nothing Then Return
            Dim column As UltraGridColumn = TryCast(_view.CurrentCell.OwningColumn.Tag, UltraGridColumn)
            If column Is Nothing OrElse column.Style <> ColumnStyle.Integer Then Return
            If Not (Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) OrElse e.KeyChar = "-"c) Then e.Handled = True
        End Sub
        ''' <summary>RowSelectorNumberStyle VisibleIndex or RowIndex: the row number in the row header.</summary>
        Private Sub OnRowPostPaint(ByVal sender As Object, ByVal e As DataGridViewRowPostPaintEventArgs)
            Dim style As RowSelectorNumberStyle = _layout.Bands(0).Override.RowSelectorNumberStyle
            If style = RowSelectorNumberStyle.Default Then style = _layout.Override.RowSelectorNumberStyle
            If style <> RowSelectorNumberStyle.VisibleIndex AndAlso style <> RowSelectorNumberStyle.RowIndex Then Return
            If Not _view.RowHeadersVisible Then Return
            Dim bounds As New Rectangle(e.RowBounds.Left, e.RowBounds.Top, _view.RowHeadersWidth, e.RowBounds.Height)
            TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString(), _view.RowHeadersDefaultCellStyle.Font, bounds,
                                  _view.RowHeadersDefaultCellStyle.ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Right)
        End Sub
    End Class

    ''' <summary>
    ''' A check-box cell over a field that may hold 1/0, "1"/"0", "True"/"False" or a Boolean: the
    ''' cell's value is a Boolean, and a ticked box writes back a value of the field's own kind.
    ''' </summary>
    Friend Class FlagCell
        Inherits DataGridViewCheckBoxCell
        Public Overrides Property ValueType As Type
            Get
                Return GetType(Boolean)
            End Get
            Set(ByVal value As Type)
            End Set
        End Property
        Protected Overrides Function GetValue(ByVal rowIndex As Integer) As Object
            Return IsTrue(MyBase.GetValue(rowIndex))
        End Function
        Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean
            Dim flag As Boolean = IsTrue(value)
            Dim column As UltraGridColumn = Nothing
            If OwningColumn IsNot Nothing Then column = TryCast(OwningColumn.Tag, UltraGridColumn)
            If column Is Nothing Then Return MyBase.SetValue(rowIndex, flag)
            Dim kind As Type = column.Field.PropertyType
            Dim stored As Object
            If kind Is GetType(Boolean) OrElse kind Is GetType(Object) Then
                stored = flag
            ElseIf kind Is GetType(String) Then
                Dim old As String = Convert.ToString(MyBase.GetValue(rowIndex)).Trim()
                If old.Equals("True", StringComparison.OrdinalIgnoreCase) OrElse old.Equals("False", StringComparison.OrdinalIgnoreCase) Then
                    stored = If(flag, "True", "False")
                Else
                    stored = If(flag, "1", "0")
                End If
            Else
                stored = Convert.ChangeType(If(flag, 1, 0), kind, CultureInfo.InvariantCulture)
            End If
            Return MyBase.SetValue(rowIndex, stored)
        End Function
        Friend Shared Function IsTrue(ByVal value As Object) As Boolean
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return False
            If TypeOf value Is Boolean Then Return CBool(value)
            If TypeOf value Is CheckState Then Return CType(value, CheckState) = CheckState.Checked
            If TypeOf value Is String Then
                Dim s As String = CStr(value).Trim()
                Dim n As Double
                If Double.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, n) Then Return n <> 0
                Return s.Equals("True", StringComparison.OrdinalIgnoreCase)
            End If
            Try
                Return Convert.ToDouble(value, CultureInfo.InvariantCulture) <> 0
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

End Namespace
