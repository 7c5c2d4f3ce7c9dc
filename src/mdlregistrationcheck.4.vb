' Checks whether a registration settings file, kept in a MySQL settings folder, holds a matching
' key for one of three product variants. Each function finds an .ini file, reads its fourth line
' into the module-level NoofUser, and splits its first three lines on hyphens. The first part of
' line one picks the scramble parameters passed to getScramblekeyNew6. Those results are combined
' with line two through generatingKey6Combo and compared with line three. On a match the function
' returns True and sets the shared IsCombo flag; a missing file, empty first line, mismatch or any
' runtime error gives False.
Option Strict Off
Option Explicit On

Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Model
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.IO
Imports System.Net.Mail
Imports System.Runtime.InteropServices.Marshal
Imports VB = Microsoft.VisualBasic

Partial Module mdlregistrationcheck
#Region "Registration Commonn"
    ''' <summary>
    ''' Checks the SEBM settings file first, then falls back to the SSBM file on the Windows drive.
    ''' </summary>
    Private Function RegistrySettingsMU2017Combo(ByVal TDSPath As String) As Boolean

        ' Any runtime error jumps to the handler, which returns False. This includes a key line
        ' with fewer than three hyphen-separated parts, which makes Symbol(1) or Symbol(2) raise.
        On Error GoTo Err_Renamed

        Dim txtKey, NewInstallDate, Akey, b_First, b_Second, b_Third, c_First, c_Second, c_Third, selKey As String


        Dim fso As New Scripting.FileSystemObject

        ' The drive comes from Getcombodrivename only when the config XML exists. For example,
        ' TDSPath "D:\App\Settings" is checked as "D:\App\\Config\MySqlPathDrive.xml".
        If fso.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            selKey = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            ' Left(…, 2) keeps only the drive letter and colon of the Windows folder, so
            ' "C:\Windows" gives "C:".
            selKey = VB.Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If


        Dim FileNumber As Integer
        Dim lineOfText As String

        ' The folder is created even when no key file exists, so later writes to this location
        ' have a folder to use.
        If Not fso.FolderExists((selKey)) Then
            fso.CreateFolder(selKey)
        End If

        selKey = selKey & "\regGQSettingsSEBM.ini"

        ' The fallback path always uses the Windows drive, ignoring any drive chosen from the
        ' config XML.
        If Not fso.FileExists(selKey) Then
            selKey = VB.Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\regGQSettingsSSBM.ini"
        End If
        Dim afile As StreamReader
        ' Two separate readers open the same file. afile starts at line one for the key lines.
        ' sfile skips three lines to reach the fourth, the user count.
        If fso.FileExists(selKey) Then
            afile = New StreamReader(selKey)
            Dim sfile As StreamReader = New StreamReader(selKey)
            sfile.ReadLine()
            sfile.ReadLine()
            sfile.ReadLine()
            ' Val turns a non-numeric or missing fourth line into 0, so NoofUser becomes 0 rather
            ' than raising.
            NoofUser = Val(sfile.ReadLine())
            sfile.Close()
            sfile.Dispose()
        Else
            ' No key file at either location means the variant is not registered.
            RegistrySettingsMU2017Combo = False
            Exit Function
        End If

        ' Find value:

        Akey = afile.ReadLine()

        ' An empty first line skips all checks, so the function keeps its default return value of
        ' False.
        If Len(Akey) > 0 Then

            Dim Symbol() As String = Split(Akey, "-", , CompareMethod.Text)

            ' The numeric value of the first part picks the scramble parameters. For example,
            ' "880900-…" falls in [880800, 881900) and uses 3 and 8561 for the first part.
            If (Val(Symbol(0)) >= 880800 And Val(Symbol(0)) < 881900) Then
                b_First = getScramblekeyNew6(Symbol(0), 3, 8561)
                b_Second = getScramblekeyNew6(Symbol(1), 9, 592)
                ' The third part is scrambled with the user count from line four, so a different
                ' user count produces a different expected third key.
                b_Third = getScramblekeyNew6(Symbol(2), CInt(NoofUser), 75)
            End If

            Akey = afile.ReadLine()
            Symbol = Split(Akey, "-", , CompareMethod.Text)
            Dim fst As String = Symbol(0)
            Dim scd As String = Symbol(1)
            Dim trd As String = Symbol(2)

            ' Each part of line two is paired with the matching scrambled part of line one to
            ' produce the expected value for line three.
            Dim firstkey = generatingKey6Combo(fst, b_First)
            Dim Secondkey = generatingKey6Combo(scd, b_Second)
            Dim Thirdkey = generatingKey6Combo(trd, b_Third)

            Akey = afile.ReadLine()
            Symbol = Split(Akey, "-", , CompareMethod.Text)
            ' All three parts must match after trimming and upper-casing. Because And is used,
            ' every comparison is evaluated.
            If UCase(Trim(firstkey)) = UCase(Trim(Symbol(0))) And UCase(Trim(Secondkey)) = UCase(Trim(Symbol(1))) And UCase(Trim(Thirdkey)) = UCase(Trim(Symbol(2))) Then
                RegistrySettingsMU2017Combo = True
                ' IsCombo is only ever set to True here and is never cleared, so a False result
                ' leaves any earlier value in place.
                IsCombo = True
            Else
                RegistrySettingsMU2017Combo = False
            End If
        End If
        afile.Close()

        fso = Nothing

        Exit Function

' Reached on any runtime error. afile is not closed on this path.
Err_Renamed:
        RegistrySettingsMU2017Combo = False
        Exit Function
    End Function
    ''' <summary>
    ''' Same steps as the 2017 check, but it reads the SSBM file first, falls back to FSBM, and
    ''' accepts three bands of first-part values.
    ''' </summary>
    Private Function RegistrySettingsMU2016Combo(ByVal TDSPath As String) As Boolean
        On Error GoTo Err_Renamed
        Dim txtKey, NewInstallDate, Akey, b_First, b_Second, b_Third, c_First, c_Second, c_Third, selKey As String
        Dim fso As New Scripting.FileSystemObject
        If fso.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            selKey = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            selKey = VB.Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If
        Dim FileNumber As Integer
        Dim lineOfText As String
        If Not fso.FolderExists((selKey)) Then
            fso.CreateFolder(selKey)
        End If

        selKey = selKey & "\regGQSettingsSSBM.ini"

        If Not fso.FileExists(selKey) Then
            ' Falls back to the FSBM file on the Windows drive, the file the 2015 check reads
            ' first.
            selKey = VB.Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\regGQSettingsFSBM.ini"
        End If
        Dim afile As StreamReader
        If fso.FileExists(selKey) Then
            afile = New StreamReader(selKey)
            Dim sfile As StreamReader = New StreamReader(selKey)
            sfile.ReadLine()
            sfile.ReadLine()
            sfile.ReadLine()
            NoofUser = Val(sfile.ReadLine())
            sfile.Close()
            sfile.Dispose()
        Else
            RegistrySettingsMU2016Combo = False
            Exit Function
        End If
        Akey = afile.ReadLine()
        If Len(Akey) > 0 Then
            Dim Symbol() As String = Split(Akey, "-", , CompareMethod.Text)
            ' Each band has its own pair of constants and its own third-part multiplier. For
            ' example, 885000 lies in [884800, 887000) and uses 7 and 9716 for the first part.
            If (Val(Symbol(0)) >= 879900 And Val(Symbol(0)) < 880800) Then
                b_First = getScramblekeyNew6(Symbol(0), 8, 4983)
                b_Second = getScramblekeyNew6(Symbol(1), 6, 738)
                b_Third = getScramblekeyNew6(Symbol(2), CInt(NoofUser), 84)
            ElseIf (Val(Symbol(0)) >= 884800 And Val(Symbol(0)) < 887000) Then
                b_First = getScramblekeyNew6(Symbol(0), 7, 9716)
                b_Second = getScramblekeyNew6(Symbol(1), 6, 884)
                b_Third = getScramblekeyNew6(Symbol(2), CInt(NoofUser), 73)
            ElseIf (Val(Symbol(0)) >= 887800 And Val(Symbol(0)) < 890000) Then
                b_First = getScramblekeyNew6(Symbol(0), 5, 8365)
                b_Second = getScramblekeyNew6(Symbol(1), 9, 857)
                b_Third = getScramblekeyNew6(Symbol(2), CInt(NoofUser), 65)

            End If
            Akey = afile.ReadLine()
            Symbol = Split(Akey, "-", , CompareMethod.Text)
            Dim fst As String = Symbol(0)
            Dim scd As String = Symbol(1)
            Dim trd As String = Symbol(2)

            Dim firstkey = generatingKey6Combo(fst, b_First)
            Dim Secondkey = generatingKey6Combo(scd, b_Second)
            Dim Thirdkey = generatingKey6Combo(trd, b_Third)


            Akey = afile.ReadLine()
            Symbol = Split(Akey, "-", , CompareMethod.Text)
            If UCase(Trim(firstkey)) = UCase(Trim(Symbol(0))) And UCase(Trim(Secondkey)) = UCase(Trim(Symbol(1))) And UCase(Trim(Thirdkey)) = UCase(Trim(Symbol(2))) Then
                RegistrySettingsMU2016Combo = True
                IsCombo = True
            Else
                RegistrySettingsMU2016Combo = False
            End If
        End If
        afile.Close()
        fso = Nothing

        Exit Function

Err_Renamed:
        RegistrySettingsMU2016Combo = False
        Exit Function
    End Function


    ''' <summary>
    ''' Same steps again, reading the FSBM file, with its own three bands and constants.
    ''' </summary>
    Private Function RegistrySettingsMU2015Combo(ByVal TDSPath As String) As Boolean
        On Error GoTo Err_Renamed
        Dim txtKey, NewInstallDate, Akey, b_First, b_Second, b_Third, c_First, c_Second, c_Third, selKey As String
        Dim fso As New Scripting.FileSystemObject
        If fso.FileExists(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
            selKey = Getcombodrivename(TDSPath) & ":\Program Files\MySQL\MySQL Server 5.0\Settings"
        Else
            selKey = VB.Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings"
        End If
        Dim FileNumber As Integer
        Dim lineOfText As String
        If Not fso.FolderExists((selKey)) Then
            fso.CreateFolder(selKey)
        End If
        selKey = selKey & "\regGQSettingsFSBM.ini"
        If Not fso.FileExists(selKey) Then
            ' The fallback has the same file name as the primary path, so it differs only when the
            ' config XML moved the drive away from the Windows drive.
            selKey = VB.Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Program Files\MySQL\MySQL Server 5.0\Settings\regGQSettingsFSBM.ini"
        End If
        Dim afile As streamreader
        If fso.FileExists(selKey) Then
            afile = New StreamReader(selKey)
            Dim sfile As streamreader = New streamreader(selKey)
            sfile.readline()
            sfile.readline()
            sfile.readline()
            NoofUser = Val(sfile.readline())
            sfile.Close()
            sfile.Dispose()
        Else
            RegistrySettingsMU2015Combo = False
            Exit Function
        End If
        Akey = afile.readline()
        If Len(Akey) > 0 Then
            Dim Symbol() As String = Split(Akey, "-", , CompareMethod.Text)
            ' The lower bound of each band here differs from the 2016 bands. For example, 884500
            ' matches the second band here, but no 2016 band, since 2016's second band starts at
            ' 884800.
            If (Val(Symbol(0)) >= 879250 And Val(Symbol(0)) < 879900) Then
                b_First = getScramblekeyNew6(Symbol(0), 6, 2389)
                b_Second = getScramblekeyNew6(Symbol(1), 1, 359)
                b_Third = getScramblekeyNew6(Symbol(2), CInt(NoofUser), 25)
            ElseIf (Val(Symbol(0)) >= 884200 And Val(Symbol(0)) < 887000) Then
                b_First = getScramblekeyNew6(Symbol(0), 5, 6543)
                b_Second = getScramblekeyNew6(Symbol(1), 7, 279)
                b_Third = getScramblekeyNew6(Symbol(2), CInt(NoofUser), 44)
            ElseIf (Val(Symbol(0)) >= 887300 And Val(Symbol(0)) < 890000) Then
                b_First = getScramblekeyNew6(Symbol(0), 8, 6582)
                b_Second = getScramblekeyNew6(Symbol(1), 7, 368)
                b_Third = getScramblekeyNew6(Symbol(2), CInt(NoofUser), 37)
            End If
            Akey = afile.readline()
            Symbol = Split(Akey, "-", , CompareMethod.Text)
            Dim fst As String = Symbol(0)
            Dim scd As String = Symbol(1)
            Dim trd As String = Symbol(2)
            Dim firstkey = generatingKey6Combo(fst, b_First)
            Dim Secondkey = generatingKey6Combo(scd, b_Second)
            Dim Thirdkey = generatingKey6Combo(trd, b_Third)
            Akey = afile.readline()
            Symbol = Split(Akey, "-", , CompareMethod.Text)
            If UCase(Trim(firstkey)) = UCase(Trim(Symbol(0))) And UCase(Trim(Secondkey)) = UCase(Trim(Symbol(1))) And UCase(Trim(Thirdkey)) = UCase(Trim(Symbol(2))) Then
                RegistrySettingsMU2015Combo = True
                IsCombo = True
            Else
                RegistrySettingsMU2015Combo = False
            End If
        End If
        afile.close()
        fso = Nothing

        Exit Function

Err_Renamed:
        RegistrySettingsMU2015Combo = False
        Exit Function
    End Function
#End Region
End Module
