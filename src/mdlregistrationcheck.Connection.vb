' The licence database connections of the install checks. The maker's licence database can't be had,
' so both answer "not licensed": False, without connecting, and Glb_ConStr is left empty.
Partial Module mdlregistrationcheck
    ''' <summary>
    ''' Multi-user install: the licence database dbName on server (port from MySqlPort.ini in tdsPath).
    ''' </summary>
    Public Function openConnection(ByVal server As String, ByVal dbName As String, ByVal tdsPath As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Single-user install: the year folder's data file names the licence database on this machine.
    ''' </summary>
    Public Function openConnectionSingleuser(ByVal dbFilePath As String) As Boolean
        Return False
    End Function
End Module
