Imports ExcelTestVB
Imports System.IO

Namespace Global.Activation
Partial Module LicenseValidator

    ''' <summary>
    ''' Runs the startup activation for the install folder and returns True when the product may
    ''' run. Returns False without prompting when the code is invalid or the licence check fails.
    ''' </summary>
    Public Function RegisterComponent(ByVal folderPath As String, ByVal componentIndex As Integer) As Boolean
        Dim result As Boolean
        Dim fso As Scripting.FileSystemObject = New Scripting.FileSystemObject
        Dim isRegistered As Boolean = False
        ' Everything up to the final attempt check needs this file in the install folder. Without
        ' it, only a message is shown and ProxyPassword keeps whatever value it already held.
        If fso.FileExists(folderPath + StringDecoder.ReadString(93871)) = True Then
            isRegistered = False
            AppStartup.WriteLog(StringDecoder.ReadString(87583), StringDecoder.ReadString(104398) & folderPath, StringDecoder.ReadString(89023))
            ErrorText = ""
            ProxyPassword = ReadFirstLine(folderPath)
            AppStartup.WriteLog(StringDecoder.ReadString(87667), StringDecoder.ReadString(104471) & ProxyPassword, StringDecoder.ReadString(89023))
            ' A blank or whitespace-only first line falls back to reading a selected line instead.
            If Len(Trim(ProxyPassword)) <= 0 Then
                ProxyPassword = ReadSelectedLine(StringDecoder.ReadString(77138), folderPath)
            End If
            ' These two tests are exact and case-sensitive, unlike the trimmed, upper-cased tests
            ' further down, so padded or lower-case text sets no message.
            If ProxyPassword = StringDecoder.ReadString(19449) Then
                AppStartup.LastMessage = StringDecoder.ReadString(104524)
            ElseIf ProxyPassword = StringDecoder.ReadString(99262) Then
                AppStartup.LastMessage = StringDecoder.ReadString(104539)
            End If
            If ProxyPassword.Trim.ToUpper = StringDecoder.ReadString(19449) Then
                Dim xmlValue As String = ReadXmlTagWithErrorPrompt(folderPath)
                AppStartup.WriteLog(StringDecoder.ReadString(33993), StringDecoder.ReadString(104562), StringDecoder.ReadString(89023))
                Dim isValid As Boolean = RowCounter.ValidateCode(xmlValue.Trim.ToUpper, StringDecoder.ReadString(77147), folderPath.Trim)
                AppStartup.WriteLog(StringDecoder.ReadString(89147), StringDecoder.ReadString(104605) & isValid, StringDecoder.ReadString(89023))
                If isValid = True Then
                    IsActivated = True
                    AppStartup.WriteLog(StringDecoder.ReadString(48771), StringDecoder.ReadString(104668), StringDecoder.ReadString(89023))
                    ' Only the first of the two system-drive files found is deleted, because of
                    ' the ElseIf.
                    If LicenseChecks.CheckLicense() = False Then
                        AppStartup.WriteLog(StringDecoder.ReadString(48771), StringDecoder.ReadString(104725), StringDecoder.ReadString(89023))
                        ' Left(..., 2) keeps the drive letter and colon, e.g. "C:\" becomes "C:".
                        If fso.FileExists(Left(Path.GetPathRoot(Environment.SystemDirectory), 2) + StringDecoder.ReadString(104796)) = True Then
                            File.Delete(Left(Path.GetPathRoot(Environment.SystemDirectory), 2) + StringDecoder.ReadString(104796))
                        ElseIf fso.FileExists(Left(Path.GetPathRoot(Environment.SystemDirectory), 2) + StringDecoder.ReadString(104819)) = True Then
                            File.Delete(Left(Path.GetPathRoot(Environment.SystemDirectory), 2) + StringDecoder.ReadString(104819))
                        End If
                        ' This early return skips the attempt counter, so no folder prompt
                        ' follows.
                        Return False
                    End If
                    AppStartup.WriteLog(StringDecoder.ReadString(89414), StringDecoder.ReadString(104668), StringDecoder.ReadString(89023))
                    ' Every flag is switched on first. IsSecureChannel and IsTestMode are already
                    ' True here, so the year tiers below only change IsLocked and IsDirty.
                    ComponentEnabled1 = True
                    ComponentEnabled2 = True
                    ComponentEnabled3 = True
                    ComponentEnabled4 = True
                    ComponentEnabled5 = True
                    ComponentEnabled6 = True
                    ComponentEnabled7 = True
                    ComponentEnabled8 = True
                    ComponentEnabled9 = True
                    ComponentEnabled10 = True
                    ComponentEnabled11 = True
                    ComponentEnabled12 = True
                    AllowOverwrite = True
                    ComponentEnabled14 = True
                    IsSecureChannel = True
                    IsTestMode = True
                    Dim yearOffset As Integer = 0
                    Dim loaded As Boolean = LicenseChecks.TryLoadTwoValues(AppStartup.SourceFile, AppStartup.TemplatePath)

                    AppStartup.WriteLog(StringDecoder.ReadString(6437), StringDecoder.ReadString(104842), StringDecoder.ReadString(99468) + AppStartup.SourceFile + StringDecoder.ReadString(104885) + AppStartup.TemplatePath)
                    ' CompanyName is held in a local Double and stored back after
                    ' GetRegistrationStatus.
                    Dim year As Double = AppStartup.CompanyName
                    GetRegistrationStatus(year, AppStartup.TemplatePath, AppStartup.SourceFile)
                    AppStartup.CompanyName = year

                    AppStartup.WriteLog(StringDecoder.ReadString(33917), StringDecoder.ReadString(87992), StringDecoder.ReadString(99580) + AppStartup.CompanyName)
                    LastErrorText = AppStartup.TemplatePath

                    If yearOffset = 0 Then
                        AppStartup.WriteLog(StringDecoder.ReadString(33993), StringDecoder.ReadString(104902), StringDecoder.ReadString(99580) + AppStartup.CompanyName)
                        ' Newest year is tested first and the first valid record wins. It only
                        ' raises CompanyName, never lowers it: 2021 with a valid 2023 record
                        ' becomes 2023, and 2024 stays 2024.
                        If LicenseChecks.IsRecordValid(2023) = True Then
                            If AppStartup.CompanyName < 2023 Then
                                AppStartup.CompanyName = 2023
                            End If
                            AppStartup.WriteLog(StringDecoder.ReadString(89147), StringDecoder.ReadString(104902), StringDecoder.ReadString(99580) + AppStartup.CompanyName)
                        ElseIf LicenseChecks.IsRecordValid(2022) = True Then
                            If AppStartup.CompanyName < 2022 Then
                                AppStartup.CompanyName = 2022
                            End If
                            AppStartup.WriteLog(StringDecoder.ReadString(89147), StringDecoder.ReadString(104902), StringDecoder.ReadString(99580) + AppStartup.CompanyName)
                        ElseIf LicenseChecks.IsRecordValid(2021) = True Then
                            If AppStartup.CompanyName < 2021 Then
                                AppStartup.CompanyName = 2021
                            End If
                            AppStartup.WriteLog(StringDecoder.ReadString(89147), StringDecoder.ReadString(104902), StringDecoder.ReadString(99580) + AppStartup.CompanyName)
                        ElseIf LicenseChecks.IsRecordValid(2020) = True Then
                            If AppStartup.CompanyName < 2020 Then
                                AppStartup.CompanyName = 2020
                            End If
                            AppStartup.WriteLog(StringDecoder.ReadString(89147), StringDecoder.ReadString(104902), StringDecoder.ReadString(99580) + AppStartup.CompanyName)
                        End If
                    End If

                    ' Exact matches only. A year outside 2020-2023, e.g. 2024 or 0, falls to the
                    ' feature checks below.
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
                        IsSecureChannel = True
                        IsTestMode = True
                    ElseIf AppStartup.CompanyName = 2020 Then
                        IsSecureChannel = True
                    Else
                        ' Checked in the order One, Two, Four, Three; the first True decides the
                        ' tier.
                        If LicenseChecks.IsFeatureOneEnabled() = True Then
                            IsLocked = True
                            IsDirty = True
                            IsTestMode = True
                            IsSecureChannel = True
                        ElseIf LicenseChecks.IsFeatureTwoEnabled() = True Then
                            IsDirty = True
                            IsTestMode = True
                            IsSecureChannel = True
                        ElseIf LicenseChecks.IsFeatureFourEnabled() = True Then
                            IsSecureChannel = True
                            IsTestMode = True
                        ElseIf LicenseChecks.IsFeatureThreeEnabled() = True Then
                            IsSecureChannel = True
                        End If
                    End If
                    result = True
                Else
                    ' An invalid code returns at once, with no prompt and no counter change.
                    Return False
                End If
            End If
            ' Both accepted product types create or refresh the licence file on the system drive.
            ' result is True whatever the helper returns.
            If ProxyPassword.Trim.ToUpper = StringDecoder.ReadString(19449) Or ProxyPassword.Trim.ToUpper = StringDecoder.ReadString(99262) Then
                AppStartup.WriteLog(StringDecoder.ReadString(88352), StringDecoder.ReadString(104957), StringDecoder.ReadString(89023))
                If AppStartup.HasLicenseFile(Left(Path.GetPathRoot(Environment.SystemDirectory), 2)) = True Then
                    CompareAndResetFile(Left(Path.GetPathRoot(Environment.SystemDirectory), 2), folderPath)
                    result = True
                    AppStartup.WriteLog(StringDecoder.ReadString(105012), StringDecoder.ReadString(105031), StringDecoder.ReadString(89023))
                Else
                    AppStartup.WriteLog(StringDecoder.ReadString(105082), StringDecoder.ReadString(105101), StringDecoder.ReadString(89023))
                    WriteValueFile(Left(Path.GetPathRoot(Environment.SystemDirectory), 2), folderPath)
                    result = True
                    AppStartup.WriteLog(StringDecoder.ReadString(105150), StringDecoder.ReadString(105169), StringDecoder.ReadString(89023))
                End If
                isRegistered = True
            Else
                ' Any other product type clears folderPath.
                folderPath = ""
            End If
        Else
            MsgBox(StringDecoder.ReadString(105216), MsgBoxStyle.OkOnly)
        End If
        ' This type also reaches the block above, so the system-drive file can be handled twice in
        ' one call. Success returns here, before the attempt counter is touched.
        If ProxyPassword.Trim.ToUpper = StringDecoder.ReadString(99262) Then
            AppStartup.WriteLog(StringDecoder.ReadString(105265), StringDecoder.ReadString(105284), StringDecoder.ReadString(89023))
            If ValidateYearFromPath(folderPath.Trim) = True Then
                AppStartup.WriteLog(StringDecoder.ReadString(105347), StringDecoder.ReadString(105366), StringDecoder.ReadString(89023))
                If AppStartup.HasLicenseFile(Left(Path.GetPathRoot(Environment.SystemDirectory), 2)) = True Then
                    Dim resetDone As Boolean = CompareAndResetFile(Left(Path.GetPathRoot(Environment.SystemDirectory), 2), folderPath)
                    result = True
                    AppStartup.WriteLog(StringDecoder.ReadString(105427), StringDecoder.ReadString(105366), StringDecoder.ReadString(89023))
                Else
                    Dim written As Boolean = WriteValueFile(Left(Path.GetPathRoot(Environment.SystemDirectory), 2), folderPath)
                    result = True
                    AppStartup.WriteLog(StringDecoder.ReadString(105446), StringDecoder.ReadString(105366), StringDecoder.ReadString(89023))
                End If
                isRegistered = True
                Return result
            Else
                isRegistered = False
            End If
        End If
        AppStartup.WriteLog(StringDecoder.ReadString(103597), StringDecoder.ReadString(105465) & isRegistered, StringDecoder.ReadString(89023))
        ' AttemptCount is module-level and persists across calls. The first failed call offers the
        ' folder prompt; every later failure shows a message and returns False.
        AttemptCount = AttemptCount + 1
        If isRegistered = False Then
            If AttemptCount = 1 Then
                If PromptForFolder() = True Then
                    Return True
                Else
                    Return False
                End If
            ElseIf AttemptCount > 1 Then
                MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                Return False
            End If
        End If
        ' Reached when registration succeeded, or when the counter matched neither branch; result
        ' stays False unless a branch above set it.
        Return result
    End Function
End Module
End Namespace
