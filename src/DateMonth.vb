''' <summary>
''' Day tile of GetMonthDay's month grid; GetMonthDay sets the day number and the lunar date text.
''' </summary>
Public Class DateMonth

End Class
