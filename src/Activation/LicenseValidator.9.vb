' Four private functions each check a license file made of three lines, each line split into at
' least three fields by the same delimiter string. Each one derives three keys from line one with
' EncodeRollingSix, combines them with the matching fields of line two through DeriveSixPairCode,
' and compares the results with line three. The file is accepted only when all three pairs match,
' ignoring case and surrounding spaces. Three of the functions first read a fourth line into the
' module's DecodeShift. All four also set the shared IsExpired flag, and any runtime error sends
' control to L0, which returns False.
Imports ExcelTestVB
Imports System.IO
Namespace Global.Activation
Partial Module LicenseValidator

    ''' <summary>
    ''' Tries up to eight candidate files in a fixed priority order and validates the first one that
    ''' exists. It is the only function here that sets IsActivated, and it uses its own key
    ''' constants (4, 6576) and (6, 589).
    ''' </summary>
    Private Function ValidateLicenseFile(ByVal path As String) As Boolean
        On Error GoTo L0
        Dim fso As New Scripting.FileSystemObject
        Dim reader As StreamReader
        Dim code2 As String
        Dim code3 As String
        Dim shiftValue As Integer
        Dim file1, file2, file3, file4, file5, file6, file7, file8 As String
        ' The existence check tests a path built from the argument, with one substring removed and
        ' a suffix appended. On success the function takes eight candidates: four from the tag
        ' read from the file, four from the system drive. Otherwise only file1 and file2 are set,
        ' and they point at the drive.
        If fso.FileExists(Replace(path, StringDecoder.ReadString(19507), "") & StringDecoder.ReadString(77162)) Then
            ' ReadXmlTagFromFile is called again for each candidate with the same path, and only
            ' the appended suffix differs between file1, file2, file7 and file8.
            file1 = ReadXmlTagFromFile(path) & StringDecoder.ReadString(101895)
            file2 = ReadXmlTagFromFile(path) & StringDecoder.ReadString(102931)
            file7 = ReadXmlTagFromFile(path) & StringDecoder.ReadString(102097)
            file8 = ReadXmlTagFromFile(path) & StringDecoder.ReadString(102263)
            ' Left(..., 2) keeps only the drive part of the Windows folder path. For example,
            ' "C:\Windows" gives "C:", so these candidates sit under the system drive root.
            file3 = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & StringDecoder.ReadString(102417)
            file4 = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & StringDecoder.ReadString(102510)
            file5 = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & StringDecoder.ReadString(102615)
            file6 = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & StringDecoder.ReadString(102779)
        Else
            file1 = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & StringDecoder.ReadString(102417)
            file2 = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & StringDecoder.ReadString(102510)
        End If
        ' Every candidate receives the same trailing suffix before the existence checks. A
        ' candidate left unset in the Else branch is Nothing, and concatenating Nothing yields
        ' just the suffix.
        file1 &= StringDecoder.ReadString(77355)
        file2 &= StringDecoder.ReadString(77355)
        file3 &= StringDecoder.ReadString(77355)
        file4 &= StringDecoder.ReadString(77355)
        file5 &= StringDecoder.ReadString(77355)
        file6 &= StringDecoder.ReadString(77355)
        file7 &= StringDecoder.ReadString(77355)
        file8 = file7 & StringDecoder.ReadString(77355)
        ' The ElseIf order sets priority: only the first existing file is opened. When none exist,
        ' the function returns False before the main reader is used.
        If fso.FileExists(file1) Then
            ' The main reader stays at the start of the file for the key lines, while a second,
            ' short-lived reader fetches the fourth line.
            reader = New StreamReader(file1)
            Dim srx1 As StreamReader
            srx1 = New StreamReader(file1)
            srx1.ReadLine()
            srx1.ReadLine()
            srx1.ReadLine()
            ' Val reads only the leading numeric part of the fourth line. For example, "12abc"
            ' gives 12 and plain text gives 0. The result becomes the shared DecodeShift.
            DecodeShift = Val(srx1.ReadLine())
            srx1.Close()
            srx1.Dispose()
        ElseIf fso.FileExists(file2) Then
            reader = New StreamReader(file2)
            Dim srx2 As StreamReader
            srx2 = New StreamReader(file2)
            srx2.ReadLine()
            srx2.ReadLine()
            srx2.ReadLine()
            DecodeShift = Val(srx2.ReadLine())
            srx2.Close()
            srx2.Dispose()
        ElseIf fso.FileExists(file3) Then
            reader = New StreamReader(file3)
            Dim srx3 As StreamReader
            srx3 = New StreamReader(file3)
            srx3.ReadLine()
            srx3.ReadLine()
            srx3.ReadLine()
            DecodeShift = Val(srx3.ReadLine())
            srx3.Close()
            srx3.Dispose()
        ElseIf fso.FileExists(file4) Then
            reader = New StreamReader(file4)
            Dim srx4 As StreamReader
            srx4 = New StreamReader(file4)
            srx4.ReadLine()
            srx4.ReadLine()
            srx4.ReadLine()
            DecodeShift = Val(srx4.ReadLine())
            srx4.Close()
            srx4.Dispose()
        ElseIf fso.FileExists(file5) Then
            reader = New StreamReader(file5)
            Dim srx5 As StreamReader
            srx5 = New StreamReader(file5)
            srx5.ReadLine()
            srx5.ReadLine()
            srx5.ReadLine()
            DecodeShift = Val(srx5.ReadLine())
            srx5.Close()
            srx5.Dispose()
        ElseIf fso.FileExists(file6) Then
            reader = New StreamReader(file6)
            Dim srx6 As StreamReader
            srx6 = New StreamReader(file6)
            srx6.ReadLine()
            srx6.ReadLine()
            srx6.ReadLine()
            DecodeShift = Val(srx6.ReadLine())
            srx6.Close()
            srx6.Dispose()
        ElseIf fso.FileExists(file7) Then
            reader = New StreamReader(file7)
            Dim srx7 As StreamReader
            srx7 = New StreamReader(file7)
            srx7.ReadLine()
            srx7.ReadLine()
            srx7.ReadLine()
            DecodeShift = Val(srx7.ReadLine())
            srx7.Close()
            srx7.Dispose()
        ElseIf fso.FileExists(file8) Then
            reader = New StreamReader(file8)
            Dim srx8 As StreamReader
            srx8 = New StreamReader(file8)
            srx8.ReadLine()
            srx8.ReadLine()
            srx8.ReadLine()
            DecodeShift = Val(srx8.ReadLine())
            srx8.Close()
            srx8.Dispose()
        Else
            Return False
        End If
        Dim baris As String
        baris = reader.ReadLine
        ' Both flags are reset before the comparison, so an earlier success does not carry over.
        ' If the first line is empty, IsActivated stays False and the function returns its default
        ' False.
        IsExpired = False
        IsActivated = False
        If Len(baris) > 0 Then
            Dim key1, key2, key3, enc1, enc2, enc3 As String
            ' A split limit of -1 keeps every field. A line with fewer than three fields makes
            ' fields(2) raise an error, which ends at L0 with False.
            Dim fields As Object = Split(baris, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            key1 = EncodeRollingSix(fields(0), 4, 6576)
            key2 = EncodeRollingSix(fields(1), 6, 589)
            ' Unlike the other functions, this third key uses the local shiftValue rather than
            ' DecodeShift, and shiftValue still holds its default 0 here.
            key3 = EncodeRollingSix(fields(2), shiftValue, 5)

            baris = reader.ReadLine
            fields = Split(baris, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            enc1 = fields(0)
            enc2 = fields(1)
            enc3 = fields(2)

            ' Each code pairs a field from line two with the key derived from the field in the
            ' same position on line one.
            Dim code1 As String = DeriveSixPairCode(enc1, key1)
            code2 = DeriveSixPairCode(enc2, key2)
            code3 = DeriveSixPairCode(enc3, key3)

            baris = reader.ReadLine
            fields = Split(baris, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            ' And does not short-circuit, so all three comparisons run, and each trims and
            ' upper-cases both sides. For example, " ab12 " matches "AB12".
            If (UCase(Trim(code1)) = UCase(Trim(fields(0))) And UCase(Trim(code2)) = UCase(Trim(fields(1))) And UCase(Trim(code3)) = UCase(Trim(fields(2)))) Then
                ValidateLicenseFile = True
                IsActivated = True
            Else
                ValidateLicenseFile = False
                IsActivated = False
            End If
        End If
        reader.Close()

        fso = Nothing

        Exit Function
' Reached only through On Error, for example from a missing field or a file that cannot be opened.
' IsActivated keeps whatever value it had when the error occurred.
L0:
        Return False
    End Function

    ''' <summary>
    ''' Validates one file: the argument path plus a fixed suffix, or, if that file is missing, a
    ''' fixed file on the system drive. It uses key constants (3, 6578) and (5, 587) and leaves
    ''' IsActivated untouched.
    ''' </summary>
    Private Function ValidateLicenseInPath(ByVal path As String) As Boolean
        On Error GoTo L0
        Dim fso As New Scripting.FileSystemObject
        Dim reader As StreamReader
        Dim code2 As String
        Dim code3 As String
        Dim nama_file As String = path & StringDecoder.ReadString(77400)
        ' The fallback path is the same one ValidateLegacyLicense uses, so both functions can end
        ' up reading the same drive-root file.
        If Not fso.FileExists(nama_file) Then
            nama_file = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & StringDecoder.ReadString(101205)
        End If
        If fso.FileExists(nama_file) Then
            reader = New StreamReader(nama_file)
            Dim srx1 As StreamReader
            srx1 = New StreamReader(nama_file)
            srx1.ReadLine()
            srx1.ReadLine()
            srx1.ReadLine()
            DecodeShift = Val(srx1.ReadLine())
            srx1.Close()
            srx1.Dispose()
        Else
            Return False
        End If
        Dim baris As String
        baris = reader.ReadLine
        IsExpired = False
        ' An empty first line skips the check, and the function returns its default False.
        If Len(baris) > 0 Then
            Dim key1, key2, key3, enc1, enc2, enc3 As String
            Dim fields As Object = Split(baris, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            key1 = EncodeRollingSix(fields(0), 3, 6578)
            key2 = EncodeRollingSix(fields(1), 5, 587)
            key3 = EncodeRollingSix(fields(2), CInt(DecodeShift), 5)

            baris = reader.ReadLine
            fields = Split(baris, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            enc1 = fields(0)
            enc2 = fields(1)
            enc3 = fields(2)

            Dim code1 As String = DeriveSixPairCode(enc1, key1)
            code2 = DeriveSixPairCode(enc2, key2)
            code3 = DeriveSixPairCode(enc3, key3)

            baris = reader.ReadLine
            fields = Split(baris, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            ' The result is True only when all three derived codes equal the fields on line three.
            If (UCase(Trim(code1)) = UCase(Trim(fields(0))) And UCase(Trim(code2)) = UCase(Trim(fields(1))) And UCase(Trim(code3)) = UCase(Trim(fields(2)))) Then
                ValidateLicenseInPath = True
            Else
                ValidateLicenseInPath = False
            End If
        End If
        reader.Close()

        fso = Nothing

        Exit Function
L0:
        Return False
    End Function

    ''' <summary>
    ''' Follows the same flow as ValidateLicenseInPath but with a different file suffix and key
    ''' constants (9, 2596) and (2, 399). The third key again uses the converted DecodeShift.
    ''' </summary>
    Private Function ValidateLegacyLicense(ByVal path As String) As Boolean
        On Error GoTo L0
        Dim fso As New Scripting.FileSystemObject
        Dim reader As StreamReader
        Dim code2 As String
        Dim code3 As String
        Dim nama_file As String = path & StringDecoder.ReadString(77445)
        If Not fso.FileExists(nama_file) Then
            nama_file = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder), 2) & StringDecoder.ReadString(101205)
        End If
        If fso.FileExists(nama_file) Then
            reader = New StreamReader(nama_file)
            Dim srx1 As StreamReader
            srx1 = New StreamReader(nama_file)
            srx1.ReadLine()
            srx1.ReadLine()
            srx1.ReadLine()
            ' This overwrites the module's DecodeShift with the fourth line of whichever file was
            ' chosen, so later readers of DecodeShift see this file's value.
            DecodeShift = Val(srx1.ReadLine())
            srx1.Close()
            srx1.Dispose()
        Else
            Return False
        End If
        Dim baris As String
        baris = reader.ReadLine
        IsExpired = False
        If Len(baris) > 0 Then
            Dim key1, key2, key3, enc1, enc2, enc3 As String
            Dim fields As Object = Split(baris, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            key1 = EncodeRollingSix(fields(0), 9, 2596)
            key2 = EncodeRollingSix(fields(1), 2, 399)
            key3 = EncodeRollingSix(fields(2), CInt(DecodeShift), 5)

            baris = reader.ReadLine
            fields = Split(baris, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            enc1 = fields(0)
            enc2 = fields(1)
            enc3 = fields(2)

            Dim code1 As String = DeriveSixPairCode(enc1, key1)
            code2 = DeriveSixPairCode(enc2, key2)
            code3 = DeriveSixPairCode(enc3, key3)

            baris = reader.ReadLine
            fields = Split(baris, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            ' All three pairs must match after trimming and upper-casing, otherwise the result is
            ' False.
            If (UCase(Trim(code1)) = UCase(Trim(fields(0))) And UCase(Trim(code2)) = UCase(Trim(fields(1))) And UCase(Trim(code3)) = UCase(Trim(fields(2)))) Then
                ValidateLegacyLicense = True
            Else
                ValidateLegacyLicense = False
            End If
        End If
        reader.Close()

        fso = Nothing

        Exit Function
L0:
        Return False
    End Function

    ''' <summary>
    ''' The simplest variant: one file under the given path with no fallback location, no
    ''' DecodeShift read, and fixed constants for all three keys, including (2, 4) for the third.
    ''' </summary>
    Private Function ValidateSimpleLicense(ByVal path As String) As Boolean
        On Error GoTo L0
        Dim fso As New Scripting.FileSystemObject
        Dim reader As StreamReader
        Dim code2, code3, enc1, enc2, enc3 As String
        Dim nama_file As String = path & StringDecoder.ReadString(78223)
        If fso.FileExists(nama_file) Then
            reader = New StreamReader(nama_file)
        Else
            Return False
        End If
        Dim baris As String
        baris = reader.ReadLine
        IsExpired = False
        ' Exit Function leaves the return value at its default False when the first line is empty
        ' or missing.
        If Len(baris) <= 0 Then
            Exit Function
        End If
        Dim key1, key2, key3 As String
        ' As in the other functions, fields(0) to fields(2) must exist; otherwise the error
        ' handler returns False.
        Dim fields As Object = Split(baris, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
        key1 = EncodeRollingSix(fields(0), 7, 2506)
        key2 = EncodeRollingSix(fields(1), 1, 198)
        key3 = EncodeRollingSix(fields(2), 2, 4)

        baris = reader.ReadLine
        fields = Split(baris, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
        enc1 = fields(0)
        enc2 = fields(1)
        enc3 = fields(2)

        Dim code1 As String = DeriveSixPairCode(enc1, key1)
        code2 = DeriveSixPairCode(enc2, key2)
        code3 = DeriveSixPairCode(enc3, key3)

        baris = reader.ReadLine
        fields = Split(baris, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
        ' A full match on line three is the only path to True. The label L0 is reached only
        ' through an error, since the Return False just above ends the normal path.
        If (UCase(Trim(code1)) = UCase(Trim(fields(0))) And UCase(Trim(code2)) = UCase(Trim(fields(1))) And UCase(Trim(code3)) = UCase(Trim(fields(2)))) Then
            Return True
        End If
        Return False
L0:
        Return False
    End Function

End Module
End Namespace
