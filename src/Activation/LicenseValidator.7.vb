Imports ExcelTestVB
Namespace Global.Activation
Partial Module LicenseValidator

    ''' <summary>
    ''' Returns True only when the three fields on the third line match the codes derived from the
    ''' first two lines, ignoring case and surrounding spaces. Any runtime error jumps to label e
    ''' and leaves the default False. Unlike the other three verifiers, it never reads DecodeShift
    ''' from its own file, so its expiry step uses the module-level value left by whichever of them
    ''' ran last.
    ''' </summary>
    Private Function VerifyLicenseFile3(ByVal folderPath As String) As Boolean
        ' These errors all land at e, so the caller sees only False: a missing line, a line with
        ' fewer than three comma fields, or a DecodeShift that CInt cannot convert.
        On Error GoTo e

        Dim fso As Scripting.FileSystemObject
        Dim reader As System.IO.StreamReader

        fso = New Scripting.FileSystemObject
        Dim releaseCheck As Object
        Dim expiryCheck As Object

        Dim filePath As String
        filePath = folderPath & "\SerNum.DaT"

        ' Falls back to the root of the drive that holds the Windows folder. Left(...,2) keeps
        ' only the drive letter and colon, so "C:\Windows" gives "C:\SerNum.DaT".
        If fso.FileExists(filePath) = False Then
            filePath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder).Path, 2) & "\SerNum.DaT"
        End If

        If fso.FileExists(filePath) = False Then
            VerifyLicenseFile3 = False
            Exit Function
        End If

        reader = New System.IO.StreamReader(filePath)

        Dim lineText As String

        lineText = reader.ReadLine()

        ' Resets the shared expiry flag before parsing. Nothing in this function sets it back to
        ' True.
        IsExpired = False

        ' If the first line is empty, or the file is empty (ReadLine returns Nothing, and Len
        ' gives 0), the checks are skipped and the function returns False.
        If Len(lineText) > 0 Then

            Dim serialCode As String
            Dim releaseCode As String
            Dim expiryCode As String
            Dim parts As Object

            ' Line one holds the serial, release and expiry fields, separated by commas. A missing
            ' field makes the parts index throw, which falls through to e.
            parts = Split(lineText, ",", -1, CompareMethod.Text)

            ' Each field is encoded with its own pair of constants, and only the expiry field
            ' takes the shared shift. Changing any constant changes the derived codes and so which
            ' files pass.
            serialCode = EncodeRollingSix(CStr(parts(0)), 7, 2506)
            releaseCode = EncodeRollingSix(CStr(parts(1)), 1, 198)
            expiryCode = EncodeRollingSix(CStr(parts(2)), CInt(DecodeShift), 4)

            ' Line two supplies one seed per field, in the same order as line one.
            lineText = reader.ReadLine()

            parts = Split(lineText, ",", -1, CompareMethod.Text)
            Dim serialSeed As String
            Dim releaseSeed As String
            Dim expirySeed As String

            serialSeed = CStr(parts(0))
            releaseSeed = CStr(parts(1))
            expirySeed = CStr(parts(2))

            Dim serialCheck As String

            ' Each seed is combined with its encoded field to give the code that line three must
            ' hold in the same position.
            serialCheck = DeriveSixPairCode(serialSeed, serialCode)
            releaseCheck = DeriveSixPairCode(releaseSeed, releaseCode)
            expiryCheck = DeriveSixPairCode(expirySeed, expiryCode)

            lineText = reader.ReadLine()
            parts = Split(lineText, ",", -1, CompareMethod.Text)

            ' Uses And rather than AndAlso, so all three comparisons are evaluated even after one
            ' fails. The result is True only when every pair matches.
            If UCase(Trim(serialCheck)) = UCase(Trim(CStr(parts(0)))) And _
                UCase(Trim(CStr(releaseCheck))) = UCase(Trim(CStr(parts(1)))) And _
                UCase(Trim(CStr(expiryCheck))) = UCase(Trim(CStr(parts(2)))) Then
                VerifyLicenseFile3 = True
            Else
                VerifyLicenseFile3 = False
            End If

        End If


        ' Reached on both the compare path and the empty-line path. The error path jumps past it.
        reader.Close()
        fso = Nothing
        Exit Function
e:
    End Function

    ''' <summary>
    ''' Performs the same three-line check on Instdat.DaT with its own constants. Before that, it
    ''' sets DecodeShift from the file's fourth line, so a later VerifyLicenseFile3 call picks up
    ''' this value.
    ''' </summary>
    Private Function VerifyTrialFile(ByVal folderPath As String) As Boolean
        On Error GoTo e

        Dim fso As Scripting.FileSystemObject
        Dim reader As System.IO.StreamReader
        Dim shiftReader As System.IO.StreamReader

        fso = New Scripting.FileSystemObject

        Dim filePath As String
        Dim lineText As String

        filePath = folderPath & "\Instdat.DaT"

        If fso.FileExists(filePath) = False Then
            filePath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder).Path, 2) & "\InstDat.DaT"
        End If

        ' A second reader fetches the fourth line, so the main reader still starts at line one for
        ' the parse below.
        If fso.FileExists(filePath) = True Then
            reader = New System.IO.StreamReader(filePath)

            shiftReader = New System.IO.StreamReader(filePath)
            shiftReader.ReadLine()
            shiftReader.ReadLine()
            shiftReader.ReadLine()
            ' Val takes the leading number and CStr turns it back into text, so "12abc" gives "12"
            ' and a line with no leading digits gives "0". CInt later converts it for the expiry
            ' encoding.
            DecodeShift = CStr(Val(shiftReader.ReadLine()))
            shiftReader.Close()
            shiftReader.Dispose()
        Else
            ' Leaving here guarantees that reader is always opened before the parse reads from it.
            Return False
        End If

        lineText = reader.ReadLine()
        IsExpired = False

        If Len(lineText) > 0 Then

            Dim serialCode As String
            Dim releaseCode As String
            Dim expiryCode As String
            Dim parts As Object

            parts = Split(lineText, ",", -1, CompareMethod.Text)
            ' These constants differ from those in the other verifiers, so each kind of file is
            ' encoded differently.
            serialCode = EncodeRollingSix(CStr(parts(0)), 9, 2596)
            releaseCode = EncodeRollingSix(CStr(parts(1)), 2, 399)
            expiryCode = EncodeRollingSix(CStr(parts(2)), CInt(DecodeShift), 5)

            lineText = reader.ReadLine()
            parts = Split(lineText, ",", -1, CompareMethod.Text)

            Dim serialSeed As String
            Dim releaseSeed As String
            Dim expirySeed As String

            serialSeed = CStr(parts(0))
            releaseSeed = CStr(parts(1))
            expirySeed = CStr(parts(2))

            Dim serialCheck As String
            Dim releaseCheck As String
            Dim expiryCheck As String

            serialCheck = DeriveSixPairCode(serialSeed, serialCode)
            releaseCheck = DeriveSixPairCode(releaseSeed, releaseCode)
            expiryCheck = DeriveSixPairCode(expirySeed, expiryCode)

            lineText = reader.ReadLine()
            parts = Split(lineText, ",", -1, CompareMethod.Text)

            ' Both sides are trimmed and upper-cased, so " ab12 " on line three matches a derived
            ' "AB12".
            If UCase(Trim(serialCheck)) = UCase(Trim(CStr(parts(0)))) And _
                UCase(Trim(releaseCheck)) = UCase(Trim(CStr(parts(1)))) And _
                UCase(Trim(expiryCheck)) = UCase(Trim(CStr(parts(2)))) Then
                VerifyTrialFile = True
            Else
                VerifyTrialFile = False
            End If
        End If
        reader.Close()
        fso = Nothing
        Exit Function
e:
    End Function

    ''' <summary>
    ''' Repeats the VerifyTrialFile steps for Diagdat.DaT, including the fourth-line DecodeShift
    ''' read, with a different set of encoding constants.
    ''' </summary>
    Private Function VerifyActivationFile(ByVal folderPath As String) As Boolean
        On Error GoTo e

        Dim fso As Scripting.FileSystemObject
        Dim reader As System.IO.StreamReader
        Dim shiftReader As System.IO.StreamReader

        fso = New Scripting.FileSystemObject

        Dim filePath As String
        Dim lineText As String

        filePath = folderPath & "\Diagdat.DaT"

        If fso.FileExists(filePath) = False Then
            ' The fallback name differs from the first only in letter case. Windows file names
            ' ignore case, so both refer to the same file name.
            filePath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder).Path, 2) & "\DiagDat.DaT"
        End If

        If fso.FileExists(filePath) = True Then
            reader = New System.IO.StreamReader(filePath)

            shiftReader = New System.IO.StreamReader(filePath)
            shiftReader.ReadLine()
            shiftReader.ReadLine()
            shiftReader.ReadLine()
            ' Overwrites the shared DecodeShift, so whichever verifier ran most recently decides
            ' the shift that VerifyLicenseFile3 uses.
            DecodeShift = CStr(Val(shiftReader.ReadLine()))
            shiftReader.Close()
            shiftReader.Dispose()
        Else
            Return False
        End If

        lineText = reader.ReadLine()
        IsExpired = False

        If Len(lineText) > 0 Then

            Dim serialCode As String
            Dim releaseCode As String
            Dim expiryCode As String
            Dim parts As Object

            parts = Split(lineText, ",", -1, CompareMethod.Text)
            ' The serial and release constants here are distinct from those in VerifyUpgradeFile.
            ' Along with the file name, they are the only difference between the two checks.
            serialCode = EncodeRollingSix(CStr(parts(0)), 4, 6589)
            releaseCode = EncodeRollingSix(CStr(parts(1)), 6, 555)
            expiryCode = EncodeRollingSix(CStr(parts(2)), CInt(DecodeShift), 5)

            lineText = reader.ReadLine()
            parts = Split(lineText, ",", -1, CompareMethod.Text)

            Dim serialSeed As String
            Dim releaseSeed As String
            Dim expirySeed As String

            serialSeed = CStr(parts(0))
            releaseSeed = CStr(parts(1))
            expirySeed = CStr(parts(2))

            Dim serialCheck As String
            Dim releaseCheck As String
            Dim expiryCheck As String

            serialCheck = DeriveSixPairCode(serialSeed, serialCode)
            releaseCheck = DeriveSixPairCode(releaseSeed, releaseCode)
            expiryCheck = DeriveSixPairCode(expirySeed, expiryCode)

            lineText = reader.ReadLine()
            parts = Split(lineText, ",", -1, CompareMethod.Text)

            ' Returns True only if all three derived codes equal the stored ones, compared after
            ' trimming and upper-casing.
            If UCase(Trim(serialCheck)) = UCase(Trim(CStr(parts(0)))) And _
                UCase(Trim(releaseCheck)) = UCase(Trim(CStr(parts(1)))) And _
                UCase(Trim(expiryCheck)) = UCase(Trim(CStr(parts(2)))) Then
                VerifyActivationFile = True
            Else
                VerifyActivationFile = False
            End If

        End If

        reader.Close()
        fso = Nothing
        Exit Function
e:
    End Function

    ''' <summary>
    ''' Applies the same read-shift-then-verify sequence to Telsdat.DaT. As in the other two, the
    ''' shift must be read before line one is parsed, because the expiry encoding needs it.
    ''' </summary>
    Private Function VerifyUpgradeFile(ByVal folderPath As String) As Boolean
        On Error GoTo e

        Dim fso As Scripting.FileSystemObject
        Dim reader As System.IO.StreamReader
        Dim shiftReader As System.IO.StreamReader

        fso = New Scripting.FileSystemObject

        Dim filePath As String
        Dim lineText As String

        filePath = folderPath & "\Telsdat.DaT"

        If fso.FileExists(filePath) = False Then
            filePath = Left(fso.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder).Path, 2) & "\TelsDat.DaT"
        End If

        If fso.FileExists(filePath) = True Then
            reader = New System.IO.StreamReader(filePath)

            shiftReader = New System.IO.StreamReader(filePath)
            shiftReader.ReadLine()
            shiftReader.ReadLine()
            shiftReader.ReadLine()
            ' A fourth line of "7" makes the expiry field below encode with a shift of 7. A
            ' missing fourth line yields "0".
            DecodeShift = CStr(Val(shiftReader.ReadLine()))
            shiftReader.Close()
            shiftReader.Dispose()
        Else
            Return False
        End If

        lineText = reader.ReadLine()
        IsExpired = False

        If Len(lineText) > 0 Then

            Dim serialCode As String
            Dim releaseCode As String
            Dim expiryCode As String
            Dim parts As Object

            parts = Split(lineText, ",", -1, CompareMethod.Text)
            ' Only these constants and the file name distinguish this check from
            ' VerifyActivationFile.
            serialCode = EncodeRollingSix(CStr(parts(0)), 4, 6576)
            releaseCode = EncodeRollingSix(CStr(parts(1)), 6, 589)
            expiryCode = EncodeRollingSix(CStr(parts(2)), CInt(DecodeShift), 5)

            lineText = reader.ReadLine()
            parts = Split(lineText, ",", -1, CompareMethod.Text)

            Dim serialSeed As String
            Dim releaseSeed As String
            Dim expirySeed As String

            serialSeed = CStr(parts(0))
            releaseSeed = CStr(parts(1))
            expirySeed = CStr(parts(2))

            Dim serialCheck As String
            Dim releaseCheck As String
            Dim expiryCheck As String

            serialCheck = DeriveSixPairCode(serialSeed, serialCode)
            releaseCheck = DeriveSixPairCode(releaseSeed, releaseCode)
            expiryCheck = DeriveSixPairCode(expirySeed, expiryCode)

            lineText = reader.ReadLine()
            parts = Split(lineText, ",", -1, CompareMethod.Text)

            ' A field count below three on line three makes the index throw, and the result stays
            ' False.
            If UCase(Trim(serialCheck)) = UCase(Trim(CStr(parts(0)))) And _
                UCase(Trim(releaseCheck)) = UCase(Trim(CStr(parts(1)))) And _
                UCase(Trim(expiryCheck)) = UCase(Trim(CStr(parts(2)))) Then
                VerifyUpgradeFile = True
            Else
                VerifyUpgradeFile = False
            End If

        End If

        ' Closing the main reader and dropping the COM object happen only on the non-error path.
        reader.Close()
        fso = Nothing
        Exit Function
e:
    End Function

End Module
End Namespace
