Imports MySql.Data.MySqlClient

Partial Module mdlregistrationcheck
    ''' <summary>
    ''' Multi-user install: points Glb_ConStr at database dbName on server (port from
    ''' MySqlPort.ini in tdsPath when set) and opens it once. True only when the server answers.
    ''' The files hold no database account, so none is given.
    ''' </summary>
    Public Function openConnection(ByVal server As String, ByVal dbName As String, ByVal tdsPath As String) As Boolean
        Dim port As String = Getportno(tdsPath)
        Glb_ConStr = "server=" & server & ";database=" & dbName & If(Val(port) > 0, ";port=" & Val(port), "")
        Return TryOpen(Glb_ConStr)
    End Function

    ''' <summary>
    ''' Single-user install: the year folder's data file names the database on this machine.
    ''' Sets Glb_ConStr and opens it once; an empty path or no answer gives False.
    ''' </summary>
    Public Function openConnectionSingleuser(ByVal dbFilePath As String) As Boolean
        If String.IsNullOrEmpty(dbFilePath) Then Return False
        Glb_ConStr = "server=localhost;database=" & System.IO.Path.GetFileNameWithoutExtension(dbFilePath)
        Return TryOpen(Glb_ConStr)
    End Function

    Private Function TryOpen(ByVal conStr As String) As Boolean
        Try
            Using con As New MySqlConnection(conStr)
                con.Open()
                Return con.State = ConnectionState.Open
            End Using
        Catch ex As Exception
            CreateLog(ex, "mdlregistrationcheck", "TryOpen")
            Return False
        End Try
    End Function
End Module
