Imports System.IO

Partial Module mdlregistrationcheck
    ''' <summary>
    ''' Checks a three-line settings file under TDSPath. The first line's three dash-separated parts
    ''' are scrambled by getScramblekeyNew6, each with its own constants. generatingKey6 combines
    ''' the second line's three parts with those scrambled keys. The function returns True only if
    ''' every result matches the matching part of line three, ignoring case and surrounding spaces.
    ''' A missing file, an empty first line, or any runtime error returns False. A line with fewer
    ''' than three parts raises an index error, so it also lands on Err, where the Boolean result
    ''' still holds its default False.
    ''' </summary>
    Private Function RegistrySettings2010(ByVal TDSPath As String) As Boolean
        On Error GoTo Err
        Dim regSettingsKey As String
        Dim ObjFSO As New Scripting.FileSystemObject
        Dim TxtStream As StreamReader

        Dim ScrumbleKey1, ScrumbleKey2, ScrumbleKey3 As String
        Dim RegistryKey1, RegistryKey2, RegistryKey3 As String
        Dim CashKey1, CashKey2, CashKey3 As String

        Dim BirMaxX, BirHostNameX, BirRegCodeX, GSTMaxX, GSTHostNameX, GSTRegCodeX As String

        Dim RegKey As String
        Dim RegValue As String

        Dim regTEBSSettingsKey As String = TDSPath & "\regGQSettingsTEBS.ini"
        If ObjFSO.FileExists(regTEBSSettingsKey) Then
            TxtStream = New StreamReader(regTEBSSettingsKey)
        Else
            Return False
        End If
        RegKey = TxtStream.ReadLine
        ' The module-level IsCombo flag is cleared before the first line is checked, so it is
        ' False after any call that gets past the file check.
        IsCombo = False
        If Len(RegKey) > 0 Then
            Dim varseps
            varseps = Split(RegKey, "-", -1, CompareMethod.Text)
            ' The constant pairs (7, 2506), (1, 198) and (2, 4) are paired by position with the
            ' three parts. Changing any of them, or their order, changes every expected key on
            ' line three.
            ScrumbleKey1 = getScramblekeyNew6(varseps(0), 7, 2506)
            ScrumbleKey2 = getScramblekeyNew6(varseps(1), 1, 198)
            ScrumbleKey3 = getScramblekeyNew6(varseps(2), 2, 4)
            RegKey = TxtStream.ReadLine
            varseps = Split(RegKey, "-", -1, CompareMethod.Text)
            BirMaxX = varseps(0)
            BirHostNameX = varseps(1)
            BirRegCodeX = varseps(2)
            CashKey1 = generatingKey6(BirMaxX, ScrumbleKey1)
            CashKey2 = generatingKey6(BirHostNameX, ScrumbleKey2)
            CashKey3 = generatingKey6(BirRegCodeX, ScrumbleKey3)

            RegKey = TxtStream.ReadLine
            varseps = Split(RegKey, "-", -1, CompareMethod.Text)

            ' And is not short-circuiting, so all three comparisons are evaluated. All three must
            ' match for True.
            If UCase(Trim(CashKey1)) = UCase(Trim(varseps(0))) And UCase(Trim(CashKey2)) = UCase(Trim(varseps(1))) And UCase(Trim(CashKey3)) = UCase(Trim(varseps(2))) Then
                RegistrySettings2010 = True
            Else
                RegistrySettings2010 = False
            End If
            GoTo last
        End If


        RegistrySettings2010 = False
Err:
last:
    End Function

    ''' <summary>
    ''' Scrambles a key string. A non-digit appends (200 Mod its code) + keyno, for example "A" with
    ''' keyno 4 gives 200 Mod 65 + 4 = 9. A digit updates a running value in strTempNumber, which is
    ''' reduced to one digit by repeated digit sums and then appended. After each digit, str2 is cut
    ''' to its last 6 characters for a six-character input, otherwise to its last 5.
    ''' </summary>
    Function getScramblekeyNew_2018(ByVal strKeyvalue As String, ByVal ModValue As Integer, ByVal keyno As Integer) As String
        On Error GoTo Err
        Dim k As Integer
        Dim str2 As String
        Dim strTempNumber As String
        For k = 1 To Len(strKeyvalue)
            If Not IsNumeric(Mid(strKeyvalue, k, 1)) Then
                str2 = str2 & 200 Mod Asc(Mid(strKeyvalue, k, 1)) + keyno
            Else
                ' A digit divisible by ModValue, such as 9 with ModValue 3, appends ModValue,
                ' keyno and position k. With keyno 4 at k = 1 that is "341", which the loop below
                ' sums to 8.
                If Val(Mid(strKeyvalue, k, 1)) Mod ModValue = 0 Then
                    strTempNumber = strTempNumber & ModValue & keyno & k
                Else
                    strTempNumber = strTempNumber & Val(Mid(strKeyvalue, k, 1)) Mod ModValue + keyno
                End If
                Dim resValue As String
                ' strTempNumber is never cleared between digits, so the next digit is appended to
                ' the previous single-digit result. For example, "8" followed by "6" becomes "86",
                ' then 14, then "5": a running digital root.
                Do While (Len(strTempNumber) > 1)
                    resValue = ""
                    For i = 1 To Len(strTempNumber)
                        resValue = Val(resValue) + Val(Mid(strTempNumber, i, 1))
                    Next
                    strTempNumber = resValue

                Loop
                str2 = str2 + strTempNumber
                If (Len(strKeyvalue) = 6) Then
                    str2 = IIf(Len(str2) > 5, Right(str2, 6), str2)
                Else
                    str2 = IIf(Len(str2) > 5, Right(str2, 5), str2)
                End If
            End If
        Next
        getScramblekeyNew_2018 = str2

        Exit Function
Err:
    End Function
    ''' <summary>
    ''' Same scheme as getScramblekeyNew_2018, but the digit sum is taken once rather than repeated
    ''' until one digit remains. It is added onto TMPNUM, which keeps its value from earlier digits,
    ''' so each digit's contribution grows with the earlier ones.
    ''' </summary>
    Function getScramblekeyNew_201888(ByVal strKeyvalue As String, ByVal ModValue As Integer, ByVal keyno As Integer) As String
        On Error GoTo Err
        Dim str2, strTempNumber, TMPNUM As String
        Dim k As Integer
        For k = 1 To Len(strKeyvalue)
            If Not IsNumeric(Mid(strKeyvalue, k, 1)) Then
                str2 = str2 & 200 Mod Asc(Mid(strKeyvalue, k, 1)) + keyno
            Else
                If Val(Mid(strKeyvalue, k, 1)) Mod ModValue = 0 Then
                    strTempNumber = strTempNumber & ModValue & keyno & k
                Else
                    strTempNumber = strTempNumber & Val(Mid(strKeyvalue, k, 1)) Mod ModValue + keyno
                End If
                For i = 1 To Len(strTempNumber)
                    TMPNUM = Val(TMPNUM) + Val(Mid(strTempNumber, i, 1))
                Next
                strTempNumber = TMPNUM
                str2 = str2 + strTempNumber

                If (Len(strKeyvalue) = 6) Then
                    str2 = IIf(Len(str2) > 5, Right(str2, 6), str2)
                Else
                    str2 = IIf(Len(str2) > 5, Right(str2, 5), str2)
                End If
            End If
        Next k
        getScramblekeyNew_201888 = str2
        Exit Function
Err:

    End Function

    ''' <summary>
    ''' Builds a seven-piece key by pairing str1 characters 1 to 7 with STR2 characters 7 down to 1.
    ''' Each pair and its 1-based position go to getFirstGeneratedKey_GST2018, and the pieces are
    ''' joined in order.
    ''' </summary>
    Function generatingKeyGST2018(ByVal str1 As String, ByVal STR2 As String) As String
        Dim j As Integer
        Dim l As Integer
        Dim m As Integer
        Dim FirstKey, SecondKey, ThirdKey, FourthKey, FifthKey, SixthKey, sevKey As String
        Dim revStr As String

        Try
            For j = 0 To Len(STR2) - 1
                revStr = revStr & getNumberToAlpha(Mid(STR2, j + 1, 1))
            Next

            FirstKey = getFirstGeneratedKey_GST2018(Mid(str1, 1, 1), Mid(STR2, 7, 1), 1)
            SecondKey = getFirstGeneratedKey_GST2018(Mid(str1, 2, 1), Mid(STR2, 6, 1), 2)
            ThirdKey = getFirstGeneratedKey_GST2018(Mid(str1, 3, 1), Mid(STR2, 5, 1), 3)
            FourthKey = getFirstGeneratedKey_GST2018(Mid(str1, 4, 1), Mid(STR2, 4, 1), 4)
            FifthKey = getFirstGeneratedKey_GST2018(Mid(str1, 5, 1), Mid(STR2, 3, 1), 5)
            SixthKey = getFirstGeneratedKey_GST2018(Mid(str1, 6, 1), Mid(STR2, 2, 1), 6)
            sevKey = getFirstGeneratedKey_GST2018(Mid(str1, 7, 1), Mid(STR2, 1, 1), 7)
            generatingKeyGST2018 = FirstKey & SecondKey & ThirdKey & FourthKey & FifthKey & SixthKey & sevKey
        Catch ex As Exception
            MsgBox(Err.Description)
        End Try
    End Function

    ''' <summary>
    ''' Reduces a key to digits. Non-digits append (200 Mod code) + keyno to strTempNumber. After
    ''' each digit, the whole accumulated strTempNumber, including values appended for earlier
    ''' non-digits, is collapsed to one digit by repeated digit sums. The result depends on input
    ''' order as well as content.
    ''' </summary>
    Function getScramblekeyGST_2018(ByVal strKeyvalue As String, ByVal ModValue As Integer, ByVal keyno As Integer) As String

        Dim i As Integer = 0
        Dim strTempNumber As String = ""
        Dim tempstr As String = ""
        tempstr = strKeyvalue
        Dim skey As String = ""
        For i = 1 To Len(strKeyvalue)
            If Not IsNumeric(Mid(strKeyvalue, i, 1)) Then
                strTempNumber = strTempNumber & 200 Mod Asc(Mid(strKeyvalue, i, 1)) + keyno
            Else
                If Val(Mid(strKeyvalue, i, 1)) Mod ModValue = 0 Then
                    strTempNumber = strTempNumber & ModValue & keyno & i
                Else
                    strTempNumber = strTempNumber & Val(Mid(strKeyvalue, i, 1)) Mod ModValue + keyno
                End If
                Dim resValue As String
                While (strTempNumber.Length > 1)
                    resValue = String.Empty
                    For Each digit As Char In strTempNumber
                        resValue = Val(resValue) + Val(digit)
                    Next
                    strTempNumber = resValue
                End While

                ' For a trimmed seven-character input, each digit's result is prepended, so digit
                ' results d1, d2, d3 give "d3d2d1". For any other length, skey holds only the
                ' latest one-digit result.
                If (tempstr.Trim.Length = 7) Then
                    skey = strTempNumber & skey
                Else
                    If (Len(strTempNumber) > 5) Then
                        skey = Right(strTempNumber, 6)
                    Else
                        skey = strTempNumber
                    End If
                End If


            End If
        Next i
        ' An input with no digits never sets skey, so the concatenated non-digit values are
        ' returned instead.
        If (skey.Length = 0) Then
            skey = strTempNumber
        End If
        Return skey
    End Function
    ''' <summary>
    ''' Performs the same steps as getScramblekeyGST_2018, so both return the same string for the
    ''' same arguments.
    ''' </summary>
    Function getScramblekey_2018(ByVal strKeyvalue As String, ByVal ModValue As Integer, ByVal keyno As Integer) As String


        Dim i As Integer = 0
        Dim strTempNumber As String = ""
        Dim tempstr As String = ""
        tempstr = strKeyvalue
        Dim skey As String = ""
        For i = 1 To Len(strKeyvalue)
            If Not IsNumeric(Mid(strKeyvalue, i, 1)) Then
                strTempNumber = strTempNumber & 200 Mod Asc(Mid(strKeyvalue, i, 1)) + keyno
            Else
                If Val(Mid(strKeyvalue, i, 1)) Mod ModValue = 0 Then
                    strTempNumber = strTempNumber & ModValue & keyno & i
                Else
                    strTempNumber = strTempNumber & Val(Mid(strKeyvalue, i, 1)) Mod ModValue + keyno
                End If
                Dim resValue As String
                While (strTempNumber.Length > 1)
                    resValue = String.Empty
                    For Each digit As Char In strTempNumber
                        resValue = Val(resValue) + Val(digit)
                    Next
                    strTempNumber = resValue
                End While

                If (tempstr.Trim.Length = 7) Then
                    skey = strTempNumber & skey
                Else
                    If (Len(strTempNumber) > 5) Then
                        skey = Right(strTempNumber, 6)
                    Else
                        skey = strTempNumber
                    End If
                End If


            End If
        Next i
        If (skey.Length = 0) Then
            skey = strTempNumber
        End If
        Return skey
    End Function
    ''' <summary>
    ''' Simple scrambler. Non-digits append (200 Mod code) + keyno, and digits append (digit Mod
    ''' ModValue) + keyno. The string is cut to its last six characters only after a digit, so a run
    ''' of trailing non-digits can leave it longer.
    ''' </summary>
    Function getScramblekeyNew6(ByVal strKeyvalue As String, ByVal ModValue As Integer, ByVal keyno As Integer) As String
        On Error GoTo Err
        Dim i As Integer
        Dim str2, revstr As String
        For i = 1 To Len(strKeyvalue)
            If Not IsNumeric(Mid(strKeyvalue, i, 1)) Then
                str2 = str2 & 200 Mod Asc(Mid(strKeyvalue, i, 1)) + keyno
            Else
                str2 = str2 & Val(Mid(strKeyvalue, i, 1)) Mod ModValue + keyno
                str2 = IIf(Len(str2) > 6, Right(str2, 6), str2)
            End If
        Next i
        getScramblekeyNew6 = str2

        Exit Function

Err:
    End Function

    ''' <summary>
    ''' Same as getScramblekeyNew but keeps the last five characters after each digit. For example,
    ''' "A5" with ModValue 3 and keyno 2 gives "7" from 200 Mod 65 + 2, then 5 Mod 3 + 2 = 4, so the
    ''' result is "74".
    ''' </summary>
    Function getScramblekeyNew(ByVal strKeyvalue As String, ByVal ModValue As Integer, ByVal keyno As Integer) As String
        On Error GoTo Err
        Dim i As Integer
        Dim str2 As String
        For i = 1 To Len(strKeyvalue)
            If Not IsNumeric(Mid(strKeyvalue, i, 1)) Then
                str2 = str2 & 200 Mod Asc(Mid(strKeyvalue, i, 1)) + keyno
            Else
                str2 = str2 & Val(Mid(strKeyvalue, i, 1)) Mod ModValue + keyno
                str2 = IIf(Len(str2) > 5, Right(str2, 5), str2)
            End If
        Next i
        getScramblekeyNew = str2

        Exit Function
Err:

    End Function
    ''' <summary>
    ''' Pairs str1 characters 1 to 6 with STR2 characters 6 down to 1 through getFirstGeneratedKey6
    ''' and joins the six pieces. RegistrySettings2010 calls it with a scrambled key as STR2, so
    ''' that key's length governs which pairs get a second character.
    ''' </summary>
    Function generatingKey6(ByVal str1 As String, ByVal STR2 As String) As String
        Dim j As Integer
        Dim l As Integer
        Dim m As Integer
        Dim revStr As String
        Dim FirstKey As String
        Dim SecondKey As String
        Dim ThirdKey As String
        Dim FourthKey As String
        Dim FifthKey As String
        Dim SixthKey As String

        For j = 0 To Len(STR2) - 1
            revStr = revStr & getNumberToAlpha(Mid(STR2, j + 1, 1))
        Next
        FirstKey = getFirstGeneratedKey6(Mid(str1, 1, 1), Mid(STR2, 6, 1), 1)
        SecondKey = getFirstGeneratedKey6(Mid(str1, 2, 1), Mid(STR2, 5, 1), 2)
        ThirdKey = getFirstGeneratedKey6(Mid(str1, 3, 1), Mid(STR2, 4, 1), 3)
        FourthKey = getFirstGeneratedKey6(Mid(str1, 4, 1), Mid(STR2, 3, 1), 4)
        FifthKey = getFirstGeneratedKey6(Mid(str1, 5, 1), Mid(STR2, 2, 1), 5)
        SixthKey = getFirstGeneratedKey6(Mid(str1, 6, 1), Mid(STR2, 1, 1), 6)
        generatingKey6 = FirstKey & SecondKey & ThirdKey & FourthKey & FifthKey & SixthKey

    End Function

    ''' <summary>
    ''' Derives one piece from a character pair. Two non-digits give Chr(Asc(a) + Asc(b) - 65), so
    ''' "B" and "C" give "D". Two digits are summed and the sum's two digits are added until one
    ''' digit is left, so 7 and 8 give 15, then 6. A digit with a non-digit scrambles the non-digit
    ''' with getScramblekeyNew_2018(…, 13, 4). A non-digit with a digit gives Int(digit × code /
    ''' 90).
    ''' </summary>
    Function getFirstGeneratedKey_2018(ByVal str1 As String, ByVal STR2 As String, Optional ByVal i As Integer = 0) As String
        On Error GoTo Err
        Dim key As String
        If Not IsNumeric(str1) And Not IsNumeric(STR2) Then
            key = Chr(Asc(str1) + Asc(STR2) - 65)
        ElseIf IsNumeric(str1) And IsNumeric(STR2) Then
            key = Val(str1) + Val(STR2)
            ' A sum of two digits is at most 18, and adding its two digits always yields a single
            ' digit, so the loop ends.
            While Trim(Len(key)) > 1
                key = Val(Mid(key, 1, 1)) + Val(Mid(key, 2, 1))
            End While
        ElseIf IsNumeric(str1) And Not IsNumeric(STR2) Then
            key = getScramblekeyNew_2018(STR2, 13, 4)
        ElseIf Not IsNumeric(str1) And IsNumeric(STR2) Then
            key = Int(Val(STR2) * Asc(str1) / 90)
        End If
        ' Positions 1 and 6 turn a numeric piece into a letter, for example 6 becomes Chr(75),
        ' "K". Other positions keep the digits.
        If i = 1 Or i = 6 Then
            If IsNumeric(key) Then
                getFirstGeneratedKey_2018 = Chr(69 + Val(key))
            Else
                getFirstGeneratedKey_2018 = key
            End If
        Else
            getFirstGeneratedKey_2018 = key
        End If

        Exit Function

Err:

    End Function

    ''' <summary>
    ''' Six-piece key from str1 characters 1 to 6 paired with STR2 characters 6 down to 1 via
    ''' getFirstGeneratedKey_2018. An error, such as Asc on an empty character when either string is
    ''' short, jumps to Err and returns Nothing.
    ''' </summary>
    Function generatingKey6Combo_2018(ByVal str1 As String, ByVal STR2 As String) As String
        On Error GoTo Err
        Dim j As Integer
        Dim l As Integer
        Dim m As Integer
        Dim revStr As String
        Dim FirstKey As String
        Dim SecondKey As String
        Dim ThirdKey As String
        Dim FourthKey As String
        Dim FifthKey As String
        Dim SixthKey As String

        For j = 0 To Len(STR2) - 1
            revStr = revStr & getNumberToAlpha(Mid(STR2, j + 1, 1))
        Next
        FirstKey = getFirstGeneratedKey_2018(Mid(str1, 1, 1), Mid(STR2, 6, 1), 1)
        SecondKey = getFirstGeneratedKey_2018(Mid(str1, 2, 1), Mid(STR2, 5, 1), 2)
        ThirdKey = getFirstGeneratedKey_2018(Mid(str1, 3, 1), Mid(STR2, 4, 1), 3)
        FourthKey = getFirstGeneratedKey_2018(Mid(str1, 4, 1), Mid(STR2, 3, 1), 4)
        FifthKey = getFirstGeneratedKey_2018(Mid(str1, 5, 1), Mid(STR2, 2, 1), 5)
        SixthKey = getFirstGeneratedKey_2018(Mid(str1, 6, 1), Mid(STR2, 1, 1), 6)
        generatingKey6Combo_2018 = FirstKey & SecondKey & ThirdKey & FourthKey & FifthKey & SixthKey

        Exit Function
Err:

    End Function

    ''' <summary>
    ''' Six-piece key built from the first five characters of str1 and of STR2, read backwards, via
    ''' getFirstGeneratedKey. Any runtime error shows its message and returns Nothing.
    ''' </summary>
    Function generatingKey6Combo(ByVal str1 As String, ByVal STR2 As String) As String
        On Error GoTo Err
        Dim j As Integer
        Dim l As Integer
        Dim m As Integer
        Dim revStr As String
        Dim FirstKey As String
        Dim SecondKey As String
        Dim ThirdKey As String
        Dim FourthKey As String
        Dim FifthKey As String
        Dim SixthKey As String

        For j = 0 To Len(STR2) - 1
            revStr = revStr & getNumberToAlpha(Mid(STR2, j + 1, 1))
        Next
        FirstKey = getFirstGeneratedKey(Mid(str1, 1, 1), Mid(STR2, 5, 1), 1)
        SecondKey = getFirstGeneratedKey(Mid(str1, 2, 1), Mid(STR2, 4, 1), 2)
        ThirdKey = getFirstGeneratedKey(Mid(str1, 3, 1), Mid(STR2, 3, 1), 3)
        FourthKey = getFirstGeneratedKey(Mid(str1, 4, 1), Mid(STR2, 2, 1), 4)
        FifthKey = getFirstGeneratedKey(Mid(str1, 4, 1), Mid(STR2, 2, 1), 4)
        SixthKey = getFirstGeneratedKey(Mid(str1, 5, 1), Mid(STR2, 1, 1), 5)
        generatingKey6Combo = FirstKey & SecondKey & ThirdKey & FourthKey & FifthKey & SixthKey

        Exit Function

Err:
        MsgBox(Err.Description)
    End Function
    ''' <summary>
    ''' Five-piece key pairing str1 characters 1 to 5 with STR2 characters 5 down to 1 via
    ''' getFirstGeneratedKey. Errors return Nothing without a message.
    ''' </summary>
    Function generatingKey(ByVal str1 As String, ByVal STR2 As String) As String
        On Error GoTo Err
        Dim j As Integer
        Dim l As Integer
        Dim m As Integer
        Dim revStr As String
        Dim FirstKey As String
        Dim SecondKey As String
        Dim ThirdKey As String
        Dim FourthKey As String
        Dim FifthKey As String

        For j = 0 To Len(STR2) - 1
            revStr = revStr & getNumberToAlpha(Mid(STR2, j + 1, 1))
        Next
        FirstKey = getFirstGeneratedKey(Mid(str1, 1, 1), Mid(STR2, 5, 1), 1)
        SecondKey = getFirstGeneratedKey(Mid(str1, 2, 1), Mid(STR2, 4, 1), 2)
        ThirdKey = getFirstGeneratedKey(Mid(str1, 3, 1), Mid(STR2, 3, 1), 3)
        FourthKey = getFirstGeneratedKey(Mid(str1, 4, 1), Mid(STR2, 2, 1), 4)
        FifthKey = getFirstGeneratedKey(Mid(str1, 5, 1), Mid(STR2, 1, 1), 5)
        generatingKey = FirstKey & SecondKey & ThirdKey & FourthKey & FifthKey

        Exit Function
Err:
    End Function
End Module
