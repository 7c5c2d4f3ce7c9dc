Imports ExcelTestVB
Imports WatiN.Core
Imports WatiN.Core.Native.InternetExplorer
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.DataSet
Namespace Global.Activation
Partial Module LicenseValidator
    ''' <summary>
    ''' Reads re5cfg.dat as three pipe-separated lines. The first line is turned into three codes,
    ''' the second line is combined with those codes, and the result must equal the third line field
    ''' by field. Only a full match returns True and sets IsExpired and IsBusy True; a mismatch sets
    ''' both False.
    ''' </summary>
    Private Function CheckLicenseFromWindows(folderPath As String) As Boolean
        On Error GoTo x
        Dim fso As New Scripting.FileSystemObject
        Dim TxtFile As StreamReader
        Dim keyPart1, keyPart2, keyPart3, code1, code2, code3, configPath As String
        ' Removing "\\" only affects this existence test. When the test passes, the base folder
        ' comes from ReadXmlTagFromFile instead. Otherwise the drive of the Windows folder is
        ' used, so "C:\Windows" gives "C:\e-TDSData\SetuP5.dll".
        If fso.FileExists(Replace(folderPath, "\\", "") & "\SetuP5.dll") Then
            configPath = ReadXmlTagFromFile(folderPath) & "\SetuP5.dll"
        Else
            configPath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder).Path, 2) & "\e-TDSData\SetuP5.dll"
        End If

        ' The SetuP5.dll path is handled as a folder and is created when absent, so the data file
        ' can be joined beneath it.
        If Not fso.FolderExists(configPath) Then
            fso.CreateFolder(configPath)
        End If
        configPath = configPath & "\re5cfg.dat"
        If fso.FileExists(configPath) Then
            TxtFile = New StreamReader(configPath)
        Else
            ' A missing data file returns False without changing IsExpired or IsBusy.
            Return False
        End If

        Dim line As String
        line = TxtFile.ReadLine
        ' This is set before any content check, so an empty first line or a later error leaves
        ' IsExpired True.
        IsExpired = True

        If Len(line) <= 0 Then
            ' Nothing has assigned the function's value yet, so this returns False.
            Return CheckLicenseFromWindows
        End If
        ' Fields are reached by late binding. A line with fewer than three fields raises an error,
        ' which the handler turns into False.
        Dim parts As Object = Split(line, "|", -1, CompareMethod.Text)
        ' All three ranges use the same parameters. A first field of 830100 takes the second
        ' branch, while 820000 matches none and leaves all three codes unset before they are
        ' passed on.
        If Val(parts(0)) >= 808000 And Val(parts(0)) < 808750 Then
            code1 = EncodeRollingSix(parts(0), 5, 6655)
            code2 = EncodeRollingSix(parts(1), 1, 258)
            code3 = EncodeRollingSix(parts(2), 9, 34)
        ElseIf Val(parts(0)) >= 830000 And Val(parts(0)) < 830750 Then
            code1 = EncodeRollingSix(parts(0), 5, 6655)
            code2 = EncodeRollingSix(parts(1), 1, 258)
            code3 = EncodeRollingSix(parts(2), 9, 34)
        ElseIf Val(parts(0)) >= 855000 And Val(parts(0)) < 855750 Then
            code1 = EncodeRollingSix(parts(0), 5, 6655)
            code2 = EncodeRollingSix(parts(1), 1, 258)
            code3 = EncodeRollingSix(parts(2), 9, 34)
        End If

        ' The second line must also hold at least three fields, or the error handler returns
        ' False.
        line = TxtFile.ReadLine
        parts = Split(line, "|", -1, CompareMethod.Text)
        keyPart1 = parts(0)
        keyPart2 = parts(1)
        keyPart3 = parts(2)

        Dim expectedKey As String
        expectedKey = BuildSixPartKey(keyPart1, code1)
        keyPart2 = BuildSixPartKey(keyPart2, code2)
        keyPart3 = BuildSixPartKey(keyPart3, code3)

        line = TxtFile.ReadLine
        parts = Split(line, "|", -1, CompareMethod.Text)
        ' Trim and UCase make the test ignore surrounding spaces and letter case, and all three
        ' fields must agree.
        If UCase(Trim(expectedKey)) = UCase(Trim(parts(0))) And UCase(Trim(keyPart2)) = UCase(Trim(parts(1))) And UCase(Trim(keyPart3)) = UCase(Trim(parts(2))) Then
            CheckLicenseFromWindows = True
            IsExpired = True
            IsBusy = True
            Return CheckLicenseFromWindows
        Else
            CheckLicenseFromWindows = False
            IsExpired = False
            IsBusy = False
            Return CheckLicenseFromWindows
        End If
' Any runtime error in the body jumps here and returns False, keeping whatever IsExpired value was
' last assigned.
x:      Return False
    End Function
    ''' <summary>
    ''' Runs the same three-line check as CheckLicenseFromWindows, but on re5cfg_old.dat. It uses
    ''' one fixed set of code parameters and does no range test on the first field.
    ''' </summary>
    Private Function CheckLicenseFileStrict(folderPath As String) As Boolean
        On Error GoTo x
        Dim fso As New Scripting.FileSystemObject
        Dim TxtFile As StreamReader
        Dim keyPart1, keyPart2, keyPart3, code1, code2, code3, configPath As String
        ' Check and set config File
        If fso.FileExists(Replace(folderPath, "\\", "") & "\SetuP5.dll") Then
            configPath = ReadXmlTagFromFile(folderPath) & "\SetuP5.dll"
        Else
            configPath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder).Path, 2) & "\e-TDSData\SetuP5.dll"
        End If

        If Not fso.FolderExists(configPath) Then
            fso.CreateFolder(configPath)
        End If

        configPath = configPath & "\re5cfg_old.dat"
        ' This is assigned before the existence test, so even a missing file leaves IsExpired
        ' True.
        IsExpired = True
        If fso.FileExists(configPath) Then
            TxtFile = New StreamReader(configPath)
        Else
            Return False
        End If

        Dim line As String

        line = TxtFile.ReadLine
        If Len(line) <= 0 Then
            Return CheckLicenseFileStrict
        End If
        Dim parts As Object = Split(line, "|", -1, CompareMethod.Text)
        code1 = EncodeRollingSix(parts(0), 7, 1168)
        code2 = EncodeRollingSix(parts(1), 1, 320)
        code3 = EncodeRollingSix(parts(2), 5, 79)

        line = TxtFile.ReadLine
        parts = Split(line, "|", -1, CompareMethod.Text)
        keyPart1 = parts(0)
        keyPart2 = parts(1)
        keyPart3 = parts(2)

        Dim expectedKey As String
        expectedKey = BuildSixPartKey(keyPart1, code1)
        keyPart2 = BuildSixPartKey(keyPart2, code2)
        keyPart3 = BuildSixPartKey(keyPart3, code3)

        line = TxtFile.ReadLine
        parts = Split(line, "|", -1, CompareMethod.Text)
        If UCase(Trim(expectedKey)) = UCase(Trim(parts(0))) And UCase(Trim(keyPart2)) = UCase(Trim(parts(1))) And UCase(Trim(keyPart3)) = UCase(Trim(parts(2))) Then
            CheckLicenseFileStrict = True
            IsExpired = True
            IsBusy = True
            Return CheckLicenseFileStrict
        Else
            CheckLicenseFileStrict = False
            IsExpired = False
            IsBusy = False
            Return CheckLicenseFileStrict
        End If
x:      Return False
    End Function
    ''' <summary>
    ''' Reads e5cfg.ini straight from folderPath, with no folder fallback or creation, and uses
    ''' DeriveSixPairCode for the combining step. It sets IsExpired False once the file opens, never
    ''' touches IsBusy, and only reports whether the lines match.
    ''' </summary>
    Private Function MatchLicenseFile(folderPath As String) As Boolean
        On Error GoTo x

        Dim fso As New Scripting.FileSystemObject
        Dim TxtFile As StreamReader
        Dim keyPart1, keyPart2, keyPart3, code1, code2, code3, configPath As String
        ' Check and set config File

        configPath = folderPath & "\e5cfg.ini"
        If fso.FileExists(configPath) Then
            TxtFile = New StreamReader(configPath)
        Else
            Return False
        End If

        Dim line As String

        line = TxtFile.ReadLine
        IsExpired = False
        If Len(line) <= 0 Then
            Return MatchLicenseFile
        End If
        Dim parts As Object = Split(line, "|", -1, CompareMethod.Text)
        code1 = EncodeRollingSix(parts(0), 7, 2506)
        code2 = EncodeRollingSix(parts(1), 1, 198)
        code3 = EncodeRollingSix(parts(2), 2, 4)

        line = TxtFile.ReadLine
        parts = Split(line, "|", -1, CompareMethod.Text)
        keyPart1 = parts(0)
        keyPart2 = parts(1)
        keyPart3 = parts(2)
        Dim expectedKey As String
        expectedKey = DeriveSixPairCode(keyPart1, code1)
        keyPart2 = DeriveSixPairCode(keyPart2, code2)
        keyPart3 = DeriveSixPairCode(keyPart3, code3)

        line = TxtFile.ReadLine
        parts = Split(line, "|", -1, CompareMethod.Text)
        ' Only a full three-field match returns True; every other path, including errors, returns
        ' False.
        If UCase(Trim(expectedKey)) = UCase(Trim(parts(0))) And UCase(Trim(keyPart2)) = UCase(Trim(parts(1))) And UCase(Trim(keyPart3)) = UCase(Trim(parts(2))) Then
            Return True
        Else
            Return False
        End If
x:      Return False
    End Function
    ''' <summary>
    ''' Builds a digit string from inputText one character at a time. After each digit, the running
    ''' result is cut to its last five characters, or its last six for a six-character input. A
    ''' non-digit adds (200 Mod its character code) + offset, so "A" (65) with offset 3 adds "8".
    ''' </summary>
    Public Function BuildCheckCode(inputText As String, divisor As Integer, offset As Integer) As String
        On Error GoTo x
        Dim digitSum, result, digitPart As String
        Dim charPos As Integer
        For charPos = 1 To Len(inputText)
            If Not IsNumeric(Mid(inputText, charPos, 1)) Then
                result = result & (200 Mod Asc(Mid(inputText, charPos, 1))) + offset
            Else
                ' A digit divisible by divisor appends divisor, offset and its position as text.
                ' Otherwise (digit Mod divisor) + offset is appended. digitPart still holds the
                ' previous digit's value, so each step folds that value in.
                If Val(Mid(inputText, charPos, 1)) Mod divisor = 0 Then
                    digitPart = digitPart & divisor & offset & charPos
                Else
                    digitPart = digitPart & Val(Mid(inputText, charPos, 1)) Mod divisor + offset
                End If

                ' Sums the digits repeatedly until one character is left. With divisor 3 and
                ' offset 2, "47" gives "3", then "33", which folds to "6", so the result is "36".
                Do While Len(digitPart) > 1
                    digitSum = ""
                    For CharIndex = 1 To Len(digitPart)
                        digitSum = Val(digitSum) + Val(Mid(digitPart, CharIndex, 1))
                    Next CharIndex
                    digitPart = digitSum
                Loop
                result = result & digitPart
                ' Trimming runs only after a digit, so non-digits at the end can leave the result
                ' longer than the limit.
                If Len(inputText) = 6 Then
                    result = IIf(Len(result) > (5), Right(result, 6), result)
                Else
                    result = IIf(Len(result) > (5), Right(result, 5), result)
                End If
            End If
        Next charPos
        ' Empty input returns Nothing. An error jumps to the end label, where no value is
        ' assigned, so it also returns Nothing.
        Return result
x:
    End Function

    ''' <summary>
    ''' Uses the same scheme as BuildCheckCode, but each digit string is summed only once. digitSum
    ''' is never reset, so it is a running total across all digits of inputText.
    ''' </summary>
    Public Function BuildRollingCheckCode(inputText As String, divisor As Integer, offset As Integer) As String
        On Error GoTo x
        Dim digitSum, result, digitPart As String
        Dim charPos As Integer
        For charPos = 1 To Len(inputText)
            If Not IsNumeric(Mid(inputText, charPos, 1)) Then
                result = result & (200 Mod Asc(Mid(inputText, charPos, 1))) + offset
            Else
                If Val(Mid(inputText, charPos, 1)) Mod divisor = 0 Then
                    digitPart = digitPart & divisor & offset & charPos
                Else
                    digitPart = digitPart & Val(Mid(inputText, charPos, 1)) Mod divisor + offset
                End If
                ' With divisor 3 and offset 2, "47" gives digitSum 3. Then "33" adds 6 to reach 9,
                ' so the result is "39".
                For CharIndex = 1 To Len(digitPart)
                    digitSum = Val(digitSum) + Val(Mid(digitPart, CharIndex, 1))
                Next CharIndex
                digitPart = digitSum
                result = result & digitPart
                If Len(inputText) = 6 Then
                    result = IIf(Len(result) > (5), Right(result, 6), result)
                Else
                    result = IIf(Len(result) > (5), Right(result, 5), result)
                End If
            End If
        Next charPos
        Return result
x:
    End Function
End Module
End Namespace
