''' <summary>
''' Weekday header tile; the month grid lays seven side by side.
''' </summary>
Public Class DateWeek

End Class
