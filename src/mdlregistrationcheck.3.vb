' Four private functions each check a settings file against values derived from its own contents,
' returning True and setting the shared IsCombo flag when they agree. Each picks a MySQL Server
' 5.0 Settings folder on the drive given by Getcombodrivename when a Config\MySqlPathDrive.xml
' sits beside TDSPath, or else on the Windows drive. It then reads the file's fourth line into the
' shared NoofUser. Next it scrambles the three dash-separated parts of line one, combines them
' with the three parts of line two, and compares the results with line three. The 2012 and 2013
' variants differ only in file name and constants; the 2018 and 2019 variants add logging, a
' different fallback file, a range check and the _2018 helpers.
Imports System.IO

Partial Module mdlregistrationcheck

    ''' <summary>
    ''' Returns True only when all three values built from lines one and two of
    ''' regGQSettingsTTBM.ini equal the three parts of line three. It returns False on a missing
    ''' file, an empty first line, a mismatch or any runtime error.
    ''' </summary>
    Private Function RegistrySettingsMU2012Combo(TDSPath As String) As Boolean
        ' Any runtime error jumps to e1 and returns False. This includes a line with fewer than
        ' three dash-separated parts, because indexing past the single element that Split gives
        ' for an empty or missing line fails.
        On Error GoTo e1
        Dim m_FSO As New Scripting.FileSystemObject
        Dim objStreamReaderclick, objStreamReaderclick1 As StreamReader
        Dim strApplicationName As String
        Dim strTopBottom As String

        Dim strActivationFilePath As String

        ' Replace removes every occurrence of "Settings" in TDSPath, not just a trailing one,
        ' before Config\MySqlPathDrive.xml is appended.
        If m_FSO.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") = True Then
            ' Getcombodrivename is expected to return a bare drive letter, since the colon is
            ' added here.
            strActivationFilePath = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            ' Left(..., 2) keeps only the drive of the Windows folder, so "C:\Windows" gives "C:".
            strActivationFilePath = Strings.Left(m_FSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If

        ' Creating the folder here means later steps never fail on a missing folder; a failure to
        ' create it goes to e1.
        If m_FSO.FolderExists(strActivationFilePath) = False Then
            m_FSO.CreateFolder(strActivationFilePath)
        End If
        strActivationFilePath = strActivationFilePath & "\regGQSettingsTTBM.ini"
        ' If the file is not in the chosen folder, the Windows-drive location is tried. When the
        ' XML was absent, that is the same path again.
        If (m_FSO.FileExists(strActivationFilePath) = False) Then
            strActivationFilePath = Strings.Left(m_FSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\regGQSettingsTTBM.ini"
        End If

        ' Two readers open the same file. The temporary one skips to line four for NoofUser, while
        ' objStreamReaderclick stays at line one for the sequential reads below.
        If (m_FSO.FileExists(strActivationFilePath) = True) Then
            objStreamReaderclick = New StreamReader(strActivationFilePath)
            Dim objStreamReaderclick3 As New StreamReader(strActivationFilePath)

            objStreamReaderclick3.ReadLine()
            objStreamReaderclick3.ReadLine()
            objStreamReaderclick3.ReadLine()
            ' Val yields 0 for a missing or non-numeric fourth line. NoofUser is module-level
            ' state, set before it is passed as the scramble argument for the third part of line
            ' one.
            NoofUser = Val(objStreamReaderclick3.ReadLine())
            objStreamReaderclick3.Close()
            objStreamReaderclick3.Dispose()
        Else
            ' No reader has been opened yet on this path, so nothing needs closing.
            Return False
        End If
        strApplicationName = objStreamReaderclick.ReadLine
        ' An empty or missing first line skips the comparison. The function result then stays at
        ' its default False, and the reader is still closed below.
        If Len(strApplicationName) > 0 Then
            Dim s() As Object = Split(strApplicationName, "-", , CompareMethod.Text)
            ' Each of the three parts of line one goes through getScramblekeyNew6 with its own
            ' pair of arguments. Only the third part depends on NoofUser.
            Dim strFilePath1 As String = getScramblekeyNew6(s(0), 5, (9466 - 3121))
            Dim strVolumeSerial1 As String = getScramblekeyNew6(s(1), 8, (9466 - 9316))
            Dim strComputerName1 As String = getScramblekeyNew6(s(2), NoofUser, (47 - 24))
            strApplicationName = objStreamReaderclick.ReadLine
            Dim s1() As Object = Split(strApplicationName, "-", , CompareMethod.Text)
            Dim strMotherBoardSerial As String = s1(0)
            Dim strHDSerialNo As String = s1(1)
            Dim strRamSerial As String = s1(2)

            ' The nth part of line two is combined with the nth scrambled value, so the order of
            ' parts on lines one and two must correspond.
            Dim strFilePath As String = generatingKey6Combo(strMotherBoardSerial, strFilePath1)
            Dim strVolumeSerial As String = generatingKey6Combo(strHDSerialNo, strVolumeSerial1)
            Dim strComputerName As String = generatingKey6Combo(strRamSerial, strComputerName1)

            strApplicationName = objStreamReaderclick.ReadLine
            Dim s2() As String = Split(strApplicationName, "-", , CompareMethod.Text)
            ' All three pairs must match after trimming and upper-casing, so "ab12 " equals
            ' "AB12". VB's And evaluates every comparison, so a line three with fewer than three
            ' parts errors out to e1 rather than returning False here.
            If UCase(Trim(strFilePath)) = UCase(Trim(s2(0))) And UCase(Trim(strVolumeSerial)) = UCase(Trim(s2(1))) And UCase(Trim(strComputerName)) = UCase(Trim(s2(2))) Then
                RegistrySettingsMU2012Combo = True
                ' IsCombo is only ever set to True here and is not reset on failure, so a True
                ' from an earlier call persists.
                IsCombo = True
            Else
                RegistrySettingsMU2012Combo = False
            End If
        End If
        ' Reached on both the matched and the unmatched paths once the main reader was opened.
        objStreamReaderclick.Close()
        m_FSO = Nothing
        Exit Function
e1:
        Return False
    End Function

    ''' <summary>
    ''' Same steps as the 2012 check, but against regGQSettingsTFBM.ini and with different scramble
    ''' arguments for the three parts of line one.
    ''' </summary>
    Private Function RegistrySettingsMU2013Combo(TDSPath As String) As Boolean
        On Error GoTo e1
        Dim m_FSO As New Scripting.FileSystemObject
        Dim objStreamReaderclick, objStreamReaderclick1 As StreamReader
        Dim strApplicationName As String
        Dim strTopBottom As String

        Dim strActivationFilePath As String

        If m_FSO.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") = True Then
            strActivationFilePath = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            strActivationFilePath = Strings.Left(m_FSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If

        If m_FSO.FolderExists(strActivationFilePath) = False Then
            m_FSO.CreateFolder(strActivationFilePath)
        End If
        strActivationFilePath = strActivationFilePath & "\regGQSettingsTFBM.ini"
        If (m_FSO.FileExists(strActivationFilePath) = False) Then
            strActivationFilePath = Strings.Left(m_FSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\regGQSettingsTFBM.ini"
        End If

        If (m_FSO.FileExists(strActivationFilePath) = True) Then
            objStreamReaderclick = New StreamReader(strActivationFilePath)
            Dim objStreamReaderclick3 As New StreamReader(strActivationFilePath)

            objStreamReaderclick3.ReadLine()
            objStreamReaderclick3.ReadLine()
            objStreamReaderclick3.ReadLine()
            NoofUser = Val(objStreamReaderclick3.ReadLine())
            objStreamReaderclick3.Close()
            objStreamReaderclick3.Dispose()
        Else
            Return False
        End If
        strApplicationName = objStreamReaderclick.ReadLine
        If Len(strApplicationName) > 0 Then
            Dim s() As Object = Split(strApplicationName, "-", , CompareMethod.Text)
            ' The arguments differ from the 2012 variant, so values written for one variant do not
            ' satisfy the other.
            Dim strFilePath1 As String = getScramblekeyNew6(s(0), 5, (9914 - 3515))
            Dim strVolumeSerial1 As String = getScramblekeyNew6(s(1), 8, (9914 - 8964))
            Dim strComputerName1 As String = getScramblekeyNew6(s(2), NoofUser, (53 - 25))
            strApplicationName = objStreamReaderclick.ReadLine
            Dim s1() As Object = Split(strApplicationName, "-", , CompareMethod.Text)
            Dim strMotherBoardSerial As String = s1(0)
            Dim strHDSerialNo As String = s1(1)
            Dim strRamSerial As String = s1(2)

            Dim strFilePath As String = generatingKey6Combo(strMotherBoardSerial, strFilePath1)
            Dim strVolumeSerial As String = generatingKey6Combo(strHDSerialNo, strVolumeSerial1)
            Dim strComputerName As String = generatingKey6Combo(strRamSerial, strComputerName1)

            strApplicationName = objStreamReaderclick.ReadLine
            Dim s2() As String = Split(strApplicationName, "-", , CompareMethod.Text)
            If UCase(Trim(strFilePath)) = UCase(Trim(s2(0))) And UCase(Trim(strVolumeSerial)) = UCase(Trim(s2(1))) And UCase(Trim(strComputerName)) = UCase(Trim(s2(2))) Then
                RegistrySettingsMU2013Combo = True
                ' A match here sets the same shared IsCombo flag as the other three checks.
                IsCombo = True
            Else
                RegistrySettingsMU2013Combo = False
            End If
        End If
        objStreamReaderclick.Close()
        m_FSO = Nothing
        Exit Function
e1:
        Return False
    End Function

    ''' <summary>
    ''' Follows the 2012 check, but logs the chosen folder, falls back to a differently named file,
    ''' and scrambles with the _2018 helpers only when the first part of line one is in range.
    ''' </summary>
    Private Function RegistrySettingsMU2018Combo(TDSPath As String) As Boolean
        On Error GoTo e1
        Dim m_FSO As New Scripting.FileSystemObject
        Dim objStreamReaderclick, objStreamReaderclick1 As StreamReader
        Dim strApplicationName As String
        Dim strTopBottom As String

        Dim strActivationFilePath As String

        If m_FSO.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") = True Then
            strActivationFilePath = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            strActivationFilePath = Strings.Left(m_FSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If
        ' Logged before the file name is appended, so the log shows the folder, not the file.
        CreateLog("Act.File path :" & strActivationFilePath, "Excel 24Q", "RegistrySettingsMU2018Combo")
        CreateLog("Step 3", "Step 3", "Generatefile -Act.File path - RegistrySettingsMU2018Combo :" & strActivationFilePath)

        If m_FSO.FolderExists(strActivationFilePath) = False Then
            m_FSO.CreateFolder(strActivationFilePath)
        End If
        strActivationFilePath = strActivationFilePath & "\regGQSettingsENBM.ini"
        If (m_FSO.FileExists(strActivationFilePath) = False) Then
            ' The fallback location uses regGQSettingsSSBM.ini, not the ENBM name tried first, so
            ' either file can satisfy this check.
            strActivationFilePath = Strings.Left(m_FSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\regGQSettingsSSBM.ini"
        End If

        If (m_FSO.FileExists(strActivationFilePath) = True) Then
            objStreamReaderclick = New StreamReader(strActivationFilePath)
            Dim objStreamReaderclick3 As New StreamReader(strActivationFilePath)

            objStreamReaderclick3.ReadLine()
            objStreamReaderclick3.ReadLine()
            objStreamReaderclick3.ReadLine()
            ' As in the other checks, this is read through a separate reader so
            ' objStreamReaderclick keeps its position at line one.
            NoofUser = Val(objStreamReaderclick3.ReadLine())
            objStreamReaderclick3.Close()
            objStreamReaderclick3.Dispose()
        Else
            Return False
        End If
        strApplicationName = objStreamReaderclick.ReadLine
        If Len(strApplicationName) > 0 Then
            Dim s() As Object = Split(strApplicationName, "-", , CompareMethod.Text)
            Dim strFilePath1 As String
            Dim strVolumeSerial1 As String
            Dim strComputerName1 As String
            ' The range is 881900 inclusive to 883400 exclusive on the numeric value of the first
            ' part, so "882000" passes and "883400" does not. Out of range, the three scrambled
            ' strings stay unassigned and are still passed to generatingKey6Combo_2018.
            If (Val(s(0)) >= 881900) And (Val(s(0)) < 883400) Then
                strFilePath1 = getScramblekeyNew_2018(s(0), 9, (7659 - 1868))
                strVolumeSerial1 = getScramblekeyNew_2018(s(1), 7, (1829 - 1417))
                strComputerName1 = getScramblekeyNew_2018(s(2), NoofUser, (47 - 15))
            End If
            strApplicationName = objStreamReaderclick.ReadLine
            Dim s1() As Object = Split(strApplicationName, "-", , CompareMethod.Text)
            Dim strMotherBoardSerial As String = s1(0)
            Dim strHDSerialNo As String = s1(1)
            Dim strRamSerial As String = s1(2)

            ' The _2018 combiner pairs the nth part of line two with the nth scrambled value, as
            ' in the earlier variants.
            Dim strFilePath As String = generatingKey6Combo_2018(strMotherBoardSerial, strFilePath1)
            Dim strVolumeSerial As String = generatingKey6Combo_2018(strHDSerialNo, strVolumeSerial1)
            Dim strComputerName As String = generatingKey6Combo_2018(strRamSerial, strComputerName1)

            strApplicationName = objStreamReaderclick.ReadLine
            Dim s2() As String = Split(strApplicationName, "-", , CompareMethod.Text)
            ' Same trimmed, case-insensitive three-way match as the earlier checks, against line
            ' three.
            If UCase(Trim(strFilePath)) = UCase(Trim(s2(0))) And UCase(Trim(strVolumeSerial)) = UCase(Trim(s2(1))) And UCase(Trim(strComputerName)) = UCase(Trim(s2(2))) Then
                RegistrySettingsMU2018Combo = True
                IsCombo = True
            Else
                RegistrySettingsMU2018Combo = False
            End If
        End If
        objStreamReaderclick.Close()
        m_FSO = Nothing
        Exit Function
e1:
        Return False
    End Function

    ''' <summary>
    ''' Identical to the 2018 check except that the first file tried is regGQSettingsNTBM.ini and
    ''' the log texts differ. The range check, scramble arguments and SSBM fallback are shared.
    ''' </summary>
    Private Function RegistrySettingsMU2019Combo(TDSPath As String) As Boolean
        On Error GoTo e1
        Dim m_FSO As New Scripting.FileSystemObject
        Dim objStreamReaderclick, objStreamReaderclick1 As StreamReader
        Dim strApplicationName As String
        Dim strTopBottom As String

        Dim strActivationFilePath As String

        If m_FSO.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") = True Then
            strActivationFilePath = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            strActivationFilePath = Strings.Left(m_FSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If
        CreateLog("Act.File path :" & strActivationFilePath, "Excel 24Q", "RegistrySettingsMU2019Combo")
        CreateLog("Step 2", "Step 2", "Generatefile -Act.File path -RegistrySettingsMU2018Combo :" & strActivationFilePath)

        If m_FSO.FolderExists(strActivationFilePath) = False Then
            m_FSO.CreateFolder(strActivationFilePath)
        End If
        strActivationFilePath = strActivationFilePath & "\regGQSettingsNTBM.ini"
        If (m_FSO.FileExists(strActivationFilePath) = False) Then
            ' As in the 2018 check, the fallback file is regGQSettingsSSBM.ini, so that file can
            ' satisfy both the 2018 and the 2019 checks.
            strActivationFilePath = Strings.Left(m_FSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\regGQSettingsSSBM.ini"
        End If

        If (m_FSO.FileExists(strActivationFilePath) = True) Then
            objStreamReaderclick = New StreamReader(strActivationFilePath)
            Dim objStreamReaderclick3 As New StreamReader(strActivationFilePath)

            objStreamReaderclick3.ReadLine()
            objStreamReaderclick3.ReadLine()
            objStreamReaderclick3.ReadLine()
            NoofUser = Val(objStreamReaderclick3.ReadLine())
            objStreamReaderclick3.Close()
            objStreamReaderclick3.Dispose()
        Else
            Return False
        End If
        strApplicationName = objStreamReaderclick.ReadLine
        If Len(strApplicationName) > 0 Then
            Dim s() As Object = Split(strApplicationName, "-", , CompareMethod.Text)
            Dim strFilePath1 As String
            Dim strVolumeSerial1 As String
            Dim strComputerName1 As String
            ' The same first-part range and scramble arguments as the 2018 check are used, so one
            ' file's contents pass both checks alike.
            If (Val(s(0)) >= 881900) And (Val(s(0)) < 883400) Then
                strFilePath1 = getScramblekeyNew_2018(s(0), 9, (7659 - 1868))
                strVolumeSerial1 = getScramblekeyNew_2018(s(1), 7, (1829 - 1417))
                strComputerName1 = getScramblekeyNew_2018(s(2), NoofUser, (47 - 15))
            End If
            strApplicationName = objStreamReaderclick.ReadLine
            Dim s1() As Object = Split(strApplicationName, "-", , CompareMethod.Text)
            Dim strMotherBoardSerial As String = s1(0)
            Dim strHDSerialNo As String = s1(1)
            Dim strRamSerial As String = s1(2)

            Dim strFilePath As String = generatingKey6Combo_2018(strMotherBoardSerial, strFilePath1)
            Dim strVolumeSerial As String = generatingKey6Combo_2018(strHDSerialNo, strVolumeSerial1)
            Dim strComputerName As String = generatingKey6Combo_2018(strRamSerial, strComputerName1)

            strApplicationName = objStreamReaderclick.ReadLine
            Dim s2() As String = Split(strApplicationName, "-", , CompareMethod.Text)
            ' A match requires all three derived values to equal line three's parts, ignoring case
            ' and surrounding spaces.
            If UCase(Trim(strFilePath)) = UCase(Trim(s2(0))) And UCase(Trim(strVolumeSerial)) = UCase(Trim(s2(1))) And UCase(Trim(strComputerName)) = UCase(Trim(s2(2))) Then
                RegistrySettingsMU2019Combo = True
                IsCombo = True
            Else
                RegistrySettingsMU2019Combo = False
            End If
        End If
        ' Closed on both outcomes once the main reader was opened. The temporary reader was
        ' already closed after reading line four.
        objStreamReaderclick.Close()
        m_FSO = Nothing
        Exit Function
e1:
        Return False
    End Function

End Module
