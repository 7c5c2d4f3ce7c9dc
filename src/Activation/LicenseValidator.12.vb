' Checks license files by reading three comma-separated lines from a text file, transforming the
' first line's three fields with EncodeRollingSix, combining each with the matching field of the
' second line, and comparing the results with the third line. ValidateStandardLicense,
' ValidateProLicense and ValidateTrialLicense read a fixed file name directly under the folder
' they are given. ValidateStoredLicense and ValidateBackupLicense first resolve a "Res" folder,
' creating it if needed, and use BuildSixPartKey instead of DeriveSixPairCode. Every function
' reports failure as False, including through its error handler, and all of them write the
' module-level IsExpired flag.
Imports ExcelTestVB
Imports Scripting
Imports System.IO

Namespace Global.Activation

    Partial Module LicenseValidator

#Region "Compare HashValue "

        ''' <summary>
        ''' Returns True only when all three computed codes match the third line of L10.TXT in the
        ''' given folder, ignoring case and surrounding spaces.
        ''' </summary>
        Private Function ValidateStandardLicense(ByVal strDestPath As String) As Boolean

            ' Any runtime error, such as a missing field on a line, jumps to ErrHand and becomes a
            ' False result instead of reaching the caller.
            On Error GoTo ErrHand

            Dim objFSO As FileSystemObject
            objFSO = New FileSystemObject


            Dim gFST As StreamReader

            Dim gurl_Table, gBrasatiaRes1, gMD51, gBrasatiaRes2, gMD52 As String

            Dim gSourceFileName As String
            Dim fullPath As String
            ' The folder is expected without a trailing backslash, because one is added here
            ' before the file name.
            fullPath = strDestPath & "\L10.TXT"
            If objFSO.FileExists(fullPath) Then
                gFST = New StreamReader(fullPath)
            Else
                Return False
            End If
            Dim line As String
            line = gFST.ReadLine
            ' IsExpired is cleared before the content is checked, so it reads False after this
            ' call whenever the file exists, whatever the outcome.
            IsExpired = False
            ' An empty first line, or an empty file where ReadLine gives Nothing, has length zero
            ' and fails validation.
            If Len(line) > 0 Then

                Dim parts As Object
                ' The split keeps every field, and each of the three lines must have at least
                ' three fields, otherwise indexing raises an error that ErrHand turns into False.
                parts = Split(line, ",", -1, CompareMethod.Text)
                ' Each field of the first line is transformed with its own pair of numeric
                ' arguments; the result becomes the second input when combining with the matching
                ' field of the second line.
                gurl_Table = EncodeRollingSix(parts(0), 9, 2509)
                gBrasatiaRes1 = EncodeRollingSix(parts(1), 3, 201)
                gMD51 = EncodeRollingSix(parts(2), 4, 7)

                line = gFST.ReadLine
                parts = Split(line, ",", -1, CompareMethod.Text)
                gSourceFileName = parts(0)
                gBrasatiaRes2 = parts(1)
                gMD52 = parts(2)
                Dim gCTableName_Cal, gBrasatiaRes2_Cal, gMD52_Cal As String
                ' Field i of line two is combined with transformed field i of line one, giving the
                ' expected value for field i of line three.
                gCTableName_Cal = DeriveSixPairCode(gSourceFileName, gurl_Table)
                gBrasatiaRes2_Cal = DeriveSixPairCode(gBrasatiaRes2, gBrasatiaRes1)
                gMD52_Cal = DeriveSixPairCode(gMD52, gMD51)

                line = gFST.ReadLine
                parts = Split(line, ",", -1, CompareMethod.Text)
                ' The comparison uses Trim and UCase, so a stored " ab12 " matches a computed
                ' "AB12". The non-short-circuit And evaluates all three tests, and all must hold.
                If UCase(Trim(gCTableName_Cal)) = UCase(Trim(parts(0))) And UCase(Trim(gBrasatiaRes2_Cal)) = UCase(Trim(parts(1))) And UCase(Trim(gMD52_Cal)) = UCase(Trim(parts(2))) Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If

            Exit Function
' The handler also catches failures raised before the file was opened.
ErrHand:
            Return False
        End Function
        ''' <summary>
        ''' Follows the same steps as ValidateStandardLicense, but reads L12.TXT and passes
        ''' different numeric arguments to EncodeRollingSix.
        ''' </summary>
        Private Function ValidateProLicense(ByVal strDestPath As String) As Boolean

            On Error GoTo ErrHand

            Dim objFSO As FileSystemObject
            objFSO = New FileSystemObject


            Dim gFST As StreamReader

            Dim gurl_Table, gBrasatiaRes1, gMD51, gBrasatiaRes2, gMD52 As String

            Dim gSourceFileName As String
            Dim fullPath As String
            fullPath = strDestPath & "\L12.TXT"
            If objFSO.FileExists(fullPath) Then
                gFST = New StreamReader(fullPath)
            Else
                Return False
            End If

            Dim line As String
            line = gFST.ReadLine
            IsExpired = False
            If Len(line) > 0 Then

                Dim parts As Object
                parts = Split(line, ",", -1, CompareMethod.Text)
                ' Only these three argument pairs differ from the standard check, so line-one
                ' fields must be transformed with exactly these values for line three to match.
                gurl_Table = EncodeRollingSix(parts(0), 9, 2508)
                gBrasatiaRes1 = EncodeRollingSix(parts(1), 3, 200)
                gMD51 = EncodeRollingSix(parts(2), 4, 6)

                line = gFST.ReadLine
                parts = Split(line, ",", -1, CompareMethod.Text)
                gSourceFileName = parts(0)
                gBrasatiaRes2 = parts(1)
                gMD52 = parts(2)
                Dim gCTableName_Cal, gBrasatiaRes2_Cal, gMD52_Cal As String
                gCTableName_Cal = DeriveSixPairCode(gSourceFileName, gurl_Table)
                gBrasatiaRes2_Cal = DeriveSixPairCode(gBrasatiaRes2, gBrasatiaRes1)
                gMD52_Cal = DeriveSixPairCode(gMD52, gMD51)

                line = gFST.ReadLine
                parts = Split(line, ",", -1, CompareMethod.Text)
                If UCase(Trim(gCTableName_Cal)) = UCase(Trim(parts(0))) And UCase(Trim(gBrasatiaRes2_Cal)) = UCase(Trim(parts(1))) And UCase(Trim(gMD52_Cal)) = UCase(Trim(parts(2))) Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If

            Exit Function
ErrHand:
            Return False
        End Function
        ''' <summary>
        ''' Follows the same steps again for L14.TXT in the given folder, with its own
        ''' EncodeRollingSix arguments.
        ''' </summary>
        Private Function ValidateTrialLicense(ByVal strDestPath As String) As Boolean

            On Error GoTo ErrHand

            Dim objFSO As FileSystemObject
            objFSO = New FileSystemObject


            Dim gFST As StreamReader

            Dim gurl_Table, gBrasatiaRes1, gMD51, gBrasatiaRes2, gMD52 As String

            Dim gSourceFileName As String
            Dim fullPath As String
            fullPath = strDestPath & "\L14.TXT"
            If objFSO.FileExists(fullPath) Then
                gFST = New StreamReader(fullPath)
            Else
                Return False
            End If
            Dim line As String

            line = gFST.ReadLine
            IsExpired = False
            If Len(line) > 0 Then

                Dim parts As Object
                parts = Split(line, ",", -1, CompareMethod.Text)
                ' The arguments here differ from both the standard and pro checks.
                gurl_Table = EncodeRollingSix(parts(0), 7, 2506)
                gBrasatiaRes1 = EncodeRollingSix(parts(1), 1, 198)
                gMD51 = EncodeRollingSix(parts(2), 2, 4)

                line = gFST.ReadLine
                parts = Split(line, ",", -1, CompareMethod.Text)
                gSourceFileName = parts(0)
                gBrasatiaRes2 = parts(1)
                gMD52 = parts(2)
                Dim gCTableName_Cal, gBrasatiaRes2_Cal, gMD52_Cal As String
                gCTableName_Cal = DeriveSixPairCode(gSourceFileName, gurl_Table)
                gBrasatiaRes2_Cal = DeriveSixPairCode(gBrasatiaRes2, gBrasatiaRes1)
                gMD52_Cal = DeriveSixPairCode(gMD52, gMD51)

                line = gFST.ReadLine
                parts = Split(line, ",", -1, CompareMethod.Text)
                If UCase(Trim(gCTableName_Cal)) = UCase(Trim(parts(0))) And UCase(Trim(gBrasatiaRes2_Cal)) = UCase(Trim(parts(1))) And UCase(Trim(gMD52_Cal)) = UCase(Trim(parts(2))) Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If

            Exit Function
ErrHand:
            Return False
        End Function
        ''' <summary>
        ''' Unlike the three checks above, it locates its folder itself, creates that folder if
        ''' absent, reads L13.TXT there and sets both IsExpired and IsBusy from the outcome.
        ''' </summary>
        Private Function ValidateStoredLicense(ByVal strDestPath As String) As Boolean

            On Error GoTo ErrHand

            Dim objFSO As FileSystemObject
            objFSO = New FileSystemObject

            Dim gFST As StreamReader

            Dim gurl_Table, gBrasatiaRes1, gMD51, gBrasatiaRes2, gMD52 As String

            Dim gSourceFileName As String

            Dim WindDir As String

            ' With "\MARKET" removed from the path, "D:\App\MARKET" is tested for "D:\App\L.TXT".
            ' The unmodified path is still what gets passed to ReadXmlTagFromFile.
            If objFSO.FileExists(Replace(strDestPath, "\MARKET", "") & "\L.TXT") = True Then
                ' The folder named by ReadXmlTagFromFile, with "\Res" appended, becomes the search
                ' location.
                strDestPath = ReadXmlTagFromFile(strDestPath) & "\Res"
            Else

                'Get Directory of OS 
                WindDir = Left(objFSO.GetSpecialFolder(SpecialFolderConst.WindowsFolder), 2)
                ' Left(..., 2) keeps only the drive of the Windows folder, so "C:\Windows" gives
                ' "C:\Res".
                strDestPath = WindDir & "\Res"

            End If

            ' Creating the folder here means it exists after the call even when the license file
            ' does not, which then returns False.
            If objFSO.FolderExists(strDestPath) = False Then
                objFSO.CreateFolder(strDestPath)
            End If

            strDestPath = strDestPath & "\L13.TXT"
            If objFSO.FileExists(strDestPath) Then
                gFST = New StreamReader(strDestPath)
            Else
                Return False
            End If

            Dim line As String
            line = gFST.ReadLine
            ' IsExpired is set to True before parsing, so on an empty first line or an error it
            ' stays True, while the match result below overwrites it.
            IsExpired = True
            If Len(line) > 0 Then

                Dim parts As Object
                parts = Split(line, ",", -1, CompareMethod.Text)
                ' These numeric arguments differ from every other check in this module.
                gurl_Table = EncodeRollingSix(parts(0), 3, 6834)
                gBrasatiaRes1 = EncodeRollingSix(parts(1), 6, 754)
                gMD51 = EncodeRollingSix(parts(2), 9, 21)

                line = gFST.ReadLine
                parts = Split(line, ",", -1, CompareMethod.Text)
                gSourceFileName = parts(0)
                gBrasatiaRes2 = parts(1)
                gMD52 = parts(2)
                Dim gCTableName_Cal, gBrasatiaRes2_Cal, gMD52_Cal As String
                ' BuildSixPartKey, not DeriveSixPairCode, produces the expected codes for this
                ' file.
                gCTableName_Cal = BuildSixPartKey(gSourceFileName, gurl_Table)
                gBrasatiaRes2_Cal = BuildSixPartKey(gBrasatiaRes2, gBrasatiaRes1)
                gMD52_Cal = BuildSixPartKey(gMD52, gMD51)

                line = gFST.ReadLine
                parts = Split(line, ",", -1, CompareMethod.Text)
                ' A match sets IsExpired and IsBusy to True and a mismatch sets both to False, so
                ' both flags follow the result only when all three lines are read.
                If UCase(Trim(gCTableName_Cal)) = UCase(Trim(parts(0))) And UCase(Trim(gBrasatiaRes2_Cal)) = UCase(Trim(parts(1))) And UCase(Trim(gMD52_Cal)) = UCase(Trim(parts(2))) Then
                    ValidateStoredLicense = True
                    IsExpired = True
                    IsBusy = True
                    Return ValidateStoredLicense
                Else
                    ValidateStoredLicense = False
                    IsExpired = False
                    IsBusy = False
                    Return ValidateStoredLicense
                End If



            Else
                Return False
            End If
            Exit Function
ErrHand:
            Return False
        End Function
        ''' <summary>
        ''' Mirrors ValidateStoredLicense, but reads L14.TXT under the resolved Res folder, not
        ''' under the folder given as the argument, and uses its own EncodeRollingSix arguments.
        ''' </summary>
        Private Function ValidateBackupLicense(ByVal strDestPath As String) As Boolean

            On Error GoTo ErrHand

            Dim objFSO As FileSystemObject
            objFSO = New FileSystemObject

            Dim gFST As StreamReader

            Dim gurl_Table, gBrasatiaRes1, gMD51, gBrasatiaRes2, gMD52 As String

            Dim gSourceFileName As String

            Dim WindDir As String

            ' The same folder resolution is used as in ValidateStoredLicense: an L.TXT beside the
            ' path without "\MARKET" selects the folder from ReadXmlTagFromFile, otherwise the
            ' Windows drive is used.
            If objFSO.FileExists(Replace(strDestPath, "\MARKET", "") & "\L.TXT") = True Then
                strDestPath = ReadXmlTagFromFile(strDestPath) & "\Res"
            Else

                'Get Directory of OS 
                WindDir = Left(objFSO.GetSpecialFolder(SpecialFolderConst.WindowsFolder), 2)
                strDestPath = WindDir & "\Res"

            End If

            If objFSO.FolderExists(strDestPath) = False Then
                objFSO.CreateFolder(strDestPath)
            End If

            ' The file name matches the trial check's, but the folder comes from the resolution
            ' above, so the two checks read different files unless both folders resolve to the
            ' same place.
            strDestPath = strDestPath & "\L14.TXT"
            If objFSO.FileExists(strDestPath) Then
                gFST = New StreamReader(strDestPath)
            Else
                Return False
            End If

            Dim line As String
            line = gFST.ReadLine
            IsExpired = True
            If Len(line) > 0 Then

                Dim parts As Object
                parts = Split(line, ",", -1, CompareMethod.Text)
                ' This stored-style check uses its own argument pairs, distinct from those of
                ' ValidateStoredLicense.
                gurl_Table = EncodeRollingSix(parts(0), 4, 6994)
                gBrasatiaRes1 = EncodeRollingSix(parts(1), 5, 794)
                gMD51 = EncodeRollingSix(parts(2), 7, 29)

                line = gFST.ReadLine
                parts = Split(line, ",", -1, CompareMethod.Text)
                gSourceFileName = parts(0)
                gBrasatiaRes2 = parts(1)
                gMD52 = parts(2)
                Dim gCTableName_Cal, gBrasatiaRes2_Cal, gMD52_Cal As String
                gCTableName_Cal = BuildSixPartKey(gSourceFileName, gurl_Table)
                gBrasatiaRes2_Cal = BuildSixPartKey(gBrasatiaRes2, gBrasatiaRes1)
                gMD52_Cal = BuildSixPartKey(gMD52, gMD51)

                line = gFST.ReadLine
                parts = Split(line, ",", -1, CompareMethod.Text)
                ' Like the stored check, both IsExpired and IsBusy are set to the comparison
                ' result before returning it.
                If UCase(Trim(gCTableName_Cal)) = UCase(Trim(parts(0))) And UCase(Trim(gBrasatiaRes2_Cal)) = UCase(Trim(parts(1))) And UCase(Trim(gMD52_Cal)) = UCase(Trim(parts(2))) Then
                    ValidateBackupLicense = True
                    IsExpired = True
                    IsBusy = True
                    Return ValidateBackupLicense
                Else
                    ValidateBackupLicense = False
                    IsExpired = False
                    IsBusy = False
                    Return ValidateBackupLicense
                End If



            Else
                Return False
            End If
            Exit Function
' Errors here leave IsBusy unchanged and IsExpired as last assigned, which is True when the
' failure came after it was set.
ErrHand:
            Return False
        End Function

#End Region

    End Module

End Namespace
