' Stand-in for the Infragistics WinForms controls (no registry serves them): the enums that
' ElviLor's files use. Only the values the library names exist, plus Default where a setting
' needs an "unset" value. Some values are set by number in GGL.vb (CType(3, ...), CType(5, ...),
' CType(37, ...)), so those numbers are defined here too.

Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum
    ''' <summary>Look of column and row-selector headers. Kept only; the DataGridView draws its own.</summary>
    Public Enum HeaderStyle
        [Default] = 0
        WindowsXPCommand = 1
        WindowsVista = 2
    End Enum
    ''' <summary>Background gradient of an appearance. Kept only.</summary>
    Public Enum GradientStyle
        [Default] = 0
        ''' <summary>GGL.UDisplayStyle sets this one by number for selected rows.</summary>
        Style37 = 37
    End Enum

End Namespace

Namespace Infragistics.Win.Misc

    Public Enum GroupBoxViewStyle
        [Default] = 0
        Office2003 = 1
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>What a click on a cell does. RowSelect and CellSelect make the cells read-only.</summary>
    Public Enum CellClickAction
        [Default] = 0
        Edit = 1
        EditAndSelectText = 2
        RowSelect = 3
        CellSelect = 4
    End Enum
    ''' <summary>Cell kind of a column: check box, whole number text box or button.</summary>
    Public Enum ColumnStyle
        [Default] = 0
        CheckBox = 1
        [Integer] = 2
        Button = 3
    End Enum
    Public Enum SummaryType
        Sum = 1
    End Enum
    Public Enum SummaryPosition
        UseSummaryPositionColumn = 1
    End Enum
    Public Enum SummaryDisplayAreas
        [Default] = 0
        BottomFixed = 1
    End Enum
    Public Enum Scrollbars
        [Default] = 0
        Both = 1
    End Enum
    ''' <summary>Numbers shown in the row selectors. GGL.UDisplayStyle sets 3 (RowIndex) by number.</summary>
    Public Enum RowSelectorNumberStyle
        [Default] = 0
        None = 1
        VisibleIndex = 2
        RowIndex = 3
    End Enum
    Public Enum RowSelectorHeaderStyle
        [Default] = 0
        ''' <summary>GGL.UDisplayStyle sets this one by number.</summary>
        Style5 = 5
    End Enum
    Public Enum RowLayoutSizing
        [Default] = 0
        Both = 1
    End Enum
    Public Enum FixedRowStyle
        [Default] = 0
        Top = 1
    End Enum
    Public Enum FilterUIType
        [Default] = 0
        FilterRow = 1
    End Enum
    Public Enum EmptyRowStyle
        [Default] = 0
        AlignWithDataRows = 1
    End Enum

End Namespace
