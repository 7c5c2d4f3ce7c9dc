Imports ExcelTestVB
Imports Microsoft.Office.Interop
Imports System.Math
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports System.Drawing.Color
Imports WatiN.Core
Imports System.Web
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports System.Data.OleDb

Namespace Global.Activation
Partial Module LicenseValidator
    ''' <summary>
    ''' Validates three kinds of activation file by reading a three-line pipe-delimited record and
    ''' checking that the third line matches keys built from the first two lines. Each function
    ''' first picks a base folder. It uses ReadXmlTagFromFile when the Public probe path exists, and
    ''' otherwise Program Files\pwma on the Windows drive. It creates that folder if it is absent,
    ''' then looks for its file under Temp Files, with a fallback location. A second reader skips
    ''' three lines and sets the shared DecodeShift from the fourth line before the record is
    ''' parsed, because DecodeShift feeds the third encoded field. A match returns True and sets the
    ''' shared IsExpired, while any runtime error jumps to the handler and returns False.
    ''' </summary>
    Private Function CheckLicenseFile2(ByVal appPath As String) As Boolean
        On Error GoTo e
        Dim fso As Scripting.FileSystemObject
        fso = New Scripting.FileSystemObject
        Dim sr As StreamReader
        Dim NewOk As String
        Dim MacOk As String
        Dim dk As String
        If fso.FileExists(Replace(appPath, "\Users\", "") & "\Users\Public") = True Then
            dk = ReadXmlTagFromFile(appPath) & "\PWMA"
        Else
            ' Left(..., 2) keeps only the drive letter and colon of the Windows folder, so
            ' "C:\Windows" gives "C:" and the base becomes "C:\Program Files\pwma".
            dk = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\pwma"
        End If

        ' The base folder is created on every call that gets this far, whether or not the file is
        ' found afterwards.
        If fso.FolderExists(dk) = False Then
            fso.CreateFolder(dk)
        End If
        dk = dk & "\Temp Files\SysV.dtf"
        ' If the file is missing under the base folder, the search falls back to System32 on the
        ' Windows drive, and if neither exists the function returns False.
        If fso.FileExists(dk) = False Then
            dk = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Windows\System32\SysV.dtf"
        End If
        If fso.FileExists(dk) = True Then
            ' Two independent readers open the same file, so tsr can read ahead to line four for
            ' DecodeShift while sr still starts at line one.
            sr = New StreamReader(dk)
            Dim tsr As StreamReader = New StreamReader(dk)
            tsr.ReadLine()
            tsr.ReadLine()
            tsr.ReadLine()
            ' Val returns 0 for non-numeric text instead of raising an error, so a malformed
            ' fourth line yields a shift of 0.
            DecodeShift = Val(tsr.ReadLine())
            tsr.Close()
            tsr.Dispose()
        Else
            Return False
        End If
        Dim lineText As String
        lineText = sr.ReadLine()
        ' A missing or empty first line has length 0, so the block is skipped and the function
        ' keeps its default result of False.
        If Len(lineText) > 0 Then
            Dim parts
            parts = Split(lineText, "|", -1, CompareMethod.Text)
            Dim badge1, badge2, cmac1, email, cmac2, cmac3 As String
            ' Each line-one field is encoded with its own parameters, and only the third field
            ' depends on the file's DecodeShift.
            badge1 = EncodeRollingSix(parts(0), 5, 6345)
            badge2 = EncodeRollingSix(parts(1), 8, 150)
            cmac2 = EncodeRollingSix(parts(2), DecodeShift, 23)
            ' Line two supplies the partners for the encoded fields: email goes with badge1, cmac1
            ' with badge2, and cmac3 with cmac2.
            lineText = sr.ReadLine()
            parts = Split(lineText, "|", -1, CompareMethod.Text)
            email = parts(0)
            cmac1 = parts(1)
            cmac3 = parts(2)
            Dim ff As String
            ff = BuildSixPartKey(email, badge1)
            NewOk = BuildSixPartKey(cmac1, badge2)
            MacOk = BuildSixPartKey(cmac3, cmac2)
            lineText = sr.ReadLine()
            parts = Split(lineText, "|", -1, CompareMethod.Text)
            ' All three built keys must equal the line-three fields after Trim and UCase, so case
            ' and surrounding spaces in the file do not matter. And evaluates every comparison
            ' rather than stopping early.
            If UCase(Trim(ff)) = UCase(Trim(parts(0))) And UCase(Trim(NewOk)) = UCase(Trim(parts(1))) And UCase(Trim(MacOk)) = UCase(Trim(parts(2))) Then
                CheckLicenseFile2 = True
                IsExpired = True
            Else
                CheckLicenseFile2 = False
            End If
        End If
        sr.Close()
        fso = Nothing
        Exit Function
' Any runtime error, such as a line with fewer than three fields causing an index error, lands
' here and yields False.
e:
        Return False
    End Function

    ''' <summary>
    ''' Runs the same steps as CheckLicenseFile2 but reads SysVA.dtf and uses different encoding
    ''' parameters for the three line-one fields.
    ''' </summary>
    Private Function CheckTrialFile(ByVal appPath As String) As Boolean
        On Error GoTo e
        Dim fso As Scripting.FileSystemObject
        fso = New Scripting.FileSystemObject
        Dim sr As StreamReader
        Dim NewOk As String
        Dim MacOk As String
        Dim dk As String
        If fso.FileExists(Replace(appPath, "\Users\", "") & "\Users\Public") = True Then
            dk = ReadXmlTagFromFile(appPath) & "\PWMA"
        Else
            dk = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\pwma"
        End If

        If fso.FolderExists(dk) = False Then
            fso.CreateFolder(dk)
        End If
        dk = dk & "\Temp Files\SysVA.dtf"
        If fso.FileExists(dk) = False Then
            dk = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Windows\System32\SysVA.dtf"
        End If
        If fso.FileExists(dk) = True Then
            sr = New StreamReader(dk)
            Dim tsr As StreamReader = New StreamReader(dk)
            tsr.ReadLine()
            tsr.ReadLine()
            tsr.ReadLine()
            DecodeShift = Val(tsr.ReadLine())
            tsr.Close()
            tsr.Dispose()
        Else
            Return False
        End If
        Dim lineText As String
        lineText = sr.ReadLine()
        If Len(lineText) > 0 Then
            Dim parts
            parts = Split(lineText, "|", -1, CompareMethod.Text)
            Dim badge1, badge2, cmac1, email, cmac2, cmac3 As String
            ' These parameter values differ from those in CheckLicenseFile2, so a record that
            ' validates for one file kind will generally not validate for the other.
            badge1 = EncodeRollingSix(parts(0), 5, 6399)
            badge2 = EncodeRollingSix(parts(1), 8, 950)
            cmac2 = EncodeRollingSix(parts(2), DecodeShift, 28)
            lineText = sr.ReadLine()
            parts = Split(lineText, "|", -1, CompareMethod.Text)
            email = parts(0)
            cmac1 = parts(1)
            cmac3 = parts(2)
            Dim ff As String

            ff = BuildSixPartKey(email, badge1)
            NewOk = BuildSixPartKey(cmac1, badge2)
            MacOk = BuildSixPartKey(cmac3, cmac2)
            lineText = sr.ReadLine()
            parts = Split(lineText, "|", -1, CompareMethod.Text)
            If UCase(Trim(ff)) = UCase(Trim(parts(0))) And UCase(Trim(NewOk)) = UCase(Trim(parts(1))) And UCase(Trim(MacOk)) = UCase(Trim(parts(2))) Then
                CheckTrialFile = True
                IsExpired = True
            Else
                CheckTrialFile = False
            End If
        End If
        sr.Close()
        fso = Nothing
        Exit Function
e:
        Return False
    End Function

    ''' <summary>
    ''' Runs like the other two checks, but reads SysVB.dtf, falls back to Users\Public on the
    ''' Windows drive, and builds its codes with BuildCheckCode and BuildCheckKey.
    ''' </summary>
    Private Function CheckRegisteredFile(ByVal appPath As String) As Boolean
        On Error GoTo e
        Dim fso As Scripting.FileSystemObject
        fso = New Scripting.FileSystemObject
        Dim sr As StreamReader
        Dim NewOk As String
        Dim MacOk As String
        Dim dk As String
        If fso.FileExists(Replace(appPath, "\Users\", "") & "\Users\Public") = True Then
            dk = ReadXmlTagFromFile(appPath) & "\PWMA"
        Else
            dk = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\pwma"
        End If
        ' Both log calls record the chosen base folder before it is created.
        AppStartup.WriteLog("UserName: " & dk, "Activation", "c:\temp\test_CheckRegisteredFile.txt")
        AppStartup.WriteLog("billing", "billing", "billing: " & dk)
        If fso.FolderExists(dk) = False Then
            fso.CreateFolder(dk)
        End If
        dk = dk & "\Temp Files\SysVB.dtf"
        If fso.FileExists(dk) = False Then
            ' The fallback here is Users\Public on the Windows drive rather than System32.
            dk = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Users\Public\SysVB.dtf"
        End If
        If fso.FileExists(dk) = True Then
            sr = New StreamReader(dk)
            Dim tsr As StreamReader = New StreamReader(dk)
            tsr.ReadLine()
            tsr.ReadLine()
            tsr.ReadLine()
            DecodeShift = Val(tsr.ReadLine())
            tsr.Close()
            tsr.Dispose()
        Else
            Return False
        End If

        Dim lineText As String
        lineText = sr.ReadLine()
        If Len(lineText) > 0 Then
            Dim parts
            parts = Split(lineText, "|", -1, CompareMethod.Text)

            Dim badge1, badge2, cmac1, email, cmac2, cmac3 As String
            ' The fields are encoded only when the first field's numeric value lies in [881900,
            ' 883400): 882000 qualifies, while 883400 and 881899 do not. Outside that range,
            ' badge1, badge2 and cmac2 are never assigned before they are passed to BuildCheckKey.
            If Val(parts(0)) >= 881900 And Val(parts(0)) < 883400 Then
                badge1 = BuildCheckCode(parts(0), 9, 5791)
                badge2 = BuildCheckCode(parts(1), 7, 412)
                cmac2 = BuildCheckCode(parts(2), DecodeShift, 32)
            End If
            lineText = sr.ReadLine()
            parts = Split(lineText, "|", -1, CompareMethod.Text)
            email = parts(0)
            cmac1 = parts(1)
            cmac3 = parts(2)
            Dim ff As String
            ff = BuildCheckKey(email, badge1)
            NewOk = BuildCheckKey(cmac1, badge2)
            MacOk = BuildCheckKey(cmac3, cmac2)
            lineText = sr.ReadLine()
            parts = Split(lineText, "|", -1, CompareMethod.Text)
            ' This uses the same case-insensitive, trimmed three-way comparison as the other
            ' checks, and IsExpired is set only on a full match.
            If UCase(Trim(ff)) = UCase(Trim(parts(0))) And UCase(Trim(NewOk)) = UCase(Trim(parts(1))) And UCase(Trim(MacOk)) = UCase(Trim(parts(2))) Then
                CheckRegisteredFile = True
                IsExpired = True
            Else
                CheckRegisteredFile = False
            End If
        End If
        sr.Close()
        fso = Nothing
        Exit Function
e:
        Return False
    End Function

End Module
End Namespace
