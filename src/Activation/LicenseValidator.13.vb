' Checks whether a license file on disk holds keys that agree with its own seed data, and records
' the outcome in the shared flags IsExpired and IsBusy. Each function picks a base folder: if a
' file built from appPath exists, ReadXmlTagFromFile supplies the folder, otherwise a folder on
' the Windows drive is used, and it is created if absent. The license file has three lines of
' three separated fields each. Numbers on line one select seeds that derive three codes, line
' two's parts are combined with those codes, and the results must match line three. The three
' functions differ in file name, derivation helpers, error handling and logging.
Imports ExcelTestVB
Imports Activation.StringDecoder
Namespace Global.Activation
    Partial Module LicenseValidator



        Private Function CheckLicenseFile(ByVal appPath As String) As Boolean
            ' Any runtime error jumps to the handler and returns False. A short line with fewer
            ' than three fields raises an index error and ends up there, and the flags keep
            ' whatever value they had reached.
            On Error GoTo AuthenticError
            Dim fso As Scripting.FileSystemObject
            Dim reader As IO.StreamReader
            Dim code1 As String
            Dim code2 As String
            Dim code3 As String
            Dim part1 As String
            Dim part2 As String
            Dim part3 As String
            Dim key2 As String
            Dim key1 As String
            Dim key3 As String
            Dim folderPath As String

            Dim fields As Object

            fso = New Scripting.FileSystemObject
            ' Whether this file exists next to the application path decides which base folder is
            ' used. It is formed by removing a substring from appPath and appending a file name.
            If fso.FileExists(Replace(appPath, ReadString(19507), "") & ReadString(77162)) = True Then
                folderPath = ReadXmlTagFromFile(appPath) & ReadString(77215)
            Else
                'Check Windows Drive and then proceed
                folderPath = Left$(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & ReadString(77860)
            End If
            If fso.FolderExists(folderPath) = False Then
                ' The folder is created even when no license file will be found, so a first run
                ' leaves an empty folder behind.
                fso.CreateFolder((folderPath))
            End If

            folderPath = folderPath & ReadString(78088)
            If fso.FileExists(folderPath) = True Then
                reader = New IO.StreamReader(folderPath)
            Else
                ' A missing file returns False without touching IsExpired or IsBusy.
                Return False
            End If

            Dim line As String
            line = reader.ReadLine()
            ' IsExpired is set True before parsing. If the first line is empty, or an error exits
            ' the function, it stays True while the function returns False.
            IsExpired = True
            If Len(line) > 0 Then
                fields = Split(line, ReadString(21327), -1, CompareMethod.Text)
                ' The first field's numeric value picks one of three seed sets. For example,
                ' 812000 falls in the first range and uses seeds (8, 8756), (6, 489) and (7, 67).
                ' Values in none of the ranges, such as 830100, leave all three codes unset, and
                ' the keys are then built from unset codes.
                If Val(fields(0)) >= 808750 And Val(fields(0)) < 830000 Then
                    code1 = EncodeRollingSix(fields(0), 8, 8756)
                    code2 = EncodeRollingSix(fields(1), 6, 489)
                    code3 = EncodeRollingSix(fields(2), 7, 67)
                ElseIf Val(fields(0)) >= 830750 And Val(fields(0)) < 855000 Then
                    code1 = EncodeRollingSix(fields(0), 6, 7985)
                    code2 = EncodeRollingSix(fields(1), 3, 941)
                    code3 = EncodeRollingSix(fields(2), 8, 88)
                ElseIf Val(fields(0)) >= 855750 And Val(fields(0)) < 875000 Then
                    code1 = EncodeRollingSix(fields(0), 3, 9145)
                    code2 = EncodeRollingSix(fields(1), 8, 734)
                    code3 = EncodeRollingSix(fields(2), 4, 71)
                End If

                line = reader.ReadLine()
                fields = Split(line, ReadString(21327), -1, CompareMethod.Text)

                part1 = fields(0)
                part2 = fields(1)
                part3 = fields(2)

                ' Each part is combined with the code derived from the field in the same position.
                key1 = BuildSixPartKey(part1, code1)
                key2 = BuildSixPartKey(part2, code2)
                key3 = BuildSixPartKey(part3, code3)

                line = reader.ReadLine()
                fields = Split(line, ReadString(21327), -1, CompareMethod.Text)

                ' Both sides are trimmed and upper-cased, so spacing and letter case never cause a
                ' mismatch. Because And is used rather than AndAlso, all three comparisons are
                ' evaluated.
                If UCase(Trim(key1)) = UCase(Trim(fields(0))) And _
                    UCase(Trim(key2)) = UCase(Trim(fields(1))) And _
                     UCase(Trim(key3)) = UCase(Trim(fields(2))) Then
                    CheckLicenseFile = True
                    IsExpired = True
                    IsBusy = True
                Else
                    CheckLicenseFile = False
                    IsExpired = False
                    IsBusy = False
                End If
            End If
            Exit Function
AuthenticError:
            CheckLicenseFile = False
        End Function

        ''' <summary>
        ''' Like the check above, but it returns the raw first and second lines to the caller
        ''' through firstLine and secondLine. It reports failures through the Catch block instead of
        ''' On Error.
        ''' </summary>
        Private Function TryValidateLicense(ByVal appPath As String, ByRef secondLine As String, ByRef firstLine As String) As Boolean
            Dim code1 As String
            Dim code2 As String
            Dim code3 As String
            Dim fso As Scripting.FileSystemObject
            Dim reader As IO.StreamReader
            Dim key2 As String
            Dim key3 As String
            Dim part3 As String
            Dim part1 As String
            Dim part2 As String


            Try

                Dim fields As Object
                Dim folderPath As String
                fso = New Scripting.FileSystemObject
                If fso.FileExists(Replace(appPath, ReadString(19507), "") & ReadString(77162)) = True Then
                    folderPath = ReadXmlTagFromFile(appPath) & ReadString(77215)
                Else
                    'Check Windows Drive and then proceed
                    folderPath = Left$(IO.Path.GetPathRoot(System.Environment.SystemDirectory), 2) & ReadString(77860)
                End If
                If fso.FolderExists(folderPath) = False Then
                    fso.CreateFolder((folderPath))
                End If

                ' This file name differs from the one used in CheckLicenseFile.
                folderPath = folderPath & ReadString(103036)
                Dim logTitle As String
                logTitle = ReadString(88756)
                AppStartup.WriteLog(logTitle, ReadString(103514) + folderPath, ReadString(64384))

                If fso.FileExists(folderPath) = True Then
                    reader = New IO.StreamReader(folderPath)
                Else
                    TryValidateLicense = False
                    ' Leaving here means firstLine and secondLine keep the values the caller
                    ' passed in.
                    Exit Function
                End If
                Dim line As String
                AppStartup.WriteLog(ReadString(103597), ReadString(103514) + folderPath, ReadString(64384))
                line = reader.ReadLine()
                firstLine = line

                IsExpired = True
                If Len(line) > 0 Then
                    fields = Split(line, ReadString(21327), -1, CompareMethod.Text)

                    ' Only one seed range is accepted. Outside it, the return value is set False
                    ' but parsing continues with unset codes, and the later comparison can still
                    ' overwrite that result.
                    If Val(fields(0)) >= 811700 And Val(fields(0)) < 830000 Then
                        code1 = BuildCheckCode(fields(0), 6, 7382)
                        code2 = BuildCheckCode(fields(1), 9, 198)
                        code3 = BuildCheckCode(fields(2), 8, 47)
                    Else
                        TryValidateLicense = False
                    End If

                    line = reader.ReadLine()
                    ' secondLine is assigned before its fields are split. A malformed line is
                    ' therefore still handed back to the caller even if splitting it then raises
                    ' an error.
                    secondLine = line

                    fields = Split(line, ReadString(21327), -1, CompareMethod.Text)

                    part1 = fields(0)
                    part2 = fields(1)
                    part3 = fields(2)

                    Dim key1 As String
                    key1 = DecodeKeyPart(part1, code1)
                    key2 = DecodeKeyPart(part2, code2)

                    key3 = DecodeKeyPart(part3, code3)

                    line = reader.ReadLine()
                    fields = Split(line, ReadString(21327), -1, CompareMethod.Text)

                    If UCase(Trim(key1)) = UCase(Trim(fields(0))) And UCase(Trim(key2)) = UCase(Trim(fields(1))) And UCase(Trim(key3)) = UCase(Trim(fields(2))) Then
                        TryValidateLicense = True
                        IsExpired = True
                        IsBusy = True
                    Else
                        TryValidateLicense = False
                        IsExpired = False
                        IsBusy = False
                    End If
                End If
                ' Appending the Boolean to the message writes it out as "True" or "False".
                AppStartup.WriteLog(ReadString(88771), ReadString(103612) & TryValidateLicense, ReadString(64384))

            Catch ex As Exception

                TryValidateLicense = False
                ' Any exception, including index errors from a short line, is logged and turns the
                ' result into False.
                AppStartup.WriteLog(ex, ReadString(103669), ReadString(103720))
            End Try
        End Function

        ''' <summary>
        ''' This variant returns only the first line to the caller. It falls back to a second file
        ''' name when the primary license file is absent, and it logs progress at each stage.
        ''' </summary>
        Private Function VerifyLicenseWithLog(ByVal appPath As String, ByRef firstLine As String) As Boolean
            On Error GoTo AuthenticError
            Dim fso As Scripting.FileSystemObject
            Dim reader As System.IO.StreamReader

            Dim part1 As String
            Dim part2 As String
            Dim part3 As String
            Dim code1 As String
            Dim code2 As String
            Dim code3 As String
            Dim folderPath As String


            Dim line As String
            fso = New Scripting.FileSystemObject
            AppStartup.WriteLog(ReadString(103787), ReadString(103802), ReadString(99332))

            If fso.FileExists(Replace(appPath, ReadString(19507), "") & ReadString(77162)) = True Then
                folderPath = ReadXmlTagFromFile(appPath) & ReadString(77215)
            Else
                'Check Windows Drive and then proceed
                folderPath = Left$(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & ReadString(77860)
            End If
            If fso.FolderExists(folderPath) = False Then
                fso.CreateFolder((folderPath))
            End If
            Dim altFilePath As String
            ' The alternate path is taken from the base folder before the primary file name is
            ' appended to that folder.
            altFilePath = folderPath & ReadString(77953)
            folderPath = folderPath & ReadString(103036)
            AppStartup.WriteLog(ReadString(33236), ReadString(103802), ReadString(99332))
            If fso.FileExists(folderPath) = True Then
                reader = New IO.StreamReader(folderPath)
            ElseIf fso.FileExists(altFilePath) = True Then
                reader = New IO.StreamReader(altFilePath)
            Else
                ' Returning Nothing from a Boolean function yields False, again without changing
                ' IsExpired or IsBusy.
                Return Nothing
            End If
            AppStartup.WriteLog(ReadString(33412), ReadString(103802), ReadString(99332))
            line = reader.ReadLine()

            firstLine = line

            IsExpired = True
            If Len(line) > 0 Then
                Dim fields As Object
                fields = Split(line, ReadString(21327), -1, CompareMethod.Text)
                ' The seed range and derivation helpers are the same as in TryValidateLicense.
                If Val(fields(0)) >= 811700 And Val(fields(0)) < 830000 Then
                    code1 = BuildCheckCode(fields(0), 6, 7382)
                    code2 = BuildCheckCode(fields(1), 9, 198)
                    code3 = BuildCheckCode(fields(2), 8, 47)
                Else
                    VerifyLicenseWithLog = False
                End If

                line = reader.ReadLine()
                fields = Split(line, ReadString(21327), -1, CompareMethod.Text)

                part1 = fields(0)
                part2 = fields(1)
                part3 = fields(2)

                Dim key1 As String
                key1 = DecodeKeyPart(part1, code1)

                ' part2 and part3 are overwritten with their decoded keys. The comparison below
                ' therefore reads them in place of separate key variables.
                part2 = DecodeKeyPart(part2, code2)

                part3 = DecodeKeyPart(part3, code3)

                line = reader.ReadLine()
                fields = Split(line, ReadString(21327), -1, CompareMethod.Text)
                AppStartup.WriteLog(ReadString(33857), ReadString(103802), ReadString(99332))

                If UCase(Trim(key1)) = UCase(Trim(fields(0))) And _
                    UCase(Trim(part2)) = UCase(Trim(fields(1))) And _
                     UCase(Trim(part3)) = UCase(Trim(fields(2))) Then
                    VerifyLicenseWithLog = True
                    IsExpired = True
                    IsBusy = True
                    ' A match is logged here and the function exits early, so the closing log call
                    ' runs only on a mismatch or when the first line is empty.
                    AppStartup.WriteLog(ReadString(99616), ReadString(103853) & VerifyLicenseWithLog, ReadString(99332))
                    Exit Function
                Else
                    VerifyLicenseWithLog = False
                    IsExpired = False
                    IsBusy = False
                End If
            End If
            ' This is reached with the result False, either after a mismatch or when the first
            ' line was empty.
            AppStartup.WriteLog(ReadString(99720), ReadString(103853) & VerifyLicenseWithLog, ReadString(99332))
            Exit Function
AuthenticError:
            VerifyLicenseWithLog = False
        End Function

    End Module
End Namespace
