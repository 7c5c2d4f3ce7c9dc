' Four private checks read a registration settings file and report whether its three
' dash-separated lines agree with each other. Each check builds a settings folder path, creating
' the folder if it is absent, and returns False when its .ini file does not exist. Each part of
' line one is turned into a scramble value, with the formula picked by the numeric range of the
' first part. Each scramble value is combined with the matching part of line two, and the results
' are compared with line three. The outcome is also written to the module-level flags IsCombo and
' IsComboSingleUser, which every check sets.
Imports System.IO
Partial Module mdlregistrationcheck

    ''' <summary>
    ''' Reads regGQSettingsFSBS.ini using getScramblekeyNew6 and generatingKey6Combo, and has three
    ''' accepted ranges for the first number, each with its own constants. Returns True only when
    ''' all three derived values match line three.
    ''' </summary>
    Private Function RegistrySettingsCombo2015(ByVal TDSPath As String) As Boolean
        ' Any runtime error, such as a line with fewer than three dash-separated parts, jumps to
        ' the label before End Function. The function then returns whatever it had assigned so
        ' far, which is False unless the final match already succeeded.
        On Error GoTo Err_Handler
        Dim objFileSystem As New Scripting.FileSystemObject
        Dim myFile As System.IO.StreamReader
        Dim FilePath As String = ""
        ' Replace strips every "Settings" from TDSPath to get the base folder, for example
        ' "D:\App\Settings" becomes "D:\App\". When the MySqlPathDrive.xml marker exists there,
        ' the drive comes from Getcombodrivename; otherwise the Windows folder's drive is used.
        If objFileSystem.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            FilePath = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            ' Left on the Folder object uses its default Path, so "C:\Windows" yields "C:", and
            ' the settings path becomes "C:\Program Files\MySQL\MySQL Server 5.0\Settings".
            FilePath = Left(objFileSystem.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If

        ' The folder is created even though only reading follows, so a missing folder leads to the
        ' file-not-found False below rather than an error.
        If objFileSystem.FolderExists(FilePath) = False Then
            objFileSystem.CreateFolder(FilePath)
        End If
        FilePath = FilePath & "\regGQSettingsFSBS.ini"
        If objFileSystem.FileExists(FilePath) Then
            myFile = New System.IO.StreamReader(FilePath)
        Else
            Return False
        End If
        ' Line one holds the dash-separated numbers that select and feed the scramble step.
        Dim VXD_STR As String = myFile.ReadLine()

        'ORG Regno
        Dim ValueScookey1 As String = ""
        'New Regno
        Dim ValueScookey1_Pure As String = ""
        'ORG
        Dim ValueScookey2 As String = ""
        Dim ValueScookey3 As String = ""

        Dim ValueScookey2_Pure As String = ""
        Dim ValueScookey3_Pure As String = ""

        Dim ValueKeyCalculate1 As String = ""
        Dim ValueKeyCalculate2 As String = ""
        Dim ValueKeyCalculate3 As String = ""
        ' IsCombo is raised before any checking, so an empty first line skips everything and
        ' returns False while IsCombo stays True.
        IsCombo = True
        If Len(VXD_STR) > 0 Then
            Dim u As Object
            ' Split with limit -1 keeps every part. Indexes 0 to 2 are read below, so fewer than
            ' three parts raise an error and reach Err_Handler.
            u = Split(VXD_STR, "-", -1, CompareMethod.Text)
            ' Val reads the leading number, so "820000-..." gives 820000, which falls in the first
            ' band. Values from 830000 to 830749, from 855000 to 855749, or outside all bands
            ' match no branch, and the three scramble values stay empty strings.
            If (Val(u(0))) >= 808750 And (Val(u(0))) < 830000 Then
                ValueScookey1 = getScramblekeyNew6(u(0), 8, 8756)
                ValueScookey2 = getScramblekeyNew6(u(1), 6, 489)
                ValueScookey3 = getScramblekeyNew6(u(2), 7, 67)
            ElseIf (Val(u(0))) >= 830750 And (Val(u(0))) < 855000 Then
                ValueScookey1 = getScramblekeyNew6(u(0), 6, 7985)
                ValueScookey2 = getScramblekeyNew6(u(1), 3, 941)
                ValueScookey3 = getScramblekeyNew6(u(2), 8, 88)
            ElseIf (Val(u(0))) >= 855750 And (Val(u(0))) < 875000 Then
                ValueScookey1 = getScramblekeyNew6(u(0), 3, 9145)
                ValueScookey2 = getScramblekeyNew6(u(1), 8, 734)
                ValueScookey3 = getScramblekeyNew6(u(2), 4, 71)
            End If
            ' Line two supplies the three values that are combined, part by part, with the
            ' scramble values.
            VXD_STR = myFile.ReadLine
            u = Split(VXD_STR, "-", -1, CompareMethod.Text)
            ValueKeyCalculate1 = u(0)
            ValueKeyCalculate2 = u(1)
            ValueKeyCalculate3 = u(2)
            ' Part n of line two pairs only with scramble value n. Reordering these calls or the
            ' parts would break the match against line three.
            ValueScookey1_Pure = generatingKey6Combo(ValueKeyCalculate1, ValueScookey1)
            ValueScookey2_Pure = generatingKey6Combo(ValueKeyCalculate2, ValueScookey2)
            ValueScookey3_Pure = generatingKey6Combo(ValueKeyCalculate3, ValueScookey3)
            VXD_STR = myFile.ReadLine

            u = Split(VXD_STR, "-", -1, CompareMethod.Text)
            ' Both sides are trimmed and upper-cased, so spacing and letter case in line three do
            ' not matter. Because And does not short-circuit, all three parts of line three are
            ' indexed even after an early mismatch.
            If UCase(Trim(ValueScookey1_Pure)) = UCase(Trim(u(0))) And UCase(Trim(ValueScookey2_Pure)) = UCase(Trim(u(1))) And UCase(Trim(ValueScookey3_Pure)) = UCase(Trim(u(2))) Then
                RegistrySettingsCombo2015 = True
                IsCombo = True
                IsComboSingleUser = True
            Else
                RegistrySettingsCombo2015 = False
                IsCombo = False
                IsComboSingleUser = False
            End If
        End If

' Both the normal path and the error path end here. The function result keeps its last assignment,
' defaulting to False.
Err_Handler:
    End Function

    ''' <summary>
    ''' Reads regGQSettings2223BS.ini with the _2018 scramble and key functions and logs each stage.
    ''' It also returns the raw first line through CDNo and the raw second line through RegNo to the
    ''' caller. Errors are caught, logged and turn the result into False.
    ''' </summary>
    Private Function RegistrySettingsCombo2022(ByVal TDSPath As String, ByRef RegNo As String, ByRef CDNo As String) As Boolean
        Try
            Dim objFileSystem As New Scripting.FileSystemObject
            Dim myFile As System.IO.StreamReader
            Dim FilePath As String = ""
            If objFileSystem.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
                FilePath = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
            Else
                ' GetPathRoot of the system directory, for example "C:\", is cut to "C:" so it
                ' joins the same settings path as the other checks.
                FilePath = Left(Path.GetPathRoot(Environment.SystemDirectory), 2) + "\Program Files\MySQL\MySQL Server 5.0\Settings"
            End If
            If objFileSystem.FolderExists(FilePath) = False Then
                objFileSystem.CreateFolder(FilePath)
            End If
            FilePath = FilePath & "\regGQSettings2223BS.ini"
            ' The log records the full path before the existence test, so a False from a missing
            ' file can be traced to the path that was tried.
            CreateLog("Step 11", "RegistrySettingsCombo2022 ,strFilePath : " & FilePath, "Generatefile")

            If objFileSystem.FileExists(FilePath) Then
                myFile = New System.IO.StreamReader(FilePath)
            Else
                RegistrySettingsCombo2022 = False
                Return RegistrySettingsCombo2022
            End If
            CreateLog("Step 12", "RegistrySettingsCombo2022 ,strFilePath : " & FilePath, "Generatefile")
            Dim VXD_STR As String = myFile.ReadLine()
            ' CDNo is filled before the length check, so the caller receives the first line even
            ' when it is empty and no match is attempted.
            CDNo = VXD_STR
            'ORG CDNo
            Dim ValueScookey1 As String = ""

            'ORG
            Dim ValueScookey2 As String = ""
            Dim ValueScookey3 As String = ""

            IsCombo = True
            If Len(VXD_STR) > 0 Then
                Dim u As Object
                u = Split(VXD_STR, "-", -1, CompareMethod.Text)
                ' Only one band is accepted here. For example 815000 uses the constants below,
                ' while 850000 leaves the scramble values empty.
                If (Val(u(0))) >= 811700 And (Val(u(0))) < 830000 Then
                    ValueScookey1 = getScramblekeyNew_2018(u(0), 6, 7382)
                    ValueScookey2 = getScramblekeyNew_2018(u(1), 9, 198)
                    ValueScookey3 = getScramblekeyNew_2018(u(2), 8, 47)
                Else
                    ' This False is later overwritten by the final comparison, because processing
                    ' continues with empty scramble values.
                    RegistrySettingsCombo2022 = False
                End If

                VXD_STR = myFile.ReadLine()
                ' RegNo is assigned only when line one is non-empty; otherwise it keeps the
                ' caller's value.
                RegNo = VXD_STR
                u = Split(VXD_STR, "-", -1, CompareMethod.Text)
                'New Regno
                Dim ValueScookey1_Pure As String = ""
                'ORG
                Dim ValueScookey2_Pure As String = ""
                Dim ValueScookey3_Pure As String = ""

                Dim ValueKeyCalculate1 As String = ""
                Dim ValueKeyCalculate2 As String = ""
                Dim ValueKeyCalculate3 As String = ""

                ValueKeyCalculate1 = u(0)
                ValueKeyCalculate2 = u(1)
                ValueKeyCalculate3 = u(2)
                ValueScookey1_Pure = generatingKey6Combo_2018(ValueKeyCalculate1, ValueScookey1)
                ValueScookey2_Pure = generatingKey6Combo_2018(ValueKeyCalculate2, ValueScookey2)
                ValueScookey3_Pure = generatingKey6Combo_2018(ValueKeyCalculate3, ValueScookey3)

                VXD_STR = myFile.ReadLine
                ' Line three holds the expected results. A match sets the result and both flags
                ' True; anything else sets all three False.
                u = Split(VXD_STR, "-", -1, CompareMethod.Text)

                'ORG Regno
                If UCase(Trim(ValueScookey1_Pure)) = UCase(Trim(u(0))) And UCase(Trim(ValueScookey2_Pure)) = UCase(Trim(u(1))) And UCase(Trim(ValueScookey3_Pure)) = UCase(Trim(u(2))) Then
                    RegistrySettingsCombo2022 = True
                    IsCombo = True
                    IsComboSingleUser = True
                Else
                    RegistrySettingsCombo2022 = False
                    IsCombo = False
                    IsComboSingleUser = False
                End If
            End If
            CreateLog("Step 13", "RegistrySettingsCombo2022 : " & RegistrySettingsCombo2022, "Generatefile")

        Catch ex As Exception
            ' Failures to open or read the file and missing line parts end here. Unlike the On
            ' Error checks, the flags are left as they were at the point of failure.
            RegistrySettingsCombo2022 = False
            CreateLog(ex, "RegistrySettingsCombo2022", "RegistrySettingsCombo2022 = False")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Uses the same key scheme as the 2022 check and returns the first line through CDNo. It logs
    ''' steps under SetLoginYearPrecedence and can fall back to a second file name.
    ''' </summary>
    Private Function RegistrySettingsCombo2018(ByVal TDSPath As String, ByRef CDNo As String) As Boolean
        On Error GoTo Err_Handler
        Dim objFileSystem As New Scripting.FileSystemObject
        CreateLog("Step AA", "RegistrySettingsCombo2018", "SetLoginYearPrecedence")
        Dim myFile As System.IO.StreamReader
        Dim FilePath As String = ""
        If objFileSystem.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            FilePath = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            FilePath = Left(objFileSystem.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If
        If objFileSystem.FolderExists(FilePath) = False Then
            objFileSystem.CreateFolder(FilePath)
        End If
        Dim FilePath1 As String = FilePath & "\regGQSettingsENBS.ini"

        ' regGQSettings2223BS.ini is preferred, and regGQSettingsENBS.ini is opened only when the
        ' former is absent, so only one file is ever read.
        FilePath = FilePath & "\regGQSettings2223BS.ini"
        CreateLog("Step A", "RegistrySettingsCombo2018", "SetLoginYearPrecedence")
        If objFileSystem.FileExists(FilePath) Then
            myFile = New System.IO.StreamReader(FilePath)
        ElseIf objFileSystem.FileExists(FilePath1) Then
            myFile = New System.IO.StreamReader(FilePath1)
        Else
            Return False
        End If
        CreateLog("Step B", "RegistrySettingsCombo2018", "SetLoginYearPrecedence")
        Dim VXD_STR As String = myFile.ReadLine()
        ' CDNo receives the first line before any validation, including when that line is empty.
        CDNo = VXD_STR
        'ORG CDNo
        Dim ValueScookey1 As String = ""

        'ORG
        Dim ValueScookey2 As String = ""
        Dim ValueScookey3 As String = ""

        IsCombo = True
        If Len(VXD_STR) > 0 Then
            Dim u As Object
            u = Split(VXD_STR, "-", -1, CompareMethod.Text)
            If (Val(u(0))) >= 811700 And (Val(u(0))) < 830000 Then
                ValueScookey1 = getScramblekeyNew_2018(u(0), 6, 7382)
                ValueScookey2 = getScramblekeyNew_2018(u(1), 9, 198)
                ValueScookey3 = getScramblekeyNew_2018(u(2), 8, 47)
            Else
                ' This value does not last: the comparison below assigns the result again,
                ' whichever branch ran here.
                RegistrySettingsCombo2018 = False
            End If
            VXD_STR = myFile.ReadLine
            ' u2 holds the parts of line two and is then reused for line three, while u still
            ' holds line one.
            Dim u2 As Object
            u2 = Split(VXD_STR, "-", -1, CompareMethod.Text)
            'New Regno
            Dim ValueScookey1_Pure As String = ""
            'ORG
            Dim ValueScookey2_Pure As String = ""
            Dim ValueScookey3_Pure As String = ""

            Dim ValueKeyCalculate1 As String = ""
            Dim ValueKeyCalculate2 As String = ""
            Dim ValueKeyCalculate3 As String = ""

            ValueKeyCalculate1 = u2(0)
            ValueKeyCalculate2 = u2(1)
            ValueKeyCalculate3 = u2(2)
            ValueScookey1_Pure = generatingKey6Combo_2018(ValueKeyCalculate1, ValueScookey1)
            ValueScookey2_Pure = generatingKey6Combo_2018(ValueKeyCalculate2, ValueScookey2)
            ValueScookey3_Pure = generatingKey6Combo_2018(ValueKeyCalculate3, ValueScookey3)

            VXD_STR = myFile.ReadLine
            u2 = Split(VXD_STR, "-", -1, CompareMethod.Text)
            ' The next comparison trims and upper-cases both sides before testing all three parts.
            ' Its outcome is logged as Step D for a match or Step E for a mismatch.
            CreateLog("Step C", "RegistrySettingsCombo2018", "SetLoginYearPrecedence")
            'ORG Regno
            If UCase(Trim(ValueScookey1_Pure)) = UCase(Trim(u2(0))) And UCase(Trim(ValueScookey2_Pure)) = UCase(Trim(u2(1))) And UCase(Trim(ValueScookey3_Pure)) = UCase(Trim(u2(2))) Then
                RegistrySettingsCombo2018 = True
                IsCombo = True
                IsComboSingleUser = True
                CreateLog("Step D", "RegistrySettingsCombo2018 :" & RegistrySettingsCombo2018, "SetLoginYearPrecedence")
            Else
                RegistrySettingsCombo2018 = False
                IsCombo = False
                IsComboSingleUser = False
                CreateLog("Step E", "RegistrySettingsCombo2018 :" & RegistrySettingsCombo2018, "SetLoginYearPrecedence")
            End If
        End If

Err_Handler:
    End Function


    ''' <summary>
    ''' Same algorithm and single accepted band as the 2018 check, but it reads only
    ''' regGQSettingsNTBS.ini, does no logging and returns no line values.
    ''' </summary>
    Private Function RegistrySettingsCombo2019(ByVal TDSPath As String) As Boolean
        On Error GoTo Err_Handler
        Dim objFileSystem As New Scripting.FileSystemObject
        Dim myFile As System.IO.StreamReader
        Dim FilePath As String
        If objFileSystem.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            FilePath = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            FilePath = Left(objFileSystem.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If
        If objFileSystem.FolderExists(FilePath) = False Then
            objFileSystem.CreateFolder(FilePath)
        End If
        FilePath = FilePath & "\regGQSettingsNTBS.ini"
        If objFileSystem.FileExists(FilePath) Then
            myFile = New System.IO.StreamReader(FilePath)
        Else
            Return False
        End If
        Dim VXD_STR As String = myFile.ReadLine()

        'ORG Regno
        Dim ValueScookey1 As String = ""
        'New Regno
        Dim ValueScookey1_Pure As String = ""
        'ORG
        Dim ValueScookey2 As String = ""
        Dim ValueScookey3 As String = ""

        Dim ValueScookey2_Pure As String = ""
        Dim ValueScookey3_Pure As String = ""

        Dim ValueKeyCalculate1 As String = ""
        Dim ValueKeyCalculate2 As String = ""
        Dim ValueKeyCalculate3 As String = ""
        IsCombo = True
        If Len(VXD_STR) > 0 Then
            Dim u As Object
            u = Split(VXD_STR, "-", -1, CompareMethod.Text)
            ' Example: a first part of 811699 is below the band, so the scramble values stay
            ' empty, and the final comparison runs with them.
            If (Val(u(0))) >= 811700 And (Val(u(0))) < 830000 Then
                ValueScookey1 = getScramblekeyNew_2018(u(0), 6, 7382)
                ValueScookey2 = getScramblekeyNew_2018(u(1), 9, 198)
                ValueScookey3 = getScramblekeyNew_2018(u(2), 8, 47)
            Else
                RegistrySettingsCombo2019 = False
            End If
            VXD_STR = myFile.ReadLine
            u = Split(VXD_STR, "-", -1, CompareMethod.Text)
            ValueKeyCalculate1 = u(0)
            ValueKeyCalculate2 = u(1)
            ValueKeyCalculate3 = u(2)
            ValueScookey1_Pure = generatingKey6Combo_2018(ValueKeyCalculate1, ValueScookey1)
            ValueScookey2_Pure = generatingKey6Combo_2018(ValueKeyCalculate2, ValueScookey2)
            ValueScookey3_Pure = generatingKey6Combo_2018(ValueKeyCalculate3, ValueScookey3)
            VXD_STR = myFile.ReadLine

            u = Split(VXD_STR, "-", -1, CompareMethod.Text)
            If UCase(Trim(ValueScookey1_Pure)) = UCase(Trim(u(0))) And UCase(Trim(ValueScookey2_Pure)) = UCase(Trim(u(1))) And UCase(Trim(ValueScookey3_Pure)) = UCase(Trim(u(2))) Then
                RegistrySettingsCombo2019 = True
                IsCombo = True
                IsComboSingleUser = True
            Else
                RegistrySettingsCombo2019 = False
                IsCombo = False
                IsComboSingleUser = False
            End If
        End If

' On error the result is False unless the match had already set it to True.
Err_Handler:
    End Function
End Module
