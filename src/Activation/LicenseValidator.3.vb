Imports ExcelTestVB
Imports DevExpress.Spreadsheet
Imports System.IO

Namespace Global.Activation
Partial Module LicenseValidator

    ''' <summary>
    ''' Reads a four-digit year from a data-sheet cell and a key string from the license file, then
    ''' tries a fixed sequence of license checks until one accepts the file. Whichever check accepts
    ''' first sets module-level feature flags (ComponentEnabled1 onward, IsValid, AllowOverwrite and
    ''' four further flags) and returns True; if none accepts, it returns False. Several checks also
    ''' call GetHashType and GetRegistrationStatus to derive a numeric tier in
    ''' AppStartup.CompanyName. When that tier is 0, a file found under a year-specific startup
    ''' subfolder and verified by RowCounter.VerifyFile can supply it instead. The resulting tier
    ''' switches on extra flags step by step. Success branches only ever set flags to True, so flags
    ''' already set by earlier state are never cleared there.
    ''' </summary>
    Public Function ValidateYearFromPath(ByVal licensePath As String) As Boolean

        ' Holds the leading number parsed from the sheet cell. Only the values 2020, 2021 and 2022
        ' select a subfolder search further down; any other value skips that search.
        Dim yearValue As Integer

        ' Both cases read column 1, and the row depends only on this comparison of
        ' AppStartup.DownloadUrl with a decoded string: row 30 when they match, row 29 otherwise.
        If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
            ' Left keeps at most four characters and Val parses their leading digits, so
            ' "2021-05-03" becomes 2021. Text with fewer than four characters is used whole, and
            ' text starting with a non-digit gives 0, which matches no year branch.
            yearValue = Val(Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString, 4))
        Else
            yearValue = Val(Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString, 4))
        End If

        ' Every WriteLog call in this method passes three decoded strings, with a runtime value
        ' appended to the second or third argument where one is logged.
        AppStartup.WriteLog(StringDecoder.ReadString(99070), StringDecoder.ReadString(99093), StringDecoder.ReadString(99142))

        ' ProxyPassword is module-level state, so the key read here stays visible to the rest of
        ' the module after this method returns.
        ProxyPassword = ReadFirstLine(licensePath)

        ' Len(Trim(...)) is 0 both for an empty line and for one made only of spaces, and the VB
        ' string functions treat Nothing as empty. In any of these cases the key is read instead
        ' from the line that ReadSelectedLine picks using a decoded selector.
        If Len(Trim(ProxyPassword)) <= 0 Then
            ProxyPassword = ReadSelectedLine(StringDecoder.ReadString(77138), licensePath)
        End If

        ' The key is logged before any comparison, so its value appears in the log whichever
        ' branch is taken afterwards.
        AppStartup.WriteLog(StringDecoder.ReadString(99070), StringDecoder.ReadString(99185) + ProxyPassword, StringDecoder.ReadString(99142))

        ' This comparison trims and uppercases the key before comparing. The branch clears flags
        ' but does not return, so the checks below still run and can set flags back to True.
        If ProxyPassword.Trim().ToUpper = StringDecoder.ReadString(99262) Then

            ' First group: ComponentEnabled1 to 6 together with IsValid, the same group that every
            ' success branch below sets.
            ComponentEnabled1 = False
            ComponentEnabled2 = False
            ComponentEnabled3 = False
            ComponentEnabled4 = False
            ComponentEnabled5 = False
            ComponentEnabled6 = False
            IsValid = False

            ' Second group: ComponentEnabled7 to 12, which the simpler checks further down grant
            ' only partly.
            ComponentEnabled7 = False
            ComponentEnabled8 = False
            ComponentEnabled9 = False
            ComponentEnabled10 = False
            ComponentEnabled11 = False
            ComponentEnabled12 = False

            ' Last group: the flags that only the tier-based branches set, including the four that
            ' depend on CompanyName.
            AllowOverwrite = False
            ComponentEnabled14 = False
            IsSecureChannel = False
            IsTestMode = False
            IsDirty = False
            IsLocked = False

        End If

        ' This comparison is exact: case-sensitive, with no trimming. It sets ComponentEnabled1 to
        ' 12, IsValid and AllowOverwrite. ComponentEnabled14 and the four tier flags keep whatever
        ' values they already had.
        If ProxyPassword = StringDecoder.ReadString(19449) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True
            ComponentEnabled10 = True
            ComponentEnabled11 = True
            ComponentEnabled12 = True

            AllowOverwrite = True

            ' Returns before any file-based check runs, so a matching key skips GetHashType,
            ' GetRegistrationStatus and the subfolder search entirely.
            Return True

        End If

        ' From here on, the first check that returns True decides the outcome. A file accepted by
        ' several checks gets the flags of the earliest one in this order, so reordering these
        ' blocks changes which flags are granted.
        If TryValidateLicense(licensePath, AppStartup.SourceFile, AppStartup.TemplatePath) Then

            AppStartup.WriteLog(StringDecoder.ReadString(33236), StringDecoder.ReadString(99283), StringDecoder.ReadString(99332))

            ' AppStartup.SourceFile was just passed to TryValidateLicense. It is now overwritten
            ' with the GetHashType result, which is then passed to GetRegistrationStatus and
            ' logged.
            AppStartup.SourceFile = GetHashType()

            AppStartup.WriteLog(StringDecoder.ReadString(33412), StringDecoder.ReadString(99377), StringDecoder.ReadString(99468) + AppStartup.SourceFile)

            ' CompanyName is copied into a local Double, passed to GetRegistrationStatus, and
            ' written back two lines later. CompanyName therefore changes only if that call
            ' modifies its first argument.
            Dim statusValue As Double = AppStartup.CompanyName

            GetRegistrationStatus(statusValue, AppStartup.TemplatePath, AppStartup.SourceFile)

            AppStartup.CompanyName = statusValue

            ' LastErrorText takes the value AppStartup.TemplatePath has after
            ' GetRegistrationStatus ran, and that call also received TemplatePath.
            LastErrorText = AppStartup.TemplatePath

            AppStartup.WriteLog(StringDecoder.ReadString(33857), StringDecoder.ReadString(99483), StringDecoder.ReadString(99580) + AppStartup.CompanyName)

            ' A nonzero tier skips the subfolder search and goes straight to flag assignment. Only
            ' a tier of 0 gets a second chance from the year read at the start.
            If AppStartup.CompanyName = 0 Then

                ' yearValue picks the subfolder: 2022, 2021 and 2020 each use a different decoded
                ' relative path. For any other year CompanyName stays 0, so none of the four tier
                ' flags below is set.
                If yearValue = 2022 Then

                    ' Directory.GetFiles throws if the folder does not exist. The order of the
                    ' returned names is not guaranteed, so "first file" below means whichever name
                    ' the file system lists first.
                    Dim d3 As String() = Directory.GetFiles(Application.StartupPath & StringDecoder.ReadString(99595))

                    ' Starts as an empty string, so with an empty folder the empty string is what
                    ' gets logged and passed to VerifyFile.
                    Dim digi_path As String = ""

                    ' The loop only takes the first element and exits at once. Any other files in
                    ' the folder are ignored.
                    For Each foundFile As String In d3
                        digi_path = foundFile
                        Exit For
                    Next

                    AppStartup.WriteLog(StringDecoder.ReadString(99616), StringDecoder.ReadString(99629) + digi_path, StringDecoder.ReadString(99332))

                    ' The Boolean from VerifyFile alone decides the tier. True gives CompanyName
                    ' 2022, matching the year that chose this folder; False resets it to 0.
                    Dim digi_akn As Boolean = RowCounter.VerifyFile(digi_path)

                    If digi_akn = True Then
                        AppStartup.CompanyName = 2022
                    Else
                        AppStartup.CompanyName = 0
                    End If

                    ' The Boolean is appended with &, so it is logged as its text form, for
                    ' example "True".
                    AppStartup.WriteLog(StringDecoder.ReadString(99720), StringDecoder.ReadString(99733) & digi_akn, StringDecoder.ReadString(99332))

                ElseIf yearValue = 2021 Then

                    ' The same search with the 2021 subfolder, assigning 2021 on success.
                    Dim d3 As String() = Directory.GetFiles(Application.StartupPath & StringDecoder.ReadString(99820))

                    Dim digi_path As String = ""

                    For Each foundFile As String In d3
                        digi_path = foundFile
                        Exit For
                    Next

                    AppStartup.WriteLog(StringDecoder.ReadString(99616), StringDecoder.ReadString(99629) + digi_path, StringDecoder.ReadString(99332))

                    Dim digi_akn As Boolean = RowCounter.VerifyFile(digi_path)

                    If digi_akn = True Then
                        AppStartup.CompanyName = 2021
                    Else
                        AppStartup.CompanyName = 0
                    End If

                    AppStartup.WriteLog(StringDecoder.ReadString(99720), StringDecoder.ReadString(99733) & digi_akn, StringDecoder.ReadString(99332))

                ElseIf yearValue = 2020 Then

                    ' The same search with the 2020 subfolder, assigning 2020 on success.
                    Dim d3 As String() = Directory.GetFiles(Application.StartupPath & StringDecoder.ReadString(99841))

                    ' Unlike the 2022 and 2021 cases, this variable has no initializer. With an
                    ' empty folder it stays Nothing, and Nothing is what gets logged and passed to
                    ' VerifyFile.
                    Dim digi_path As String

                    For Each foundFile As String In d3
                        digi_path = foundFile
                        Exit For
                    Next

                    AppStartup.WriteLog(StringDecoder.ReadString(99616), StringDecoder.ReadString(99629) + digi_path, StringDecoder.ReadString(99332))

                    Dim digi_akn As Boolean = RowCounter.VerifyFile(digi_path)

                    If digi_akn = True Then
                        AppStartup.CompanyName = 2020
                    Else
                        AppStartup.CompanyName = 0
                    End If

                    AppStartup.WriteLog(StringDecoder.ReadString(99720), StringDecoder.ReadString(99733) & digi_akn, StringDecoder.ReadString(99332))

                End If

            End If

            ' After the tier is settled, every accepted tier-based check grants ComponentEnabled1
            ' to 12, IsValid, AllowOverwrite and ComponentEnabled14, whatever the tier is.
            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True
            ComponentEnabled10 = True
            ComponentEnabled11 = True
            ComponentEnabled12 = True

            AllowOverwrite = True
            ComponentEnabled14 = True

            ' The tier flags build up step by step. 2023 sets four flags, 2022 sets three, 2021
            ' sets two and 2020 sets one; for example, 2021 sets IsTestMode and IsSecureChannel
            ' and leaves IsDirty and IsLocked untouched. The subfolder search only ever writes
            ' 2020, 2021, 2022 or 0, so 2023 can only be the value left after
            ' GetRegistrationStatus.
            If AppStartup.CompanyName = 2023 Then

                IsLocked = True
                IsDirty = True
                IsTestMode = True
                IsSecureChannel = True

            ElseIf AppStartup.CompanyName = 2022 Then

                IsDirty = True
                IsTestMode = True
                IsSecureChannel = True

            ElseIf AppStartup.CompanyName = 2021 Then

                IsTestMode = True
                IsSecureChannel = True

            ElseIf AppStartup.CompanyName = 2020 Then

                IsSecureChannel = True

            End If

            ' Any other tier, including 0 after a failed subfolder check, still returns True with
            ' the base flags set.
            Return True

        End If

        ' Runs the same pipeline as the first tier-based block, but without the SourceFile
        ' argument to the check itself.
        If VerifyLicenseWithLog(licensePath, AppStartup.TemplatePath) Then

            AppStartup.WriteLog(StringDecoder.ReadString(33236), StringDecoder.ReadString(99283), StringDecoder.ReadString(99332))

            AppStartup.SourceFile = GetHashType()

            AppStartup.WriteLog(StringDecoder.ReadString(33412), StringDecoder.ReadString(99377), StringDecoder.ReadString(99468) + AppStartup.SourceFile)

            Dim statusValue As Double = AppStartup.CompanyName

            GetRegistrationStatus(statusValue, AppStartup.TemplatePath, AppStartup.SourceFile)

            AppStartup.CompanyName = statusValue

            LastErrorText = AppStartup.TemplatePath

            AppStartup.WriteLog(StringDecoder.ReadString(33857), StringDecoder.ReadString(99483), StringDecoder.ReadString(99580) + AppStartup.CompanyName)

            If AppStartup.CompanyName = 0 Then

                ' Here the zero-tier search covers only 2021 and 2020, so a yearValue of 2022
                ' leaves CompanyName at 0 in this block.
                If yearValue = 2021 Then

                    Dim d3 As String() = Directory.GetFiles(Application.StartupPath & StringDecoder.ReadString(99820))

                    Dim digi_path As String = ""

                    For Each foundFile As String In d3
                        digi_path = foundFile
                        Exit For
                    Next

                    AppStartup.WriteLog(StringDecoder.ReadString(99616), StringDecoder.ReadString(99629) + digi_path, StringDecoder.ReadString(99332))

                    Dim digi_akn As Boolean = RowCounter.VerifyFile(digi_path)

                    If digi_akn = True Then
                        AppStartup.CompanyName = 2021
                    Else
                        AppStartup.CompanyName = 0
                    End If

                    AppStartup.WriteLog(StringDecoder.ReadString(99720), StringDecoder.ReadString(99733) & digi_akn, StringDecoder.ReadString(99332))

                ElseIf yearValue = 2020 Then

                    Dim d3 As String() = Directory.GetFiles(Application.StartupPath & StringDecoder.ReadString(99841))

                    ' This has no initializer, as in the other 2020 cases, so an empty folder
                    ' passes Nothing to VerifyFile.
                    Dim digi_path As String

                    For Each foundFile As String In d3
                        digi_path = foundFile
                        Exit For
                    Next

                    AppStartup.WriteLog(StringDecoder.ReadString(99616), StringDecoder.ReadString(99629) + digi_path, StringDecoder.ReadString(99332))

                    Dim digi_akn As Boolean = RowCounter.VerifyFile(digi_path)

                    If digi_akn = True Then
                        AppStartup.CompanyName = 2020
                    Else
                        AppStartup.CompanyName = 0
                    End If

                    AppStartup.WriteLog(StringDecoder.ReadString(99720), StringDecoder.ReadString(99733) & digi_akn, StringDecoder.ReadString(99332))

                End If

            End If

            ' The base flags match the first tier-based block: ComponentEnabled1 to 12, IsValid,
            ' AllowOverwrite and ComponentEnabled14.
            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True
            ComponentEnabled10 = True
            ComponentEnabled11 = True
            ComponentEnabled12 = True

            AllowOverwrite = True
            ComponentEnabled14 = True

            ' This ladder is the same as the first block's, so a 2022 tier can still arrive here
            ' from GetRegistrationStatus and set three flags.
            If AppStartup.CompanyName = 2023 Then

                IsLocked = True
                IsDirty = True
                IsTestMode = True
                IsSecureChannel = True

            ElseIf AppStartup.CompanyName = 2022 Then

                IsDirty = True
                IsTestMode = True
                IsSecureChannel = True

            ElseIf AppStartup.CompanyName = 2021 Then

                IsTestMode = True
                IsSecureChannel = True

            ElseIf AppStartup.CompanyName = 2020 Then

                IsSecureChannel = True

            End If

            Return True

        End If

        ' This and the next six checks derive no tier and never touch AllowOverwrite,
        ' ComponentEnabled14 or the four tier flags. Each one grants one fewer ComponentEnabled
        ' flag than the one before; this one grants 1 to 12 and IsValid.
        If VerifyLicenseFileLegacy(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True
            ComponentEnabled10 = True
            ComponentEnabled11 = True
            ComponentEnabled12 = True

            Return True

        End If


        ' This check grants ComponentEnabled1 to 11 and IsValid.
        If VerifyLicenseFileExtended(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True
            ComponentEnabled10 = True
            ComponentEnabled11 = True

            Return True

        End If

        ' This check grants ComponentEnabled1 to 10 and IsValid.
        If CheckLicenseFile(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True
            ComponentEnabled10 = True

            Return True

        End If

        ' This check grants ComponentEnabled1 to 9 and IsValid.
        If CheckLicenseFromWindows(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True

            Return True

        End If

        ' This check grants ComponentEnabled1 to 8 and IsValid.
        If ValidateBackupLicense(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True

            Return True

        End If

        ' This check grants ComponentEnabled1 to 7 and IsValid.
        If ValidateStoredLicense(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True

            Return True

        End If


        ' This check grants only the base group: ComponentEnabled1 to 6 and IsValid.
        If CheckLicenseFileStrict(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            Return True

        End If


        ' This tier-based block searches for all three years, like the first one, and logs
        ' different decoded messages.
        If TryLoadLicense(licensePath, AppStartup.TemplatePath) Then

            ' fallbackYear starts at 0 and is read only by the last ElseIf of the ladder in this
            ' block.
            Dim fallbackYear As Integer = 0

            AppStartup.WriteLog(StringDecoder.ReadString(33236), StringDecoder.ReadString(99283), StringDecoder.ReadString(99332))

            AppStartup.SourceFile = GetHashType()

            AppStartup.WriteLog(StringDecoder.ReadString(33412), StringDecoder.ReadString(99862), StringDecoder.ReadString(99468) + AppStartup.SourceFile)

            Dim statusValue As Double = AppStartup.CompanyName

            GetRegistrationStatus(statusValue, AppStartup.TemplatePath, AppStartup.SourceFile)

            ' As in the earlier blocks, the write-back makes the status call's result the tier
            ' that the ladder below reads.
            AppStartup.CompanyName = statusValue

            LastErrorText = AppStartup.TemplatePath

            AppStartup.WriteLog(StringDecoder.ReadString(33857), StringDecoder.ReadString(99955), StringDecoder.ReadString(99580) + AppStartup.CompanyName)

            If AppStartup.CompanyName = 0 Then

                If yearValue = 2022 Then

                    ' This is the 2022 subfolder search; the 2021 and 2020 searches follow it in
                    ' this block.
                    Dim d3 As String() = Directory.GetFiles(Application.StartupPath & StringDecoder.ReadString(99595))

                    Dim digi_path As String = ""

                    For Each foundFile As String In d3
                        digi_path = foundFile
                        Exit For
                    Next

                    AppStartup.WriteLog(StringDecoder.ReadString(99616), StringDecoder.ReadString(99629) + digi_path, StringDecoder.ReadString(99332))

                    Dim digi_akn As Boolean = RowCounter.VerifyFile(digi_path)

                    If digi_akn = True Then
                        AppStartup.CompanyName = 2022
                    Else
                        AppStartup.CompanyName = 0
                    End If

                    AppStartup.WriteLog(StringDecoder.ReadString(99720), StringDecoder.ReadString(99733) & digi_akn, StringDecoder.ReadString(99332))

                ElseIf yearValue = 2021 Then

                    Dim d3 As String() = Directory.GetFiles(Application.StartupPath & StringDecoder.ReadString(99820))

                    Dim digi_path As String = ""

                    For Each foundFile As String In d3
                        digi_path = foundFile
                        Exit For
                    Next

                    AppStartup.WriteLog(StringDecoder.ReadString(99616), StringDecoder.ReadString(99629) + digi_path, StringDecoder.ReadString(99332))

                    Dim digi_akn As Boolean = RowCounter.VerifyFile(digi_path)

                    If digi_akn = True Then
                        AppStartup.CompanyName = 2021
                    Else
                        AppStartup.CompanyName = 0
                    End If

                    AppStartup.WriteLog(StringDecoder.ReadString(99720), StringDecoder.ReadString(99733) & digi_akn, StringDecoder.ReadString(99332))

                ElseIf yearValue = 2020 Then


                    Dim d3 As String() = Directory.GetFiles(Application.StartupPath & StringDecoder.ReadString(99841))

                    ' This has no initializer, so an empty 2020 folder leaves it Nothing, as in
                    ' the other 2020 cases.
                    Dim digi_path As String

                    For Each foundFile As String In d3
                        digi_path = foundFile
                        Exit For
                    Next

                    AppStartup.WriteLog(StringDecoder.ReadString(99616), StringDecoder.ReadString(99629) + digi_path, StringDecoder.ReadString(99332))

                    Dim digi_akn As Boolean = RowCounter.VerifyFile(digi_path)

                    If digi_akn = True Then
                        AppStartup.CompanyName = 2020
                    Else
                        AppStartup.CompanyName = 0
                    End If

                    AppStartup.WriteLog(StringDecoder.ReadString(99720), StringDecoder.ReadString(99733) & digi_akn, StringDecoder.ReadString(99332))

                End If

            End If

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True
            ComponentEnabled10 = True
            ComponentEnabled11 = True
            ComponentEnabled12 = True

            AllowOverwrite = True
            ComponentEnabled14 = True

            ' The ladder is the same as the first block's, with one extra final ElseIf on
            ' fallbackYear that also sets IsSecureChannel.
            If AppStartup.CompanyName = 2023 Then

                IsLocked = True
                IsDirty = True
                IsTestMode = True
                IsSecureChannel = True

            ElseIf AppStartup.CompanyName = 2022 Then

                IsDirty = True
                IsTestMode = True
                IsSecureChannel = True

            ElseIf AppStartup.CompanyName = 2021 Then

                IsTestMode = True
                IsSecureChannel = True

            ElseIf AppStartup.CompanyName = 2020 Then

                IsSecureChannel = True

            ElseIf fallbackYear = 2020 Then

                IsSecureChannel = True

            End If

            Return True

        End If

        ' In this block the zero-tier search covers only 2021 and 2020, as in the
        ' VerifyLicenseWithLog block.
        If TryVerifyHeader(licensePath, AppStartup.TemplatePath) Then

            Dim fallbackYear As Integer = 0

            AppStartup.WriteLog(StringDecoder.ReadString(33236), StringDecoder.ReadString(99283), StringDecoder.ReadString(99332))

            AppStartup.SourceFile = GetHashType()

            ' The log uses decoded message strings of its own, which tell this block's output
            ' apart from the other tier-based blocks.
            AppStartup.WriteLog(StringDecoder.ReadString(33412), StringDecoder.ReadString(100054), StringDecoder.ReadString(99468) + AppStartup.SourceFile)

            Dim statusValue As Double = AppStartup.CompanyName

            GetRegistrationStatus(statusValue, AppStartup.TemplatePath, AppStartup.SourceFile)

            AppStartup.CompanyName = statusValue

            LastErrorText = AppStartup.TemplatePath

            AppStartup.WriteLog(StringDecoder.ReadString(33857), StringDecoder.ReadString(100147), StringDecoder.ReadString(99580) + AppStartup.CompanyName)

            If AppStartup.CompanyName = 0 Then


                If yearValue = 2021 Then

                    Dim d3 As String() = Directory.GetFiles(Application.StartupPath & StringDecoder.ReadString(99820))

                    Dim digi_path As String = ""

                    For Each foundFile As String In d3
                        digi_path = foundFile
                        Exit For
                    Next

                    AppStartup.WriteLog(StringDecoder.ReadString(99616), StringDecoder.ReadString(99629) + digi_path, StringDecoder.ReadString(99332))

                    Dim digi_akn As Boolean = RowCounter.VerifyFile(digi_path)

                    If digi_akn = True Then
                        AppStartup.CompanyName = 2021
                    Else
                        AppStartup.CompanyName = 0
                    End If

                    AppStartup.WriteLog(StringDecoder.ReadString(99720), StringDecoder.ReadString(99733) & digi_akn, StringDecoder.ReadString(99332))


                ElseIf yearValue = 2020 Then

                    Dim d3 As String() = Directory.GetFiles(Application.StartupPath & StringDecoder.ReadString(99841))

                    Dim digi_path As String

                    For Each foundFile As String In d3
                        digi_path = foundFile
                        Exit For
                    Next

                    AppStartup.WriteLog(StringDecoder.ReadString(99616), StringDecoder.ReadString(99629) + digi_path, StringDecoder.ReadString(99332))

                    Dim digi_akn As Boolean = RowCounter.VerifyFile(digi_path)

                    If digi_akn = True Then
                        AppStartup.CompanyName = 2020
                    Else
                        AppStartup.CompanyName = 0
                    End If

                    AppStartup.WriteLog(StringDecoder.ReadString(99720), StringDecoder.ReadString(99733) & digi_akn, StringDecoder.ReadString(99332))

                End If

            End If

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True
            ComponentEnabled10 = True
            ComponentEnabled11 = True
            ComponentEnabled12 = True

            AllowOverwrite = True
            ComponentEnabled14 = True

            ' The ladder here is split into two separate If statements, 2023/2022 and then
            ' 2021/2020/fallbackYear. CompanyName holds one value, so at most one branch of either
            ' statement sets flags.
            If AppStartup.CompanyName = 2023 Then

                IsLocked = True
                IsDirty = True
                IsTestMode = True
                IsSecureChannel = True

            ElseIf AppStartup.CompanyName = 2022 Then

                IsTestMode = True
                IsDirty = True
                IsSecureChannel = True

            End If

            If AppStartup.CompanyName = 2021 Then

                IsTestMode = True
                IsSecureChannel = True

            ElseIf AppStartup.CompanyName = 2020 Then

                ' For a 2020 tier this branch also assigns AllowOverwrite and ComponentEnabled14,
                ' which were both already set to True above.
                IsSecureChannel = True
                AllowOverwrite = True
                ComponentEnabled14 = True

            ElseIf fallbackYear = 2020 Then

                IsSecureChannel = True
                AllowOverwrite = True
                ComponentEnabled14 = True

            End If

            Return True

        End If

        ' This check derives no tier. It grants ComponentEnabled1 to 12 and IsValid but not
        ' AllowOverwrite.
        If VerifyAlternateFile(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True
            ComponentEnabled10 = True
            ComponentEnabled11 = True
            ComponentEnabled12 = True

            Return True

        End If


        ' This is the last tier-based block. The zero-tier search covers only 2021 and 2020.
        If TryVerifyFallbackHeader(licensePath, AppStartup.TemplatePath) Then

            Dim fallbackYear As Integer = 0

            AppStartup.WriteLog(StringDecoder.ReadString(33236), StringDecoder.ReadString(99283), StringDecoder.ReadString(99332))

            AppStartup.SourceFile = GetHashType()

            AppStartup.WriteLog(StringDecoder.ReadString(33412), StringDecoder.ReadString(100246), StringDecoder.ReadString(99468) + AppStartup.SourceFile)

            Dim statusValue As Double = AppStartup.CompanyName

            GetRegistrationStatus(statusValue, AppStartup.TemplatePath, AppStartup.SourceFile)

            AppStartup.CompanyName = statusValue

            LastErrorText = AppStartup.TemplatePath

            ' Unlike the other tier-based blocks, the appended value in this log call is
            ' fallbackYear, not CompanyName.
            AppStartup.WriteLog(StringDecoder.ReadString(33857), StringDecoder.ReadString(100327), StringDecoder.ReadString(99580) & fallbackYear)

            If AppStartup.CompanyName = 0 Then


                If yearValue = 2021 Then

                    Dim d3 As String() = Directory.GetFiles(Application.StartupPath & StringDecoder.ReadString(99820))

                    Dim digi_path As String = ""

                    For Each foundFile As String In d3
                        digi_path = foundFile
                        Exit For
                    Next

                    AppStartup.WriteLog(StringDecoder.ReadString(99616), StringDecoder.ReadString(99629) + digi_path, StringDecoder.ReadString(99332))

                    Dim digi_akn As Boolean = RowCounter.VerifyFile(digi_path)

                    If digi_akn = True Then
                        AppStartup.CompanyName = 2021
                    Else
                        AppStartup.CompanyName = 0
                    End If

                    AppStartup.WriteLog(StringDecoder.ReadString(99720), StringDecoder.ReadString(99733) & digi_akn, StringDecoder.ReadString(99332))

                ElseIf yearValue = 2020 Then

                    Dim d3 As String() = Directory.GetFiles(Application.StartupPath & StringDecoder.ReadString(99841))

                    Dim digi_path As String

                    For Each foundFile As String In d3
                        digi_path = foundFile
                        Exit For
                    Next

                    AppStartup.WriteLog(StringDecoder.ReadString(99616), StringDecoder.ReadString(99629) + digi_path, StringDecoder.ReadString(99332))

                    Dim digi_akn As Boolean = RowCounter.VerifyFile(digi_path)

                    If digi_akn = True Then
                        AppStartup.CompanyName = 2020
                    Else
                        AppStartup.CompanyName = 0
                    End If

                    AppStartup.WriteLog(StringDecoder.ReadString(99720), StringDecoder.ReadString(99733) & digi_akn, StringDecoder.ReadString(99332))

                End If

            End If

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True
            ComponentEnabled10 = True
            ComponentEnabled11 = True
            ComponentEnabled12 = True

            AllowOverwrite = True
            ComponentEnabled14 = True

            ' This ladder handles only 2021, 2020 and fallbackYear. A tier of 2022 or 2023 here
            ' sets none of the four tier flags, leaving IsLocked and IsDirty untouched.
            If AppStartup.CompanyName = 2021 Then

                IsTestMode = True
                IsSecureChannel = True

            ElseIf AppStartup.CompanyName = 2020 Then

                IsSecureChannel = True
                AllowOverwrite = True
                ComponentEnabled14 = True

            ElseIf fallbackYear = 2020 Then

                IsSecureChannel = True
                AllowOverwrite = True
                ComponentEnabled14 = True

            End If

            Return True

        End If




        ' A second descending run of checks with no tier begins here. This one grants
        ' ComponentEnabled1 to 12 and IsValid, and each check after it grants one flag fewer.
        If ValidateActivationFile(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True
            ComponentEnabled10 = True
            ComponentEnabled11 = True
            ComponentEnabled12 = True

            Return True

        End If

        ' This check grants ComponentEnabled1 to 11 and IsValid.
        If ValidateTrialFile(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True
            ComponentEnabled10 = True
            ComponentEnabled11 = True

            Return True

        End If

        ' This check grants ComponentEnabled1 to 10 and IsValid.
        If ValidateStandardLicense(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True
            ComponentEnabled10 = True

            Return True

        End If

        ' This check grants ComponentEnabled1 to 9 and IsValid.
        If ValidateProLicense(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True
            ComponentEnabled9 = True

            Return True

        End If

        ' This check grants ComponentEnabled1 to 8 and IsValid.
        If ValidateKeyFile(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True
            ComponentEnabled8 = True

            Return True

        End If


        ' This check grants ComponentEnabled1 to 7 and IsValid.
        If ValidateSimpleLicense(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True

            ComponentEnabled7 = True

            Return True

        End If


        ' This check grants only ComponentEnabled1 to 6 and IsValid.
        If ValidateTrialLicense(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True
            IsValid = True


            Return True

        End If


        ' This is the final check. It sets ComponentEnabled1 to 6 without setting IsValid, making
        ' it the only success branch that leaves IsValid as it was.
        If MatchLicenseFile(licensePath) Then

            ComponentEnabled1 = True
            ComponentEnabled2 = True
            ComponentEnabled3 = True
            ComponentEnabled4 = True
            ComponentEnabled5 = True
            ComponentEnabled6 = True

            Return True

        End If


        ' No check accepted the file. The method returns False without changing any flag, so any
        ' flags cleared by the uppercase-key branch stay cleared and all others keep their earlier
        ' values.
        Return False

    End Function

End Module
End Namespace
