' Looks up a name for a key and reads the first or second line of a text file inside a given
' folder. Every literal comes from StringDecoder.ReadString by numeric ID, so the keys, file names
' and log texts are fixed by those IDs. ResolveKey is a pure lookup. ReadFirstLine logs each step
' through AppStartup.WriteLog and falls back to an empty string on any error. ReadSelectedLine
' returns one of two trimmed lines and silently ignores failures.
Imports ExcelTestVB
Imports AxWMPLib
Imports System.IO
Imports RegistrationCommn.PublicClass
Imports System.Web
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports Webtel.XmlActivity.PostActivity
Imports System.Net.Mail
Imports Microsoft.Office.Interop
Imports Scripting

Namespace Global.Activation
Partial Module LicenseValidator

    ''' <summary>
    ''' Select Case tests the key against each decoded string in turn, and the first match sets the
    ''' result. Several keys share a result: both 38264 and 38724 yield 21330, and both 38280 and
    ''' 38754 yield 45674. An unmatched key leaves compName unassigned, so Nothing is returned.
    ''' </summary>
    Public Function ResolveKey(ByVal key As String) As String

        ' An error while decoding jumps to out and returns whatever compName holds at that point,
        ' usually Nothing.
        On Error GoTo out

        Dim ctrl, compName As String
        ctrl = key
        Select Case ctrl
            Case StringDecoder.ReadString(38264)
                compName = StringDecoder.ReadString(21330)
            Case StringDecoder.ReadString(38280)
                compName = StringDecoder.ReadString(45674)
            Case StringDecoder.ReadString(38318)
                compName = StringDecoder.ReadString(45712)
            Case StringDecoder.ReadString(38358)
                compName = StringDecoder.ReadString(45738)
            Case StringDecoder.ReadString(38410)
                compName = StringDecoder.ReadString(45786)
            Case StringDecoder.ReadString(38432)
                compName = StringDecoder.ReadString(45824)
            Case StringDecoder.ReadString(38492)
                compName = StringDecoder.ReadString(45864)
            Case StringDecoder.ReadString(38586)
                compName = StringDecoder.ReadString(45986)
            Case StringDecoder.ReadString(38606)
                compName = StringDecoder.ReadString(46100)
            Case StringDecoder.ReadString(38676)
                compName = StringDecoder.ReadString(46152)
            Case StringDecoder.ReadString(38724)
                compName = StringDecoder.ReadString(21330)
            Case StringDecoder.ReadString(38754)
                compName = StringDecoder.ReadString(45674)
            Case StringDecoder.ReadString(38794)
                compName = StringDecoder.ReadString(45712)
            Case StringDecoder.ReadString(38854)
                compName = StringDecoder.ReadString(45738)
            Case StringDecoder.ReadString(38880)
                compName = StringDecoder.ReadString(45786)
            Case StringDecoder.ReadString(38912)
                compName = StringDecoder.ReadString(45824)
            Case StringDecoder.ReadString(38932)
                compName = StringDecoder.ReadString(45864)
            Case StringDecoder.ReadString(38946)
                compName = StringDecoder.ReadString(45986)
        End Select
out:
        Return compName
    End Function

    Public Function ReadFirstLine(ByVal folderPath As String) As String
        On Error GoTo out
        Dim CallerID As String = ""

        Dim fScripting As FileSystemObject
        fScripting = New FileSystemObject

        AppStartup.WriteLog(StringDecoder.ReadString(103908) & folderPath, StringDecoder.ReadString(103927), StringDecoder.ReadString(89023))

        Dim frAnchi As String
        ' The path is plain concatenation, so any separator must already be at the end of
        ' folderPath or the start of the decoded suffix.
        frAnchi = folderPath & StringDecoder.ReadString(93871)

        Dim CallerFilePath As String
        CallerFilePath = ""

        ' This check only writes a log entry; the FileSystemObject check below decides whether the
        ' file is read.
        If System.IO.File.Exists(frAnchi) Then
            AppStartup.WriteLog(StringDecoder.ReadString(103962) & frAnchi, StringDecoder.ReadString(103927), StringDecoder.ReadString(89023))
        End If

        If fScripting.FileExists(frAnchi) Then

            AppStartup.WriteLog(StringDecoder.ReadString(104011) & frAnchi, StringDecoder.ReadString(103927), StringDecoder.ReadString(89023))

            AppStartup.WriteLog(StringDecoder.ReadString(104038), StringDecoder.ReadString(104055), StringDecoder.ReadString(89023))

            Dim rReader As New System.IO.StreamReader(frAnchi)

            ' Only the first line is read. On an empty file ReadLine gives Nothing, and that value
            ' is logged and returned.
            CallerID = rReader.ReadLine

            AppStartup.WriteLog(StringDecoder.ReadString(104130), StringDecoder.ReadString(104147) & CallerFilePath, StringDecoder.ReadString(89023))


            AppStartup.WriteLog(StringDecoder.ReadString(104218), StringDecoder.ReadString(104239) & frAnchi, StringDecoder.ReadString(89023))

            rReader.Close()
            rReader.Dispose()
        End If

        AppStartup.WriteLog(StringDecoder.ReadString(104302) & CallerID, StringDecoder.ReadString(103927), StringDecoder.ReadString(89023))
        ' If the file does not exist, CallerID keeps its initial empty string, so the caller gets
        ' "" for both a missing file and an error.
        ReadFirstLine = CallerID
        AppStartup.WriteLog(StringDecoder.ReadString(104329), StringDecoder.ReadString(104147) & CallerID, StringDecoder.ReadString(89023))

        Exit Function
out:
        ReadFirstLine = ""
    End Function
    ''' <summary>
    ''' Reads the first two lines of a file in the folder. A lineName matching ID 77138 returns the
    ''' second line, and one matching ID 104389 returns the first. Any other name, or an exception
    ''' caught below, leaves the result as Nothing.
    ''' </summary>
    Public Function ReadSelectedLine(ByVal lineName As String, ByVal folderPath As String) As String


        Dim google, secondLine As String

        Dim fScripting As FileSystemObject
        fScripting = New FileSystemObject


        Try

            Dim FullDir As String = folderPath & StringDecoder.ReadString(104346)

            If fScripting.FileExists(FullDir) Then


                Dim rreader As New System.IO.StreamReader(FullDir)

                ' In a one-line file the second ReadLine gives Nothing. Trim turns Nothing into
                ' "", so a missing line or a missing file yields an empty string, not Nothing.
                google = rreader.ReadLine
                secondLine = rreader.ReadLine
                rreader.Close()
                rreader.Dispose()

            End If

            If lineName = StringDecoder.ReadString(77138) Then
                ReadSelectedLine = Trim(secondLine)
            ElseIf lineName = StringDecoder.ReadString(104389) Then
                ReadSelectedLine = Trim(google)
            End If

        Catch ex As Exception

        End Try

    End Function


End Module
End Namespace
