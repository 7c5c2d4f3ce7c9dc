' Verifies settings files by recomputing keys from their contents. Each function finds a settings
' .ini file for one edition, reads three dash-separated lines, and scrambles the first line's
' fields with getScramblekeyNew6. It combines those with the second line's fields through
' generatingKey6 and compares the results, trimmed and case-insensitively, with the third line. A
' missing file, an empty first line, a mismatch or any runtime error gives False. Some variants
' also reread the file's fourth line into the module-level NoofUser and reset the shared flags
' IsCombo and ServerDotnet, so callers should read those flags only after the call.
Imports System.IO

Partial Module mdlregistrationcheck



    ''' <summary>
    ''' Returns True only when one of up to eight candidate regGQSettingsSEBM.ini files is found and
    ''' all three stored keys match. In that case it also sets ServerDotnet True; NoofUser is set
    ''' whenever a candidate file is found.
    ''' </summary>
    Private Function RegistrySettingsMU2017Dotnet(ByVal TDSPath As String) As Boolean
        On Error GoTo ErrHand
        Dim fso As New Scripting.FileSystemObject
        Dim fp As StreamReader
        Dim pathString As String
        Dim pathString2, pathString4, pathString5, pathString6, pathString7, pathString8, pathString9 As String
        Dim lIntTestlast As Integer
        ' Replace removes every occurrence of "Settings" from TDSPath, so the marker file is
        ' looked for in a Config folder beside the settings folder. If the marker exists,
        ' candidates on the drive from Getcombodrivename are searched before those on the Windows
        ' drive.
        If fso.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            ' Getcombodrivename's result is followed by ":\", so it is used as a bare drive letter
            ' here.
            pathString = Getcombodrivename(TDSPath) & ":\Program Files\Brasatia\Web-E-TDSServer\Settings"
            pathString4 = Getcombodrivename(TDSPath) & ":\Program Files (x86)\Brasatia\Web-E-TDSServer\Settings"
            pathString6 = Getcombodrivename(TDSPath) & ":\Program Files (x86)\Brasatia Galretec Pvt. Ltd\web E-TDS GoldQuarterly\Settings"
            pathString8 = Getcombodrivename(TDSPath) & ":\Program Files\Brasatia Galretec Pvt. Ltd\web E-TDS GoldQuarterly\Settings"
            ' Left(..., 2) keeps only the drive part of the Windows folder, e.g. "C:\Windows"
            ' gives "C:".
            pathString2 = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\Brasatia\Web-E-TDSServer\Settings"
            pathString5 = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files (x86)\Brasatia\Web-E-TDSServer\Settings"
            pathString7 = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files (x86)\Brasatia Galretec Pvt. Ltd\web E-TDS GoldQuarterly\Settings"
            pathString9 = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\Brasatia Galretec Pvt. Ltd\web E-TDS GoldQuarterly\Settings"
        Else
            pathString = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\Brasatia\Web-E-TDSServer\Settings"
            pathString4 = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files (x86)\Brasatia\Web-E-TDSServer\Settings"
        End If
        pathString = pathString & "\regGQSettingsSEBM.ini"
        pathString4 = pathString4 & "\regGQSettingsSEBM.ini"
        pathString2 = pathString2 & "\regGQSettingsSEBM.ini"
        pathString5 = pathString5 & "\regGQSettingsSEBM.ini"
        pathString7 = pathString7 & "\regGQSettingsSEBM.ini"
        pathString9 = pathString9 & "\regGQSettingsSEBM.ini"
        pathString6 = pathString6 & "\regGQSettingsSEBM.ini"
        pathString8 = pathString8 & "\regGQSettingsSEBM.ini"
        ' The first existing file wins, in this order: pathString, 4, 2, 5, 7, 9, 6, 8, so
        ' drive-specific locations take priority over Windows-drive ones.
        If fso.FileExists(pathString) Then
            ' fp stays open at the first line for the key check below. A second reader, ff, is
            ' opened on the same file so the fourth line can be read without moving fp.
            fp = New StreamReader(pathString)
            Dim ff As New StreamReader(pathString)
            ff.ReadLine()
            ff.ReadLine()
            ff.ReadLine()
            ' Val takes the leading number of the fourth line, e.g. "25 users" gives 25.
            ' Non-numeric or missing text gives 0.
            NoofUser = Val(ff.ReadLine())
            ff.Close()
            ff.Dispose()
        ElseIf fso.FileExists(pathString4) Then
            fp = New StreamReader(pathString4)
            Dim ff As New StreamReader(pathString4)
            ff.ReadLine()
            ff.ReadLine()
            ff.ReadLine()
            NoofUser = Val(ff.ReadLine())
            ff.Close()
            ff.Dispose()
        ElseIf fso.FileExists(pathString2) Then
            fp = New StreamReader(pathString2)
            Dim ff As New StreamReader(pathString2)
            ff.ReadLine()
            ff.ReadLine()
            ff.ReadLine()
            NoofUser = Val(ff.ReadLine())
            ff.Close()
            ff.Dispose()
        ElseIf fso.FileExists(pathString5) Then
            fp = New StreamReader(pathString5)
            Dim ff As New StreamReader(pathString5)
            ff.ReadLine()
            ff.ReadLine()
            ff.ReadLine()
            NoofUser = Val(ff.ReadLine())
            ff.Close()
            ff.Dispose()
        ElseIf fso.FileExists(pathString7) Then
            fp = New StreamReader(pathString7)
            Dim ff As New StreamReader(pathString7)
            ff.ReadLine()
            ff.ReadLine()
            ff.ReadLine()
            NoofUser = Val(ff.ReadLine())
            ff.Close()
            ff.Dispose()
        ElseIf fso.FileExists(pathString9) Then
            fp = New StreamReader(pathString9)
            Dim ff As New StreamReader(pathString9)
            ff.ReadLine()
            ff.ReadLine()
            ff.ReadLine()
            NoofUser = Val(ff.ReadLine())
            ff.Close()
            ff.Dispose()
        ElseIf fso.FileExists(pathString6) Then
            fp = New StreamReader(pathString6)
            Dim ff As New StreamReader(pathString6)
            ff.ReadLine()
            ff.ReadLine()
            ff.ReadLine()
            NoofUser = Val(ff.ReadLine())
            ff.Close()
            ff.Dispose()
        ElseIf fso.FileExists(pathString8) Then
            fp = New StreamReader(pathString8)
            Dim ff As New StreamReader(pathString8)
            ff.ReadLine()
            ff.ReadLine()
            ff.ReadLine()
            NoofUser = Val(ff.ReadLine())
            ff.Close()
            ff.Dispose()
        Else
            RegistrySettingsMU2017Dotnet = False
            Exit Function
        End If

        ' First line of the file: three dash-separated seed fields.
        Dim strpath As String = fp.ReadLine()
        ' Both flags are cleared before verification, so any outcome after this point, including
        ' an error, leaves them False unless all keys match.
        IsCombo = False
        ServerDotnet = False
        ' An empty first line skips verification, and the function returns its default value,
        ' False.
        If Len(strpath) > 0 Then
            Dim array1 As Object
            ' Split with limit -1 returns every field. A line with fewer than three fields makes
            ' the index below raise an error, which leads to ErrHand and False.
            array1 = Split(strpath, "-", -1, CompareMethod.Text)
            Dim string1, string2, string3 As String

            ' Each seed field gets its own pair of numeric arguments. The third field's argument
            ' is lIntTestlast, which still holds its default 0 here, whereas the 2016 and 2015
            ' checks pass NoofUser.
            string1 = getScramblekeyNew6(array1(0), 4, 6576)
            string2 = getScramblekeyNew6(array1(1), 6, 589)
            string3 = getScramblekeyNew6(array1(2), lIntTestlast, 5)

            ' Second line: three fields combined one-to-one with the scrambled seeds.
            strpath = fp.ReadLine()
            array1 = Split(strpath, "-", -1, CompareMethod.Text)

            Dim string4, string5, string6 As String

            string4 = array1(0)
            string5 = array1(1)
            string6 = array1(2)

            Dim key1, Key2, Key3 As String
            key1 = generatingKey6(string4, string1)
            Key2 = generatingKey6(string5, string2)
            Key3 = generatingKey6(string6, string3)

            ' Third line: the three expected keys, in the same order as the computed ones.
            strpath = fp.ReadLine()
            array1 = Split(strpath, "-", -1, CompareMethod.Text)
            ' All three keys must match after Trim and UCase, so " ab12" equals "AB12". And
            ' evaluates every comparison, so a missing third field errors instead of
            ' short-circuiting.
            If UCase(Trim(key1)) = UCase(Trim(array1(0))) And UCase(Trim(Key2)) = UCase(Trim(array1(1))) And UCase(Trim(Key3)) = UCase(Trim(array1(2))) Then
                RegistrySettingsMU2017Dotnet = True
                ServerDotnet = True
            Else
                RegistrySettingsMU2017Dotnet = False
                ServerDotnet = False
            End If

        End If
        ' fp is closed only on paths that reach this point.
        fp.Close()
        fso = Nothing
        Exit Function
' Any runtime error, such as a locked file or missing fields, returns False. The flags keep
' whatever they held when the error occurred.
ErrHand:
        RegistrySettingsMU2017Dotnet = False
        Exit Function
    End Function
    ''' <summary>
    ''' Checks regGQSettingsSSBM.ini in TDSPath, or the fallback file, using the same three-line key
    ''' scheme with its own scramble arguments. It sets NoofUser from the fourth line and clears
    ''' IsCombo, but does not touch ServerDotnet.
    ''' </summary>
    Private Function RegistrySettingsMU2016(ByVal TDSPath As String) As Boolean
        On Error GoTo ErrHand
        Dim fso As New Scripting.FileSystemObject
        Dim fp As StreamReader
        Dim pathString As String
        ' The fallback path below uses a different file name (regGQSettingsFSBM.ini) from this
        ' primary one.
        pathString = TDSPath & "\regGQSettingsSSBM.ini"
        If Not fso.FileExists(pathString) Then
            ' The fallback is a fixed folder on the Windows drive, e.g. "C:" plus the MySQL
            ' Settings path.
            pathString = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\regGQSettingsFSBM.ini"
        End If
        If fso.FileExists(pathString) Then
            fp = New StreamReader(pathString)
            Dim ff As New StreamReader(pathString)
            ff.ReadLine()
            ff.ReadLine()
            ff.ReadLine()
            ' NoofUser is read before the keys are checked because the third seed field below is
            ' scrambled with it. A different user count in the fourth line therefore changes the
            ' expected third key.
            NoofUser = Val(ff.ReadLine())
            ff.Close()
            ff.Dispose()
        Else
            RegistrySettingsMU2016 = False
            Exit Function
        End If

        Dim strpath As String = fp.ReadLine()
        IsCombo = False
        If Len(strpath) > 0 Then
            Dim array1 As Object
            array1 = Split(strpath, "-", -1, CompareMethod.Text)
            Dim string1, string2, string3 As String

            string1 = getScramblekeyNew6(array1(0), 3, 6578)
            string2 = getScramblekeyNew6(array1(1), 5, 587)
            ' Unlike the 2017 check, the third argument is the user count just read, so the stored
            ' third key is tied to that count.
            string3 = getScramblekeyNew6(array1(2), NoofUser, 5)

            strpath = fp.ReadLine()
            array1 = Split(strpath, "-", -1, CompareMethod.Text)

            Dim string4, string5, string6 As String

            string4 = array1(0)
            string5 = array1(1)
            string6 = array1(2)

            Dim key1, Key2, Key3 As String
            key1 = generatingKey6(string4, string1)
            Key2 = generatingKey6(string5, string2)
            Key3 = generatingKey6(string6, string3)

            strpath = fp.ReadLine()
            array1 = Split(strpath, "-", -1, CompareMethod.Text)
            ' A match returns True. Otherwise it returns False, and only IsCombo has been reset.
            If UCase(Trim(key1)) = UCase(Trim(array1(0))) And UCase(Trim(Key2)) = UCase(Trim(array1(1))) And UCase(Trim(Key3)) = UCase(Trim(array1(2))) Then
                RegistrySettingsMU2016 = True
            Else
                RegistrySettingsMU2016 = False
            End If

        End If
        fp.Close()
        fso = Nothing
        Exit Function
ErrHand:
        RegistrySettingsMU2016 = False
        Exit Function
    End Function
    ''' <summary>
    ''' Same scheme as the 2016 check but for regGQSettingsFSBM.ini, with its own scramble
    ''' arguments. The fallback path here has the same file name as the primary.
    ''' </summary>
    Private Function RegistrySettingsMU2015(ByVal TDSPath As String) As Boolean
        On Error GoTo ErrHand
        Dim fso As New Scripting.FileSystemObject
        Dim fp As StreamReader
        Dim pathString As String
        pathString = TDSPath & "\regGQSettingsFSBM.ini"
        If Not fso.FileExists(pathString) Then
            pathString = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\regGQSettingsFSBM.ini"
        End If
        If fso.FileExists(pathString) Then
            fp = New StreamReader(pathString)
            Dim ff As New StreamReader(pathString)
            ff.ReadLine()
            ff.ReadLine()
            ff.ReadLine()
            ' The fourth line's user count feeds the third scramble call below, as in the 2016
            ' check.
            NoofUser = Val(ff.ReadLine())
            ff.Close()
            ff.Dispose()
        Else
            RegistrySettingsMU2015 = False
            Exit Function
        End If

        Dim strpath As String = fp.ReadLine()
        IsCombo = False
        If Len(strpath) > 0 Then
            Dim array1 As Object
            array1 = Split(strpath, "-", -1, CompareMethod.Text)
            Dim string1, string2, string3 As String

            ' Scramble arguments differ from those of the other editions, so a key file is checked
            ' against this edition's values only.
            string1 = getScramblekeyNew6(array1(0), 9, 2596)
            string2 = getScramblekeyNew6(array1(1), 2, 399)
            string3 = getScramblekeyNew6(array1(2), NoofUser, 5)

            strpath = fp.ReadLine()
            array1 = Split(strpath, "-", -1, CompareMethod.Text)

            Dim string4, string5, string6 As String

            string4 = array1(0)
            string5 = array1(1)
            string6 = array1(2)

            Dim key1, Key2, Key3 As String
            key1 = generatingKey6(string4, string1)
            Key2 = generatingKey6(string5, string2)
            Key3 = generatingKey6(string6, string3)

            strpath = fp.ReadLine()
            array1 = Split(strpath, "-", -1, CompareMethod.Text)
            If UCase(Trim(key1)) = UCase(Trim(array1(0))) And UCase(Trim(Key2)) = UCase(Trim(array1(1))) And UCase(Trim(Key3)) = UCase(Trim(array1(2))) Then
                RegistrySettingsMU2015 = True
            Else
                RegistrySettingsMU2015 = False
            End If

        End If
        fp.Close()
        fso = Nothing
        Exit Function
ErrHand:
        RegistrySettingsMU2015 = False
        Exit Function
    End Function
    ''' <summary>
    ''' Checks only regGQSettingsTTBS.ini in TDSPath, with no fallback location. It does not read
    ''' NoofUser and uses a constant third scramble argument, so the result depends only on the
    ''' file's first three lines.
    ''' </summary>
    Private Function RegistrySettings2012(ByVal TDSPath As String) As Boolean
        On Error GoTo ErrHand
        Dim fso As New Scripting.FileSystemObject
        Dim fp As StreamReader
        Dim pathString As String
        pathString = TDSPath & "\regGQSettingsTTBS.ini"
        If fso.FileExists(pathString) Then
            fp = New StreamReader(pathString)
        Else
            RegistrySettings2012 = False
            Exit Function
        End If
        ' IsCombo is reset only once the file has been found and opened.
        Dim strpath As String = fp.ReadLine()
        IsCombo = False
        If Len(strpath) > 0 Then
            Dim array1 As Object
            array1 = Split(strpath, "-", -1, CompareMethod.Text)
            Dim string1, string2, string3 As String
            string1 = getScramblekeyNew6(array1(0), 7, 2506)
            string2 = getScramblekeyNew6(array1(1), 1, 198)
            ' The third seed's arguments are constants here, unlike the editions that mix in the
            ' user count.
            string3 = getScramblekeyNew6(array1(2), 2, 4)

            strpath = fp.ReadLine()
            array1 = Split(strpath, "-", -1, CompareMethod.Text)
            Dim string4, string5, string6 As String
            string4 = array1(0)
            string5 = array1(1)
            string6 = array1(2)
            Dim key1, Key2, Key3 As String
            key1 = generatingKey6(string4, string1)
            Key2 = generatingKey6(string5, string2)
            Key3 = generatingKey6(string6, string3)

            strpath = fp.ReadLine()
            array1 = Split(strpath, "-", -1, CompareMethod.Text)
            ' Both outcomes return directly from inside this block, so the function exits before
            ' reaching the shared Exit Function below.
            If UCase(Trim(key1)) = UCase(Trim(array1(0))) And UCase(Trim(Key2)) = UCase(Trim(array1(1))) And UCase(Trim(Key3)) = UCase(Trim(array1(2))) Then
                RegistrySettings2012 = True
                Exit Function
            Else
                RegistrySettings2012 = False
                Exit Function
            End If

        End If
        ' Reached only when the first line is empty, leaving the default result False.
        Exit Function
ErrHand:
        RegistrySettings2012 = False
        Exit Function
    End Function
    ''' <summary>
    ''' Same flow as the 2012 check but for regGQSettingsTFBS.ini in TDSPath, with its own constant
    ''' scramble arguments. Missing file, empty first line, mismatch or error all give False.
    ''' </summary>
    Private Function RegistrySettings2013(ByVal TDSPath As String) As Boolean
        On Error GoTo ErrHand
        Dim fso As New Scripting.FileSystemObject
        Dim fp As StreamReader
        Dim pathString As String
        pathString = TDSPath & "\regGQSettingsTFBS.ini"
        If fso.FileExists(pathString) Then
            fp = New StreamReader(pathString)
        Else
            RegistrySettings2013 = False
            Exit Function
        End If
        Dim strpath As String = fp.ReadLine()
        IsCombo = False
        If Len(strpath) > 0 Then
            Dim array1 As Object
            array1 = Split(strpath, "-", -1, CompareMethod.Text)
            Dim string1, string2, string3 As String
            string1 = getScramblekeyNew6(array1(0), 8, 2507)
            string2 = getScramblekeyNew6(array1(1), 2, 199)
            ' The third seed uses constant arguments, so NoofUser plays no part in this edition's
            ' check.
            string3 = getScramblekeyNew6(array1(2), 3, 5)

            strpath = fp.ReadLine()
            array1 = Split(strpath, "-", -1, CompareMethod.Text)
            Dim string4, string5, string6 As String
            string4 = array1(0)
            string5 = array1(1)
            string6 = array1(2)
            Dim key1, Key2, Key3 As String
            key1 = generatingKey6(string4, string1)
            Key2 = generatingKey6(string5, string2)
            Key3 = generatingKey6(string6, string3)

            strpath = fp.ReadLine()
            array1 = Split(strpath, "-", -1, CompareMethod.Text)
            ' All three trimmed, upper-cased key pairs must be equal for True. A third line with
            ' fewer than three fields raises an error and goes to ErrHand.
            If UCase(Trim(key1)) = UCase(Trim(array1(0))) And UCase(Trim(Key2)) = UCase(Trim(array1(1))) And UCase(Trim(Key3)) = UCase(Trim(array1(2))) Then
                RegistrySettings2013 = True
                Exit Function
            Else
                RegistrySettings2013 = False
                Exit Function
            End If

        End If
        Exit Function
ErrHand:
        RegistrySettings2013 = False
        Exit Function
    End Function

End Module
