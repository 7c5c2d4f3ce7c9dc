' Three routines check a three-line license file against codes derived from the file's own first
' line. Each routine picks a base folder, creates that folder if it is missing, and opens a
' license file whose name differs per routine. The three fields of the first line become check
' codes through an encoder, and the numeric range of the first field picks that encoder's
' parameters. Each check code is combined with the second-line field in the same position, and the
' result must equal the matching third-line field. A full match returns True and sets IsExpired
' and IsBusy; a mismatch returns False and clears both flags.
Imports ExcelTestVB
Imports RegistrationCommn.Registration_Commn
Imports System.IO.File
Imports Scripting
Imports MySql.Data.MySqlClient
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraEditors
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.API.Native

Imports DevExpress.XtraSpreadsheet.Commands.Internal
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports System.Reflection
Imports System.Object
Imports System.IO.StreamWriter
Imports System.IO
Imports System.Math

Namespace Global.Activation
Partial Module LicenseValidator

#Region "Data Base Type"
    Private Function VerifyLicenseFile2(ByVal appPath As String) As Boolean
        On Error GoTo ErrorHandler
        Dim fso As New FileSystemObject
        Dim licensePath As String
        Dim checkCode1 As String
        Dim checkCode2 As String
        Dim checkCode3 As String
        ' A companion file is looked for next to appPath, with a decoded substring removed from
        ' appPath first. If it exists, the folder comes from ReadXmlTagFromFile; otherwise it is
        ' derived from the Windows folder.
        If fso.FileExists(Strings.Replace(appPath, StringDecoder.ReadString(19507), "", 1, -1, CompareMethod.Binary) + StringDecoder.ReadString(77162)) = True Then
            licensePath = ReadXmlTagFromFile(appPath) + StringDecoder.ReadString(77215)
        Else
            ' Left(..., 2) keeps only the drive part of the Windows folder, so a Windows folder on
            ' drive C gives "C:" plus the decoded suffix.
            licensePath = Left(fso.GetSpecialFolder(SpecialFolderConst.WindowsFolder), 2) + StringDecoder.ReadString(77860)
        End If
        If fso.FolderExists(licensePath) = False Then fso.CreateFolder(licensePath)
        licensePath = licensePath + StringDecoder.ReadString(78358)
        Dim reader As StreamReader
        If fso.FileExists(licensePath) = True Then
            reader = New StreamReader(licensePath)
        Else
            ' When the license file is absent the function returns its default False, and
            ' IsExpired and IsBusy keep their previous values.
            Exit Function
        End If
        Dim licenseLine As String = reader.ReadLine()
        ' IsExpired is set before the empty-line test, so an empty or missing first line returns
        ' False with IsExpired already True.
        IsExpired = True
        If Len(licenseLine) <= 0 Then Exit Function
        ' parts is an Object, so indexing is late-bound. A line with fewer than three fields
        ' raises an error, and the handler then yields False.
        Dim parts As Object = Split(licenseLine, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
        ' Val reads the leading number of the first field. For example, "812000" lies in [811700,
        ' 830000) and produces check codes. A value such as 811000 leaves the check codes
        ' unassigned, yet the remaining lines are still read and compared.
        If Val(parts(0)) >= 811700 And Val(parts(0)) < 830000 Then
            ' Each field gets its own pair of numeric parameters, so swapping fields between
            ' positions produces different codes.
            checkCode1 = BuildCheckCode(parts(0), 6, 7382)
            checkCode2 = BuildCheckCode(parts(1), 9, 198)
            checkCode3 = BuildCheckCode(parts(2), 8, 47)
        Else
            VerifyLicenseFile2 = False
        End If
        licenseLine = reader.ReadLine()
        parts = Split(licenseLine, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
        Dim keyPart1 As String = parts(0)
        Dim keyPart2 As String = parts(1)
        Dim keyPart3 As String = parts(2)
        ' Position matters: each second-line field is combined only with the check code taken from
        ' the same position on the first line.
        Dim expected1 As String = BuildKeyCode(keyPart1, checkCode1)
        Dim expected2 As String = BuildKeyCode(keyPart2, checkCode2)
        Dim expected3 As String = BuildKeyCode(keyPart3, checkCode3)
        licenseLine = reader.ReadLine()
        parts = Split(licenseLine, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
        ' The comparison trims and upper-cases both sides, so case and surrounding spaces in the
        ' file do not matter. All three positions must match, and And evaluates every operand.
        If UCase(Trim(expected1)) = UCase(Trim(parts(0))) And UCase(Trim(expected2)) = UCase(Trim(parts(1))) And UCase(Trim(expected3)) = UCase(Trim(parts(2))) Then
            VerifyLicenseFile2 = True
            IsExpired = True
            IsBusy = True
            Exit Function
        Else
            VerifyLicenseFile2 = False
            IsExpired = False
            IsBusy = False
        End If
        Exit Function
ErrorHandler:
    End Function
    ''' <summary>
    ''' Follows the same flow as VerifyLicenseFile2 but reads a different file name and uses
    ''' EncodeRollingSix and BuildSixPartKey in place of BuildCheckCode and BuildKeyCode.
    ''' </summary>
    Private Function VerifyLicenseFileLegacy(ByVal appPath As String) As Boolean
        On Error GoTo ErrorHandler
        Dim fso As New FileSystemObject
        Dim licensePath As String
        Dim checkCode1 As String
        Dim checkCode2 As String
        Dim checkCode3 As String
        If fso.FileExists(Strings.Replace(appPath, StringDecoder.ReadString(19507), "", 1, -1, CompareMethod.Binary) + StringDecoder.ReadString(77162)) = True Then
            licensePath = ReadXmlTagFromFile(appPath) + StringDecoder.ReadString(77215)
        Else
            licensePath = Left(fso.GetSpecialFolder(SpecialFolderConst.WindowsFolder), 2) + StringDecoder.ReadString(77860)
        End If
        If fso.FolderExists(licensePath) = False Then fso.CreateFolder(licensePath)
        licensePath = licensePath + StringDecoder.ReadString(77998)
        Dim reader As StreamReader
        If fso.FileExists(licensePath) = True Then
            reader = New StreamReader(licensePath)
        Else
            Exit Function
        End If
        Dim licenseLine As String = reader.ReadLine()
        IsExpired = True
        If Len(licenseLine) <= 0 Then Exit Function
        Dim parts As Object = Split(licenseLine, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
        ' This range ends exactly where VerifyLicenseFile2's range begins. A first field of 811699
        ' is handled here, while 811700 belongs to VerifyLicenseFile2.
        If Val(parts(0)) >= 810300 And Val(parts(0)) < 811700 Then
            checkCode1 = EncodeRollingSix(parts(0), 7, 8563)
            checkCode2 = EncodeRollingSix(parts(1), 4, 951)
            checkCode3 = EncodeRollingSix(parts(2), 6, 98)
        Else
            VerifyLicenseFileLegacy = False
        End If
        licenseLine = reader.ReadLine()
        parts = Split(licenseLine, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
        Dim keyPart1 As String = parts(0)
        Dim keyPart2 As String = parts(1)
        Dim keyPart3 As String = parts(2)
        ' BuildSixPartKey must be given the check code from the same position, matching the
        ' pairing used in VerifyLicenseFile2.
        Dim expected1 As String = BuildSixPartKey(keyPart1, checkCode1)
        Dim expected2 As String = BuildSixPartKey(keyPart2, checkCode2)
        Dim expected3 As String = BuildSixPartKey(keyPart3, checkCode3)
        licenseLine = reader.ReadLine()
        parts = Split(licenseLine, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
        If UCase(Trim(expected1)) = UCase(Trim(parts(0))) And UCase(Trim(expected2)) = UCase(Trim(parts(1))) And UCase(Trim(expected3)) = UCase(Trim(parts(2))) Then
            VerifyLicenseFileLegacy = True
            IsExpired = True
            IsBusy = True
            Exit Function
        Else
            VerifyLicenseFileLegacy = False
            IsExpired = False
            IsBusy = False
        End If
        Exit Function
ErrorHandler:
    End Function
    ''' <summary>
    ''' A third variant with its own file name that recognises three separate ranges of the first
    ''' field, each with its own parameter triple for EncodeRollingSix.
    ''' </summary>
    Private Function VerifyLicenseFileExtended(ByVal appPath As String) As Boolean
        On Error GoTo ErrorHandler
        Dim fso As New FileSystemObject
        Dim licensePath As String
        Dim checkCode1 As String
        Dim checkCode2 As String
        Dim checkCode3 As String
        If fso.FileExists(Strings.Replace(appPath, StringDecoder.ReadString(19507), "", 1, -1, CompareMethod.Binary) + StringDecoder.ReadString(77162)) = True Then
            licensePath = ReadXmlTagFromFile(appPath) + StringDecoder.ReadString(77215)
        Else
            licensePath = Left(fso.GetSpecialFolder(SpecialFolderConst.WindowsFolder), 2) + StringDecoder.ReadString(77860)
        End If
        If fso.FolderExists(licensePath) = False Then fso.CreateFolder(licensePath)
        licensePath = licensePath + StringDecoder.ReadString(78043)
        Dim reader As StreamReader
        If fso.FileExists(licensePath) = True Then
            reader = New StreamReader(licensePath)
        Else
            Exit Function
        End If
        Dim licenseLine As String = reader.ReadLine()
        IsExpired = True
        If Len(licenseLine) <= 0 Then Exit Function
        Dim parts As Object = Split(licenseLine, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
        ' The ranges are tested in order and the first match wins. For example, 840000 misses the
        ' first range and takes the second, with parameters 5 and 4982 for the first field. Values
        ' in the gaps, such as 830500 or 855500, match no branch and leave the check codes
        ' unassigned.
        If Val(parts(0)) >= 809500 And Val(parts(0)) < 830000 Then
            checkCode1 = EncodeRollingSix(parts(0), 9, 7491)
            checkCode2 = EncodeRollingSix(parts(1), 3, 637)
            checkCode3 = EncodeRollingSix(parts(2), 5, 76)
        ElseIf Val(parts(0)) >= 831150 And Val(parts(0)) < 855000 Then
            checkCode1 = EncodeRollingSix(parts(0), 5, 4982)
            checkCode2 = EncodeRollingSix(parts(1), 8, 499)
            checkCode3 = EncodeRollingSix(parts(2), 7, 79)
        ElseIf Val(parts(0)) >= 856200 And Val(parts(0)) < 875000 Then
            checkCode1 = EncodeRollingSix(parts(0), 6, 6758)
            checkCode2 = EncodeRollingSix(parts(1), 5, 855)
            checkCode3 = EncodeRollingSix(parts(2), 9, 46)
        End If
        licenseLine = reader.ReadLine()
        parts = Split(licenseLine, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
        Dim keyPart1 As String = parts(0)
        Dim keyPart2 As String = parts(1)
        Dim keyPart3 As String = parts(2)
        ' The expected values depend on whichever range branch set the check codes above, so one
        ' key line only verifies under the parameters of its own range.
        Dim expected1 As String = BuildSixPartKey(keyPart1, checkCode1)
        Dim expected2 As String = BuildSixPartKey(keyPart2, checkCode2)
        Dim expected3 As String = BuildSixPartKey(keyPart3, checkCode3)
        licenseLine = reader.ReadLine()
        parts = Split(licenseLine, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
        ' A successful match here sets the same flags as in the other two routines, so callers
        ' cannot tell which routine accepted the file from IsExpired and IsBusy alone.
        If UCase(Trim(expected1)) = UCase(Trim(parts(0))) And UCase(Trim(expected2)) = UCase(Trim(parts(1))) And UCase(Trim(expected3)) = UCase(Trim(parts(2))) Then
            VerifyLicenseFileExtended = True
            IsExpired = True
            IsBusy = True
            Exit Function
        Else
            VerifyLicenseFileExtended = False
            IsExpired = False
            IsBusy = False
        End If
        Exit Function
' Every runtime error lands here and falls straight through to End Function. The result is
' whatever was assigned before the error, which is False in every path except a completed match.
ErrorHandler:
    End Function

#End Region

End Module
End Namespace
