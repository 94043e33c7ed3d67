Namespace Infragistics.Win.UltraWinGrid
    Public Class UltraGrid
        Inherits Control
    End Class
End Namespace
