' Validates registration data kept in small settings files, with one function per product variant
' that returns True only when the file's three lines agree. Each function splits the first line at
' dashes into three parts and turns each into a key with a helper and a per-part pair of
' constants. It applies those keys to the three parts of the second line with a matching generator
' and compares the results with the third line's parts, ignoring case and surrounding spaces. All
' of them write the shared flag IsCombo once their file is found, the combo variants also write
' IsComboSingleUser, and any runtime error returns False through the error handler.
Imports System.IO
Partial Module mdlregistrationcheck
    ''' <summary>
    ''' Tries three file names under TDSPath in a fixed order and validates the first one that
    ''' exists. It also hands the raw first line back through CDNo, whether or not the check passes.
    ''' Line length picks between two helper families, so files of either layout are accepted.
    ''' </summary>
    Private Function RegistrySettings2018(TDSPath As String, ByRef CDNo As String) As Boolean
        On Error GoTo ErrHandler
        Dim FSO As Scripting.FileSystemObject
        Dim sFirstToBeScarmbled As String
        Dim sSecondToBeScarmbled As String
        Dim sThirdToBeScarmbled As String
        Dim sFirstKey As String
        Dim sSecondKey As String
        Dim sThirdKey As String
        Dim SStreamReader As StreamReader
        Dim sRegSettingsLine As String
        FSO = New Scripting.FileSystemObject
        Dim sRegSettingsFileNameF As String = TDSPath & "\regGQSettings1819BS.ini"
        Dim sRegSettingsFileNameC As String = TDSPath & "\regGQSettingsENBS.ini"
        Dim sRegSettingsFileName As String = TDSPath & "\regGQSettings2223BS.ini"
        ' The 2223 file wins over the 1819 file, which wins over the EN file; later files are
        ' never read once an earlier one exists.
        If FSO.FileExists(sRegSettingsFileName) = True Then
            SStreamReader = New StreamReader(sRegSettingsFileName)
        Else
            If FSO.FileExists(sRegSettingsFileNameF) = True Then
                SStreamReader = New StreamReader(sRegSettingsFileNameF)
            Else
                If FSO.FileExists(sRegSettingsFileNameC) = True Then
                    SStreamReader = New StreamReader(sRegSettingsFileNameC)
                Else
                    ' With no file found, CDNo and IsCombo are left exactly as the caller had
                    ' them.
                    RegistrySettings2018 = False
                    Exit Function
                End If
            End If
        End If
        sRegSettingsLine = SStreamReader.ReadLine
        ' CDNo is set before any validation, so a caller receives the first line even when the
        ' function returns False.
        CDNo = sRegSettingsLine
        ' Cleared only after a file is found, so a missing file leaves any earlier value of
        ' IsCombo in place.
        IsCombo = False
        ' Len treats a missing line as length 0, so an empty file or a blank first line skips
        ' validation and ends at the cleanup below with the default result False.
        If Len(sRegSettingsLine) > 0 Then
            Dim sScrambleKey As Object
            Dim iFirstKey As String
            Dim iSecondKey As String
            Dim iThirdKey As String
            ' A limit of -1 keeps every dash-separated part; a line with fewer than three parts
            ' makes the index 2 access fail and the handler return False.
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            ' A 23-character line, for instance three 7-character parts joined by two dashes, uses
            ' the _2018 key helpers; any other length, shorter or longer, uses the New6 helpers.
            If Len(sRegSettingsLine) = 23 Then
                iFirstKey = getScramblekey_2018(sScrambleKey(0), 7, 2504)
                iSecondKey = getScramblekey_2018(sScrambleKey(1), 1, 205)
                iThirdKey = getScramblekey_2018(sScrambleKey(2), 4, 7)
            Else
                iFirstKey = getScramblekeyNew6(sScrambleKey(0), 7, 2504)
                iSecondKey = getScramblekeyNew6(sScrambleKey(1), 1, 205)
                iThirdKey = getScramblekeyNew6(sScrambleKey(2), 4, 7)
            End If
            ' The second line's generator family is chosen by its own length, independently of the
            ' first line, so the two lines can go through different families.
            sRegSettingsLine = SStreamReader.ReadLine
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            sFirstToBeScarmbled = sScrambleKey(0)
            sSecondToBeScarmbled = sScrambleKey(1)
            sThirdToBeScarmbled = sScrambleKey(2)
            If Len(sRegSettingsLine) = 23 Then
                sFirstKey = generatingKeyGST2018(sFirstToBeScarmbled, iFirstKey)
                sSecondKey = generatingKeyGST2018(sSecondToBeScarmbled, iSecondKey)
                sThirdKey = generatingKeyGST2018(sThirdToBeScarmbled, iThirdKey)
            Else
                sFirstKey = generatingKey6(sFirstToBeScarmbled, iFirstKey)
                sSecondKey = generatingKey6(sSecondToBeScarmbled, iSecondKey)
                sThirdKey = generatingKey6(sThirdToBeScarmbled, iThirdKey)
            End If
            sRegSettingsLine = SStreamReader.ReadLine
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            ' And, unlike AndAlso, evaluates all three comparisons, and any single mismatch gives
            ' False; Trim and UCase make " abc" match "ABC".
            If UCase(Trim(sFirstKey)) = UCase(Trim(sScrambleKey(0))) And UCase(Trim(sSecondKey)) = UCase(Trim(sScrambleKey(1))) And UCase(Trim(sThirdKey)) = UCase(Trim(sScrambleKey(2))) Then
                RegistrySettings2018 = True
                Exit Function
            Else
                RegistrySettings2018 = False
                Exit Function
            End If
        End If
        ' Reached only when the first line is empty, so the function keeps its default result of
        ' False.
        FSO = Nothing
        Exit Function
' Any error in the body lands here, such as a missing second or third line or a line with too few
' parts, and is reported as an ordinary failed check.
ErrHandler:
        FSO = Nothing
        RegistrySettings2018 = False
    End Function
    ''' <summary>
    ''' Checks the single FSBS file with the New6 key helpers and the generatingKey6 generator,
    ''' using its own constant pairs. It has no length-based branch and returns no line to the
    ''' caller.
    ''' </summary>
    Private Function RegistrySettings2015(TDSPath As String) As Boolean
        On Error GoTo ErrHandler
        Dim FSO As Scripting.FileSystemObject
        Dim sFirstToBeScarmbled As String
        Dim sSecondToBeScarmbled As String
        Dim sThirdToBeScarmbled As String
        Dim sFirstKey As String
        Dim sSecondKey As String
        Dim sThirdKey As String
        Dim SStreamReader As StreamReader
        Dim sRegSettingsLine As String
        FSO = New Scripting.FileSystemObject
        Dim sRegSettingsFileName As String = TDSPath & "\regGQSettingsFSBS.ini"
        If FSO.FileExists(sRegSettingsFileName) = True Then
            SStreamReader = New StreamReader(sRegSettingsFileName)
        Else
            ' A missing file returns False without touching IsCombo.
            RegistrySettings2015 = False
            Exit Function
        End If
        sRegSettingsLine = SStreamReader.ReadLine
        IsCombo = False
        ' An empty or blank first line skips the check and returns the default False from the
        ' cleanup path.
        If Len(sRegSettingsLine) > 0 Then
            Dim sScrambleKey As Object
            Dim iFirstKey As String
            Dim iSecondKey As String
            Dim iThirdKey As String
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            ' These constant pairs differ from those of the other variants, so a key line built
            ' for one variant does not produce the expected third line in another.
            iFirstKey = getScramblekeyNew6(sScrambleKey(0), 9, 2509)
            iSecondKey = getScramblekeyNew6(sScrambleKey(1), 3, 201)
            iThirdKey = getScramblekeyNew6(sScrambleKey(2), 4, 7)
            sRegSettingsLine = SStreamReader.ReadLine
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            sFirstToBeScarmbled = sScrambleKey(0)
            sSecondToBeScarmbled = sScrambleKey(1)
            sThirdToBeScarmbled = sScrambleKey(2)
            sFirstKey = generatingKey6(sFirstToBeScarmbled, iFirstKey)
            sSecondKey = generatingKey6(sSecondToBeScarmbled, iSecondKey)
            sThirdKey = generatingKey6(sThirdToBeScarmbled, iThirdKey)
            sRegSettingsLine = SStreamReader.ReadLine
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            ' All three generated parts must match the third line, compared without regard to case
            ' or surrounding spaces.
            If UCase(Trim(sFirstKey)) = UCase(Trim(sScrambleKey(0))) And UCase(Trim(sSecondKey)) = UCase(Trim(sScrambleKey(1))) And UCase(Trim(sThirdKey)) = UCase(Trim(sScrambleKey(2))) Then
                RegistrySettings2015 = True
                Exit Function
            Else
                RegistrySettings2015 = False
                Exit Function
            End If
        End If
        FSO = Nothing
        Exit Function
ErrHandler:
        FSO = Nothing
        RegistrySettings2015 = False
    End Function
    ''' <summary>
    ''' Same three-line check as the 2015 variant, but on the FFBS file and with its own constant
    ''' pairs for the New6 helpers.
    ''' </summary>
    Private Function RegistrySettings2014(TDSPath As String) As Boolean
        On Error GoTo ErrHandler
        Dim FSO As Scripting.FileSystemObject
        Dim sFirstToBeScarmbled As String
        Dim sSecondToBeScarmbled As String
        Dim sThirdToBeScarmbled As String
        Dim sFirstKey As String
        Dim sSecondKey As String
        Dim sThirdKey As String
        Dim SStreamReader As StreamReader
        Dim sRegSettingsLine As String
        FSO = New Scripting.FileSystemObject
        Dim sRegSettingsFileName As String = TDSPath & "\regGQSettingsFFBS.ini"
        If FSO.FileExists(sRegSettingsFileName) = True Then
            SStreamReader = New StreamReader(sRegSettingsFileName)
        Else
            RegistrySettings2014 = False
            Exit Function
        End If
        sRegSettingsLine = SStreamReader.ReadLine
        IsCombo = False
        ' An empty first line falls through to the cleanup and returns the default False.
        If Len(sRegSettingsLine) > 0 Then
            Dim sScrambleKey As Object
            Dim iFirstKey As String
            Dim iSecondKey As String
            Dim iThirdKey As String
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            iFirstKey = getScramblekeyNew6(sScrambleKey(0), 9, 2508)
            iSecondKey = getScramblekeyNew6(sScrambleKey(1), 3, 200)
            iThirdKey = getScramblekeyNew6(sScrambleKey(2), 4, 6)
            sRegSettingsLine = SStreamReader.ReadLine
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            sFirstToBeScarmbled = sScrambleKey(0)
            sSecondToBeScarmbled = sScrambleKey(1)
            sThirdToBeScarmbled = sScrambleKey(2)
            sFirstKey = generatingKey6(sFirstToBeScarmbled, iFirstKey)
            sSecondKey = generatingKey6(sSecondToBeScarmbled, iSecondKey)
            sThirdKey = generatingKey6(sThirdToBeScarmbled, iThirdKey)
            sRegSettingsLine = SStreamReader.ReadLine
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            ' A match on all three trimmed, upper-cased parts is the only path that returns True.
            If UCase(Trim(sFirstKey)) = UCase(Trim(sScrambleKey(0))) And UCase(Trim(sSecondKey)) = UCase(Trim(sScrambleKey(1))) And UCase(Trim(sThirdKey)) = UCase(Trim(sScrambleKey(2))) Then
                RegistrySettings2014 = True
                Exit Function
            Else
                RegistrySettings2014 = False
                Exit Function
            End If
        End If
        FSO = Nothing
        Exit Function
ErrHandler:
        FSO = Nothing
        RegistrySettings2014 = False
    End Function
    ''' <summary>
    ''' Same three-line check on the ETBS file, with the constant pairs that belong to this variant.
    ''' </summary>
    Private Function RegistrySettings2011(TDSPath As String) As Boolean
        On Error GoTo ErrHandler
        Dim FSO As Scripting.FileSystemObject
        Dim sFirstToBeScarmbled As String
        Dim sSecondToBeScarmbled As String
        Dim sThirdToBeScarmbled As String
        Dim sFirstKey As String
        Dim sSecondKey As String
        Dim sThirdKey As String
        Dim SStreamReader As StreamReader
        Dim sRegSettingsLine As String
        FSO = New Scripting.FileSystemObject
        Dim sRegSettingsFileName As String = TDSPath & "\regGQSettingsETBS.ini"
        If FSO.FileExists(sRegSettingsFileName) = True Then
            SStreamReader = New StreamReader(sRegSettingsFileName)
        Else
            RegistrySettings2011 = False
            Exit Function
        End If
        sRegSettingsLine = SStreamReader.ReadLine
        IsCombo = False
        ' A blank first line skips validation, leaving the result False.
        If Len(sRegSettingsLine) > 0 Then
            Dim sScrambleKey As Object
            Dim iFirstKey As String
            Dim iSecondKey As String
            Dim iThirdKey As String
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            iFirstKey = getScramblekeyNew6(sScrambleKey(0), 7, 2506)
            iSecondKey = getScramblekeyNew6(sScrambleKey(1), 1, 198)
            iThirdKey = getScramblekeyNew6(sScrambleKey(2), 2, 4)
            sRegSettingsLine = SStreamReader.ReadLine
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            sFirstToBeScarmbled = sScrambleKey(0)
            sSecondToBeScarmbled = sScrambleKey(1)
            sThirdToBeScarmbled = sScrambleKey(2)
            sFirstKey = generatingKey6(sFirstToBeScarmbled, iFirstKey)
            sSecondKey = generatingKey6(sSecondToBeScarmbled, iSecondKey)
            sThirdKey = generatingKey6(sThirdToBeScarmbled, iThirdKey)
            sRegSettingsLine = SStreamReader.ReadLine
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            ' Any part that differs after trimming and upper-casing makes the result False.
            If UCase(Trim(sFirstKey)) = UCase(Trim(sScrambleKey(0))) And UCase(Trim(sSecondKey)) = UCase(Trim(sScrambleKey(1))) And UCase(Trim(sThirdKey)) = UCase(Trim(sScrambleKey(2))) Then
                RegistrySettings2011 = True
                Exit Function
            Else
                RegistrySettings2011 = False
                Exit Function
            End If
        End If
        FSO = Nothing
        Exit Function
ErrHandler:
        FSO = Nothing
        RegistrySettings2011 = False
    End Function
    ''' <summary>
    ''' Validates the TTBS file in a MySQL settings folder rather than under TDSPath, using
    ''' generatingKey6Combo. On a match it sets IsCombo and IsComboSingleUser; on a mismatch it
    ''' clears both.
    ''' </summary>
    Private Function RegistrySettingsCombo2012(TDSPath As String) As Boolean
        On Error GoTo ErrHandler
        Dim FSO As Scripting.FileSystemObject
        Dim sFirstToBeScarmbled As String
        Dim sSecondToBeScarmbled As String
        Dim sThirdToBeScarmbled As String
        Dim sFirstKey As String
        Dim sSecondKey As String
        Dim sThirdKey As String
        Dim SStreamReader As StreamReader
        Dim sRegSettingsLine As String
        Dim server As String
        FSO = New Scripting.FileSystemObject
        ' Replace removes every "Settings" from TDSPath, so the XML is looked for in a Config
        ' folder beside it; this file's presence decides which drive hosts the MySQL folder.
        If FSO.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            ' The helper's result is followed by a colon, so it serves as a bare drive letter.
            server = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            ' Left(…, 2) keeps the drive of the Windows folder, e.g. "C:\Windows" gives "C:".
            server = Left(FSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If
        ' The settings folder is created when absent; CreateFolder builds only the last level, so
        ' a missing parent folder raises an error and the handler returns False.
        If Not FSO.FolderExists(server) = True Then
            Call FSO.CreateFolder(server)
        End If
        ' The folder is created even though the settings file itself may still be absent, in which
        ' case the function returns False just below.
        server += "\regGQSettingsTTBS.ini"
        Dim sRegSettingsFileName As String = server
        If FSO.FileExists(sRegSettingsFileName) = True Then
            SStreamReader = New StreamReader(sRegSettingsFileName)
        Else
            RegistrySettingsCombo2012 = False
            Exit Function
        End If
        sRegSettingsLine = SStreamReader.ReadLine
        ' IsCombo is set before validation, so an empty first line leaves it True while the
        ' function returns False.
        IsCombo = True
        If Len(sRegSettingsLine) > 0 Then
            Dim sScrambleKey As Object
            Dim iFirstKey As String
            Dim iSecondKey As String
            Dim iThirdKey As String
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            iFirstKey = getScramblekeyNew6(sScrambleKey(0), 3, 6834)
            iSecondKey = getScramblekeyNew6(sScrambleKey(1), 6, 754)
            iThirdKey = getScramblekeyNew6(sScrambleKey(2), 9, 21)
            sRegSettingsLine = SStreamReader.ReadLine
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            sFirstToBeScarmbled = sScrambleKey(0)
            sSecondToBeScarmbled = sScrambleKey(1)
            sThirdToBeScarmbled = sScrambleKey(2)
            ' Combo files use a separate generator, so keys for the single-product variants do not
            ' validate here.
            sFirstKey = generatingKey6Combo(sFirstToBeScarmbled, iFirstKey)
            sSecondKey = generatingKey6Combo(sSecondToBeScarmbled, iSecondKey)
            sThirdKey = generatingKey6Combo(sThirdToBeScarmbled, iThirdKey)
            sRegSettingsLine = SStreamReader.ReadLine
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            If UCase(Trim(sFirstKey)) = UCase(Trim(sScrambleKey(0))) And UCase(Trim(sSecondKey)) = UCase(Trim(sScrambleKey(1))) And UCase(Trim(sThirdKey)) = UCase(Trim(sScrambleKey(2))) Then
                RegistrySettingsCombo2012 = True
                ' Success marks both the combo and single-user flags for later checks to read.
                IsCombo = True
                IsComboSingleUser = True
                Exit Function
            Else
                RegistrySettingsCombo2012 = False
                ' A mismatch clears both flags, overriding the True set when the file was opened.
                IsCombo = False
                IsComboSingleUser = False
                Exit Function
            End If
        End If
        FSO = Nothing
        Exit Function
ErrHandler:
        FSO = Nothing
        RegistrySettingsCombo2012 = False
    End Function
    ''' <summary>
    ''' Same combo check as the 2012 variant, reading the TFBS file with its own constant pairs for
    ''' the New6 helpers and generatingKey6Combo.
    ''' </summary>
    Private Function RegistrySettingsCombo2013(TDSPath As String) As Boolean
        On Error GoTo ErrHandler

        Dim FSO As Scripting.FileSystemObject
        Dim sFirstToBeScarmbled As String
        Dim sSecondToBeScarmbled As String
        Dim sThirdToBeScarmbled As String
        Dim sFirstKey As String
        Dim sSecondKey As String
        Dim sThirdKey As String
        Dim SStreamReader As StreamReader
        Dim sRegSettingsLine As String
        Dim server As String
        FSO = New Scripting.FileSystemObject
        ' The Config XML relative to TDSPath, with "Settings" removed, again chooses between the
        ' helper-supplied drive and the Windows drive.
        If FSO.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            server = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            server = Left(FSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If
        ' Creating the folder can fail when its parent path is missing; that error ends in the
        ' handler with False.
        If Not FSO.FolderExists(server) = True Then
            Call FSO.CreateFolder(server)
        End If
        server += "\regGQSettingsTFBS.ini"
        Dim sRegSettingsFileName As String = server
        If FSO.FileExists(sRegSettingsFileName) = True Then
            SStreamReader = New StreamReader(sRegSettingsFileName)
        Else
            RegistrySettingsCombo2013 = False
            Exit Function
        End If
        sRegSettingsLine = SStreamReader.ReadLine
        ' Set True before validation; only the mismatch branch below clears it again.
        IsCombo = True
        If Len(sRegSettingsLine) > 0 Then
            Dim sScrambleKey As Object
            Dim iFirstKey As String
            Dim iSecondKey As String
            Dim iThirdKey As String
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            ' The constant pairs here differ from the 2012 combo variant, so the two combo files
            ' are not interchangeable.
            iFirstKey = getScramblekeyNew6(sScrambleKey(0), 4, 6994)
            iSecondKey = getScramblekeyNew6(sScrambleKey(1), 5, 794)
            iThirdKey = getScramblekeyNew6(sScrambleKey(2), 7, 29)
            sRegSettingsLine = SStreamReader.ReadLine
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            sFirstToBeScarmbled = sScrambleKey(0)
            sSecondToBeScarmbled = sScrambleKey(1)
            sThirdToBeScarmbled = sScrambleKey(2)
            sFirstKey = generatingKey6Combo(sFirstToBeScarmbled, iFirstKey)
            sSecondKey = generatingKey6Combo(sSecondToBeScarmbled, iSecondKey)
            sThirdKey = generatingKey6Combo(sThirdToBeScarmbled, iThirdKey)
            sRegSettingsLine = SStreamReader.ReadLine
            sScrambleKey = Split(sRegSettingsLine, "-", -1, CompareMethod.Text)
            ' All three generated parts must equal the third line's parts, ignoring case and
            ' surrounding spaces, for the combo flags to be set.
            If UCase(Trim(sFirstKey)) = UCase(Trim(sScrambleKey(0))) And UCase(Trim(sSecondKey)) = UCase(Trim(sScrambleKey(1))) And UCase(Trim(sThirdKey)) = UCase(Trim(sScrambleKey(2))) Then
                RegistrySettingsCombo2013 = True
                IsCombo = True
                IsComboSingleUser = True
                Exit Function
            Else
                RegistrySettingsCombo2013 = False
                IsCombo = False
                IsComboSingleUser = False
                Exit Function
            End If
        End If
        FSO = Nothing
        Exit Function
' Errors leave IsCombo at whatever value it held when the error occurred, which may already be
' True.
ErrHandler:
        FSO = Nothing
        RegistrySettingsCombo2013 = False
    End Function
End Module
