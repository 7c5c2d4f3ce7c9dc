' Checks license-related files in a backup folder by reading three lines of three separated fields
' each. The first line is turned into three codes, the second line is combined with those codes,
' and the result must match the third line. ValidateKeyFile, ValidateTrialFile and
' ValidateActivationFile follow the same steps, each with its own file name and encoding
' parameters. TryLoadLicense tries three candidate files in order, returns the raw first line to
' its caller, picks one of two encoding schemes from line length, and logs its progress. Each
' function resets the shared IsExpired flag to False once its file is open.
Imports ExcelTestVB
Namespace Global.Activation
Partial Module LicenseValidator


    ''' <summary>
    ''' Returns True only when all three derived codes match the third line. A missing file, an
    ''' empty first line or any runtime error gives False.
    ''' </summary>
    Private Function ValidateKeyFile(ByVal BackupFolder As String) As Boolean
        ' A line with fewer than three fields, or a missing second or third line, makes sCodes(1)
        ' or sCodes(2) raise an index error; the handler turns that into False.
        On Error GoTo ErrHand
        Dim fso As Scripting.FileSystemObject
        Dim fp As String
        fso = New Scripting.FileSystemObject
        Dim sinp1 As System.IO.StreamReader
        Dim Buffer, tran_date, total_amount, succ As String
        Dim sCodes As Object

        fp = BackupFolder & StringDecoder.ReadString(78178)
        If fso.FileExists(fp) = True Then
            sinp1 = New System.IO.StreamReader(fp)
        Else
            ValidateKeyFile = False
            Exit Function
        End If
        Buffer = sinp1.ReadLine
        ' IsExpired is module-level state shared with the other validators, so it is reset
        ' whenever a file is present, before its contents are checked.
        IsExpired = False
        If Len(Buffer) > 0 Then
            Dim CompanyCode, UniqueSLNo, MonthCode As String
            ' Each line is split on the same separator with text comparison, and only the first
            ' three fields are used; any extra fields are ignored.
            sCodes = Split(Buffer, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            ' These three parameter pairs belong to the key file; the trial and activation checks
            ' pass different ones, so the same line yields different codes for each file type.
            CompanyCode = EncodeRollingSix(sCodes(0), 8, 2507)
            UniqueSLNo = EncodeRollingSix(sCodes(1), 2, 199)
            MonthCode = EncodeRollingSix(sCodes(2), 3, 5)
            Buffer = sinp1.ReadLine
            sCodes = Split(Buffer, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            tran_date = sCodes(0)
            total_amount = sCodes(1)
            succ = sCodes(2)
            Dim t_date1 As String
            Dim total_amount1 As String
            Dim succ1 As String
            ' The second-line field in each position is paired with the code from the same
            ' position on the first line: field 0 with CompanyCode, 1 with UniqueSLNo, 2 with
            ' MonthCode.
            t_date1 = DeriveSixPairCode(tran_date, CompanyCode)
            total_amount1 = DeriveSixPairCode(total_amount, UniqueSLNo)
            succ1 = DeriveSixPairCode(succ, MonthCode)
            Buffer = sinp1.ReadLine
            sCodes = Split(Buffer, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            ' The comparison trims and upper-cases both sides, so a stored code such as " ab12 "
            ' matches a derived "AB12". All three positions must agree.
            If UCase(Trim(t_date1)) = UCase(Trim(sCodes(0))) And UCase(Trim(total_amount1)) = UCase(Trim(sCodes(1))) And UCase(Trim(succ1)) = UCase(Trim(sCodes(2))) Then
                ValidateKeyFile = True
                Exit Function
            Else
                ValidateKeyFile = False
                Exit Function
            End If
        Else
            ' An empty first line exits without assigning a result, so the function returns the
            ' Boolean default False.
            Exit Function
        End If
ErrHand:
        ValidateKeyFile = False

    End Function
    ''' <summary>
    ''' Same steps as ValidateKeyFile, but it reads a different file name and uses the parameters
    ''' 8/2508, 2/203 and 3/6.
    ''' </summary>
    Private Function ValidateTrialFile(ByVal BackupFolder As String) As Boolean
        On Error GoTo ErrHand
        Dim fso As Scripting.FileSystemObject
        Dim fp As String
        fso = New Scripting.FileSystemObject
        Dim sinp1 As System.IO.StreamReader
        Dim Buffer, tran_date, total_amount, succ As String
        Dim sCodes As Object

        fp = BackupFolder & StringDecoder.ReadString(78043)
        If fso.FileExists(fp) = True Then
            sinp1 = New System.IO.StreamReader(fp)
        Else
            ValidateTrialFile = False
            Exit Function
        End If
        Buffer = sinp1.ReadLine
        IsExpired = False
        If Len(Buffer) > 0 Then
            Dim CompanyCode, UniqueSLNo, MonthCode As String
            sCodes = Split(Buffer, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            ' Changing any of these numbers changes the derived codes, so existing trial files
            ' would stop matching their third line.
            CompanyCode = EncodeRollingSix(sCodes(0), 8, 2508)
            UniqueSLNo = EncodeRollingSix(sCodes(1), 2, 203)
            MonthCode = EncodeRollingSix(sCodes(2), 3, 6)
            Buffer = sinp1.ReadLine
            sCodes = Split(Buffer, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            tran_date = sCodes(0)
            total_amount = sCodes(1)
            succ = sCodes(2)
            Dim t_date1 As String
            Dim total_amount1 As String
            Dim succ1 As String
            t_date1 = DeriveSixPairCode(tran_date, CompanyCode)
            total_amount1 = DeriveSixPairCode(total_amount, UniqueSLNo)
            succ1 = DeriveSixPairCode(succ, MonthCode)
            Buffer = sinp1.ReadLine
            sCodes = Split(Buffer, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            If UCase(Trim(t_date1)) = UCase(Trim(sCodes(0))) And UCase(Trim(total_amount1)) = UCase(Trim(sCodes(1))) And UCase(Trim(succ1)) = UCase(Trim(sCodes(2))) Then
                ValidateTrialFile = True
                Exit Function
            Else
                ValidateTrialFile = False
                Exit Function
            End If
        Else
            Exit Function
        End If
ErrHand:
        ValidateTrialFile = False

    End Function
    ''' <summary>
    ''' Same steps as ValidateKeyFile, but it reads a different file name and uses the parameters
    ''' 7/2507, 1/204 and 4/7.
    ''' </summary>
    Private Function ValidateActivationFile(ByVal BackupFolder As String) As Boolean
        On Error GoTo ErrHand
        Dim fso As Scripting.FileSystemObject
        Dim fp As String
        fso = New Scripting.FileSystemObject
        Dim sinp1 As System.IO.StreamReader
        Dim Buffer, tran_date, total_amount, succ As String
        Dim sCodes As Object

        fp = BackupFolder & StringDecoder.ReadString(77998)
        If fso.FileExists(fp) = True Then
            sinp1 = New System.IO.StreamReader(fp)
        Else
            ValidateActivationFile = False
            Exit Function
        End If
        Buffer = sinp1.ReadLine
        IsExpired = False
        If Len(Buffer) > 0 Then
            Dim CompanyCode, UniqueSLNo, MonthCode As String
            sCodes = Split(Buffer, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            CompanyCode = EncodeRollingSix(sCodes(0), 7, 2507)
            UniqueSLNo = EncodeRollingSix(sCodes(1), 1, 204)
            MonthCode = EncodeRollingSix(sCodes(2), 4, 7)
            Buffer = sinp1.ReadLine
            sCodes = Split(Buffer, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            tran_date = sCodes(0)
            total_amount = sCodes(1)
            succ = sCodes(2)
            Dim t_date1 As String
            Dim total_amount1 As String
            Dim succ1 As String
            t_date1 = DeriveSixPairCode(tran_date, CompanyCode)
            total_amount1 = DeriveSixPairCode(total_amount, UniqueSLNo)
            succ1 = DeriveSixPairCode(succ, MonthCode)
            Buffer = sinp1.ReadLine
            sCodes = Split(Buffer, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            If UCase(Trim(t_date1)) = UCase(Trim(sCodes(0))) And UCase(Trim(total_amount1)) = UCase(Trim(sCodes(1))) And UCase(Trim(succ1)) = UCase(Trim(sCodes(2))) Then
                ValidateActivationFile = True
                Exit Function
            Else
                ValidateActivationFile = False
                Exit Function
            End If
        Else
            Exit Function
        End If
ErrHand:
        ValidateActivationFile = False

    End Function
    ''' <summary>
    ''' Validates the first candidate file that exists and hands its first line back through
    ''' FirstLine. FirstLine is set as soon as that line is read, even if validation later fails.
    ''' </summary>
    Private Function TryLoadLicense(ByVal BackupFolder As String, ByRef FirstLine As String) As Boolean

        On Error GoTo ErrHand

        Dim fso As Scripting.FileSystemObject
        Dim sinp1 As System.IO.StreamReader
        Dim Buffer, inst_tot_amount, Tot_amount, total_files As String
        Dim sCodes As Object

        Dim inst_tot_amount1, Tot_amount1, total_files1 As String
        Dim CompanyCode, UniqueSLNo, MonthCode As String

        fso = New Scripting.FileSystemObject

        Dim fp1 As String = BackupFolder & StringDecoder.ReadString(103036)
        Dim fp2 As String = BackupFolder & StringDecoder.ReadString(103085)
        Dim fp3 As String = BackupFolder & StringDecoder.ReadString(77953)
        AppStartup.WriteLog(StringDecoder.ReadString(33236), StringDecoder.ReadString(103134), StringDecoder.ReadString(99332))

        ' Priority order matters: if fp1 exists, fp2 and fp3 are never looked at, even when fp1 is
        ' invalid and a later file would pass.
        If fso.FileExists(fp1) = True Then
            sinp1 = New System.IO.StreamReader(fp1)
        ElseIf fso.FileExists(fp2) = True Then
            sinp1 = New System.IO.StreamReader(fp2)

        ElseIf fso.FileExists(fp3) = True Then
            sinp1 = New System.IO.StreamReader(fp3)
        Else
            TryLoadLicense = False
            AppStartup.WriteLog(StringDecoder.ReadString(33412), StringDecoder.ReadString(103187) & CStr(TryLoadLicense), StringDecoder.ReadString(99332))
            Exit Function
        End If
        AppStartup.WriteLog(StringDecoder.ReadString(33412), StringDecoder.ReadString(103134), StringDecoder.ReadString(99332))
        Buffer = sinp1.ReadLine
        ' FirstLine gets the raw, unsplit line, which may be empty.
        FirstLine = Buffer
        IsExpired = False
        If Len(Buffer) > 0 Then
            sCodes = Split(Buffer, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            ' A first line of exactly 23 characters selects ModularEncodeRolling; any other length
            ' uses EncodeRollingSix. Both schemes take the same parameters here.
            If Len(Buffer) = 23 Then
                CompanyCode = ModularEncodeRolling(sCodes(0), 7, 2504)
                UniqueSLNo = ModularEncodeRolling(sCodes(1), 1, 205)
                MonthCode = ModularEncodeRolling(sCodes(2), 4, 7)
            Else
                CompanyCode = EncodeRollingSix(sCodes(0), 7, 2504)
                UniqueSLNo = EncodeRollingSix(sCodes(1), 1, 205)
                MonthCode = EncodeRollingSix(sCodes(2), 4, 7)
            End If
            Buffer = sinp1.ReadLine
            sCodes = Split(Buffer, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            inst_tot_amount = sCodes(0)
            Tot_amount = sCodes(1)
            total_files = sCodes(2)
            ' This length test is made again on the second line, independently of the first. So a
            ' 23-character first line followed by a second line of another length mixes
            ' ModularEncodeRolling codes with DeriveSixPairCode.
            If Len(Buffer) = 23 Then
                inst_tot_amount1 = DeriveKeyCode(inst_tot_amount, CompanyCode)
                Tot_amount1 = DeriveKeyCode(Tot_amount, UniqueSLNo)
                total_files1 = DeriveKeyCode(total_files, MonthCode)
            Else
                inst_tot_amount1 = DeriveSixPairCode(inst_tot_amount, CompanyCode)
                Tot_amount1 = DeriveSixPairCode(Tot_amount, UniqueSLNo)
                total_files1 = DeriveSixPairCode(total_files, MonthCode)
            End If
            Buffer = sinp1.ReadLine
            sCodes = Split(Buffer, StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            ' As in the other validators, all three positions must match after trimming and
            ' upper-casing. Either outcome is logged together with the result value.
            If UCase(Trim(inst_tot_amount1)) = UCase(Trim(sCodes(0))) And UCase(Trim(Tot_amount1)) = UCase(Trim(sCodes(1))) And UCase(Trim(total_files1)) = UCase(Trim(sCodes(2))) Then
                TryLoadLicense = True
                AppStartup.WriteLog(StringDecoder.ReadString(33857), StringDecoder.ReadString(103244) & CStr(TryLoadLicense), StringDecoder.ReadString(99332))
                Exit Function
            Else
                TryLoadLicense = False
                AppStartup.WriteLog(StringDecoder.ReadString(99616), StringDecoder.ReadString(103244) & CStr(TryLoadLicense), StringDecoder.ReadString(99332))
                Exit Function
            End If
        Else
            ' An empty first line returns False without writing a result log entry, unlike the
            ' missing-file and mismatch paths.
            Exit Function
        End If
        Exit Function

ErrHand:
        ' Any runtime error, including a short or missing line, lands here and is logged with the
        ' result False.
        TryLoadLicense = False
        AppStartup.WriteLog(StringDecoder.ReadString(103303), StringDecoder.ReadString(103244) & CStr(TryLoadLicense), StringDecoder.ReadString(99332))


    End Function

End Module
End Namespace
