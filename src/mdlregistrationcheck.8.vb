' Each private function here checks a licence settings file in the folder passed as TDSPath and
' returns True only when the file's three lines agree. The first three dash-separated groups of
' line one become scramble keys, each made by a scramble routine with fixed per-group arguments.
' The first three groups of line two are combined with those keys by a generator routine, and the
' results must match the first three groups of line three. Every function clears the shared module
' flag IsCombo once a file is opened. The two variants taking CDNo also hand back line one and
' write progress entries through CreateLog, and any runtime error ends in False.
Imports System.IO

Partial Module mdlregistrationcheck

    ''' <summary>
    ''' Checks only regGQSettingsSSBS.ini; a missing file leaves through Exit Function with the
    ''' function's default value, False.
    ''' </summary>
    Private Function RegistrySettings2016(ByVal TDSPath As String) As Boolean

        ' Any error below jumps to l0 and yields False, for example an index error from a line
        ' with fewer than three dash-separated groups.
        On Error GoTo l0
        Dim filename As String
        Dim fd As New Scripting.FileSystemObject
        Dim fp As StreamReader
        filename = TDSPath & "\regGQSettingsSSBS.ini"

        ' FileExists comes from the Scripting runtime object created above, and a reader is opened
        ' only when it reports the file present.
        If fd.FileExists(filename) Then
            fp = New StreamReader(filename)
        Else
            Exit Function
        End If

        Dim Temp As String
        Temp = fp.ReadLine()
        ' IsCombo is module-wide state, so it is reset here whenever a file was opened, whatever
        ' the check later returns.
        IsCombo = False

        ' An empty or absent first line skips the whole check, and the function falls through to
        ' its default result, False.
        If Len(Temp) > 0 Then
            Dim objlicence_keys As Object
            ' A limit of -1 keeps every group, but only indexes 0 to 2 are read, so extra groups
            ' are ignored.
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)
            Dim ck1, ck2, ck3 As String

            ' Each group gets its own fixed pair of arguments; the functions in this module differ
            ' mainly in these pairs and in the file names they look for.
            ck1 = getScramblekeyNew6(objlicence_keys(0), 8, 2508)
            ck2 = getScramblekeyNew6(objlicence_keys(1), 2, 203)
            ck3 = getScramblekeyNew6(objlicence_keys(2), 3, 6)
            ' The second line supplies the values that the generator combines, position by
            ' position, with the scramble keys from the first line.
            Temp = fp.ReadLine()
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)
            Dim DF1, DF2, DF3 As String
            DF1 = objlicence_keys(0)
            DF2 = objlicence_keys(1)
            DF3 = objlicence_keys(2)

            Dim ch1, ch2, ch3 As String
            ch1 = generatingKey6(DF1, ck1)
            ch2 = generatingKey6(DF2, ck2)
            ch3 = generatingKey6(DF3, ck3)

            ' The third line holds the expected results for the three positions.
            Temp = fp.ReadLine()
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)

            ' Both sides are trimmed and upper-cased, so " ab12 " matches "AB12"; And evaluates
            ' all three tests, and all three must hold.
            If UCase(Trim(ch1)) = UCase(Trim(objlicence_keys(0))) And UCase(Trim(ch2)) = UCase(Trim(objlicence_keys(1))) And UCase(Trim(ch3)) = UCase(Trim(objlicence_keys(2))) Then
                Return True
            Else
                Return False
            End If
' Reached only through On Error, since the normal paths above return before it.
l0:
            Return False

        End If
    End Function
    ''' <summary>
    ''' Same three-line check as RegistrySettings2016, but on regGQSettingsSEBS.ini and with a
    ''' different set of scramble arguments.
    ''' </summary>
    Private Function RegistrySettings2017(ByVal TDSPath As String) As Boolean

        On Error GoTo l0
        Dim filename As String
        Dim fd As New Scripting.FileSystemObject
        Dim fp As StreamReader
        filename = TDSPath & "\regGQSettingsSEBS.ini"

        If fd.FileExists(filename) Then
            fp = New StreamReader(filename)
        Else
            Exit Function
        End If

        Dim Temp As String
        Temp = fp.ReadLine()
        IsCombo = False

        If Len(Temp) > 0 Then
            Dim objlicence_keys As Object
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)
            Dim ck1, ck2, ck3 As String

            ' The pairs (7, 2507), (1, 204) and (4, 7) are also used by
            ' RegistrySettings2017Dotnet, which falls back to this same SEBS file, so a file
            ' passing one check passes the other.
            ck1 = getScramblekeyNew6(objlicence_keys(0), 7, 2507)
            ck2 = getScramblekeyNew6(objlicence_keys(1), 1, 204)
            ck3 = getScramblekeyNew6(objlicence_keys(2), 4, 7)
            Temp = fp.ReadLine()
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)
            Dim DF1, DF2, DF3 As String
            DF1 = objlicence_keys(0)
            DF2 = objlicence_keys(1)
            DF3 = objlicence_keys(2)

            Dim ch1, ch2, ch3 As String
            ch1 = generatingKey6(DF1, ck1)
            ch2 = generatingKey6(DF2, ck2)
            ch3 = generatingKey6(DF3, ck3)

            Temp = fp.ReadLine()
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)

            If UCase(Trim(ch1)) = UCase(Trim(objlicence_keys(0))) And UCase(Trim(ch2)) = UCase(Trim(objlicence_keys(1))) And UCase(Trim(ch3)) = UCase(Trim(objlicence_keys(2))) Then
                Return True
            Else
                Return False
            End If
l0:
            Return False

        End If
    End Function
    ''' <summary>
    ''' Looks for the 2223, 1819 and EN files in that order and reads the first one present. CDNo
    ''' receives the raw first line even when the check fails, and Steps A to D are logged so the
    ''' path taken can be traced.
    ''' </summary>
    Private Function RegistrySettings2022Dotnet(ByVal TDSPath As String, ByRef CDNo As String) As Boolean
        On Error GoTo l0
        Dim fd As New Scripting.FileSystemObject
        Dim fp As StreamReader
        Dim ch1, ch2, ch3 As String
        Dim filename As String
        Dim filename2 As String
        Dim filename3 As String
        filename = TDSPath & "\regGQSettings2223BS.ini"
        filename2 = TDSPath & "\regGQSettings1819BS.ini"
        filename3 = TDSPath & "\regGQSettingsENBS.ini"
        CreateLog("Step A", "RegistrySettings2022Dotnet", "SetLoginYearPrecedence")
        If fd.FileExists(filename) Then
            fp = New StreamReader(filename)
        ElseIf fd.FileExists(filename2) Then
            fp = New StreamReader(filename2)
        ElseIf fd.FileExists(filename3) Then
            fp = New StreamReader(filename3)
        Else
            ' Assigning to the function name sets the return value, which the log entry on the
            ' next line then reports.
            RegistrySettings2022Dotnet = False
            CreateLog("Step B", "RegistrySettings2022Dotnet :" & RegistrySettings2022Dotnet, "SetLoginYearPrecedence")
            Exit Function
        End If
        CreateLog("Step B", "RegistrySettings2022Dotnet", "SetLoginYearPrecedence")
        Dim Temp As String
        Temp = fp.ReadLine()
        ' Set before the empty-line test, so an empty first line still comes back through CDNo.
        CDNo = Temp
        IsCombo = False

        If Len(Temp) > 0 Then
            Dim objlicence_keys As Object
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)
            Dim ck1, ck2, ck3 As String
            ' A 23-character first line selects the GST 2018 scramble routine, for example three
            ' seven-character groups joined by two dashes. Any other length uses
            ' getScramblekeyNew6 with the same arguments.
            If Len(Temp) = 23 Then
                ck1 = getScramblekeyGST_2018(objlicence_keys(0), 7, 2504)
                ck2 = getScramblekeyGST_2018(objlicence_keys(1), 1, 205)
                ck3 = getScramblekeyGST_2018(objlicence_keys(2), 4, 7)
            Else
                ck1 = getScramblekeyNew6(objlicence_keys(0), 7, 2504)
                ck2 = getScramblekeyNew6(objlicence_keys(1), 1, 205)
                ck3 = getScramblekeyNew6(objlicence_keys(2), 4, 7)
            End If

            Temp = fp.ReadLine()
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)
            Dim DF1, DF2, DF3 As String
            DF1 = objlicence_keys(0)
            DF2 = objlicence_keys(1)
            DF3 = objlicence_keys(2)
            ' Temp now holds the second line, so the generator is chosen by that line's length,
            ' separately from the choice made for the first line.
            If Len(Temp) = 23 Then
                ch1 = generatingKeyGST2018(DF1, ck1)
                ch2 = generatingKeyGST2018(DF2, ck2)
                ch3 = generatingKeyGST2018(DF3, ck3)
            Else
                ch1 = generatingKey6(DF1, ck1)
                ch2 = generatingKey6(DF2, ck2)
                ch3 = generatingKey6(DF3, ck3)
            End If

            Temp = fp.ReadLine()
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)

            If UCase(Trim(ch1)) = UCase(Trim(objlicence_keys(0))) And UCase(Trim(ch2)) = UCase(Trim(objlicence_keys(1))) And UCase(Trim(ch3)) = UCase(Trim(objlicence_keys(2))) Then
                ' Each outcome assigns the result, logs it as Step C or Step D, and leaves before
                ' the error label.
                RegistrySettings2022Dotnet = True
                CreateLog("Step C", "RegistrySettings2022Dotnet : " & RegistrySettings2022Dotnet, "SetLoginYearPrecedence")
                Exit Function
            Else
                RegistrySettings2022Dotnet = False
                CreateLog("Step D", "RegistrySettings2022Dotnet : " & RegistrySettings2022Dotnet, "SetLoginYearPrecedence")
                Exit Function
            End If
' Entry point for On Error; the "Step D error" entry lets a failure be told apart from a plain
' mismatch in the log.
l0:
            RegistrySettings2022Dotnet = False
            CreateLog("Step D error", "RegistrySettings2022Dotnet : " & RegistrySettings2022Dotnet, "SetLoginYearPrecedence")
            Exit Function

        End If
    End Function
    ''' <summary>
    ''' Tries the same three files in the same order as RegistrySettings2022Dotnet, with the 2223
    ''' path held in filename2. When no file exists it returns False without writing Step B.
    ''' </summary>
    Private Function RegistrySettings2018Dotnet(ByVal TDSPath As String, ByRef CDNo As String) As Boolean
        On Error GoTo l0
        Dim fd As New Scripting.FileSystemObject
        Dim fp As StreamReader
        Dim ch1, ch2, ch3 As String
        Dim filename As String
        Dim filename3 As String
        Dim filename2 As String
        filename = TDSPath & "\regGQSettings1819BS.ini"
        filename3 = TDSPath & "\regGQSettingsENBS.ini"
        filename2 = TDSPath & "\regGQSettings2223BS.ini"

        CreateLog("Step A", "RegistrySettings2018Dotnet", "SetLoginYearPrecedence")
        If fd.FileExists(filename2) Then
            fp = New StreamReader(filename2)
        ElseIf fd.FileExists(filename) Then
            fp = New StreamReader(filename)
        ElseIf fd.FileExists(filename3) Then
            fp = New StreamReader(filename3)
        Else
            Return False
        End If
        CreateLog("Step B", "RegistrySettings2018Dotnet", "SetLoginYearPrecedence")
        Dim Temp As String
        Temp = fp.ReadLine()
        CDNo = Temp
        IsCombo = False

        If Len(Temp) > 0 Then
            Dim objlicence_keys As Object
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)
            Dim ck1, ck2, ck3 As String
            ' Same length rule as RegistrySettings2022Dotnet, but the 23-character branch calls
            ' getScramblekey_2018. The generator for a 23-character second line is still
            ' generatingKeyGST2018.
            If Len(Temp) = 23 Then
                ck1 = getScramblekey_2018(objlicence_keys(0), 7, 2504)
                ck2 = getScramblekey_2018(objlicence_keys(1), 1, 205)
                ck3 = getScramblekey_2018(objlicence_keys(2), 4, 7)
            Else
                ck1 = getScramblekeyNew6(objlicence_keys(0), 7, 2504)
                ck2 = getScramblekeyNew6(objlicence_keys(1), 1, 205)
                ck3 = getScramblekeyNew6(objlicence_keys(2), 4, 7)
            End If

            Temp = fp.ReadLine()
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)
            Dim DF1, DF2, DF3 As String
            DF1 = objlicence_keys(0)
            DF2 = objlicence_keys(1)
            DF3 = objlicence_keys(2)
            If Len(Temp) = 23 Then
                ch1 = generatingKeyGST2018(DF1, ck1)
                ch2 = generatingKeyGST2018(DF2, ck2)
                ch3 = generatingKeyGST2018(DF3, ck3)
            Else
                ch1 = generatingKey6(DF1, ck1)
                ch2 = generatingKey6(DF2, ck2)
                ch3 = generatingKey6(DF3, ck3)
            End If
            Temp = fp.ReadLine()
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)
            If UCase(Trim(ch1)) = UCase(Trim(objlicence_keys(0))) And UCase(Trim(ch2)) = UCase(Trim(objlicence_keys(1))) And UCase(Trim(ch3)) = UCase(Trim(objlicence_keys(2))) Then
                RegistrySettings2018Dotnet = True
            Else
                RegistrySettings2018Dotnet = False
            End If
            ' Unlike RegistrySettings2022Dotnet, match and mismatch share one Step C log entry
            ' that records the result.
            CreateLog("Step C", "RegistrySettings2018Dotnet : " & RegistrySettings2018Dotnet, "SetLoginYearPrecedence")
            Exit Function
l0:
            RegistrySettings2018Dotnet = False
            CreateLog("Step D Error", "RegistrySettings2018Dotnet : " & RegistrySettings2018Dotnet, "SetLoginYearPrecedence")
            Exit Function
        End If
    End Function
    ''' <summary>
    ''' Three-line check on the 1819 file, falling back to the EN file. It uses the same scramble
    ''' arguments as the two Dotnet variants above, but only the New6 routines, and it writes no
    ''' log.
    ''' </summary>
    Private Function RegistrySettings2019Dotnet(ByVal TDSPath As String) As Boolean
        On Error GoTo l0
        Dim fd As New Scripting.FileSystemObject
        Dim fp As StreamReader
        Dim ch1, ch2, ch3 As String
        Dim filename As String
        Dim filename2 As String
        filename = TDSPath & "\regGQSettings1819BS.ini"
        filename2 = TDSPath & "\regGQSettingsENBS.ini"

        If fd.FileExists(filename) Then
            fp = New StreamReader(filename)
        ElseIf fd.FileExists(filename2) Then
            fp = New StreamReader(filename2)
        Else
            Return False
        End If
        Dim Temp As String
        Temp = fp.ReadLine()
        IsCombo = False

        If Len(Temp) > 0 Then
            Dim objlicence_keys As Object
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)
            Dim ck1, ck2, ck3 As String

            ck1 = getScramblekeyNew6(objlicence_keys(0), 7, 2504)
            ck2 = getScramblekeyNew6(objlicence_keys(1), 1, 205)
            ck3 = getScramblekeyNew6(objlicence_keys(2), 4, 7)
            Temp = fp.ReadLine()
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)
            Dim DF1, DF2, DF3 As String
            DF1 = objlicence_keys(0)
            DF2 = objlicence_keys(1)
            DF3 = objlicence_keys(2)

            ch1 = generatingKey6(DF1, ck1)
            ch2 = generatingKey6(DF2, ck2)
            ch3 = generatingKey6(DF3, ck3)

            Temp = fp.ReadLine()
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)

            If UCase(Trim(ch1)) = UCase(Trim(objlicence_keys(0))) And UCase(Trim(ch2)) = UCase(Trim(objlicence_keys(1))) And UCase(Trim(ch3)) = UCase(Trim(objlicence_keys(2))) Then
                Return True
            Else
                Return False
            End If
l0:
            Return False

        End If
    End Function
    ''' <summary>
    ''' Checks the 1718 file, falling back to SEBS, with the scramble arguments of
    ''' RegistrySettings2017 and only the New6 routines.
    ''' </summary>
    Private Function RegistrySettings2017Dotnet(ByVal TDSPath As String) As Boolean
        On Error GoTo l0
        Dim fd As New Scripting.FileSystemObject
        Dim fp As StreamReader
        Dim ch1, ch2, ch3 As String
        Dim filename As String
        Dim filename2 As String
        filename = TDSPath & "\regGQSettings1718BS.ini"
        filename2 = TDSPath & "\regGQSettingsSEBS.ini"

        If fd.FileExists(filename) Then
            fp = New StreamReader(filename)
        ElseIf fd.FileExists(filename2) Then
            fp = New StreamReader(filename2)
        Else
            Return False
        End If
        Dim Temp As String
        Temp = fp.ReadLine()
        IsCombo = False

        If Len(Temp) > 0 Then
            Dim objlicence_keys As Object
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)
            Dim ck1, ck2, ck3 As String

            ck1 = getScramblekeyNew6(objlicence_keys(0), 7, 2507)
            ck2 = getScramblekeyNew6(objlicence_keys(1), 1, 204)
            ck3 = getScramblekeyNew6(objlicence_keys(2), 4, 7)
            Temp = fp.ReadLine()
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)
            Dim DF1, DF2, DF3 As String
            DF1 = objlicence_keys(0)
            DF2 = objlicence_keys(1)
            DF3 = objlicence_keys(2)

            ch1 = generatingKey6(DF1, ck1)
            ch2 = generatingKey6(DF2, ck2)
            ch3 = generatingKey6(DF3, ck3)

            ' A third line with fewer than three groups raises an index error in the comparison
            ' below, which On Error turns into False.
            Temp = fp.ReadLine()
            objlicence_keys = Split(Temp, "-", -1, CompareMethod.Text)

            If UCase(Trim(ch1)) = UCase(Trim(objlicence_keys(0))) And UCase(Trim(ch2)) = UCase(Trim(objlicence_keys(1))) And UCase(Trim(ch3)) = UCase(Trim(objlicence_keys(2))) Then
                Return True
            Else
                Return False
            End If
l0:
            Return False

        End If
    End Function
End Module
