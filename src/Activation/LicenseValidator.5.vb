Imports ExcelTestVB
Namespace Global.Activation
Partial Module LicenseValidator

    Private Function ValidateFirstRange(ByVal folderPath As String) As Boolean
        Dim firstSeed As String
        Dim secondSeed As String
        Dim thirdSeed As String
        On Error GoTo ErrorHandler
        Dim fileSystem As New Scripting.FileSystemObject
        Dim keyReader As System.IO.StreamReader

        Dim secondCode As String
        Dim thirdCode As String
        Dim keyFilePath As String

        ' A control file beside folderPath, with any "Revised\" segment removed, decides the base
        ' folder. If it is present, ReadXmlTagFromFile supplies the base; otherwise the drive of
        ' the Windows folder is used.
        If fileSystem.FileExists(Replace(folderPath, "Revised\", "") & "Webtel.CtlSnd") Then
            keyFilePath = ReadXmlTagFromFile(folderPath) & "Revised\"
        Else
            ' Left(..., 2) keeps only the drive letter and colon, so a Windows folder of
            ' "C:\Windows" gives "C:\Revised\".
            keyFilePath = Left(fileSystem.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Revised\"
        End If

        ' This runs before the file name is appended, so the log calls receive the folder path
        ' rather than the key file path.
        AppStartup.WriteLog("Software\Webtel\" & keyFilePath, "TaxVer", "1.01")
        AppStartup.WriteLog("", "", "SOFTWARE\Webtel\" & keyFilePath)

        ' The folder is created when missing, so a fresh machine still gets the folder even though
        ' the key file will not be found there.
        If fileSystem.FolderExists(keyFilePath) = False Then
            fileSystem.CreateFolder(keyFilePath)
        End If

        keyFilePath = keyFilePath & "Webtel.iWeb"

        ' Falls back to a key file in the root of the Windows drive, for example "C:\" plus the
        ' file name.
        If fileSystem.FileExists(keyFilePath) = False Then
            keyFilePath = Left(fileSystem.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Webtel.iWeb"
        End If

        If fileSystem.FileExists(keyFilePath) Then
            keyReader = New System.IO.StreamReader(keyFilePath)
            Dim headerReader As System.IO.StreamReader = New System.IO.StreamReader(keyFilePath)
            headerReader.ReadLine()
            headerReader.ReadLine()
            headerReader.ReadLine()
            DecodeShift = Val(headerReader.ReadLine())
            headerReader.Close()
            headerReader.Dispose()
        Else
            ' Returning here leaves the function result at its default of False.
            Exit Function
        End If

        Dim keyLine As String
        keyLine = keyReader.ReadLine

        ' An empty first line skips validation, and the result stays False.
        If Len(keyLine) > 0 Then
            Dim firstPart As String
            Dim secondPart As String
            Dim thirdPart As String
            Dim w As Object
            ' A line such as "881950-12-34" splits into three parts. Fewer than three parts causes
            ' an index error, which is routed to ErrorHandler.
            w = Split(keyLine, "-", -1, CompareMethod.Text)

            ' Seeds are built only when the first serial part falls in this half-open range.
            ' 881950 qualifies, while 883400 does not.
            If Val(w(0)) >= 881900.0# And Val(w(0)) < 883400.0# Then
                firstSeed = BuildCheckCode(w(0), 9, 5791)
                secondSeed = BuildCheckCode(w(1), 7, 412)
                thirdSeed = BuildCheckCode(w(2), DecodeShift, 32)
            End If

            keyLine = keyReader.ReadLine

            w = Split(keyLine, "-", -1, CompareMethod.Text)

            firstPart = w(0)
            secondPart = w(1)
            thirdPart = w(2)

            Dim firstCode As String
            firstCode = BuildCheckKey(firstPart, firstSeed)
            secondCode = BuildCheckKey(secondPart, secondSeed)
            thirdCode = BuildCheckKey(thirdPart, thirdSeed)

            keyLine = keyReader.ReadLine

            w = Split(keyLine, "-", -1, CompareMethod.Text)

            If UCase(Trim(firstCode)) = UCase(Trim(w(0))) And UCase(Trim(secondCode)) = UCase(Trim(w(1))) And UCase(Trim(thirdCode)) = UCase(Trim(w(2))) Then
                ValidateFirstRange = True
                IsExpired = True
            Else
                ValidateFirstRange = False
            End If
        End If

        keyReader.Close()
        fileSystem = Nothing

        Exit Function

' Any error from file access, a missing part or the helper calls lands here and yields False.
ErrorHandler:

        Return False

    End Function

    ''' <summary>
    ''' Follows the same file layout and flow as ValidateFirstRange, but it accepts first serial
    ''' parts in [880800, 881900). It uses EncodeRollingSix for the seeds and BuildSixPartKey for
    ''' the codes, with its own set of numeric arguments.
    ''' </summary>
    Private Function ValidateSecondRange(ByVal folderPath As String) As Boolean
        Dim firstSeed As String
        Dim secondSeed As String
        Dim thirdSeed As String
        On Error GoTo ErrorHandler
        Dim fileSystem As New Scripting.FileSystemObject
        Dim keyReader As System.IO.StreamReader

        Dim secondCode As String
        Dim thirdCode As String
        Dim keyFilePath As String

        If fileSystem.FileExists(Replace(folderPath, "Revised\", "") & "Webtel.CtlSnd") Then
            keyFilePath = ReadXmlTagFromFile(folderPath) & "Revised\"
        Else
            keyFilePath = Left(fileSystem.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Revised\"
        End If

        If fileSystem.FolderExists(keyFilePath) = False Then
            fileSystem.CreateFolder(keyFilePath)
        End If

        ' A different file name is tried first under the resolved folder. If that file is absent,
        ' the same fallback as the other checks applies.
        keyFilePath = keyFilePath & "Webtel.ini "

        If fileSystem.FileExists(keyFilePath) = False Then
            keyFilePath = Left(fileSystem.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Webtel.iWeb"
        End If

        If fileSystem.FileExists(keyFilePath) Then
            keyReader = New System.IO.StreamReader(keyFilePath)
            Dim headerReader As System.IO.StreamReader
            headerReader = New System.IO.StreamReader(keyFilePath)
            headerReader.ReadLine()
            headerReader.ReadLine()
            headerReader.ReadLine()
            DecodeShift = Val(headerReader.ReadLine())
            headerReader.Close()
            headerReader.Dispose()
        Else
            Exit Function
        End If

        Dim keyLine As String
        keyLine = keyReader.ReadLine

        If Len(keyLine) > 0 Then
            Dim firstPart As String
            Dim secondPart As String
            Dim thirdPart As String
            Dim w As Object
            w = Split(keyLine, "-", -1, CompareMethod.Text)

            ' This range ends exactly where the range in ValidateFirstRange begins, so a serial of
            ' 881900 is checked there and not here.
            If (Val(w(0)) >= 880800.0# And Val(w(0)) < 881900.0#) Then
                firstSeed = EncodeRollingSix(w(0), 3, 8561)
                secondSeed = EncodeRollingSix(w(1), 9, 592)
                thirdSeed = EncodeRollingSix(w(2), DecodeShift, 75)
            End If

            keyLine = keyReader.ReadLine

            w = Split(keyLine, "-", -1, CompareMethod.Text)

            firstPart = w(0)
            secondPart = w(1)
            thirdPart = w(2)

            Dim firstCode As String

            firstCode = BuildSixPartKey(firstPart, firstSeed)
            secondCode = BuildSixPartKey(secondPart, secondSeed)
            thirdCode = BuildSixPartKey(thirdPart, thirdSeed)

            keyLine = keyReader.ReadLine

            w = Split(keyLine, "-", -1, CompareMethod.Text)

            ' This uses the same trimmed, case-insensitive, all-three match as the other range
            ' checks.
            If UCase(Trim(firstCode)) = UCase(Trim(w(0))) And UCase(Trim(secondCode)) = UCase(Trim(w(1))) And UCase(Trim(thirdCode)) = UCase(Trim(w(2))) Then
                ValidateSecondRange = True
                IsExpired = True
            Else
                ValidateSecondRange = False
            End If
        End If

        keyReader.Close()
        fileSystem = Nothing

        Exit Function

ErrorHandler:

        Return False

    End Function

    ''' <summary>
    ''' Reads the same key file layout as ValidateFirstRange and builds codes with EncodeRollingSix
    ''' and BuildSixPartKey. It accepts three separate serial ranges, each with its own seed
    ''' arguments.
    ''' </summary>
    Private Function ValidateThirdRange(ByVal folderPath As String) As Boolean
        Dim firstSeed As String
        Dim secondSeed As String
        Dim thirdSeed As String
        On Error GoTo ErrorHandler
        Dim fileSystem As New Scripting.FileSystemObject
        Dim keyReader As System.IO.StreamReader

        Dim secondCode As String
        Dim thirdCode As String
        Dim keyFilePath As String

        If fileSystem.FileExists(Replace(folderPath, "Revised\", "") & "Webtel.CtlSnd") Then
            keyFilePath = ReadXmlTagFromFile(folderPath) & "Revised\"
        Else
            keyFilePath = Left(fileSystem.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Revised\"
        End If

        If fileSystem.FolderExists(keyFilePath) = False Then
            fileSystem.CreateFolder(keyFilePath)
        End If

        keyFilePath = keyFilePath & "Webtel.iWeb"

        If fileSystem.FileExists(keyFilePath) = False Then
            keyFilePath = Left(fileSystem.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\Webtel.iWeb"
        End If

        If fileSystem.FileExists(keyFilePath) Then
            keyReader = New System.IO.StreamReader(keyFilePath)
            Dim headerReader As System.IO.StreamReader
            headerReader = New System.IO.StreamReader(keyFilePath)
            headerReader.ReadLine()
            headerReader.ReadLine()
            headerReader.ReadLine()
            DecodeShift = Val(headerReader.ReadLine())
            headerReader.Close()
            headerReader.Dispose()
        Else
            Exit Function
        End If

        Dim keyLine As String
        keyLine = keyReader.ReadLine

        If Len(keyLine) > 0 Then
            Dim firstPart As String
            Dim secondPart As String
            Dim thirdPart As String
            Dim w As Object
            w = Split(keyLine, "-", -1, CompareMethod.Text)

            ' The first range is [879900, 880800). It ends where the range in ValidateSecondRange
            ' starts.
            If (Val(w(0)) >= 879900.0# And Val(w(0)) < 880800.0#) Then
                firstSeed = EncodeRollingSix(w(0), 8, 4983)
                secondSeed = EncodeRollingSix(w(1), 6, 738)
                thirdSeed = EncodeRollingSix(w(2), DecodeShift, 84)
            ElseIf (Val(w(0)) >= 884800.0# And Val(w(0)) < 887000.0#) Then
                firstSeed = EncodeRollingSix(w(0), 7, 9716)
                secondSeed = EncodeRollingSix(w(1), 6, 884)
                thirdSeed = EncodeRollingSix(w(2), DecodeShift, 73)

            ElseIf (Val(w(0)) >= 887800.0# And Val(w(0)) < 890000.0#) Then
                firstSeed = EncodeRollingSix(w(0), 5, 8365)
                secondSeed = EncodeRollingSix(w(1), 9, 857)
                thirdSeed = EncodeRollingSix(w(2), DecodeShift, 65)


            End If

            keyLine = keyReader.ReadLine

            w = Split(keyLine, "-", -1, CompareMethod.Text)

            firstPart = w(0)
            secondPart = w(1)
            thirdPart = w(2)

            Dim firstCode As String

            ' When no range matched, the seeds are never assigned, but the codes are still built
            ' and compared.
            firstCode = BuildSixPartKey(firstPart, firstSeed)
            secondCode = BuildSixPartKey(secondPart, secondSeed)
            thirdCode = BuildSixPartKey(thirdPart, thirdSeed)

            keyLine = keyReader.ReadLine

            w = Split(keyLine, "-", -1, CompareMethod.Text)

            If UCase(Trim(firstCode)) = UCase(Trim(w(0))) And UCase(Trim(secondCode)) = UCase(Trim(w(1))) And UCase(Trim(thirdCode)) = UCase(Trim(w(2))) Then
                ValidateThirdRange = True
                IsExpired = True
            Else
                ValidateThirdRange = False
            End If
        End If

        keyReader.Close()
        fileSystem = Nothing

        Exit Function

ErrorHandler:

        ' As in the other two checks, any error ends the check with False rather than propagating.
        Return False

    End Function

End Module
End Namespace
