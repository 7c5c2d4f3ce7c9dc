' Manages a folder's license value file, looks for an install folder, picks a hash type from
' whichever auth library file sits beside the application, and fetches the registration status.
' CompareAndResetFile reads the first line of the license file and, when it differs from the given
' value, rewrites the file through WriteValueFile. GetHashType and GetRegistrationStatus share no
' state with the file helpers; GetRegistrationStatus depends on AppStartup for logging and for the
' updater check.
Imports ExcelTestVB
Imports System.IO
Imports RegistrationCommn

Namespace Global.Activation
Partial Module LicenseValidator
    Public Function CompareAndResetFile(ByVal folderPath As String, ByVal fileValue As String) As Boolean
        Dim txtFileName As String
        Dim licFile As String
        On Error GoTo Err_Handler
        ' The primary file name is used when it exists in folderPath; otherwise the fallback name
        ' is read.
        If (New Scripting.FileSystemObject()).FileExists(folderPath & StringDecoder.ReadString(98635)) Then
            licFile = folderPath & StringDecoder.ReadString(98635)
        Else
            licFile = folderPath & StringDecoder.ReadString(98660)
        End If
        Dim reader As New System.IO.StreamReader(licFile)
        ' Only the first line is compared with fileValue, so any later lines never affect the
        ' result.
        txtFileName = reader.ReadLine()
        reader.Close()
        reader.Dispose()
        If txtFileName = fileValue Then
            Return False
        End If
        Dim strNull As New Scripting.FileSystemObject()
        ' The file that was read is deleted before writing, and WriteValueFile always writes the
        ' primary name, so a folder that held only the fallback file ends up with the primary one.
        File.Delete(licFile)
        WriteValueFile(folderPath, fileValue)
        Return False
' On Error sends any failure here, such as a missing or locked license file, and the function
' returns False.
Err_Handler:
        CompareAndResetFile = False
    End Function

    Public Function WriteValueFile(ByVal folderPath As String, ByVal fileValue As String) As Boolean
        Dim strStream As New Scripting.FileSystemObject()

        Try

            Dim strNewFile As String
            ' StreamWriter replaces any existing content, so the file ends up holding fileValue
            ' and a line break.
            strNewFile = folderPath & StringDecoder.ReadString(98635)
            Dim objWriter As New System.IO.StreamWriter(strNewFile)
            objWriter.WriteLine(fileValue)
            objWriter.Close()
            objWriter.Dispose()
            Return True
        Catch e As Exception
            Return False
        End Try

    End Function

    Public Function BrowseForInstallFolder() As Boolean
        Dim strFileName As String
        Dim fs As Scripting.FileSystemObject
        fs = New Scripting.FileSystemObject()

        Dim FSO As New OpenFileDialog
        FSO.Title = "Select the Download-Link Folder"
        FSO.Filter = "All File|*.*"

        If FSO.FileName <> "" Then

            ' The folder path is built by cutting the decoded text plus the trimmed title from the
            ' end of the chosen file name, then adding another decoded suffix.
            strFileName = Left(FSO.FileName, Len(FSO.FileName) - Len(StringDecoder.ReadString(356) & Trim(FSO.Title)))
            strFileName = strFileName & StringDecoder.ReadString(90307)
            FSO.Title = ""
            If (fs.FolderExists(strFileName)) Then
                ProcessFileBatch(strFileName, 1)
            ElseIf CInt(MsgBox(StringDecoder.ReadString(98487), MsgBoxStyle.YesNo + MsgBoxStyle.Information)) = vbYes Then
                BrowseForInstallFolder()
            End If
        End If

    End Function

    Public Function GetHashType() As String

        Try
            Dim bhash As String
            ' The file that is present decides which BasicAuth class supplies the hash type, and
            ' the ExtExpress file is checked first.
            If System.IO.File.Exists(Application.StartupPath & StringDecoder.ReadString(98799)) Then
                Try
                    bhash = New ExtExpress.BasicAuth(New String() {StringDecoder.ReadString(98826)}).getHashType()
                Catch ex As Exception

                End Try
            ElseIf System.IO.File.Exists(Application.StartupPath & StringDecoder.ReadString(98887)) Then
                Try
                    bhash = New Express.BasicAuth(New String() {StringDecoder.ReadString(98826)}).getHashType()
                Catch ex As Exception

                End Try
            Else
                bhash = ""
            End If
            ' An empty result triggers one more attempt using the same file checks. If a
            ' constructor threw, bhash is still Nothing, Trim raises, and the outer Catch makes
            ' the function return Nothing.
            If bhash.Trim.Length = 0 Then
                If System.IO.File.Exists(Application.StartupPath & StringDecoder.ReadString(98799)) Then
                    Try
                        bhash = New ExtExpress.BasicAuth(New String() {StringDecoder.ReadString(98826)}).getHashType()
                    Catch ex As Exception

                    End Try
                ElseIf System.IO.File.Exists(Application.StartupPath & StringDecoder.ReadString(98887)) Then
                    Try
                        bhash = New Express.BasicAuth(New String() {StringDecoder.ReadString(98826)}).getHashType()
                    Catch ex As Exception

                    End Try
                End If
            End If
            Return bhash
        Catch ex As Exception

        End Try
    End Function

    Public Sub GetRegistrationStatus(ByRef JCDSwdays As Double, ByVal RegNo As String, ByVal skNo As String)
        ' The value stays -1 when the updater check fails, so callers receive -1 in JCDSwdays.
        Dim LActive As Double = -1
        Dim expLeft As Integer = -1
        ' These ServicePointManager settings apply to the whole process, not only to this request.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
        System.Net.ServicePointManager.Expect100Continue = False
        Dim regObj As RegistrationCommn.RegistrationClass = Nothing
        regObj = New RegistrationCommn.RegistrationClass(RegNo, skNo)
        AppStartup.WriteLog("REGNO =" & RegNo & "  Soft Auth:" & skNo, StringDecoder.ReadString(87977), StringDecoder.ReadString(87992))
        If AppStartup.EnsureUpdaterDownloaded() Then
            System.Net.ServicePointManager.Expect100Continue = False
            regObj.GetSWActiveDetails(LActive, expLeft)
            AppStartup.WriteLog("Expiry Days : " & LActive & "  Expire Left :" & expLeft, StringDecoder.ReadString(87977), StringDecoder.ReadString(87992))
        Else
            AppStartup.WriteLog(StringDecoder.ReadString(87932), StringDecoder.ReadString(87977), StringDecoder.ReadString(87992))
        End If
        ' Only LActive goes back to the caller; expLeft is only logged.
        JCDSwdays = LActive
    End Sub

End Module
End Namespace
