''' <summary>
''' Holds a connection string whose Con property reads and writes one private field.
''' </summary>
Public Class SQLCon

    Private _con As String
    Public Property Con() As String
        Get
            Return _con
        End Get
        Set(ByVal Value As String)
            _con = Value
        End Set
    End Property
End Class
''' <summary>
''' Structure counterpart of SQLCon whose backing field is public as well as exposed through con.
''' </summary>
Public Structure Con
    Public _con As String
    Public Property con() As String
        Get
            Return _con
        End Get
        Set(ByVal Value As String)
            _con = Value
        End Set
    End Property


End Structure
