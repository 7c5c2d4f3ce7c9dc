' Validates a locally stored registration file and, on a match, turns on the combo and
' combo-single-user flags. Each function builds a Settings folder path under a MySQL install
' directory, opens its own INI file there and reads three dash-separated lines. Parts of the first
' line are transformed by getScramblekeyNew6 into three level values. Each part of the second line
' is combined with its level by generatingKey6Combo, and the results must equal the third line's
' parts. The functions share the module-level IsCombo and IsComboSingleUser flags, and each run
' overwrites both whenever its comparison is reached.
Imports System.IO
Imports DevExpress.Utils.Drawing
Imports DevExpress.Spreadsheet
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices.Marshal
Imports System.Data.SqlTypes.SqlString

Imports Microsoft.Office.Interop
Imports Express.EXPRESScontrolModule

Partial Module mdlregistrationcheck


    

    ''' <summary>
    ''' Returns True only when all three derived values from regGQSettingsSEBS.ini match the stored
    ''' ones. A missing file, an empty first line or any runtime error yields False. In the last two
    ''' cases IsCombo and IsComboSingleUser are not touched, so they keep whatever an earlier check
    ''' set.
    ''' </summary>
    Private Function RegistrySettingsCombo2017(ByVal TDSPath As String) As Boolean
        On Error GoTo Err_RegistrySettingsCombo2017
        Dim drivename As String
        Dim ReadKey As String

        Dim strIniFile As String
        Dim reader As StreamReader

        Dim objFSO As Scripting.FileSystemObject
        objFSO = New Scripting.FileSystemObject

        Dim RO1 As String
        Dim RO2 As String
        Dim RO3 As String
        Dim level1 As String
        Dim level2 As String
        Dim level3 As String
        ' Removing "Settings" from TDSPath gives the base folder searched for
        ' Config\MySqlPathDrive.xml. If that file exists, Getcombodrivename supplies the drive
        ' letter and ":" is appended after it.
        If objFSO.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            drivename = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            ' Left(…, 2) keeps only the drive of the Windows folder. For example, "C:\Windows"
            ' becomes "C:", which gives "C:\Program Files\MySQL\MySQL Server 5.0\Settings".
            drivename = Left(objFSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If
        ' The folder is created even when the INI file turns out to be absent, so this check has a
        ' side effect on disk before it can return False.
        If Not objFSO.FolderExists(drivename) Then
            objFSO.CreateFolder(drivename)
        End If

        drivename = drivename & "\regGQSettingsSEBS.ini"
        If objFSO.FileExists(drivename) Then
            reader = New StreamReader(drivename)
        Else
            Return False
        End If
        ' Line one holds the three seeds for the level values. An empty or missing line skips all
        ' the work, so the function ends with the default result False.
        ReadKey = reader.ReadLine()
        If Len(ReadKey) > 0 Then
            Dim strArray As Object
            strArray = Split(ReadKey, "-", , vbTextCompare)
            ' Val reads the leading digits of the first part, so "810500" qualifies and "811700"
            ' does not. Only this range has scramble parameters in this function.
            If Val(strArray(0)) >= 810300 And Val(strArray(0)) < 811700 Then
                level1 = getScramblekeyNew6(strArray(0), 7, 8563)
                level2 = getScramblekeyNew6(strArray(1), 4, 951)
                level3 = getScramblekeyNew6(strArray(2), 6, 98)
            Else
                ' Execution continues after this assignment with the level values unassigned. The
                ' comparison further down still runs and sets the final result.
                RegistrySettingsCombo2017 = False
            End If

            ' Line two holds the three values that are combined with the levels. If this or any
            ' later line has fewer than three dash-separated parts, indexing fails and the error
            ' handler returns False.
            ReadKey = reader.ReadLine()
            strArray = Split(ReadKey, "-", , vbTextCompare)
            RO1 = CStr(strArray(0))
            RO2 = CStr(strArray(1))
            RO3 = CStr(strArray(2))
            Dim Org1 As String
            Dim Org2 As String
            Dim Org3 As String


            ' Each part is paired by position with its level: the first part of line two with
            ' level1, the second with level2, the third with level3.
            Org1 = generatingKey6Combo(RO1, level1)
            Org2 = generatingKey6Combo(RO2, level2)
            Org3 = generatingKey6Combo(RO3, level3)

            ' Line three holds the expected results that the three generated values must
            ' reproduce.
            ReadKey = reader.ReadLine()
            strArray = Split(ReadKey, "-", , vbTextCompare)

            ' The comparison trims spaces and ignores case, so " ab12 " matches "AB12". All three
            ' positions must match for the check to pass.
            If UCase(Trim(Org1)) = UCase(Trim(strArray(0))) And UCase(Trim(Org2)) = UCase(Trim(strArray(1))) And UCase(Trim(Org3)) = UCase(Trim(strArray(2))) Then
                RegistrySettingsCombo2017 = True
                ' These module-level flags are the lasting result that the rest of the module
                ' reads. A failed comparison clears both flags.
                IsCombo = True
                IsComboSingleUser = True
            Else
                RegistrySettingsCombo2017 = False
                IsCombo = False
                IsComboSingleUser = False
            End If
        End If
        Exit Function


' Any runtime error lands here, including a missing array index or a file open failure. It returns
' False without changing the flags.
Err_RegistrySettingsCombo2017:
        RegistrySettingsCombo2017 = False
    End Function
    ''' <summary>
    ''' Follows the same steps as RegistrySettingsCombo2017 but reads regGQSettingsSSBS.ini. This
    ''' version accepts three separate ranges for the first part, and each range has its own
    ''' scramble parameters.
    ''' </summary>
    Private Function RegistrySettingsCombo2016(ByVal TDSPath As String) As Boolean
        On Error GoTo Err_RegistrySettingsCombo2016
        Dim drivename As String
        Dim ReadKey As String

        Dim strIniFile As String
        Dim reader As StreamReader

        Dim objFSO As Scripting.FileSystemObject
        objFSO = New Scripting.FileSystemObject

        Dim RO1 As String
        Dim RO2 As String
        Dim RO3 As String
        Dim level1 As String
        Dim level2 As String
        Dim level3 As String
        If objFSO.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            drivename = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            drivename = Left(objFSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If
        If Not objFSO.FolderExists(drivename) Then
            objFSO.CreateFolder(drivename)
        End If

        drivename = drivename & "\regGQSettingsSSBS.ini"
        If objFSO.FileExists(drivename) Then
            reader = New StreamReader(drivename)
        Else
            Return False
        End If
        ReadKey = reader.ReadLine()
        If Len(ReadKey) > 0 Then
            Dim strArray As Object
            strArray = Split(ReadKey, "-", , vbTextCompare)
            ' The ranges leave gaps between them: 830000 to 831149 and 855000 to 856199 fall
            ' outside every branch. A value in a gap, or at 875000 or above, leaves the levels
            ' unassigned and still goes on to the comparison.
            If Val(strArray(0)) >= 809500 And Val(strArray(0)) < 830000 Then
                level1 = getScramblekeyNew6(strArray(0), 9, 7491)
                level2 = getScramblekeyNew6(strArray(1), 3, 637)
                level3 = getScramblekeyNew6(strArray(2), 5, 76)
            ElseIf Val(strArray(0)) >= 831150 And Val(strArray(0)) < 855000 Then
                level1 = getScramblekeyNew6(strArray(0), 5, 4982)
                level2 = getScramblekeyNew6(strArray(1), 8, 499)
                level3 = getScramblekeyNew6(strArray(2), 7, 79)
            ElseIf Val(strArray(0)) >= 856200 And Val(strArray(0)) < 875000 Then
                level1 = getScramblekeyNew6(strArray(0), 6, 6758)
                level2 = getScramblekeyNew6(strArray(1), 5, 855)
                level3 = getScramblekeyNew6(strArray(2), 9, 46)
            End If

            ReadKey = reader.ReadLine()
            strArray = Split(ReadKey, "-", , vbTextCompare)
            RO1 = CStr(strArray(0))
            RO2 = CStr(strArray(1))
            RO3 = CStr(strArray(2))
            Dim Org1 As String
            Dim Org2 As String
            Dim Org3 As String


            Org1 = generatingKey6Combo(RO1, level1)
            Org2 = generatingKey6Combo(RO2, level2)
            Org3 = generatingKey6Combo(RO3, level3)

            ReadKey = reader.ReadLine()
            strArray = Split(ReadKey, "-", , vbTextCompare)

            ' Passing here sets the same shared flags as the other checks. A later call to another
            ' check can therefore overwrite them.
            If UCase(Trim(Org1)) = UCase(Trim(strArray(0))) And UCase(Trim(Org2)) = UCase(Trim(strArray(1))) And UCase(Trim(Org3)) = UCase(Trim(strArray(2))) Then
                RegistrySettingsCombo2016 = True
                IsCombo = True
                IsComboSingleUser = True
            Else
                RegistrySettingsCombo2016 = False
                IsCombo = False
                IsComboSingleUser = False
            End If
        End If
        Exit Function


' Mirrors the other handlers: it returns False and leaves IsCombo and IsComboSingleUser unchanged.
Err_RegistrySettingsCombo2016:
        RegistrySettingsCombo2016 = False
    End Function
    ''' <summary>
    ''' Checks regGQSettingsFFBS.ini with the same three-line procedure as the other checks. It
    ''' accepts three narrow ranges for the first part, each 750 wide.
    ''' </summary>
    Private Function RegistrySettingsCombo2014(ByVal TDSPath As String) As Boolean
        On Error GoTo Err_RegistrySettingsCombo2014
        Dim drivename As String
        Dim ReadKey As String

        Dim strIniFile As String
        Dim reader As StreamReader

        Dim objFSO As Scripting.FileSystemObject
        objFSO = New Scripting.FileSystemObject

        Dim RO1 As String
        Dim RO2 As String
        Dim RO3 As String
        Dim level1 As String
        Dim level2 As String
        Dim level3 As String
        If objFSO.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            drivename = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            drivename = Left(objFSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If
        If Not objFSO.FolderExists(drivename) Then
            objFSO.CreateFolder(drivename)
        End If

        drivename = drivename & "\regGQSettingsFFBS.ini"
        If objFSO.FileExists(drivename) Then
            reader = New StreamReader(drivename)
        Else
            Return False
        End If
        ReadKey = reader.ReadLine()
        If Len(ReadKey) > 0 Then
            Dim strArray As Object
            strArray = Split(ReadKey, "-", , vbTextCompare)
            ' All three ranges pass identical parameters to getScramblekeyNew6. The range test
            ' therefore only decides whether the levels are set at all. For example, 808400 is
            ' accepted, while 808750 leaves the levels unassigned.
            If Val(strArray(0)) >= 808000 And Val(strArray(0)) < 808750 Then
                level1 = getScramblekeyNew6(strArray(0), 5, 6655)
                level2 = getScramblekeyNew6(strArray(1), 1, 258)
                level3 = getScramblekeyNew6(strArray(2), 9, 34)
            ElseIf Val(strArray(0)) >= 830000 And Val(strArray(0)) < 830750 Then
                level1 = getScramblekeyNew6(strArray(0), 5, 6655)
                level2 = getScramblekeyNew6(strArray(1), 1, 258)
                level3 = getScramblekeyNew6(strArray(2), 9, 34)
            ElseIf Val(strArray(0)) >= 855000 And Val(strArray(0)) < 855750 Then
                level1 = getScramblekeyNew6(strArray(0), 5, 6655)
                level2 = getScramblekeyNew6(strArray(1), 1, 258)
                level3 = getScramblekeyNew6(strArray(2), 9, 34)
            End If

            ReadKey = reader.ReadLine()
            strArray = Split(ReadKey, "-", , vbTextCompare)
            RO1 = CStr(strArray(0))
            RO2 = CStr(strArray(1))
            RO3 = CStr(strArray(2))
            Dim Org1 As String
            Dim Org2 As String
            Dim Org3 As String


            Org1 = generatingKey6Combo(RO1, level1)
            Org2 = generatingKey6Combo(RO2, level2)
            Org3 = generatingKey6Combo(RO3, level3)

            ReadKey = reader.ReadLine()
            strArray = Split(ReadKey, "-", , vbTextCompare)

            ' The result depends only on this three-way match. The branch taken above changes
            ' nothing unless the first part falls outside every range.
            If UCase(Trim(Org1)) = UCase(Trim(strArray(0))) And UCase(Trim(Org2)) = UCase(Trim(strArray(1))) And UCase(Trim(Org3)) = UCase(Trim(strArray(2))) Then
                RegistrySettingsCombo2014 = True
                IsCombo = True
                IsComboSingleUser = True
            Else
                RegistrySettingsCombo2014 = False
                IsCombo = False
                IsComboSingleUser = False
            End If
        End If
        Exit Function


Err_RegistrySettingsCombo2014:
        RegistrySettingsCombo2014 = False
    End Function

    ''' <summary>
    ''' Checks regGQSettingsETBS.ini and, unlike the other checks, applies no range test to the
    ''' first part. Any first line with at least three dash-separated parts goes straight to
    ''' getScramblekeyNew6.
    ''' </summary>
    Private Function RegistrySettingsCombo2011(ByVal TDSPath As String) As Boolean
        On Error GoTo Err_RegistrySettingsCombo2011
        Dim drivename As String
        Dim ReadKey As String

        Dim strIniFile As String
        Dim reader As StreamReader

        Dim objFSO As Scripting.FileSystemObject
        objFSO = New Scripting.FileSystemObject


        If objFSO.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            drivename = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            drivename = Left(objFSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If
        If Not objFSO.FolderExists(drivename) Then
            objFSO.CreateFolder(drivename)
        End If

        ' Each check reads a file whose name differs only in its four-letter suffix. All of these
        ' files share the Settings folder built above.
        drivename = drivename & "\regGQSettingsETBS.ini"
        If objFSO.FileExists(drivename) Then
            reader = New StreamReader(drivename)
        Else
            Return False
        End If
        ReadKey = reader.ReadLine()
        If Len(ReadKey) > 0 Then
            Dim strArray As Object
            Dim level1 As String
            Dim level2 As String
            Dim level3 As String
            strArray = Split(ReadKey, "-", , vbTextCompare)
            ' The levels are derived at once from the three parts of line one. A first line such
            ' as "12-34" with only two parts fails at the third index and goes to the error
            ' handler.
            level1 = getScramblekeyNew6(strArray(0), 7, 1168)
            level2 = getScramblekeyNew6(strArray(1), 1, 320)
            level3 = getScramblekeyNew6(strArray(2), 5, 79)

            ReadKey = reader.ReadLine()
            strArray = Split(ReadKey, "-", , vbTextCompare)
            Dim RO1 As String
            Dim RO2 As String
            Dim RO3 As String
            RO1 = CStr(strArray(0))
            RO2 = CStr(strArray(1))
            RO3 = CStr(strArray(2))
            Dim Org1 As String
            Dim Org2 As String
            Dim Org3 As String


            Org1 = generatingKey6Combo(RO1, level1)
            Org2 = generatingKey6Combo(RO2, level2)
            Org3 = generatingKey6Combo(RO3, level3)

            ReadKey = reader.ReadLine()
            strArray = Split(ReadKey, "-", , vbTextCompare)

            ' The shared flags are set or cleared from this single comparison, in the same way as
            ' in the other checks.
            If UCase(Trim(Org1)) = UCase(Trim(strArray(0))) And UCase(Trim(Org2)) = UCase(Trim(strArray(1))) And UCase(Trim(Org3)) = UCase(Trim(strArray(2))) Then
                RegistrySettingsCombo2011 = True
                IsCombo = True
                IsComboSingleUser = True
            Else
                RegistrySettingsCombo2011 = False
                IsCombo = False
                IsComboSingleUser = False
            End If
        End If
        Exit Function


' Returns False on any error raised after On Error GoTo, such as a short line or an unreadable
' file.
Err_RegistrySettingsCombo2011:
        RegistrySettingsCombo2011 = False
    End Function
 
  
End Module
