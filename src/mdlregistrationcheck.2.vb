Imports Microsoft.Win32
Imports System.IO
Imports System.Windows.Forms
Imports System
Imports Registration
Imports AxWMPLib

Partial Module mdlregistrationcheck
    ''' <summary>
    ''' Decides which financial years may be opened by setting the boolPermit flags from the install
    ''' type and from the first registry check that matches. Returns True for a multi-user type or
    ''' any matched registration, and False otherwise. The deductor sheet is read before any check
    ''' runs.
    ''' </summary>
    Public Function SetLoginYearPrecedence(TDSPath As String) As Boolean
        ' Carries the activated year into and out of RectifyActivatedYear in every branch that
        ' looks it up.
        Dim GloYrElse As Double
        ' Left caps the text at four characters, so Val gives at most 9999 and the conversion to
        ' Integer cannot overflow. A fractional result, such as 20.5 from the text "20.5", is
        ' rounded to a whole number when it is stored here, and that whole number is what the
        ' folder probes compare against.
        Dim localLoginyear As Integer
        ' The year sits at row index 30 for form 24Q and 29 for every other form, so the row read
        ' depends on FormName.
        If FormName = "24Q" Then
            ' The first four characters of the cell's shown text are taken as the year; for
            ' example, "2024-2025" gives 2024. Text with no leading digits gives 0 through Val,
            ' and a year of 0 matches none of the folder probes below.
            localLoginyear = Val(Left(sheetDeductor.Cells(30, 1).DisplayText.ToString, 4))
        Else
            ' Every FormName other than "24Q" lands here, including an empty one, so any form
            ' whose year sits on row 30 but is not named exactly "24Q" would be read from row 29
            ' instead.
            localLoginyear = Val(Left(sheetDeductor.Cells(29, 1).DisplayText.ToString, 4))
        End If
        ' The log is written before the type lookup, so this entry is on record even if
        ' MultiuserRegCheck or readfromfile throws.
        CreateLog("Step 12 A 1", "SetLoginYearPrecedence  ", "mdlregistrationccheck")
        ' The result goes into the shared Glb_TDSType rather than a local, so the resolved install
        ' type stays set after this function returns, whichever branch runs below.
        Glb_TDSType = MultiuserRegCheck(TDSPath)
        ' A result that is empty or only spaces, or Nothing (which Trim turns into an empty
        ' string), falls back to readfromfile with the key TYPE and the same path.
        If Len(Trim(Glb_TDSType)) <= 0 Then
            Glb_TDSType = readfromfile("TYPE", TDSPath)
        End If
        ' This log comes after the fallback, so it records the value the tests below actually use.
        ' From here on Glb_TDSType is used with Trim, so the lookup must leave a string rather
        ' than Nothing.
        CreateLog("Step 12 A 1", "SetLoginYearPrecedence ,Glb_TDSType : " & Glb_TDSType, "mdlregistrationccheck")
        ' Only this block ever sets a flag to False; every later branch only sets flags to True,
        ' and nothing else in this function resets them. A single-user install therefore starts
        ' from a cleared set, except the flags from 2024-2025 onward, which are not cleared here.
        If Glb_TDSType.Trim.ToUpper = "SINGLEUSER" Then
            ' Clearing runs before any grant. A single-user install that then matches a
            ' registration ends with exactly that branch's grants for 2005-2006 to 2023-2024. One
            ' that matches none keeps all of those flags False.
            boolPermit20052006 = False
            boolPermit20062007 = False
            boolPermit20072008 = False
            boolPermit20082009 = False
            boolPermit20092010 = False
            boolPermit20102011 = False
            boolPermit20112012 = False
            boolPermit20122013 = False
            boolPermit20132014 = False
            boolPermit20142015 = False
            boolPermit20152016 = False
            boolPermit20162017 = False
            boolPermit20172018 = False
            boolPermit20182019 = False
            boolPermit20192020 = False
            boolPermit20202021 = False
            boolPermit20212022 = False
            boolPermit20222023 = False
            boolPermit20232024 = False
        End If
        ' Compared exactly as held, without the Trim and ToUpper used for the single-user test, so
        ' "Multiuser" or " MULTIUSER" falls through to the registry checks. A multi-user install
        ' grants 2005-2006 through 2018-2019 only. It never reads or changes Global_FYear and
        ' never probes a year folder.
        If Glb_TDSType = "MULTIUSER" Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            boolPermit20152016 = True
            boolPermit20162017 = True
            boolPermit20172018 = True
            boolPermit20182019 = True
            ' The multi-user path ends here. The flags for 2019-2020 and later are neither set nor
            ' cleared, because the clearing block above runs only for a single-user type. They
            ' keep whatever values they had before this call.
            SetLoginYearPrecedence = True
        ElseIf RegistrySettingsCombo2022(TDSPath, Global_RegNo, Global_CDKey) Then
            CreateLog("Step A", "before getRegistrationno", "SetLoginYearPrecedence")
            ' The number is fetched after the check matched and before RectifyActivatedYear, which
            ' takes it as its third argument. Swapping these two lines would pass the registration
            ' number held before this call instead.
            Global_RegNo = getRegistrationno()
            CreateLog("Step B", "getRegistrationno - RegistrySettingsCombo2018", "RegNo :" & Global_RegNo)
            ' RectifyActivatedYear is handed the year as a Double in GloYrElse. Global_FYear is
            ' then overwritten with whatever GloYrElse holds after the call, so that value, not
            ' the one held before, drives the probe and the grants below.
            GloYrElse = CDbl(Global_FYear)
            RectifyActivatedYear(GloYrElse, Global_CDKey, Global_RegNo)
            Global_FYear = GloYrElse
            ' The key is copied after RectifyActivatedYear has run, so GetCDKey holds Global_CDKey
            ' as it stands at that point. Every branch that looks up the year makes the same copy
            ' in the same place.
            GetCDKey = Global_CDKey
            CreateLog("Step C", "RectifyActivatedYear - RegistrySettingsCombo2018", "FYear :" & Global_FYear)
            ' Val reads the year as a number, so zero, a negative value, or a value with no
            ' leading digits all start the probe. The Combo2018 branch below tests for exactly
            ' zero instead, so the two branches react differently to a negative year.
            If Val(Global_FYear) <= 0 Then
                ' Only the sheet year is probed; no other year is tried as a fallback. Example: a
                ' sheet year of 2026 looks in the "2026-2027" folder under the startup path and
                ' tries the first file found there. On success it records 2026, which unlocks
                ' every year from 2020-2021 to 2026-2027 below. A sheet year outside 2020 to 2026
                ' leaves Global_FYear as it was.
                If localLoginyear = 2026 Then
                    CreateLog("Step D A", "before Datapath ", "SetLoginYearPrecedence")
                    ' Directory.GetFiles throws when the folder does not exist, and nothing here
                    ' catches it. A missing year folder therefore ends this function with an
                    ' exception instead of recording year zero.
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2026-2027")
                    Dim dbnamepath As String = ""
                    ' The loop only captures the first path GetFiles returns, and GetFiles does
                    ' not promise any order. With several files in the folder, which one is probed
                    ' is not fixed. With an empty folder, dbnamepath stays an empty string.
                    For Each dbnamepath In Datapath
                        ' Leaving on the first pass is what keeps the first entry. A For Each over
                        ' a variable declared outside the loop leaves it holding the last element
                        ' when the loop runs to the end.
                        Exit For
                    Next
                    CreateLog("Step D", "before Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    ' The year counts as activated only when openConnectionSingleuser returns True
                    ' for that one file. A failure records zero, which grants no year after
                    ' 2019-2020.
                    If openConnectionSingleuser(dbnamepath) Then
                        Global_FYear = 2026
                    Else
                        ' On failure the year becomes exactly zero, which also replaces any
                        ' negative year that started the probe. The grant ladder below then adds
                        ' nothing past 2019-2020.
                        Global_FYear = 0
                    End If
                ElseIf localLoginyear = 2025 Then
                    CreateLog("Step D A", "before Datapath ", "SetLoginYearPrecedence")
                    ' Application.StartupPath carries no trailing separator, which is why each
                    ' folder name is appended with a leading backslash.
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2025-2026")
                    Dim dbnamepath As String = ""
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    If openConnectionSingleuser(dbnamepath) Then
                        Global_FYear = 2025
                    Else
                        Global_FYear = 0
                    End If
                ElseIf localLoginyear = 2024 Then
                    CreateLog("Step D A", "before Datapath ", "SetLoginYearPrecedence")
                    ' GetFiles lists files only, not subfolders. A year folder holding nothing but
                    ' subfolders therefore behaves like an empty one and sends an empty path to
                    ' the connection test.
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2024-2025")
                    Dim dbnamepath As String = ""
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    If openConnectionSingleuser(dbnamepath) Then
                        Global_FYear = 2024
                    Else
                        Global_FYear = 0
                    End If
                ElseIf localLoginyear = 2023 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2023-2024")
                    Dim dbnamepath As String = ""
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step F", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    ' The result is kept in issuceed so the log after the branch can record it.
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath)
                    If issuceed = True Then
                        Global_FYear = 2023
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")
                ElseIf localLoginyear = 2022 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2022-2023")
                    Dim dbnamepath2 As String = ""
                    For Each dbnamepath2 In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath2, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath2)
                    If issuceed = True Then
                        Global_FYear = 2022
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")
                ElseIf localLoginyear = 2021 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2021-2022")
                    Dim dbnamepath1 As String = ""
                    For Each dbnamepath1 In Datapath
                        Exit For
                    Next

                    CreateLog("Step D", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath1, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath1)
                    If issuceed = True Then
                        Global_FYear = 2021
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")

                ElseIf localLoginyear = 2020 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2020-2021")
                    ' Declared without a value, so when the folder is empty, dbnamepath is Nothing
                    ' rather than an empty string when it reaches openConnectionSingleuser.
                    Dim dbnamepath As String
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath)
                    If issuceed = True Then
                        Global_FYear = 2020
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")
                End If
            Else
            End If
            ' These years are granted for every outcome of this branch, including when no
            ' activated year is on record and the folder probe fails.
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            boolPermit20152016 = True
            boolPermit20162017 = True
            boolPermit20172018 = True
            boolPermit20182019 = True
            ' 2019-2020 is in the fixed list of every branch that looks up an activated year. It
            ' is not in the multi-user list, and no branch that grants only a fixed list sets it.
            boolPermit20192020 = True
            ' Grants are cumulative from 2020-2021 up to the activated year. Example: 2023 adds
            ' 2020-2021, 2021-2022, 2022-2023 and 2023-2024 to the fixed 2005-2006 to 2019-2020
            ' list. Only 2026 opens 2026-2027. Zero, or any year outside 2020 to 2026, adds
            ' nothing beyond the fixed list.
            If Global_FYear = 2026 Then
                boolPermit20262027 = True
                boolPermit20252026 = True
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2025 Then
                boolPermit20252026 = True
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2024 Then
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2023 Then
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2022 Then
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2021 Then
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2020 Then
                ' Each case compares Global_FYear with a whole number, so only the exact years
                ' 2020 to 2026 unlock anything past 2019-2020.
                boolPermit20202021 = True
            End If
            ' True only says that a registration matched, even when the activated year stayed at
            ' zero; which years are open is carried by the flags.
            SetLoginYearPrecedence = True
        ElseIf RegistrySettingsCombo2018(TDSPath, Global_CDKey) Then
            CreateLog("Step A", "before getRegistrationno", "SetLoginYearPrecedence")
            Global_RegNo = getRegistrationno()
            CreateLog("Step B", "getRegistrationno - RegistrySettingsCombo2018", "RegNo :" & Global_RegNo)
            GloYrElse = CDbl(Global_FYear)
            RectifyActivatedYear(GloYrElse, Global_CDKey, Global_RegNo)
            Global_FYear = GloYrElse
            GetCDKey = Global_CDKey
            CreateLog("Step C", "RectifyActivatedYear - RegistrySettingsCombo2018", "FYear :" & Global_FYear)
            ' Only an exact zero triggers the probe in this branch. A negative year skips it and
            ' reaches the grants below, where it matches no year.
            If CDbl(Global_FYear) = 0 Then
                ' Sheet years probed here are 2026, 2025, 2024, 2023, 2021 and 2020. A sheet year
                ' of 2022, or any other, leaves Global_FYear at zero.
                If localLoginyear = 2026 Then
                    CreateLog("Step D A", "before Datapath ", "SetLoginYearPrecedence")
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2026-2027")
                    Dim dbnamepath As String = ""
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    If openConnectionSingleuser(dbnamepath) Then
                        Global_FYear = 2026
                    Else
                        Global_FYear = 0
                    End If
                ElseIf localLoginyear = 2025 Then
                    CreateLog("Step D A", "before Datapath ", "SetLoginYearPrecedence")
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2025-2026")
                    Dim dbnamepath As String = ""
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    If openConnectionSingleuser(dbnamepath) Then
                        Global_FYear = 2025
                    Else
                        Global_FYear = 0
                    End If
                ElseIf localLoginyear = 2024 Then
                    CreateLog("Step D A", "before Datapath ", "SetLoginYearPrecedence")
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2024-2025")
                    Dim dbnamepath As String = ""
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    If openConnectionSingleuser(dbnamepath) Then
                        Global_FYear = 2024
                    Else
                        Global_FYear = 0
                    End If
                ElseIf localLoginyear = 2023 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2023-2024")
                    Dim dbnamepath As String = ""
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step F", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath)
                    If issuceed = True Then
                        Global_FYear = 2023
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")
                ElseIf localLoginyear = 2021 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2021-2022")
                    Dim dbnamepath1 As String = ""
                    For Each dbnamepath1 In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath1, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath1)
                    If issuceed = True Then
                        Global_FYear = 2021
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")
                ElseIf localLoginyear = 2020 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2020-2021")
                    Dim dbnamepath As String
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath)
                    If issuceed = True Then
                        Global_FYear = 2020
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")
                End If
            Else
            End If
            ' The fixed list matches the Combo2022 branch exactly. The two branches differ only in
            ' the probe condition and in which sheet years are probed.
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            boolPermit20152016 = True
            boolPermit20162017 = True
            boolPermit20172018 = True
            boolPermit20182019 = True
            boolPermit20192020 = True
            ' The ladder still has a 2022 case, so a 2022 already returned by RectifyActivatedYear
            ' is honoured here. A zero year with sheet year 2022 cannot reach it through the probe
            ' above.
            If Global_FYear = 2026 Then
                boolPermit20262027 = True
                boolPermit20252026 = True
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2025 Then
                boolPermit20252026 = True
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2024 Then
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2023 Then
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2022 Then
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2021 Then
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2020 Then
                boolPermit20202021 = True
            End If
            SetLoginYearPrecedence = True
        ElseIf RegistrySettingsCombo2017(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            boolPermit20152016 = True
            boolPermit20162017 = True
            boolPermit20172018 = True
            ' True is returned without touching Global_FYear, Global_RegNo or GetCDKey, which keep
            ' what they held before this call. Flags from 2018-2019 onward are not set by this
            ' branch.
            SetLoginYearPrecedence = True
        ElseIf RegistrySettingsCombo2016(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            boolPermit20152016 = True
            boolPermit20162017 = True
            SetLoginYearPrecedence = True
        ElseIf RegistrySettingsCombo2015(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            boolPermit20152016 = True
            SetLoginYearPrecedence = True
        ElseIf RegistrySettingsCombo2014(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            SetLoginYearPrecedence = True
        ElseIf RegistrySettingsCombo2013(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            SetLoginYearPrecedence = True
        ElseIf RegistrySettingsCombo2012(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            SetLoginYearPrecedence = True
        ElseIf RegistrySettingsCombo2011(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            SetLoginYearPrecedence = True
        ElseIf RegistrySettings2022Dotnet(TDSPath, Global_CDKey) Then
            Dim LoginYear As Integer
            LoginYear = 0
            CreateLog("Step A", "before getRegistrationno", "SetLoginYearPrecedence")
            Global_RegNo = getRegistrationno()
            CreateLog("Step B", "getRegistrationno - RegistrySettings2022Dotnet", "RegNo :" & Global_RegNo)
            GloYrElse = CDbl(Global_FYear)
            RectifyActivatedYear(GloYrElse, Global_CDKey, Global_RegNo)
            Global_FYear = GloYrElse
            GetCDKey = Global_CDKey
            CreateLog("Step C", "RectifyActivatedYear - RegistrySettings2022Dotnet", "FYear :" & Global_FYear)
            ' As in the first registry branch, a zero or negative year triggers a probe of the
            ' sheet year's folder, here for 2020 through 2026.
            If Val(Global_FYear) <= 0 Then
                ' The probe ladder here matches the Combo2022 branch, covering folders 2020-2021
                ' to 2026-2027 with the same success and failure values.
                If localLoginyear = 2026 Then
                    CreateLog("Step D A", "before Datapath ", "SetLoginYearPrecedence")
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2026-2027")
                    Dim dbnamepath As String = ""
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    If openConnectionSingleuser(dbnamepath) Then
                        Global_FYear = 2026
                    Else
                        Global_FYear = 0
                    End If
                ElseIf localLoginyear = 2025 Then
                    CreateLog("Step D A", "before Datapath ", "SetLoginYearPrecedence")
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2025-2026")
                    Dim dbnamepath As String = ""
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    If openConnectionSingleuser(dbnamepath) Then
                        Global_FYear = 2025
                    Else
                        Global_FYear = 0
                    End If
                ElseIf localLoginyear = 2024 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2024-2025")
                    Dim dbnamepath As String = ""
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step F", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath)
                    If issuceed = True Then
                        Global_FYear = 2024
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")
                ElseIf localLoginyear = 2023 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2023-2024")
                    Dim dbnamepath As String = ""
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step F", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath)
                    If issuceed = True Then
                        Global_FYear = 2023
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")
                ElseIf localLoginyear = 2022 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2022-2023")
                    Dim dbnamepath2 As String = ""
                    For Each dbnamepath2 In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath2, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath2)
                    If issuceed = True Then
                        Global_FYear = 2022
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")
                ElseIf localLoginyear = 2021 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2021-2022")
                    Dim dbnamepath1 As String = ""
                    For Each dbnamepath1 In Datapath
                        Exit For
                    Next

                    CreateLog("Step D", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath1, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath1)
                    If issuceed = True Then
                        Global_FYear = 2021
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")

                ElseIf localLoginyear = 2020 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2020-2021")
                    Dim dbnamepath As String
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath)
                    If issuceed = True Then
                        Global_FYear = 2020
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")
                End If
            Else
            End If
            ' This is the same fixed list, 2005-2006 through 2019-2020, as in the other branches
            ' that look up an activated year.
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            boolPermit20152016 = True
            boolPermit20162017 = True
            boolPermit20172018 = True
            boolPermit20182019 = True
            boolPermit20192020 = True
            ' For years 2020 to 2026 this is the same cumulative ladder as the Combo2022 branch,
            ' so the same activated year opens the same flags.
            If Global_FYear = 2026 Then
                boolPermit20262027 = True
                boolPermit20252026 = True
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2025 Then
                boolPermit20252026 = True
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2024 Then
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2023 Then
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2022 Then
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2021 Then
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2020 Then
                boolPermit20202021 = True
            ElseIf LoginYear = 2020 Then
                boolPermit20202021 = True
            End If
            SetLoginYearPrecedence = True
        ElseIf RegistrySettings2018Dotnet(TDSPath, Global_CDKey) Then
            Dim LoginYear As Integer
            LoginYear = 0
            CreateLog("Step A", "before getRegistrationno", "SetLoginYearPrecedence")
            Global_RegNo = getRegistrationno()
            CreateLog("Step B", "getRegistrationno - RegistrySettings2018Dotnet", "RegNo :" & Global_RegNo)
            GloYrElse = CDbl(Global_FYear)
            RectifyActivatedYear(GloYrElse, Global_CDKey, Global_RegNo)
            Global_FYear = GloYrElse
            GetCDKey = Global_CDKey
            CreateLog("Step C", "RectifyActivatedYear - RegistrySettings2018Dotnet", "FYear :" & Global_FYear)
            ' Only sheet years 2021 and 2020 are probed in this branch; any other leaves the year
            ' at zero. An activated year already on record can still be up to 2026, and the grants
            ' below honour it.
            If CDbl(Global_FYear) = 0 Then
                If localLoginyear = 2021 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2021-2022")
                    Dim dbnamepath1 As String = ""
                    For Each dbnamepath1 In Datapath
                        Exit For
                    Next

                    CreateLog("Step D", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath1, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath1)
                    If issuceed = True Then
                        Global_FYear = 2021
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")

                ElseIf localLoginyear = 2020 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2020-2021")
                    Dim dbnamepath As String
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath)
                    If issuceed = True Then
                        Global_FYear = 2020
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")
                End If
            Else
            End If

            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            boolPermit20152016 = True
            boolPermit20162017 = True
            boolPermit20172018 = True
            boolPermit20182019 = True
            boolPermit20192020 = True
            ' Years 2022 to 2026 are granted cumulatively here; 2021 and 2020 are handled by the
            ' separate If below.
            If Global_FYear = 2026 Then
                boolPermit20262027 = True
                boolPermit20252026 = True
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2025 Then
                boolPermit20252026 = True
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2024 Then
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2023 Then
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2022 Then
                boolPermit20212022 = True
                boolPermit20222023 = True
                boolPermit20202021 = True
            End If
            ' A separate If from the block above. For 2022 to 2026 only the block above grants;
            ' for 2021 and 2020 only this one does.
            If Global_FYear = 2021 Then
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2020 Then
                boolPermit20202021 = True
                boolPermit20182019 = True
                boolPermit20192020 = True
            ElseIf LoginYear = 2020 Then
                boolPermit20202021 = True
                boolPermit20182019 = True
                boolPermit20192020 = True
            End If
            SetLoginYearPrecedence = True
        ElseIf RegistrySettings2017Dotnet(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            boolPermit20152016 = True
            boolPermit20162017 = True
            boolPermit20172018 = True
            SetLoginYearPrecedence = True
        ElseIf RegistrySettings2018(TDSPath, Global_CDKey) Then
            Dim LoginYear As Integer
            LoginYear = 0
            CreateLog("Step A", "before getRegistrationno", "SetLoginYearPrecedence")
            Global_RegNo = getRegistrationno()
            CreateLog("Step B", "getRegistrationno - RegistrySettings2018", "RegNo :" & Global_RegNo)
            GloYrElse = CDbl(Global_FYear)
            RectifyActivatedYear(GloYrElse, Global_CDKey, Global_RegNo)
            Global_FYear = GloYrElse
            GetCDKey = Global_CDKey
            CreateLog("Step C", "RectifyActivatedYear - RegistrySettings2018", "FYear :" & LoginYear)
            ' Exact zero starts the probe, as in the Dotnet 2018 branch, so a negative year skips
            ' it.
            If CDbl(Global_FYear) = 0 Then
                ' Only sheet years 2021 and 2020 are probed, as in the Dotnet 2018 branch.
                If localLoginyear = 2021 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2021-2022")
                    Dim dbnamepath1 As String = ""
                    For Each dbnamepath1 In Datapath
                        Exit For
                    Next

                    CreateLog("Step D", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath1, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath1)
                    If issuceed = True Then
                        Global_FYear = 2021
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")

                ElseIf localLoginyear = 2020 Then
                    Dim Datapath() As String = Directory.GetFiles(Application.StartupPath & "\2020-2021")
                    Dim dbnamepath As String
                    For Each dbnamepath In Datapath
                        Exit For
                    Next
                    CreateLog("Step D", "before openConnectionSingleuser ,Dbnamepath :" & dbnamepath, "SetLoginYearPrecedence")
                    Dim issuceed As Boolean = openConnectionSingleuser(dbnamepath)
                    If issuceed = True Then
                        Global_FYear = 2020
                    Else
                        Global_FYear = 0
                    End If
                    CreateLog("Step E", "After openConnectionSingleuser , issuceed :" & issuceed, "SetLoginYearPrecedence")
                End If
            Else
            End If
            ' The fixed list matches the other lookup branches and includes 2019-2020.
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            boolPermit20152016 = True
            boolPermit20162017 = True
            boolPermit20172018 = True
            boolPermit20182019 = True
            boolPermit20192020 = True
            ' This branch grants no year after 2021-2022. An activated year of 2022 or later adds
            ' nothing to the fixed 2005-2006 to 2019-2020 list.
            If Global_FYear = 2021 Then
                boolPermit20212022 = True
                boolPermit20202021 = True
            ElseIf Global_FYear = 2020 Then
                boolPermit20202021 = True
                boolPermit20182019 = True
                boolPermit20192020 = True
            ElseIf LoginYear = 2020 Then
                boolPermit20202021 = True
                boolPermit20182019 = True
                boolPermit20192020 = True
            End If
            SetLoginYearPrecedence = True
        ElseIf RegistrySettings2017(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            boolPermit20152016 = True
            boolPermit20162017 = True
            boolPermit20172018 = True
            SetLoginYearPrecedence = True
        ElseIf RegistrySettings2016(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            boolPermit20152016 = True
            boolPermit20162017 = True
            SetLoginYearPrecedence = True
        ElseIf RegistrySettings2015(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            boolPermit20152016 = True
            SetLoginYearPrecedence = True
        ElseIf RegistrySettings2014(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            boolPermit20142015 = True
            SetLoginYearPrecedence = True
        ElseIf RegistrySettings2013(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            boolPermit20132014 = True
            SetLoginYearPrecedence = True
        ElseIf RegistrySettings2012(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            boolPermit20122013 = True
            SetLoginYearPrecedence = True
        ElseIf RegistrySettings2011(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            boolPermit20112012 = True
            SetLoginYearPrecedence = True
        ElseIf RegistrySettings2010(TDSPath) Then
            boolPermit20052006 = True
            boolPermit20062007 = True
            boolPermit20072008 = True
            boolPermit20082009 = True
            boolPermit20092010 = True
            boolPermit20102011 = True
            SetLoginYearPrecedence = True
        Else
            ' This is reached when no check matched, and no flag is set on this path. A
            ' single-user install keeps the flags cleared above, and any other type keeps the
            ' values held before this call. Global_FYear, Global_RegNo and GetCDKey are not
            ' touched.
            SetLoginYearPrecedence = False
        End If
    End Function

End Module
