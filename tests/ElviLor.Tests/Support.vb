Imports System.Reflection

''' <summary>
''' Reads and closes what MsgBox shows, so that no test waits on a modal box.
''' </summary>
Public Module MsgBoxes
    ''' <summary>
    ''' Runs the action and returns the text of every message box it showed, closing each one.
    ''' </summary>
    Public Function Capture(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Using timer As New Timer()
            timer.Interval = 50
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           If f.GetType().FullName.Contains("MessageBox") Then
                                               Dim field = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                               texts.Add(CStr(field.GetValue(f)))
                                               f.DialogResult = DialogResult.OK
                                               f.Close()
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            action()
            timer.Stop()
        End Using
        Return texts
    End Function
End Module

''' <summary>
''' Points GGL at the SQL Server stand-in that the test command started, and runs setup SQL.
''' </summary>
Public Module Db
    Public Sub Init()
        GGL.strCon = Environment.GetEnvironmentVariable("ELVILOR_SQL")
    End Sub

    ''' <summary>Runs setup or clean-up SQL; unlike GGL it throws on an error.</summary>
    Public Sub Exec(ByVal sql As String, ByVal ParamArray values() As Object)
        Init()
        Using conn As New SqlConnection(GGL.strCon)
            conn.Open()
            Using cmd As New SqlCommand(sql, conn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function Table(ByVal sql As String) As DataTable
        Init()
        Dim dt As New DataTable
        Using da As New SqlDataAdapter(sql, GGL.strCon)
            da.Fill(dt)
        End Using
        Return dt
    End Function
End Module
