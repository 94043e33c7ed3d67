' Stand-in for the Infragistics WinForms controls (no registry serves them): the enums that
' ElviLor's files use. Only the values the library names exist, plus Default where the stand-in
' reads a setting's unset value (a band or column left at Default follows the grid or band, an
' unset group box has a plain border). Some values are set by number in GGL.vb (CType(3, ...),
' CType(5, ...), CType(37, ...)), so those numbers are defined here too.

Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum
    ''' <summary>Look of column and row-selector headers. Kept only; the DataGridView draws its own.</summary>
    Public Enum HeaderStyle
        WindowsXPCommand = 1
        WindowsVista = 2
    End Enum
    ''' <summary>Background gradient of an appearance. Kept only.</summary>
    Public Enum GradientStyle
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
        BottomFixed = 1
    End Enum
    Public Enum Scrollbars
        Both = 1
    End Enum
    ''' <summary>Numbers shown in the row selectors. GGL.UDisplayStyle sets 3 (RowIndex) by number.</summary>
    Public Enum RowSelectorNumberStyle
        [Default] = 0
        VisibleIndex = 2
        RowIndex = 3
    End Enum
    Public Enum RowSelectorHeaderStyle
        ''' <summary>GGL.UDisplayStyle sets this one by number.</summary>
        Style5 = 5
    End Enum
    Public Enum RowLayoutSizing
        Both = 1
    End Enum
    Public Enum FixedRowStyle
        Top = 1
    End Enum
    Public Enum FilterUIType
        FilterRow = 1
    End Enum
    Public Enum EmptyRowStyle
        AlignWithDataRows = 1
    End Enum

End Namespace
