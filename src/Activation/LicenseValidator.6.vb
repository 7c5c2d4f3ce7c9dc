Imports ExcelTestVB
Imports Microsoft.Win32
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Security.Cryptography

Namespace Global.Activation
Partial Module LicenseValidator

    Private Function CheckStandardRanges(settingsPath As String) As Boolean

        On Error GoTo ErrHandler
        Dim key2, lineText, key3 As String
        Dim fso As Scripting.FileSystemObject
        Dim reader As StreamReader
        Dim licensePath As String

        fso = New Scripting.FileSystemObject

        ' The existence of a file next to settingsPath decides where the license folder lives.
        ' Otherwise the first two characters of the Windows folder, such as "C:", root a fixed
        ' path.
        If fso.FileExists(Replace(settingsPath, StringDecoder.ReadString(19507), "") & StringDecoder.ReadString(77162)) Then
            licensePath = ReadXmlTagFromFile(settingsPath) & _
                    StringDecoder.ReadString(77215)
        Else

            licensePath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & _
                        StringDecoder.ReadString(77860)

        End If

        ' The folder is created even when only the fallback file will later be found, so this step
        ' can leave an empty folder behind.
        If Not fso.FolderExists(licensePath) Then
            fso.CreateFolder(licensePath)
        End If

        licensePath = licensePath & StringDecoder.ReadString(77445)

        If Not fso.FileExists(licensePath) Then
            licensePath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & _
                        StringDecoder.ReadString(101205)
        End If

        If fso.FileExists(licensePath) Then

            reader = New StreamReader(licensePath)

            Dim sr As StreamReader = New StreamReader(licensePath)
            sr.ReadLine()
            sr.ReadLine()
            sr.ReadLine()
            ' Val reads leading digits and yields 0 for non-numeric text, so a missing or garbled
            ' shift line becomes a shift of 0 rather than an error.
            DecodeShift = Val(sr.ReadLine)
            sr.Close()
            sr.Dispose()
        Else
            Return False
        End If

        ' An empty first line skips all key checks, and the function's unassigned result comes
        ' back as False.
        lineText = reader.ReadLine()
        If Len(lineText) > 0 Then

            Dim parts As Object
            ' A limit of -1 returns every field. CompareMethod.Text matches the delimiter without
            ' regard to case.
            parts = Split(lineText, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            Dim code1, code2, code3 As String

            ' The numeric value of the first seed selects the constants. For example, "879500"
            ' falls in [879250, 879900) and uses shifts 6, 1 and DecodeShift, while "885000" lands
            ' in the second branch.
            If Val(parts(0)) >= 879250 And Val(parts(0)) < 879900 Then
                code1 = EncodeRollingSix(parts(0), 6, 2389)
                code2 = EncodeRollingSix(parts(1), 1, 359)
                code3 = EncodeRollingSix(parts(2), DecodeShift, 25)
            ElseIf Val(parts(0)) >= 884200 And Val(parts(0)) < 887000 Then
                code1 = EncodeRollingSix(parts(0), 5, 6543)
                code2 = EncodeRollingSix(parts(1), 7, 279)
                code3 = EncodeRollingSix(parts(2), DecodeShift, 44)
            ElseIf Val(parts(0)) >= 887300 And Val(parts(0)) < 890000 Then
                code1 = EncodeRollingSix(parts(0), 8, 6582)
                code2 = EncodeRollingSix(parts(1), 7, 368)
                code3 = EncodeRollingSix(parts(2), DecodeShift, 37)
            End If

            lineText = reader.ReadLine()
            parts = Split(lineText, StringDecoder.ReadString(21327), -1, CompareMethod.Text)

            Dim value1, value2, value3 As String
            value1 = parts(0)
            value2 = parts(1)
            value3 = parts(2)

            Dim key1 As String

            key1 = BuildSixPartKey(value1, code1)
            key2 = BuildSixPartKey(value2, code2)
            key3 = BuildSixPartKey(value3, code3)

            lineText = reader.ReadLine()
            parts = Split(lineText, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            ' And is not short-circuiting, so all three comparisons run. Any mismatch gives False.
            If UCase(Trim(key1)) = UCase(Trim(parts(0))) And _
               UCase(Trim(key2)) = UCase(Trim(parts(1))) And _
               UCase(Trim(key3)) = UCase(Trim(parts(2))) Then
                CheckStandardRanges = True
                IsExpired = True
            Else
                CheckStandardRanges = False
            End If



        End If

        reader.Close()
        fso = Nothing

        Exit Function

ErrHandler:
        Return False

    End Function
    ''' <summary>
    ''' Follows the same path, fallback and line layout as CheckStandardRanges, but uses different
    ''' encoded file names.
    ''' </summary>
    Private Function CheckAlternateRanges(settingsPath As String) As Boolean
        On Error GoTo ErrHandler
        Dim key2, lineText, key3 As String
        Dim fso As Scripting.FileSystemObject
        Dim reader As StreamReader
        Dim licensePath As String

        fso = New Scripting.FileSystemObject

        If fso.FileExists(Replace(settingsPath, StringDecoder.ReadString(19507), "") & StringDecoder.ReadString(77162)) Then
            licensePath = ReadXmlTagFromFile(settingsPath) & _
                    StringDecoder.ReadString(77215)
        Else
            licensePath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & _
                        StringDecoder.ReadString(77860)
        End If

        If Not fso.FolderExists(licensePath) Then
            fso.CreateFolder(licensePath)
        End If

        licensePath = licensePath & StringDecoder.ReadString(77490)

        If Not fso.FileExists(licensePath) Then
            licensePath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & _
                        StringDecoder.ReadString(101343)
        End If

        If fso.FileExists(licensePath) Then

            reader = New StreamReader(licensePath)

            Dim sr As StreamReader = New StreamReader(licensePath)
            sr.ReadLine()
            sr.ReadLine()
            sr.ReadLine()
            DecodeShift = Val(sr.ReadLine)
            sr.Close()
            sr.Dispose()
        Else
            Return False
        End If

        lineText = reader.ReadLine()
        If Len(lineText) > 0 Then

            Dim parts As Object
            parts = Split(lineText, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            Dim code1, code2, code3 As String

            ' All three seed ranges use identical constants, so the ranges only gate which seeds
            ' are accepted. For example, 830100 is in [830000, 830750) and uses shifts 2, 9 and
            ' DecodeShift with 2544, 641 and 93.
            If Val(parts(0)) >= 808000 And Val(parts(0)) < 808750 Then
                code1 = EncodeRollingSix(parts(0), 2, 2544)
                code2 = EncodeRollingSix(parts(1), 9, 641)
                code3 = EncodeRollingSix(parts(2), DecodeShift, 93)
            ElseIf Val(parts(0)) >= 830000 And Val(parts(0)) < 830750 Then
                code1 = EncodeRollingSix(parts(0), 2, 2544)
                code2 = EncodeRollingSix(parts(1), 9, 641)
                code3 = EncodeRollingSix(parts(2), DecodeShift, 93)
            ElseIf Val(parts(0)) >= 855000 And Val(parts(0)) < 855750 Then
                code1 = EncodeRollingSix(parts(0), 2, 2544)
                code2 = EncodeRollingSix(parts(1), 9, 641)
                code3 = EncodeRollingSix(parts(2), DecodeShift, 93)
            End If

            lineText = reader.ReadLine()
            parts = Split(lineText, StringDecoder.ReadString(21327), -1, CompareMethod.Text)

            Dim value1, value2, value3 As String
            value1 = parts(0)
            value2 = parts(1)
            value3 = parts(2)

            Dim key1 As String

            key1 = BuildSixPartKey(value1, code1)
            key2 = BuildSixPartKey(value2, code2)
            key3 = BuildSixPartKey(value3, code3)

            lineText = reader.ReadLine()
            parts = Split(lineText, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            ' Succeeds only if all three trimmed, upper-cased keys equal their line-3
            ' counterparts.
            If UCase(Trim(key1)) = UCase(Trim(parts(0))) And _
               UCase(Trim(key2)) = UCase(Trim(parts(1))) And _
               UCase(Trim(key3)) = UCase(Trim(parts(2))) Then
                CheckAlternateRanges = True
                IsExpired = True
            Else
                CheckAlternateRanges = False
            End If
        End If

        reader.Close()
        fso = Nothing

        Exit Function

ErrHandler:
        Return False
    End Function
    Private Function CheckLegacyRanges(settingsPath As String) As Boolean
        On Error GoTo ErrHandler
        Dim key2, lineText, key3 As String
        Dim fso As Scripting.FileSystemObject
        Dim reader As StreamReader
        Dim licensePath As String

        fso = New Scripting.FileSystemObject

        If fso.FileExists(Replace(settingsPath, StringDecoder.ReadString(19507), "") & StringDecoder.ReadString(77162)) Then
            licensePath = ReadXmlTagFromFile(settingsPath) & _
                    StringDecoder.ReadString(77215)
        Else
            licensePath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & _
                        StringDecoder.ReadString(77860)
        End If

        If Not fso.FolderExists(licensePath) Then
            fso.CreateFolder(licensePath)
        End If

        ' A different encoded file name and fallback path separate this license file from those
        ' read by the other two functions.
        licensePath = licensePath & StringDecoder.ReadString(77625)

        If Not fso.FileExists(licensePath) Then
            licensePath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & _
                        StringDecoder.ReadString(101481)
        End If

        If fso.FileExists(licensePath) Then

            reader = New StreamReader(licensePath)

            Dim sr As StreamReader = New StreamReader(licensePath)
            sr.ReadLine()
            sr.ReadLine()
            sr.ReadLine()
            DecodeShift = Val(sr.ReadLine)
            sr.Close()
            sr.Dispose()
        Else
            Return False
        End If

        lineText = reader.ReadLine()
        If Len(lineText) > 0 Then

            Dim parts As Object
            parts = Split(lineText, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            Dim code1, code2, code3 As String
            ' Because no branch is involved, the codes depend only on the line-1 text and
            ' DecodeShift.
            code1 = EncodeRollingSix(parts(0), 7, 1168)
            code2 = EncodeRollingSix(parts(1), 1, 320)
            code3 = EncodeRollingSix(parts(2), DecodeShift, 79)

            lineText = reader.ReadLine()
            parts = Split(lineText, StringDecoder.ReadString(21327), -1, CompareMethod.Text)

            Dim value1, value2, value3 As String
            value1 = parts(0)
            value2 = parts(1)
            value3 = parts(2)

            Dim key1 As String

            key1 = BuildSixPartKey(value1, code1)
            key2 = BuildSixPartKey(value2, code2)
            key3 = BuildSixPartKey(value3, code3)

            lineText = reader.ReadLine()
            parts = Split(lineText, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            ' All three keys must match, case-insensitively and after trimming, for True.
            If UCase(Trim(key1)) = UCase(Trim(parts(0))) And _
               UCase(Trim(key2)) = UCase(Trim(parts(1))) And _
               UCase(Trim(key3)) = UCase(Trim(parts(2))) Then
                CheckLegacyRanges = True
                IsExpired = True
            Else
                CheckLegacyRanges = False
            End If
        End If

        reader.Close()
        fso = Nothing

        Exit Function

ErrHandler:
        Return False
    End Function

End Module
End Namespace
