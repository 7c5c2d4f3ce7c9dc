' Verifies a registration settings file for three product variants by reading a dash-separated
' text file and checking that values generated from its first two lines reproduce its third line.
' Each function first finds the file: the 2017 check looks in the given folder and then a fixed
' folder on the system drive, and the two later checks try up to eight install folders in a fixed
' order. A second reader reopens the file only to read its fourth line into the shared NoofUser
' value, so the main reader still starts at line one. The main reader passes line one's fields to
' getScramblekeyNew6 as seeds, runs line two's fields with those keys through generatingKey6, and
' compares the three results with line three's fields, ignoring case and surrounding spaces. Any
' runtime error, such as a line with too few fields, reaches the error handler and yields False,
' and the later checks also set the shared ServerDotnet flag to match their result.
Partial Module mdlregistrationcheck

    ''' <summary>
    ''' Returns True only when all three generated values match line three. A missing file, an empty
    ''' first line or any runtime error leaves the result at False.
    ''' </summary>
    Private Function RegistrySettingsMU2017(ByVal TDSPath As String) As Boolean
        Dim ObjStream As System.IO.StreamReader
        Dim streambackp As System.IO.StreamReader
        Dim FS As Scripting.FileSystemObject
        Dim arr As Object
        Dim Sl As String
        Dim FilePath As String
        Dim Key1 As String, key2 As String, key3 As String, S1 As String, s2 As String, s3 As String
        Dim Q1 As String, q2 As String, q3 As String

        On Error GoTo Err_Handler

        FS = New Scripting.FileSystemObject

        ' The folder passed in as TDSPath is tried first, and the fallback below is used only when
        ' no file is found there.
        FilePath = TDSPath & "\" & "regGQSettingsSEBM.ini"

        If FS.FileExists(FilePath) = False Then
            ' Left(..., 2) keeps only the drive part of the Windows folder path, so "C:\Windows"
            ' gives "C:" and the fallback folder sits on the system drive.
            FilePath = Left(FS.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\" & "regGQSettingsSEBM.ini"
        End If

        If FS.FileExists(FilePath) = True Then
            ObjStream = New System.IO.StreamReader(FilePath)
            ' A second reader is opened on the same file so it can skip ahead to line four while
            ' ObjStream stays at line one for the key lines.
            streambackp = New System.IO.StreamReader(FilePath)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            ' Val reads the leading number and gives 0 for an empty or non-numeric line. That
            ' value later feeds the third key, so editing line four changes key3 and therefore s3.
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()

        Else
            Return False
        End If

        ' Line one holds three dash-separated seed fields, one for each key.
        Sl = ObjStream.ReadLine

        IsCombo = False
        ' When the first line is empty no check is made, and the function returns its default
        ' False. IsCombo is cleared either way.
        If Len(Sl) > 0 Then
            ' If a line has fewer than three fields, arr(2) raises an error, which jumps to
            ' Err_Handler and returns False.
            arr = Split(Sl, "-", , CompareMethod.Text)

            ' Each seed field gets its own constant arguments. Only the third call depends on file
            ' content beyond line one, through NoofUser.
            Key1 = getScramblekeyNew6(arr(0), 4, 6576)
            key2 = getScramblekeyNew6(arr(1), 6, 589)
            key3 = getScramblekeyNew6(arr(2), CInt(NoofUser), 5)

            Sl = ObjStream.ReadLine()
            arr = Split(Sl, "-", , CompareMethod.Text)

            Q1 = arr(0)
            q2 = arr(1)
            q3 = arr(2)
            ' Line two's fields are paired position by position with the matching key. For
            ' example, field two goes with key2.
            S1 = generatingKey6(Q1, Key1)
            s2 = generatingKey6(q2, key2)
            s3 = generatingKey6(q3, key3)

            Sl = ObjStream.ReadLine

            arr = Split(Sl, "-", , CompareMethod.Text)


            ' Each pair is trimmed and upper-cased before comparing, so " ab " on line three
            ' matches a generated "AB". And evaluates all three comparisons.
            If UCase(Trim(S1)) = UCase(Trim(arr(0))) And UCase(Trim(s2)) = UCase(Trim(arr(1))) And UCase(Trim(s3)) = UCase(Trim(arr(2))) Then
                RegistrySettingsMU2017 = True
            Else
                RegistrySettingsMU2017 = False
            End If
        End If
        ' The main reader is closed only on this normal path. The error path below returns without
        ' closing it.
        ObjStream.Close()
        FS = Nothing
        Exit Function
' Reached from any runtime error after On Error, including file-open failures and missing fields.
' NoofUser may already hold the line-four value.
Err_Handler:
        RegistrySettingsMU2017 = False
    End Function
    ''' <summary>
    ''' Runs the same three-line check against regGQSettingsENBM.ini, but searches several install
    ''' folders and records the outcome in the shared ServerDotnet flag.
    ''' </summary>
    Private Function RegistrySettingsMU2018Dotnet(ByVal TDSPath As String) As Boolean
        Dim ObjStream As System.IO.StreamReader
        Dim streambackp As System.IO.StreamReader
        Dim FS As Scripting.FileSystemObject
        Dim arr As Object
        Dim Sl As String
        Dim FilePath As String, FilePath1 As String, FilePath2 As String, FilePath3 As String, FilePath4 As String, Filepath5 As String, FilePath6 As String, FilePath7 As String
        Dim Key1 As String, key2 As String, key3 As String, S1 As String, s2 As String, s3 As String, T As Integer
        Dim Q1 As String, q2 As String, q3 As String

        On Error GoTo Err_Handler

        FS = New Scripting.FileSystemObject

        ' Replace removes every occurrence of "Settings" from TDSPath before the Config folder is
        ' appended. When that xml file exists, four candidate folders use the drive letter from
        ' Getcombodrivename plus ":", and four use the system drive.
        If FS.FileExists(Replace(TDSPath, "Settings", "") & "\Config\" & "MySqlPathDrive.xml") = True Then

            FilePath = Getcombodrivename(TDSPath) & ":\Program Files\Brasatia\Web-E-TDSServer\Settings"
            FilePath1 = Getcombodrivename(TDSPath) & ":\Program Files (x86)\Brasatia\Web-E-TDSServer\Settings"
            FilePath6 = Getcombodrivename(TDSPath) & ":\Program Files (x86)\Brasatia Galretec Pvt. Ltd\web E-TDS GoldQuarterly\Settings"
            FilePath7 = Getcombodrivename(TDSPath) & ":\Program Files\Brasatia Galretec Pvt. Ltd\web E-TDS GoldQuarterly\Settings"

            FilePath2 = Left(FS.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\Brasatia\Web-E-TDSServer\Settings"
            FilePath3 = Left(FS.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files (x86)\Brasatia\Web-E-TDSServer\Settings"
            FilePath4 = Left(FS.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files (x86)\Brasatia Galretec Pvt. Ltd\web E-TDS GoldQuarterly\Settings"
            Filepath5 = Left(FS.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\Brasatia Galretec Pvt. Ltd\web E-TDS GoldQuarterly\Settings"

        Else

            ' In this branch only two candidates are set. FilePath2 through FilePath7 stay
            ' Nothing, so after the file name is appended each is just a backslash plus the file
            ' name, and they are still probed as paths from the current drive's root.
            FilePath = Left(FS.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\Brasatia\Web-E-TDSServer\Settings"
            FilePath1 = Left(FS.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files (x86)\Brasatia\Web-E-TDSServer\Settings"

        End If

        FilePath = FilePath & "\" & "regGQSettingsENBM.ini"
        FilePath1 = FilePath1 & "\" & "regGQSettingsENBM.ini"
        FilePath2 = FilePath2 & "\" & "regGQSettingsENBM.ini"
        FilePath3 = FilePath3 & "\" & "regGQSettingsENBM.ini"
        FilePath4 = FilePath4 & "\" & "regGQSettingsENBM.ini"
        Filepath5 = Filepath5 & "\" & "regGQSettingsENBM.ini"
        FilePath6 = FilePath6 & "\" & "regGQSettingsENBM.ini"
        FilePath7 = FilePath7 & "\" & "regGQSettingsENBM.ini"

        ' Candidates are tried in order FilePath, FilePath1 through Filepath5, then FilePath6 and
        ' FilePath7, and the first existing file wins. Every branch reads line four the same way.
        If FS.FileExists(FilePath) = True Then
            ObjStream = New System.IO.StreamReader(FilePath)
            streambackp = New System.IO.StreamReader(FilePath)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        ElseIf FS.FileExists(FilePath1) = True Then

            ObjStream = New System.IO.StreamReader(FilePath1)
            streambackp = New System.IO.StreamReader(FilePath1)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        ElseIf FS.FileExists(FilePath2) = True Then
            ObjStream = New System.IO.StreamReader(FilePath2)
            streambackp = New System.IO.StreamReader(FilePath2)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        ElseIf FS.FileExists(FilePath3) = True Then
            ObjStream = New System.IO.StreamReader(FilePath3)
            streambackp = New System.IO.StreamReader(FilePath3)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        ElseIf FS.FileExists(FilePath4) = True Then
            ObjStream = New System.IO.StreamReader(FilePath4)
            streambackp = New System.IO.StreamReader(FilePath4)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        ElseIf FS.FileExists(Filepath5) = True Then
            ObjStream = New System.IO.StreamReader(Filepath5)
            streambackp = New System.IO.StreamReader(Filepath5)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        ElseIf FS.FileExists(FilePath6) = True Then
            ObjStream = New System.IO.StreamReader(FilePath6)
            streambackp = New System.IO.StreamReader(FilePath6)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        ElseIf FS.FileExists(FilePath7) = True Then
            ObjStream = New System.IO.StreamReader(FilePath7)
            streambackp = New System.IO.StreamReader(FilePath7)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        Else
            ' When no candidate exists, False is returned before either shared flag is touched.
            Return False
        End If


        Sl = ObjStream.ReadLine

        ' Both shared flags are cleared here, so ServerDotnet ends up True only when every
        ' comparison below succeeds.
        IsCombo = False
        ServerDotnet = False
        If Len(Sl) > 0 Then
            arr = Split(Sl, "-", , CompareMethod.Text)

            Key1 = getScramblekeyNew6(arr(0), 4, 6589)
            key2 = getScramblekeyNew6(arr(1), 6, 555)
            ' T is not assigned in this method, so this call gets the Integer default 0 where the
            ' 2017 check passes the user count. NoofUser is read above but does not feed the keys
            ' here.
            key3 = getScramblekeyNew6(arr(2), T, 5)

            Sl = ObjStream.ReadLine()
            arr = Split(Sl, "-", , CompareMethod.Text)

            ' Here the S variables hold line two's inputs and the Q variables hold the generated
            ' values, the reverse of the 2017 method's naming. The flow is the same.
            S1 = arr(0)
            s2 = arr(1)
            s3 = arr(2)

            Q1 = generatingKey6(S1, Key1)
            q2 = generatingKey6(s2, key2)
            q3 = generatingKey6(s3, key3)

            Sl = ObjStream.ReadLine

            arr = Split(Sl, "-", , CompareMethod.Text)


            ' Uses the same trimmed, case-insensitive, all-three comparison as the 2017 check. The
            ' result is mirrored into ServerDotnet.
            If UCase(Trim(Q1)) = UCase(Trim(arr(0))) And UCase(Trim(q2)) = UCase(Trim(arr(1))) And UCase(Trim(q3)) = UCase(Trim(arr(2))) Then
                RegistrySettingsMU2018Dotnet = True
                ServerDotnet = True
            Else
                RegistrySettingsMU2018Dotnet = False
                ServerDotnet = False
            End If
        End If
        ObjStream.Close()
        FS = Nothing
        Exit Function
' ServerDotnet is left as it stands. It keeps its earlier value if the error happened before it
' was cleared, for example while opening the file, and stays False after that.
Err_Handler:
        RegistrySettingsMU2018Dotnet = False
    End Function

    ''' <summary>
    ''' Identical to the 2018 check except that it looks for regGQSettingsNTBM.ini. It uses the same
    ''' seed constants, so both methods accept a file with the same content.
    ''' </summary>
    Private Function RegistrySettingsMU2019Dotnet(ByVal TDSPath As String) As Boolean
        Dim ObjStream As System.IO.StreamReader
        Dim streambackp As System.IO.StreamReader
        Dim FS As Scripting.FileSystemObject
        Dim arr As Object
        Dim Sl As String
        Dim FilePath As String, FilePath1 As String, FilePath2 As String, FilePath3 As String, FilePath4 As String, Filepath5 As String, FilePath6 As String, FilePath7 As String
        Dim Key1 As String, key2 As String, key3 As String, S1 As String, s2 As String, s3 As String, T As Integer
        Dim Q1 As String, q2 As String, q3 As String

        On Error GoTo Err_Handler

        FS = New Scripting.FileSystemObject

        ' The same eight-folder search is used. The drive-letter candidates apply only when the
        ' Config xml file exists beside TDSPath with "Settings" removed.
        If FS.FileExists(Replace(TDSPath, "Settings", "") & "\Config\" & "MySqlPathDrive.xml") = True Then

            FilePath = Getcombodrivename(TDSPath) & ":\Program Files\Brasatia\Web-E-TDSServer\Settings"
            FilePath1 = Getcombodrivename(TDSPath) & ":\Program Files (x86)\Brasatia\Web-E-TDSServer\Settings"
            FilePath6 = Getcombodrivename(TDSPath) & ":\Program Files (x86)\Brasatia Galretec Pvt. Ltd\web E-TDS GoldQuarterly\Settings"
            FilePath7 = Getcombodrivename(TDSPath) & ":\Program Files\Brasatia Galretec Pvt. Ltd\web E-TDS GoldQuarterly\Settings"

            FilePath2 = Left(FS.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\Brasatia\Web-E-TDSServer\Settings"
            FilePath3 = Left(FS.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files (x86)\Brasatia\Web-E-TDSServer\Settings"
            FilePath4 = Left(FS.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files (x86)\Brasatia Galretec Pvt. Ltd\web E-TDS GoldQuarterly\Settings"
            Filepath5 = Left(FS.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\Brasatia Galretec Pvt. Ltd\web E-TDS GoldQuarterly\Settings"

        Else

            ' As in the 2018 check, the other six candidates remain Nothing here and are probed as
            ' a bare root-relative file name.
            FilePath = Left(FS.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\Brasatia\Web-E-TDSServer\Settings"
            FilePath1 = Left(FS.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files (x86)\Brasatia\Web-E-TDSServer\Settings"

        End If

        FilePath = FilePath & "\" & "regGQSettingsNTBM.ini"
        FilePath1 = FilePath1 & "\" & "regGQSettingsNTBM.ini"
        FilePath2 = FilePath2 & "\" & "regGQSettingsNTBM.ini"
        FilePath3 = FilePath3 & "\" & "regGQSettingsNTBM.ini"
        FilePath4 = FilePath4 & "\" & "regGQSettingsNTBM.ini"
        Filepath5 = Filepath5 & "\" & "regGQSettingsNTBM.ini"
        FilePath6 = FilePath6 & "\" & "regGQSettingsNTBM.ini"
        FilePath7 = FilePath7 & "\" & "regGQSettingsNTBM.ini"

        ' The first existing candidate in the fixed order is opened. Its fourth line is read into
        ' NoofUser by a separate reader.
        If FS.FileExists(FilePath) = True Then
            ObjStream = New System.IO.StreamReader(FilePath)
            streambackp = New System.IO.StreamReader(FilePath)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        ElseIf FS.FileExists(FilePath1) = True Then

            ObjStream = New System.IO.StreamReader(FilePath1)
            streambackp = New System.IO.StreamReader(FilePath1)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        ElseIf FS.FileExists(FilePath2) = True Then
            ObjStream = New System.IO.StreamReader(FilePath2)
            streambackp = New System.IO.StreamReader(FilePath2)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        ElseIf FS.FileExists(FilePath3) = True Then
            ObjStream = New System.IO.StreamReader(FilePath3)
            streambackp = New System.IO.StreamReader(FilePath3)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        ElseIf FS.FileExists(FilePath4) = True Then
            ObjStream = New System.IO.StreamReader(FilePath4)
            streambackp = New System.IO.StreamReader(FilePath4)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        ElseIf FS.FileExists(Filepath5) = True Then
            ObjStream = New System.IO.StreamReader(Filepath5)
            streambackp = New System.IO.StreamReader(Filepath5)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        ElseIf FS.FileExists(FilePath6) = True Then
            ObjStream = New System.IO.StreamReader(FilePath6)
            streambackp = New System.IO.StreamReader(FilePath6)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        ElseIf FS.FileExists(FilePath7) = True Then
            ObjStream = New System.IO.StreamReader(FilePath7)
            streambackp = New System.IO.StreamReader(FilePath7)

            streambackp.ReadLine()
            streambackp.ReadLine()
            streambackp.ReadLine()
            NoofUser = Val(streambackp.ReadLine())
            streambackp.Close()
            streambackp.Dispose()
        Else
            Return False
        End If


        Sl = ObjStream.ReadLine

        ' Both flags are reset before comparing, so a failed match also leaves ServerDotnet False.
        IsCombo = False
        ServerDotnet = False
        If Len(Sl) > 0 Then
            arr = Split(Sl, "-", , CompareMethod.Text)

            Key1 = getScramblekeyNew6(arr(0), 4, 6589)
            key2 = getScramblekeyNew6(arr(1), 6, 555)
            ' T is again unassigned, so the third key is derived with 0 rather than the user
            ' count.
            key3 = getScramblekeyNew6(arr(2), T, 5)

            Sl = ObjStream.ReadLine()
            arr = Split(Sl, "-", , CompareMethod.Text)

            S1 = arr(0)
            s2 = arr(1)
            s3 = arr(2)

            ' Line two's inputs are transformed with the keys from line one, position by position.
            Q1 = generatingKey6(S1, Key1)
            q2 = generatingKey6(s2, key2)
            q3 = generatingKey6(s3, key3)

            Sl = ObjStream.ReadLine

            arr = Split(Sl, "-", , CompareMethod.Text)


            ' All three generated values must equal line three's fields after trimming and
            ' upper-casing for the check to pass.
            If UCase(Trim(Q1)) = UCase(Trim(arr(0))) And UCase(Trim(q2)) = UCase(Trim(arr(1))) And UCase(Trim(q3)) = UCase(Trim(arr(2))) Then
                RegistrySettingsMU2019Dotnet = True
                ServerDotnet = True
            Else
                RegistrySettingsMU2019Dotnet = False
                ServerDotnet = False
            End If
        End If
        ObjStream.Close()
        FS = Nothing
        Exit Function
Err_Handler:
        RegistrySettingsMU2019Dotnet = False
    End Function

End Module
