' Stand-in for the Infragistics WinForms controls (no registry serves them): the layout objects
' of the UltraGrid stand-in (DisplayLayout, Override, bands, columns, summaries, appearances).
' Settings that change what the DataGridView shows call back into the grid; the others only
' keep their value.
Imports System.ComponentModel

Namespace Infragistics.Win

    ''' <summary>Colours of a grid part. BackColor and BorderColor show; the gradient is kept only.</summary>
    Public Class AppearanceSettings
        Inherits UltraWinGrid.GridPart
        Private _backColor As Color = Color.Empty
        Private _borderColor As Color = Color.Empty
        Friend Sub New(ByVal grid As UltraWinGrid.UltraGrid)
            MyBase.New(grid)
        End Sub
        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(ByVal value As Color)
                _backColor = value
                Changed()
            End Set
        End Property
        Public Property BorderColor As Color
            Get
                Return _borderColor
            End Get
            Set(ByVal value As Color)
                _borderColor = value
                Changed()
            End Set
        End Property
        Public Property BackGradientStyle As GradientStyle
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>Something that belongs to one grid and asks it to show a changed setting.</summary>
    Public MustInherit Class GridPart
        Friend ReadOnly Grid As UltraGrid
        Friend Sub New(ByVal grid As UltraGrid)
            Me.Grid = grid
        End Sub
        Friend Sub Changed()
            If Grid IsNot Nothing Then Grid.ApplyLayout()
        End Sub
    End Class

    ''' <summary>UltraGrid.DisplayLayout: one band, the grid-wide Override and a few kept settings.</summary>
    Public Class UltraGridLayout
        Inherits GridPart
        Private ReadOnly _bands As BandsCollection
        Private ReadOnly _override As UltraGridOverride
        Private ReadOnly _groupByBox As New GridGroupByBox
        Private ReadOnly _captionAppearance As AppearanceSettings
        Private ReadOnly _emptyRowSettings As New GridEmptyRowSettings
        Friend Sub New(ByVal grid As UltraGrid)
            MyBase.New(grid)
            _bands = New BandsCollection(grid)
            _override = New UltraGridOverride(grid)
            _captionAppearance = New AppearanceSettings(grid)
        End Sub
        Public ReadOnly Property Bands As BandsCollection
            Get
                Return _bands
            End Get
        End Property
        Public ReadOnly Property Override As UltraGridOverride
            Get
                Return _override
            End Get
        End Property
        Public ReadOnly Property GroupByBox As GridGroupByBox
            Get
                Return _groupByBox
            End Get
        End Property
        ''' <summary>The grid shows no caption bar, so this colour is kept only.</summary>
        Public ReadOnly Property CaptionAppearance As AppearanceSettings
            Get
                Return _captionAppearance
            End Get
        End Property
        Public ReadOnly Property EmptyRowSettings As GridEmptyRowSettings
            Get
                Return _emptyRowSettings
            End Get
        End Property
        ''' <summary>Kept only; the DataGridView shows both scroll bars when needed.</summary>
        Public Property Scrollbars As Scrollbars
    End Class

    ''' <summary>The group-by area is never shown; Hidden is kept only.</summary>
    Public Class GridGroupByBox
        Public Property Hidden As Boolean
    End Class

    Public Class GridEmptyRowSettings
        Public Property Style As EmptyRowStyle
    End Class

    ''' <summary>
    ''' Settings for the whole grid (DisplayLayout.Override) or one band (Band.Override). A band
    ''' setting other than Default wins over the grid-wide one.
    ''' </summary>
    Public Class UltraGridOverride
        Inherits GridPart
        Private _cellClickAction As CellClickAction = CellClickAction.Default
        Private _allowUpdate As DefaultableBoolean = DefaultableBoolean.Default
        Private _rowSelectors As DefaultableBoolean = DefaultableBoolean.Default
        Private _rowSelectorNumberStyle As RowSelectorNumberStyle = RowSelectorNumberStyle.Default
        Private _rowSelectorWidth As Integer
        Private ReadOnly _headerAppearance As AppearanceSettings
        Private ReadOnly _cellAppearance As AppearanceSettings
        Private ReadOnly _selectedRowAppearance As AppearanceSettings
        Friend Sub New(ByVal grid As UltraGrid)
            MyBase.New(grid)
            _headerAppearance = New AppearanceSettings(grid)
            _cellAppearance = New AppearanceSettings(grid)
            _selectedRowAppearance = New AppearanceSettings(grid)
        End Sub
        ''' <summary>RowSelect: whole rows select and cells are read-only. Edit, EditAndSelectText: cells edit on click.</summary>
        Public Property CellClickAction As CellClickAction
            Get
                Return _cellClickAction
            End Get
            Set(ByVal value As CellClickAction)
                _cellClickAction = value
                Changed()
            End Set
        End Property
        ''' <summary>False makes every cell read-only.</summary>
        Public Property AllowUpdate As DefaultableBoolean
            Get
                Return _allowUpdate
            End Get
            Set(ByVal value As DefaultableBoolean)
                _allowUpdate = value
                Changed()
            End Set
        End Property
        ''' <summary>False hides the row headers.</summary>
        Public Property RowSelectors As DefaultableBoolean
            Get
                Return _rowSelectors
            End Get
            Set(ByVal value As DefaultableBoolean)
                _rowSelectors = value
                Changed()
            End Set
        End Property
        ''' <summary>VisibleIndex and RowIndex write the row number (from 1) into the row header.</summary>
        Public Property RowSelectorNumberStyle As RowSelectorNumberStyle
            Get
                Return _rowSelectorNumberStyle
            End Get
            Set(ByVal value As RowSelectorNumberStyle)
                _rowSelectorNumberStyle = value
                Changed()
            End Set
        End Property
        Public Property RowSelectorWidth As Integer
            Get
                Return _rowSelectorWidth
            End Get
            Set(ByVal value As Integer)
                _rowSelectorWidth = value
                Changed()
            End Set
        End Property
        ''' <summary>BackColor colours the column headers.</summary>
        Public ReadOnly Property HeaderAppearance As AppearanceSettings
            Get
                Return _headerAppearance
            End Get
        End Property
        ''' <summary>BackColor colours the cells, BorderColor the grid lines.</summary>
        Public ReadOnly Property CellAppearance As AppearanceSettings
            Get
                Return _cellAppearance
            End Get
        End Property
        Public ReadOnly Property SelectedRowAppearance As AppearanceSettings
            Get
                Return _selectedRowAppearance
            End Get
        End Property
        ' Kept only: nothing in the DataGridView shows them.
        Public Property HeaderStyle As HeaderStyle
        Public Property RowSelectorStyle As HeaderStyle
        Public Property RowSelectorHeaderStyle As RowSelectorHeaderStyle
        Public Property FilterUIType As FilterUIType
        Public Property FixedRowStyle As FixedRowStyle
        Public Property SequenceSummaryRow As Integer
        Public Property AllowRowLayoutCellSizing As RowLayoutSizing
        Public Property SummaryFooterCaptionVisible As DefaultableBoolean
        Public Property SummaryDisplayArea As SummaryDisplayAreas
    End Class

    ''' <summary>The grid's bands. The stand-in shows flat data, so there is only band 0.</summary>
    Public Class BandsCollection
        Private ReadOnly _band0 As UltraGridBand
        Friend Sub New(ByVal grid As UltraGrid)
            _band0 = New UltraGridBand(grid)
        End Sub
        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridBand
            Get
                If index <> 0 Then Throw New ArgumentOutOfRangeException("index", index, "The grid has only band 0.")
                Return _band0
            End Get
        End Property
    End Class

    Public Class UltraGridBand
        Inherits GridPart
        Private ReadOnly _columns As New ColumnsCollection
        Private ReadOnly _override As UltraGridOverride
        Private ReadOnly _summaries As SummarySettingsCollection
        Friend Sub New(ByVal grid As UltraGrid)
            MyBase.New(grid)
            _override = New UltraGridOverride(grid)
            _summaries = New SummarySettingsCollection(grid)
        End Sub
        ''' <summary>One column per field of the bound list, made when DataSource is set.</summary>
        Public ReadOnly Property Columns As ColumnsCollection
            Get
                Return _columns
            End Get
        End Property
        Public ReadOnly Property Override As UltraGridOverride
            Get
                Return _override
            End Get
        End Property
        Public ReadOnly Property Summaries As SummarySettingsCollection
            Get
                Return _summaries
            End Get
        End Property
    End Class

    ''' <summary>Columns by index or by key; keys match ignoring case, an exact match first.</summary>
    Public Class ColumnsCollection
        Implements IEnumerable
        Friend ReadOnly List As New List(Of UltraGridColumn)
        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
            Get
                Return List(index)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal key As String) As UltraGridColumn
            Get
                For Each c As UltraGridColumn In List
                    If String.Equals(c.Key, key, StringComparison.Ordinal) Then Return c
                Next
                For Each c As UltraGridColumn In List
                    If String.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase) Then Return c
                Next
                Throw New ArgumentException("Key not found: '" & key & "'", "key")
            End Get
        End Property
        Public Function GetEnumerator() As ColumnEnumerator
            Return New ColumnEnumerator(List)
        End Function
        Private Function GetObjectEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class ColumnEnumerator
        Implements IEnumerator
        Private ReadOnly _list As List(Of UltraGridColumn)
        Private _index As Integer = -1
        Friend Sub New(ByVal list As List(Of UltraGridColumn))
            _list = list
        End Sub
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            _index += 1
            Return _index < _list.Count
        End Function
        Public ReadOnly Property Current As UltraGridColumn
            Get
                Return _list(_index)
            End Get
        End Property
        Private ReadOnly Property CurrentObject As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property
        Public Sub Reset() Implements IEnumerator.Reset
            _index = -1
        End Sub
    End Class

    ''' <summary>One field of the bound list, shown as one DataGridView column.</summary>
    Public Class UltraGridColumn
        Inherits GridPart
        Friend ReadOnly Key As String
        Friend ReadOnly Field As PropertyDescriptor
        Friend GridColumn As DataGridViewColumn
        Private _width As Integer = 100
        Private _hidden As Boolean
        Private _style As ColumnStyle = ColumnStyle.Default
        Private _cellClickAction As CellClickAction = CellClickAction.Default
        Private ReadOnly _cellAppearance As AppearanceSettings
        Private ReadOnly _header As GridColumnHeader
        Friend Sub New(ByVal grid As UltraGrid, ByVal field As PropertyDescriptor, ByVal caption As String)
            MyBase.New(grid)
            Me.Key = field.Name
            Me.Field = field
            _cellAppearance = New AppearanceSettings(grid)
            _header = New GridColumnHeader(Me, caption)
        End Sub
        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(ByVal value As Integer)
                _width = value
                Changed()
            End Set
        End Property
        Public Property Hidden As Boolean
            Get
                Return _hidden
            End Get
            Set(ByVal value As Boolean)
                _hidden = value
                Changed()
            End Set
        End Property
        ''' <summary>CheckBox, Integer and Button change the kind of cell the column shows.</summary>
        Public Property Style As ColumnStyle
            Get
                Return _style
            End Get
            Set(ByVal value As ColumnStyle)
                If value = _style Then Return
                _style = value
                If Grid IsNot Nothing Then Grid.ReplaceColumn(Me)
                Changed()
            End Set
        End Property
        ''' <summary>Default follows the band, then the grid-wide Override.</summary>
        Public Property CellClickAction As CellClickAction
            Get
                Return _cellClickAction
            End Get
            Set(ByVal value As CellClickAction)
                _cellClickAction = value
                Changed()
            End Set
        End Property
        Public ReadOnly Property CellAppearance As AppearanceSettings
            Get
                Return _cellAppearance
            End Get
        End Property
        Public ReadOnly Property Header As GridColumnHeader
            Get
                Return _header
            End Get
        End Property
        ''' <summary>True when the column shows check boxes: style CheckBox, or a Boolean field left at Default.</summary>
        Friend ReadOnly Property ShowsCheckBox As Boolean
            Get
                Return _style = ColumnStyle.CheckBox OrElse (_style = ColumnStyle.Default AndAlso Field.PropertyType Is GetType(Boolean))
            End Get
        End Property
    End Class

    ''' <summary>A column header; Caption starts as the DataColumn's Caption.</summary>
    Public Class GridColumnHeader
        Private ReadOnly _column As UltraGridColumn
        Private _caption As String
        Friend Sub New(ByVal column As UltraGridColumn, ByVal caption As String)
            _column = column
            _caption = caption
        End Sub
        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(ByVal value As String)
                _caption = value
                _column.Changed()
            End Set
        End Property
    End Class

    ''' <summary>A band's summaries; they show as a line of text under the grid.</summary>
    Public Class SummarySettingsCollection
        Inherits GridPart
        Friend ReadOnly List As New List(Of SummarySettings)
        Friend Sub New(ByVal grid As UltraGrid)
            MyBase.New(grid)
        End Sub
        Public Function Add(ByVal key As String, ByVal summaryType As SummaryType, ByVal sourceColumn As UltraGridColumn, ByVal summaryPosition As SummaryPosition) As SummarySettings
            Dim summary As New SummarySettings(Me, sourceColumn)
            List.Add(summary)
            If Grid IsNot Nothing Then Grid.RefreshSummaries()
            Return summary
        End Function
        Public Sub Clear()
            List.Clear()
            If Grid IsNot Nothing Then Grid.RefreshSummaries()
        End Sub
    End Class

    ''' <summary>One summary: the Sum of its source column over the rows in view order.</summary>
    Public Class SummarySettings
        Private ReadOnly _owner As SummarySettingsCollection
        Private ReadOnly _sourceColumn As UltraGridColumn
        Private _displayFormat As String = "{0}"
        Friend Sub New(ByVal owner As SummarySettingsCollection, ByVal sourceColumn As UltraGridColumn)
            _owner = owner
            _sourceColumn = sourceColumn
        End Sub
        Public ReadOnly Property SourceColumn As UltraGridColumn
            Get
                Return _sourceColumn
            End Get
        End Property
        ''' <summary>A composite format with {0} for the total, such as "{0:#,##0.00}".</summary>
        Public Property DisplayFormat As String
            Get
                Return _displayFormat
            End Get
            Set(ByVal value As String)
                _displayFormat = value
                If _owner.Grid IsNot Nothing Then _owner.Grid.RefreshSummaries()
            End Set
        End Property
        ''' <summary>Kept only.</summary>
        Public Property ToolTipText As String = ""
        ''' <summary>The total formatted with DisplayFormat.</summary>
        Friend Function Text(ByVal total As Decimal) As String
            Return String.Format(_displayFormat, total)
        End Function
    End Class

End Namespace
