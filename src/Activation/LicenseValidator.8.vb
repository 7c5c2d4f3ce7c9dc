Imports ExcelTestVB
Imports System.IO
Imports [Shared]

Namespace Global.Activation
Partial Module LicenseValidator

    ''' <summary>
    ''' Returns True only when three codes rebuilt from the first two data lines of a license info
    ''' file match the codes on its third line. Along the way it sets the shared DecodeShift and
    ''' IsActivated.
    ''' </summary>
    Private Function ValidateLicenseFile2(ByVal filePath As String) As Boolean
        ' Any runtime error jumps to L0 so the function returns False instead of throwing.
        ' Examples are a missing line or a split that yields fewer than three fields.
        On Error GoTo L0
        Dim fso As New Scripting.FileSystemObject()
        Dim file_stream As StreamReader
        Dim infoPath, infoPathUpper, windowsInfo1PathUpper, info1PathUpper As String
        Dim windowsInfoPath, windowsInfoPathUpper, windowsInfo1Path, info1Path As String
        Dim rollingOffset As Integer

        ' Every "5C" is removed from filePath with a case-sensitive binary compare, then a decoded
        ' suffix is appended. If that file exists, the candidate folders come from the XML tag
        ' read from filePath; otherwise only the system drive root is searched.
        If fso.FileExists(Replace(filePath, "5C", "", , , vbBinaryCompare) & StringDecoder.ReadString(77162)) Then
            ' Each file name is tried in a ".txt" and a ".Txt" spelling, which only matters where
            ' the file lookup is case sensitive.
            infoPath = ReadXmlTagFromFile(filePath) & "\WebTelDownload_Info.txt"
            infoPathUpper = ReadXmlTagFromFile(filePath) & "\WebTelDownload_Info.Txt"
            info1Path = ReadXmlTagFromFile(filePath) & "\WebTelDownload_Info1.txt"
            info1PathUpper = ReadXmlTagFromFile(filePath) & "\WebTelDownload_Info1.Txt"
            ' Left(..., 2) keeps just the drive part of the Windows folder. For example,
            ' "C:\Windows" becomes "C:", so these paths point at the root of the system drive.
            windowsInfoPath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\WebTelDownload_Info.txt"
            windowsInfoPathUpper = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\WebTelDownload_Info.Txt"
            windowsInfo1Path = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\WebTelDownload_Info1.txt"
            windowsInfo1PathUpper = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\WebTelDownload_Info1.Txt"
        Else
            ' In this branch only the two drive-root Info names are assigned. The other six
            ' variables stay Nothing, and concatenating Nothing with a string gives just that
            ' string.
            infoPath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\WebTelDownload_Info.txt"
            infoPathUpper = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\WebTelDownload_Info.Txt"
        End If
        ' The same decoded suffix is appended to every candidate before any existence check. The
        ' files actually looked for are the names above plus that suffix.
        infoPath = infoPath & StringDecoder.ReadString(77310)
        infoPathUpper = infoPathUpper & StringDecoder.ReadString(77310)
        windowsInfoPath = windowsInfoPath & StringDecoder.ReadString(77310)
        windowsInfoPathUpper = windowsInfoPathUpper & StringDecoder.ReadString(77310)
        windowsInfo1Path = windowsInfo1Path & StringDecoder.ReadString(77310)
        windowsInfo1PathUpper = windowsInfo1PathUpper & StringDecoder.ReadString(77310)
        info1Path = info1Path & StringDecoder.ReadString(77310)
        info1PathUpper = info1Path & StringDecoder.ReadString(77310)
        ' Candidates are tried in a fixed priority order and the first existing one wins. The
        ' order is the tag-folder Info files, then drive-root Info, then drive-root Info1, then
        ' tag-folder Info1.
        If fso.FileExists(infoPath) Then
            ' file_stream stays positioned at the start of the file for the validation reads
            ' below. A second, short-lived reader on the same file is used only to reach the
            ' fourth line.
            file_stream = New StreamReader(infoPath)
            Dim file_stream11 As New StreamReader(infoPath)
            file_stream11.ReadLine()
            file_stream11.ReadLine()
            file_stream11.ReadLine()
            ' The fourth line is parsed with Val, so non-numeric text gives 0 and a leading number
            ' such as "12abc" gives 12. The result is stored in the shared DecodeShift.
            DecodeShift = Val(file_stream11.ReadLine)
            file_stream11.Close()
            file_stream11.Dispose()
        ElseIf fso.FileExists(infoPathUpper) Then
            file_stream = New StreamReader(infoPathUpper)
            Dim file_stream12 As New StreamReader(infoPathUpper)
            file_stream12.ReadLine()
            file_stream12.ReadLine()
            file_stream12.ReadLine()
            DecodeShift = Val(file_stream12.ReadLine)
            file_stream12.Close()
            file_stream12.Dispose()
        ElseIf fso.FileExists(windowsInfoPath) Then
            file_stream = New StreamReader(windowsInfoPath)
            Dim file_stream13 As New StreamReader(windowsInfoPath)
            file_stream13.ReadLine()
            file_stream13.ReadLine()
            file_stream13.ReadLine()
            DecodeShift = Val(file_stream13.ReadLine)
            file_stream13.Close()
            file_stream13.Dispose()
        ElseIf fso.FileExists(windowsInfoPathUpper) Then
            file_stream = New StreamReader(windowsInfoPathUpper)
            Dim file_stream14 As New StreamReader(windowsInfoPathUpper)
            file_stream14.ReadLine()
            file_stream14.ReadLine()
            file_stream14.ReadLine()
            DecodeShift = Val(file_stream14.ReadLine)
            file_stream14.Close()
            file_stream14.Dispose()
        ElseIf fso.FileExists(windowsInfo1Path) Then
            file_stream = New StreamReader(windowsInfo1Path)
            Dim file_stream15 As New StreamReader(windowsInfo1Path)
            file_stream15.ReadLine()
            file_stream15.ReadLine()
            file_stream15.ReadLine()
            DecodeShift = Val(file_stream15.ReadLine)
            file_stream15.Close()
            file_stream15.Dispose()
        ElseIf fso.FileExists(windowsInfo1PathUpper) Then
            file_stream = New StreamReader(windowsInfo1PathUpper)
            Dim file_stream16 As New StreamReader(windowsInfo1PathUpper)
            file_stream16.ReadLine()
            file_stream16.ReadLine()
            file_stream16.ReadLine()
            DecodeShift = Val(file_stream16.ReadLine)
            file_stream16.Close()
            file_stream16.Dispose()
        ElseIf fso.FileExists(info1Path) Then
            file_stream = New StreamReader(info1Path)
            Dim file_stream17 As New StreamReader(info1Path)
            file_stream17.ReadLine()
            file_stream17.ReadLine()
            file_stream17.ReadLine()
            DecodeShift = Val(file_stream17.ReadLine)
            file_stream17.Close()
            file_stream17.Dispose()
        ElseIf fso.FileExists(info1PathUpper) Then
            file_stream = New StreamReader(info1PathUpper)
            Dim file_stream18 As New StreamReader(info1PathUpper)
            file_stream18.ReadLine()
            file_stream18.ReadLine()
            file_stream18.ReadLine()
            DecodeShift = Val(file_stream18.ReadLine)
            file_stream18.Close()
            file_stream18.Dispose()
        Else
            ' No candidate exists, so the result is False and IsActivated keeps the value it had
            ' before the call.
            Return False
        End If

        Dim mystring, com_code, mid_code, com_code1, mid_code1, internal_net As String
        ' The first line holds the three source fields, separated by a decoded delimiter.
        mystring = file_stream.ReadLine
        ' Both flags are cleared before checking. An empty first line therefore ends with
        ' IsActivated False and the function's default Boolean result of False.
        IsExpired = False
        IsActivated = False
        If Len(mystring) > 0 Then
            Dim word As Object
            Dim com_code2, mid_code2, internal_net2 As String
            ' Split uses text comparison, so a lettered delimiter matches in either case. Indexing
            ' word(0) to word(2) needs at least three fields, or the error handler takes over.
            word = Split(mystring, StringDecoder.ReadString(21327), , CompareMethod.Text)
            ' Each field goes through EncodeRollingSix with its own pair of numeric arguments, so
            ' the same text in different positions encodes differently.
            com_code = EncodeRollingSix(word(0), 4, 6589)
            mid_code = EncodeRollingSix(word(1), 6, 555)
            internal_net = EncodeRollingSix(word(2), rollingOffset, 5)

            ' The second line supplies a companion value per field. DeriveSixPairCode combines
            ' each companion with the matching encoded field, and the third result overwrites
            ' internal_net.
            mystring = file_stream.ReadLine
            word = Split(mystring, StringDecoder.ReadString(21327), , CompareMethod.Text)
            com_code2 = word(0)
            mid_code2 = word(1)
            internal_net2 = word(2)
            com_code1 = DeriveSixPairCode(com_code2, com_code)
            mid_code1 = DeriveSixPairCode(mid_code2, mid_code)
            internal_net = DeriveSixPairCode(internal_net2, internal_net)
            ' The third line holds the expected codes. Both sides are trimmed and upper-cased, so
            ' surrounding spaces and letter case do not affect the match.
            mystring = file_stream.ReadLine
            word = Split(mystring, StringDecoder.ReadString(21327), , CompareMethod.Text)
            ' And evaluates all three comparisons without short-circuiting, so word(2) is read
            ' even when the first comparison fails.
            If UCase(Trim(com_code1)) = UCase(Trim(word(0))) And UCase(Trim(mid_code1)) = UCase(Trim(word(1))) And UCase(Trim(internal_net)) = UCase(Trim(word(2))) Then
                ValidateLicenseFile2 = True
                IsActivated = True
            Else
                ValidateLicenseFile2 = False
                IsActivated = False
            End If
        End If
        ' On this path the reader is closed after all three data lines have been consumed.
        file_stream.Close()
        fso = Nothing
' Shared exit point for normal completion and the error handler.
Exit_sub:
        Exit Function
L0:
        ValidateLicenseFile2 = False
        GoTo Exit_sub
    End Function

    ''' <summary>
    ''' Performs the same search, DecodeShift read and three-line check as ValidateLicenseFile2. The
    ''' one difference is that every candidate path gets a fixed literal suffix rather than a
    ''' decoded one.
    ''' </summary>
    Private Function ValidateLicenseFileAlternate(ByVal filePath As String) As Boolean
        ' Errors route to this function's own L0, so it also returns False rather than raising.
        On Error GoTo L0
        Dim fso As New Scripting.FileSystemObject()
        Dim file_stream As StreamReader
        Dim infoPath, infoPathUpper, windowsInfo1PathUpper, info1PathUpper As String
        Dim windowsInfoPath, windowsInfoPathUpper, windowsInfo1Path, info1Path As String
        Dim rollingOffset As Integer

        ' The marker-file test and the choice between tag folder and drive root match
        ' ValidateLicenseFile2 exactly.
        If fso.FileExists(Replace(filePath, "5C", "", , , vbBinaryCompare) & StringDecoder.ReadString(77162)) Then
            infoPath = ReadXmlTagFromFile(filePath) & "\WebTelDownload_Info.txt"
            infoPathUpper = ReadXmlTagFromFile(filePath) & "\WebTelDownload_Info.Txt"
            info1Path = ReadXmlTagFromFile(filePath) & "\WebTelDownload_Info1.txt"
            info1PathUpper = ReadXmlTagFromFile(filePath) & "\WebTelDownload_Info1.Txt"
            windowsInfoPath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\WebTelDownload_Info.txt"
            windowsInfoPathUpper = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\WebTelDownload_Info.Txt"
            windowsInfo1Path = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\WebTelDownload_Info1.txt"
            windowsInfo1PathUpper = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\WebTelDownload_Info1.Txt"
        Else
            infoPath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\WebTelDownload_Info.txt"
            infoPathUpper = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & "\WebTelDownload_Info.Txt"
        End If
        ' The literal suffix is appended to all eight candidates. A file is found only if its name
        ' on disk includes this exact suffix.
        infoPath = infoPath & "26A57D5ABED279DC3C7974EF437AC97C"
        infoPathUpper = infoPathUpper & "26A57D5ABED279DC3C7974EF437AC97C"
        windowsInfoPath = windowsInfoPath & "26A57D5ABED279DC3C7974EF437AC97C"
        windowsInfoPathUpper = windowsInfoPathUpper & "26A57D5ABED279DC3C7974EF437AC97C"
        windowsInfo1Path = windowsInfo1Path & "26A57D5ABED279DC3C7974EF437AC97C"
        windowsInfo1PathUpper = windowsInfo1PathUpper & "26A57D5ABED279DC3C7974EF437AC97C"
        info1Path = info1Path & "26A57D5ABED279DC3C7974EF437AC97C"
        info1PathUpper = info1Path & "26A57D5ABED279DC3C7974EF437AC97C"
        ' The priority order is identical to ValidateLicenseFile2, so both functions pick the same
        ' file when the suffixes resolve to the same name.
        If fso.FileExists(infoPath) Then
            file_stream = New StreamReader(infoPath)
            Dim file_stream11 As New StreamReader(infoPath)
            file_stream11.ReadLine()
            file_stream11.ReadLine()
            file_stream11.ReadLine()
            ' DecodeShift is overwritten on each successful lookup, so the last validator to find
            ' a file decides its value.
            DecodeShift = Val(file_stream11.ReadLine)
            file_stream11.Close()
            file_stream11.Dispose()
        ElseIf fso.FileExists(infoPathUpper) Then
            file_stream = New StreamReader(infoPathUpper)
            Dim file_stream12 As New StreamReader(infoPathUpper)
            file_stream12.ReadLine()
            file_stream12.ReadLine()
            file_stream12.ReadLine()
            DecodeShift = Val(file_stream12.ReadLine)
            file_stream12.Close()
            file_stream12.Dispose()
        ElseIf fso.FileExists(windowsInfoPath) Then
            file_stream = New StreamReader(windowsInfoPath)
            Dim file_stream13 As New StreamReader(windowsInfoPath)
            file_stream13.ReadLine()
            file_stream13.ReadLine()
            file_stream13.ReadLine()
            DecodeShift = Val(file_stream13.ReadLine)
            file_stream13.Close()
            file_stream13.Dispose()
        ElseIf fso.FileExists(windowsInfoPathUpper) Then
            file_stream = New StreamReader(windowsInfoPathUpper)
            Dim file_stream14 As New StreamReader(windowsInfoPathUpper)
            file_stream14.ReadLine()
            file_stream14.ReadLine()
            file_stream14.ReadLine()
            DecodeShift = Val(file_stream14.ReadLine)
            file_stream14.Close()
            file_stream14.Dispose()
        ElseIf fso.FileExists(windowsInfo1Path) Then
            file_stream = New StreamReader(windowsInfo1Path)
            Dim file_stream15 As New StreamReader(windowsInfo1Path)
            file_stream15.ReadLine()
            file_stream15.ReadLine()
            file_stream15.ReadLine()
            DecodeShift = Val(file_stream15.ReadLine)
            file_stream15.Close()
            file_stream15.Dispose()
        ElseIf fso.FileExists(windowsInfo1PathUpper) Then
            file_stream = New StreamReader(windowsInfo1PathUpper)
            Dim file_stream16 As New StreamReader(windowsInfo1PathUpper)
            file_stream16.ReadLine()
            file_stream16.ReadLine()
            file_stream16.ReadLine()
            DecodeShift = Val(file_stream16.ReadLine)
            file_stream16.Close()
            file_stream16.Dispose()
        ElseIf fso.FileExists(info1Path) Then
            file_stream = New StreamReader(info1Path)
            Dim file_stream17 As New StreamReader(info1Path)
            file_stream17.ReadLine()
            file_stream17.ReadLine()
            file_stream17.ReadLine()
            DecodeShift = Val(file_stream17.ReadLine)
            file_stream17.Close()
            file_stream17.Dispose()
        ElseIf fso.FileExists(info1PathUpper) Then
            file_stream = New StreamReader(info1PathUpper)
            Dim file_stream18 As New StreamReader(info1PathUpper)
            file_stream18.ReadLine()
            file_stream18.ReadLine()
            file_stream18.ReadLine()
            DecodeShift = Val(file_stream18.ReadLine)
            file_stream18.Close()
            file_stream18.Dispose()
        Else
            ' When nothing matches, the shared flags are left untouched, as in the other
            ' validator.
            Return False
        End If

        Dim mystring, com_code, mid_code, com_code1, mid_code1, internal_net As String
        ' The three data lines are read in order through the stream that still sits at the file's
        ' start.
        mystring = file_stream.ReadLine
        IsExpired = False
        IsActivated = False
        If Len(mystring) > 0 Then
            Dim word As Object
            Dim com_code2, mid_code2, internal_net2 As String
            word = Split(mystring, StringDecoder.ReadString(21327), , CompareMethod.Text)
            ' The same per-field arguments as ValidateLicenseFile2 are used, so identical file
            ' contents yield identical codes in both functions.
            com_code = EncodeRollingSix(word(0), 4, 6589)
            mid_code = EncodeRollingSix(word(1), 6, 555)
            internal_net = EncodeRollingSix(word(2), rollingOffset, 5)

            mystring = file_stream.ReadLine
            word = Split(mystring, StringDecoder.ReadString(21327), , CompareMethod.Text)
            com_code2 = word(0)
            mid_code2 = word(1)
            internal_net2 = word(2)
            ' Each stored companion value is combined with its encoded field before the
            ' comparison.
            com_code1 = DeriveSixPairCode(com_code2, com_code)
            mid_code1 = DeriveSixPairCode(mid_code2, mid_code)
            internal_net = DeriveSixPairCode(internal_net2, internal_net)
            mystring = file_stream.ReadLine
            word = Split(mystring, StringDecoder.ReadString(21327), , CompareMethod.Text)
            ' The case-insensitive, whitespace-trimmed comparison of all three codes decides both
            ' the return value and IsActivated.
            If UCase(Trim(com_code1)) = UCase(Trim(word(0))) And UCase(Trim(mid_code1)) = UCase(Trim(word(1))) And UCase(Trim(internal_net)) = UCase(Trim(word(2))) Then
                ValidateLicenseFileAlternate = True
                IsActivated = True
            Else
                ValidateLicenseFileAlternate = False
                IsActivated = False
            End If
        End If
        file_stream.Close()
        fso = Nothing
Exit_sub:
        Exit Function
L0:
        ' The error path reports failure without changing IsActivated further.
        ValidateLicenseFileAlternate = False
        GoTo Exit_sub
    End Function

End Module
End Namespace
