' Verifies a registration kept in a small settings .ini file by recomputing three expected codes
' and comparing them with codes stored in that file. Each function looks for its own file name,
' first at a location derived from TDSPath and otherwise under Program Files on the Windows drive.
' Most of them read the file's fourth line into the shared NoofUser value. The first three
' dash-separated lines then drive the check: the first line is scrambled with getScramblekeyNew6,
' the second is combined with those results through generatingKey6 or generatingKey6Combo, and the
' third must match. Any runtime error returns False, and IsCombo records which kind of
' registration succeeded.
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows.Forms.Application
Imports Microsoft.VisualBasic.Compatibility
Imports System.Drawing.Color

Partial Module mdlregistrationcheck
    ''' <summary>
    ''' The combo check for the FFBM file. The folder is chosen by whether Config\MySqlPathDrive.xml
    ''' exists beside TDSPath once every "Settings" substring is removed from it. On a full match it
    ''' returns True and sets IsCombo; in every other case it returns False.
    ''' </summary>
    Private Function RegistrySettingsMU2014Combo(ByVal TDSPath As String) As Boolean

        On Error GoTo ErrRead

        Dim fso As New Scripting.FileSystemObject
        Dim stream As StreamReader
        Dim User As String
        Dim ts As String

        Dim path As String
        If fso.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            ' The result of Getcombodrivename is followed by ":\", so it must yield a bare drive
            ' letter for the path to be valid.
            path = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            ' Left(...,2) keeps only the drive of the Windows folder; for example, "C:\Windows"
            ' gives "C:".
            path = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If

        If Not fso.FolderExists(path) Then
            ' If the parent folders are missing, CreateFolder raises an error, which jumps to
            ' ErrRead and returns False.
            fso.CreateFolder(path)
        End If

        path = path & "\regGQSettingsFFBM.ini"

        If Not (fso.FileExists(path)) Then
            ' Falls back to the Windows drive when the combo drive holds no file. When both
            ' resolve to the same drive, this is the same path again.
            path = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\regGQSettingsFFBM.ini"
        End If
        If fso.FileExists(path) Then
            stream = New StreamReader(path)
            ' A second reader skips three lines to fetch the user count from line four, leaving
            ' stream positioned at line one for the code lines. Val gives 0 for text that doesn't
            ' start with a number.
            Dim streamnew As StreamReader = New StreamReader(path)
            streamnew.ReadLine()
            streamnew.ReadLine()
            streamnew.ReadLine()
            NoofUser = Val(streamnew.ReadLine)
            streamnew.Close()
            streamnew.Dispose()
        Else
            Return False
        End If

        ' A missing or empty first line has length 0. It skips the whole check and leaves the
        ' function's default result of False.
        User = stream.ReadLine
        If Len(User) > 0 Then
            Dim u As Object
            Dim im, sm As String
            u = Split(User, "-", -1, CompareMethod.Text)
            ' The first field must fall in one of three half-open ranges: for example, 808123 is
            ' accepted but 808750 is not. All three branches use identical parameters. Outside the
            ' ranges, im, sm and ts stay unset and are passed on as Nothing, so the comparison can
            ' still run.
            If (Val(u(0)) >= 808000 And Val(u(0)) < 808750) Then
                im = getScramblekeyNew6(u(0), 2, 2544)
                sm = getScramblekeyNew6(u(1), 9, 641)
                ts = getScramblekeyNew6(u(2), NoofUser, 93)
            ElseIf (Val(u(0)) >= 830000 And Val(u(0)) < 830750) Then
                im = getScramblekeyNew6(u(0), 2, 2544)
                sm = getScramblekeyNew6(u(1), 9, 641)
                ts = getScramblekeyNew6(u(2), NoofUser, 93)
            ElseIf (Val(u(0)) >= 855000 And Val(u(0)) < 855750) Then
                im = getScramblekeyNew6(u(0), 2, 2544)
                sm = getScramblekeyNew6(u(1), 9, 641)
                ts = getScramblekeyNew6(u(2), NoofUser, 93)
            End If
            ' The second line supplies the values combined with the scrambled keys. A line with
            ' fewer than three dash-separated fields makes u(2) fail, which ends in ErrRead.
            User = stream.ReadLine
            u = Split(User, "-", -1, CompareMethod.Text)
            Dim I, S, T As String
            I = u(0)
            S = u(1)
            T = u(2)


            Dim IM1 As String = generatingKey6Combo(I, im)
            Dim SM1 As String = generatingKey6Combo(S, sm)
            Dim TS1 As String = generatingKey6Combo(T, ts)

            User = stream.ReadLine
            u = Split(User, "-", -1, CompareMethod.Text)
            ' Comparison ignores surrounding spaces and case, so " ab12 " matches "AB12". All
            ' three parts must match.
            If UCase(Trim(IM1)) = UCase(Trim(u(0))) And UCase(Trim(SM1)) = UCase(Trim(u(1))) And UCase(Trim(TS1)) = UCase(Trim(u(2))) Then
                RegistrySettingsMU2014Combo = True
                IsCombo = True
            Else
                RegistrySettingsMU2014Combo = False
            End If
        End If
        stream.Close()
        fso = Nothing
        Exit Function
ErrRead:
        Return False
    End Function
    ''' <summary>
    ''' The combo check for the ETBM file. Folder selection and the fallback are the same as the
    ''' FFBM combo check, but there is no range test on the first field and only one fixed parameter
    ''' set is used.
    ''' </summary>
    Private Function RegistrySettingsMU2011Combo(ByVal TDSPath As String) As Boolean

        On Error GoTo ErrRead

        Dim fso As New Scripting.FileSystemObject
        Dim stream As StreamReader
        Dim User As String
        Dim u As Object

        Dim path As String
        If fso.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            path = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            path = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If

        If Not fso.FolderExists(path) Then
            fso.CreateFolder(path)
        End If

        path = path & "\regGQSettingsETBM.ini"

        If Not (fso.FileExists(path)) Then
            path = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\regGQSettingsETBM.ini"
        End If
        If fso.FileExists(path) Then
            stream = New StreamReader(path)
            Dim streamnew As StreamReader = New StreamReader(path)
            streamnew.ReadLine()
            streamnew.ReadLine()
            streamnew.ReadLine()
            NoofUser = Val(streamnew.ReadLine)
            streamnew.Close()
            streamnew.Dispose()
        Else
            Return False
        End If

        User = stream.ReadLine
        If Len(User) > 0 Then
            Dim im, sm, ts, I, S, T As String
            u = Split(User, "-", -1, CompareMethod.Text)
            im = getScramblekeyNew6(u(0), 7, 1168)
            sm = getScramblekeyNew6(u(1), 1, 320)
            ' The third key depends on NoofUser, which was just read from line four. A changed
            ' user count in the file therefore changes the expected third code.
            ts = getScramblekeyNew6(u(2), NoofUser, 79)
            User = stream.ReadLine
            u = Split(User, "-", -1, CompareMethod.Text)
            I = u(0)
            S = u(1)
            T = u(2)
            Dim IM1 As String = generatingKey6Combo(I, im)
            Dim SM1 As String = generatingKey6Combo(S, sm)
            Dim TS1 As String = generatingKey6Combo(T, ts)

            User = stream.ReadLine
            u = Split(User, "-", -1, CompareMethod.Text)
            If UCase(Trim(IM1)) = UCase(Trim(u(0))) And UCase(Trim(SM1)) = UCase(Trim(u(1))) And UCase(Trim(TS1)) = UCase(Trim(u(2))) Then
                RegistrySettingsMU2011Combo = True
                IsCombo = True
            Else
                RegistrySettingsMU2011Combo = False
            End If
        End If
        stream.Close()
        fso = Nothing
        Exit Function
ErrRead:
        Return False
    End Function
    ''' <summary>
    ''' Checks the TTBM file. Unlike its siblings, it never reads line four, so the third key uses
    ''' whatever NoofUser currently holds. Its result therefore depends on an earlier call having
    ''' set that value.
    ''' </summary>
    Private Function RegistrySettingsMU2012(ByVal TDSPath As String) As Boolean

        On Error GoTo ErrRead

        Dim fso As New Scripting.FileSystemObject
        Dim stream As StreamReader
        Dim User As String

        ' The file is looked for directly inside TDSPath, with no drive lookup and no folder
        ' creation.
        Dim path As String = TDSPath & "\regGQSettingsTTBM.ini"
        If Not (fso.FileExists(path)) Then
            path = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\regGQSettingsTTBM.ini"
        End If

        If (fso.FileExists(path)) = False Then
            Return False
        End If
        stream = New StreamReader(path)
        User = stream.ReadLine
        ' Cleared once the file has opened and before any comparison, so a failed check here also
        ' clears a combo flag set by an earlier call.
        IsCombo = False
        If Len(User) > 0 Then
            Dim u As Object
            u = Split(User, "-", -1, CompareMethod.Text)
            Dim im As String = getScramblekeyNew6(u(0), 7, 2506)
            Dim sm As String = getScramblekeyNew6(u(1), 1, 198)
            Dim ts As String = getScramblekeyNew6(u(2), NoofUser, 4)
            User = stream.ReadLine
            u = Split(User, "-", -1, CompareMethod.Text)
            Dim I, S, T As String
            I = u(0)
            S = u(1)
            T = u(2)
            ' The non-combo checks use generatingKey6 instead of generatingKey6Combo. That means
            ' the same second line yields different expected codes in the two families.
            Dim IM1 As String = generatingKey6(I, im)
            Dim SM1 As String = generatingKey6(S, sm)
            Dim TS1 As String = generatingKey6(T, ts)
            User = stream.ReadLine
            u = Split(User, "-", -1, CompareMethod.Text)
            If UCase(Trim(IM1)) = UCase(Trim(u(0))) And UCase(Trim(SM1)) = UCase(Trim(u(1))) And UCase(Trim(TS1)) = UCase(Trim(u(2))) Then
                RegistrySettingsMU2012 = True
            Else
                RegistrySettingsMU2012 = False
            End If
        End If
        stream.Close()
        fso = Nothing
        Exit Function
ErrRead:
        Return False
    End Function
    ''' <summary>
    ''' Checks the same FFBM file name as the combo variant, but looks for it beside TDSPath and
    ''' uses its own scramble parameters with generatingKey6. So one file can pass one check and
    ''' fail the other.
    ''' </summary>
    Private Function RegistrySettingsMU2014(ByVal TDSPath As String) As Boolean
        On Error GoTo ErrRead

        Dim fso As New Scripting.FileSystemObject
        Dim stream As StreamReader
        Dim User As String

        Dim path As String = TDSPath & "\regGQSettingsFFBM.ini"
        If Not (fso.FileExists(path)) Then
            path = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\regGQSettingsFFBM.ini"
        End If
        If fso.FileExists(path) Then
            stream = New StreamReader(path)
            Dim streamnew As StreamReader = New StreamReader(path)
            streamnew.ReadLine()
            streamnew.ReadLine()
            streamnew.ReadLine()
            ' Refreshes the shared NoofUser before the keys are built. Later calls that don't read
            ' it themselves will see this value.
            NoofUser = Val(streamnew.ReadLine)
            streamnew.Close()
            streamnew.Dispose()
        Else
            Return False
        End If
        User = stream.ReadLine
        IsCombo = False
        If Len(User) > 0 Then
            Dim u As Object
            u = Split(User, "-", -1, CompareMethod.Text)
            Dim im As String = getScramblekeyNew6(u(0), 9, 2596)
            Dim sm As String = getScramblekeyNew6(u(1), 2, 399)
            ' Only the third key takes NoofUser as its second argument. The other two keys use
            ' fixed values.
            Dim ts As String = getScramblekeyNew6(u(2), NoofUser, 5)
            User = stream.ReadLine
            u = Split(User, "-", -1, CompareMethod.Text)
            Dim I, S, T As String
            I = u(0)
            S = u(1)
            T = u(2)
            Dim IM1 As String = generatingKey6(I, im)
            Dim SM1 As String = generatingKey6(S, sm)
            Dim TS1 As String = generatingKey6(T, ts)
            User = stream.ReadLine
            u = Split(User, "-", -1, CompareMethod.Text)
            If UCase(Trim(IM1)) = UCase(Trim(u(0))) And UCase(Trim(SM1)) = UCase(Trim(u(1))) And UCase(Trim(TS1)) = UCase(Trim(u(2))) Then
                RegistrySettingsMU2014 = True
            Else
                RegistrySettingsMU2014 = False
            End If
        End If
        stream.Close()
        fso = Nothing
        Exit Function
ErrRead:
        Return False
    End Function
    ''' <summary>
    ''' Checks the ENBM file in the same way as the FFBM non-combo check, with a different parameter
    ''' set. IsCombo is cleared once the file has opened.
    ''' </summary>
    Private Function RegistrySettingsMU2018(ByVal TDSPath As String) As Boolean
        On Error GoTo ErrRead

        Dim fso As New Scripting.FileSystemObject
        Dim stream As StreamReader
        Dim User As String

        Dim path As String = TDSPath & "\regGQSettingsENBM.ini"
        If Not (fso.FileExists(path)) Then
            path = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\regGQSettingsENBM.ini"
        End If
        If fso.FileExists(path) Then
            stream = New StreamReader(path)
            Dim streamnew As StreamReader = New StreamReader(path)
            streamnew.ReadLine()
            streamnew.ReadLine()
            streamnew.ReadLine()
            NoofUser = Val(streamnew.ReadLine)
            streamnew.Close()
            streamnew.Dispose()
        Else
            Return False
        End If
        User = stream.ReadLine
        IsCombo = False
        If Len(User) > 0 Then
            Dim u As Object
            u = Split(User, "-", -1, CompareMethod.Text)
            Dim im As String = getScramblekeyNew6(u(0), 4, 6589)
            Dim sm As String = getScramblekeyNew6(u(1), 6, 555)
            Dim ts As String = getScramblekeyNew6(u(2), NoofUser, 5)
            User = stream.ReadLine
            u = Split(User, "-", -1, CompareMethod.Text)
            Dim I, S, T As String
            I = u(0)
            S = u(1)
            T = u(2)
            Dim IM1 As String = generatingKey6(I, im)
            Dim SM1 As String = generatingKey6(S, sm)
            Dim TS1 As String = generatingKey6(T, ts)
            User = stream.ReadLine
            u = Split(User, "-", -1, CompareMethod.Text)
            ' All three recomputed codes must equal the third line's fields after trimming and
            ' uppercasing. If the third line is missing, indexing it raises an error and the
            ' function returns False.
            If UCase(Trim(IM1)) = UCase(Trim(u(0))) And UCase(Trim(SM1)) = UCase(Trim(u(1))) And UCase(Trim(TS1)) = UCase(Trim(u(2))) Then
                RegistrySettingsMU2018 = True
            Else
                RegistrySettingsMU2018 = False
            End If
        End If
        stream.Close()
        fso = Nothing
        Exit Function
ErrRead:
        Return False
    End Function
End Module
