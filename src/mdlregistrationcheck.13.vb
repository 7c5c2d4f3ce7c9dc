' Derives short registration key fragments from pairs of input characters, and reads registration
' settings from ini files and from a web subscription check. The key functions choose a rule by
' whether each input is numeric. Two letters combine their character codes, and two numbers are
' added. A number with text scrambles the text through getScramblekey, and text with a number
' scales the number by the letter's code. For the chosen positions, a numeric result then becomes
' a letter offset from code 69. getScramblekey shifts each character's code and maps it back
' through getNextChar or getNextNumber, whose tables wrap past the end of their ranges, while the
' file helpers and the web check write module-level globals that other code reads.
Imports System.Security.Cryptography
Imports System.Runtime
Imports ExcelTestVB.MdlMain
Imports System.CodeDom
Imports System.Data.OleDb
Imports DevExpress.Spreadsheet
Imports DevExpress.Export
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.Data.Utils
Imports System.IO

Partial Module mdlregistrationcheck

    ''' <summary>
    ''' Returns a key fragment for the pair str1 and STR2, and Asc reads only the first character of
    ''' each text input. Example: "B","C" gives Chr(66+67-65) = "D", and "A","9" gives Int(9*65/90)
    ''' = 6, which with i = 1 or 6 becomes Chr(69+6) = "K". Any runtime error jumps to L10 and the
    ''' function returns Nothing.
    ''' </summary>
    Public Function getFirstGeneratedKey6(ByVal str1 As String, ByVal STR2 As String, Optional ByVal i As Integer = 0) As String
        Dim decKey As String
        Dim sNum As String
        On Error GoTo L10

        If Not (IsNumeric(str1)) And Not (IsNumeric(STR2)) Then
            ' Subtracting 65 keeps the result in range for letter inputs: "A" with "A" gives code
            ' 65, which is "A" again.
            decKey = Chr(Asc(str1) + Asc(STR2) - 65)
        ElseIf IsNumeric(str1) And IsNumeric(STR2) Then
            decKey = Val(str1) + Val(STR2)
            If Trim((Len(decKey))) = 2 Then
                decKey = Val(Mid(sNum, 1, 1)) + Val(Mid(sNum, 2, 1))
            End If
        ElseIf IsNumeric(str1) And Not (IsNumeric(STR2)) Then

            ' A number paired with text shifts the text by four codes, so "AB" becomes "EF".
            decKey = getScramblekey(STR2, 4)
        ElseIf Not (IsNumeric(str1)) And IsNumeric(STR2) Then
            decKey = Int(Val(STR2) * Asc(str1) / 90)
        End If

        ' Only positions 1 and 6 turn a numeric fragment into a letter, and every other position
        ' keeps the digits as text.
        If i = 1 Or i = 6 Then
            If IsNumeric(decKey) Then
                getFirstGeneratedKey6 = Chr(CInt(69 + Val(decKey)))
            Else
                getFirstGeneratedKey6 = decKey
            End If
        Else
            getFirstGeneratedKey6 = decKey
        End If
L10:
    End Function
    ''' <summary>
    ''' Uses the same pair rules as getFirstGeneratedKey6, but has no error handler, so exceptions
    ''' reach the caller, and it converts numbers to letters at positions 1 and 7.
    ''' </summary>
    Private Function getFirstGeneratedKey_GST2018(ByVal str1 As String, ByVal str2 As String, ByVal i As Integer) As String
        Dim decKey As String = Nothing
        Dim sNum As String = Nothing
        If Not (IsNumeric(str1)) And Not (IsNumeric(str2)) Then
            sNum = Convert.ToString(Chr(Asc(str1) + Asc(str2) - 65))
        ElseIf IsNumeric(str1) And IsNumeric(str2) Then
            sNum = Convert.ToString(Val(str1) + Val(str2))
            ' Reduces the sum by adding its first two digits until one character is left: "9" and
            ' "8" give "17", then "8". A three-digit sum such as 104 uses only its first two
            ' digits and gives "1".
            While (Len(sNum.Trim()) > 1)
                sNum = (Convert.ToDouble(Mid(sNum, 1, 1)) + Convert.ToDouble(Mid(sNum, 2, 1))).ToString()
            End While
        ElseIf IsNumeric(str1) And Not (IsNumeric(str2)) Then
            sNum = getScramblekey_2018(str2, 13, 4)
        ElseIf Not (IsNumeric(str1)) AndAlso IsNumeric(str2) Then
            ' Unlike the other key functions, this quotient is not truncated, so "A","9" yields
            ' "6.5".
            sNum = (Convert.ToDouble(Val(str2) * Asc(str1) / 90)).ToString()
        End If

        If i = 1 Or i = 7 Then

            If IsNumeric(sNum) Then

                decKey = Convert.ToString(Chr(69 + Convert.ToInt16(sNum)))
            Else
                decKey = sNum
            End If
        Else
            decKey = sNum
        End If

        Return decKey
    End Function
    ''' <summary>
    ''' Works like getFirstGeneratedKey6, except that positions 1 and 5, not 1 and 6, convert
    ''' numeric fragments to letters.
    ''' </summary>
    Public Function getFirstGeneratedKey(ByVal str1 As String, ByVal STR2 As String, Optional ByVal i As Integer = 0) As String
        Dim decKey As String
        Dim sNum As String
        On Error GoTo L10

        If Not (IsNumeric(str1)) And Not (IsNumeric(STR2)) Then
            decKey = Chr(Asc(str1) + Asc(STR2) - 65)
        ElseIf IsNumeric(str1) And IsNumeric(STR2) Then
            decKey = Val(str1) + Val(STR2)
            If Trim((Len(decKey))) = 2 Then
                decKey = Val(Mid(sNum, 1, 1)) + Val(Mid(sNum, 2, 1))
            End If
        ElseIf IsNumeric(str1) And Not (IsNumeric(STR2)) Then

            decKey = getScramblekey(STR2, 4)
        ElseIf Not (IsNumeric(str1)) And IsNumeric(STR2) Then
            decKey = Int(Val(STR2) * Asc(str1) / 90)
        End If
        If i = 1 Or i = 5 Then

            If IsNumeric(decKey) Then

                getFirstGeneratedKey = Chr(CInt(69 + Val(decKey)))
            Else
                getFirstGeneratedKey = decKey
            End If
        Else
            getFirstGeneratedKey = decKey
        End If
L10:
    End Function
    ''' <summary>
    ''' Maps a single digit character to a fixed letter, and several digits share a letter, so the
    ''' mapping cannot be reversed. Any other input, including a multi-digit string, leaves the
    ''' result as Nothing.
    ''' </summary>
    Public Function getNumberToAlpha(ByVal str As String) As String

        On Error GoTo L10
        Select Case UCase(str)
            Case "0"
                getNumberToAlpha = "S"
            Case "1"
                getNumberToAlpha = "A"
            Case "2"
                getNumberToAlpha = "L"
            Case "3"
                getNumberToAlpha = "A"
            Case "4"
                getNumberToAlpha = "R"
            Case "5"
                getNumberToAlpha = "Y"
            Case "6"
                getNumberToAlpha = "Q"
            Case "7"
                getNumberToAlpha = "A"
            Case "8"
                getNumberToAlpha = "R"
            Case "9"
                getNumberToAlpha = "T"

        End Select
L10:
    End Function

    ''' <summary>
    ''' Builds the result one character at a time: each character's code plus keyno is looked up in
    ''' getNextChar for non-digits or in getNextNumber for digits. With keyno 4, "Z9" gives codes 94
    ''' and 61, which become "D3". A code outside those tables adds nothing, because concatenating
    ''' Nothing adds an empty string, and an empty input returns Nothing because sBuf is never
    ''' assigned.
    ''' </summary>
    Public Function getScramblekey(ByVal strKeyvalue As String, ByVal keyno As Integer) As String
        Dim i As Integer
        Dim sBuf As String

        On Error GoTo L10

        For i = 1 To Len(strKeyvalue)
            If Not (IsNumeric(Mid(strKeyvalue, i, 1))) Then

                sBuf = sBuf & getNextChar(Asc(Mid(strKeyvalue, i, 1)) + keyno)
            Else
                sBuf = sBuf & getNextNumber(Asc(Mid(strKeyvalue, i, 1)) + keyno)
            End If

        Next
        getScramblekey = sBuf

        Exit Function
L10:
    End Function
    ''' <summary>
    ''' The integer argument arrives as its decimal text. Codes 65 to 90 map to A–Z and 91 to 97
    ''' wrap to A–G, so an uppercase letter shifted by up to seven stays a letter. Lowercase letters
    ''' shifted upward land past 97 and return Nothing.
    ''' </summary>
    Public Function getNextChar(ByVal strValue1 As String) As String

        On Error GoTo L10

        Select Case UCase(Trim(strValue1))
            Case "65"
                getNextChar = "A"
            Case "66"
                getNextChar = "B"
            Case "67"
                getNextChar = "C"
            Case "68"
                getNextChar = "D"
            Case "69"
                getNextChar = "E"
            Case "70"
                getNextChar = "F"
            Case "71"
                getNextChar = "G"
            Case "72"
                getNextChar = "H"
            Case "73"
                getNextChar = "I"
            Case "74"
                getNextChar = "J"
            Case "75"
                getNextChar = "K"
            Case "76"
                getNextChar = "L"
            Case "77"
                getNextChar = "M"
            Case "78"
                getNextChar = "N"
            Case "79"
                getNextChar = "O"
            Case "80"
                getNextChar = "P"
            Case "81"
                getNextChar = "Q"
            Case "82"
                getNextChar = "R"
            Case "83"
                getNextChar = "S"
            Case "84"
                getNextChar = "T"
            Case "85"
                getNextChar = "U"
            Case "86"
                getNextChar = "V"
            Case "87"
                getNextChar = "W"
            Case "88"
                getNextChar = "X"
            Case "89"
                getNextChar = "Y"
            Case "90"
                getNextChar = "Z"
            Case "91"
                getNextChar = "A"
            Case "92"
                getNextChar = "B"
            Case "93"
                getNextChar = "C"
            Case "94"
                getNextChar = "D"
            Case "95"
                getNextChar = "E"
            Case "96"
                getNextChar = "F"
            Case "97"
                getNextChar = "G"

        End Select
L10:
    End Function
    ''' <summary>
    ''' Codes 48 to 57 map to their own digits and 58 to 65 wrap round to 0–7, so a digit shifted by
    ''' up to eight stays a digit. Any other value returns Nothing.
    ''' </summary>
    Public Function getNextNumber(ByVal sValue As String) As String

        On Error GoTo L10

        Select Case sValue
            Case "48"
                getNextNumber = "0"
            Case "49"
                getNextNumber = "1"
            Case "50"
                getNextNumber = "2"
            Case "51"
                getNextNumber = "3"
            Case "52"
                getNextNumber = "4"
            Case "53"
                getNextNumber = "5"
            Case "54"
                getNextNumber = "6"
            Case "55"
                getNextNumber = "7"
            Case "56"
                getNextNumber = "8"
            Case "57"
                getNextNumber = "9"
            Case "58"
                getNextNumber = "0"
            Case "59"
                getNextNumber = "1"
            Case "60"
                getNextNumber = "2"
            Case "61"
                getNextNumber = "3"
            Case "62"
                getNextNumber = "4"
            Case "63"
                getNextNumber = "5"
            Case "64"
                getNextNumber = "6"
            Case "65"
                getNextNumber = "7"

        End Select
L10:
    End Function
    ''' <summary>
    ''' Reads the first line of TDSTYPE.ini in the given folder into the shared Glb_TDSType and
    ''' returns it. If the file is absent, the global keeps its previous value and that value is
    ''' returned, while any error returns an empty string. Only fso.FileExists controls the read,
    ''' and the earlier File.Exists check only writes a log entry.
    ''' </summary>
    Function MultiuserRegCheck(ByVal TDSPath As String) As String
        On Error GoTo Err

        Dim UserPath As String
        UserPath = ""
        Dim fso As New Scripting.FileSystemObject
        MdlMain.CreateLog("TDSPath :" & TDSPath, "MultiuserRegCheck", "VerifyData_Brasatia_ETDS")
        Dim strFilePath As String
        strFilePath = TDSPath & "\" & "TDSTYPE.ini"

        Dim strText As String = ""
            If System.IO.File.Exists(strFilePath) Then
                MdlMain.CreateLog("Exist File strFilePath :" & strFilePath, "MultiuserRegCheck", "VerifyData_Brasatia_ETDS")
            End If
            If fso.FileExists(strFilePath) Then
            MdlMain.CreateLog("strFilePath :" & strFilePath, "MultiuserRegCheck", "VerifyData_Brasatia_ETDS")
            MdlMain.CreateLog("Step A A", "MultiuserRegCheck , FileExists :true ", "VerifyData_Brasatia_ETDS")
            Dim srTDSTYPEFile As New System.IO.StreamReader(strFilePath)
                Glb_TDSType = srTDSTYPEFile.ReadLine
            MdlMain.CreateLog("Step A B", "MultiuserRegCheck , File ReadLine :" & strText, "VerifyData_Brasatia_ETDS")
            MdlMain.CreateLog("Step A B11", "MultiuserRegCheck , File Path :" & strFilePath, "VerifyData_Brasatia_ETDS")
            ' Closing releases the file handle right away instead of leaving the ini file open
            ' until the reader is collected.
            srTDSTYPEFile.Close()
                srTDSTYPEFile.Dispose()
            End If

        MdlMain.CreateLog("Glb_TDSType :" & Glb_TDSType, "MultiuserRegCheck", "VerifyData_Brasatia_ETDS")
        MultiuserRegCheck = Glb_TDSType
        MdlMain.CreateLog("Step A C", "MultiuserRegCheck , File ReadLine :" & Glb_TDSType, "VerifyData_Brasatia_ETDS")

        Exit Function

Err:

        MultiuserRegCheck = ""

    End Function
    ''' <summary>
    ''' Reads setmultiuserpath.ini from the folder, treating its first line as a path and its second
    ''' as a type, and str "PATH" or "TYPE" picks which trimmed value is returned. A missing file
    ''' returns an empty string because Trim of Nothing gives "", any other str returns Nothing, and
    ''' exceptions are swallowed.
    ''' </summary>
    Function readfromfile(ByVal str As String, ByVal TDSPath As String) As String
        Dim fso As New Scripting.FileSystemObject
        Try
            Dim sPath As String
            Dim sTDSTYPE As String
            Dim strFilePath As String
            strFilePath = TDSPath & "\" & "setmultiuserpath.ini"

            If fso.FileExists(strFilePath) Then
                Dim srTDSTYPEFile As New System.IO.StreamReader(strFilePath)
                sPath = srTDSTYPEFile.ReadLine
                sTDSTYPE = srTDSTYPEFile.ReadLine
                srTDSTYPEFile.Close()
                srTDSTYPEFile.Dispose()
            Else
                fso.FileExists(strFilePath)
            End If
            If str = "TYPE" Then
                readfromfile = Trim(sTDSTYPE)
            ElseIf str = "PATH" Then
                readfromfile = Trim(sPath)
            End If

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Asks the web service for the subscription year, stores it in Global_FYear, and uses 0 when
    ''' no year comes back. The year then switches on period permit flags, and a higher year never
    ''' sets fewer flags than a lower one, while 0 or an unmatched year changes nothing. Flags are
    ''' only set here, never cleared, so the return value also reflects IsActivated as earlier calls
    ''' left it, and an exception returns False.
    ''' </summary>
    Public Function RegistrationCheckWithWebApp(ByVal str_Url As String, ByVal username As String, ByVal password As String) As Boolean
        Try
            Dim FYear As Nullable(Of Integer)
            ' Result blocks until the task finishes, and a failure inside the task surfaces as an
            ' AggregateException that the Catch below absorbs.
            FYear = GetSubscriptionYearAsync(str_Url, username, password).Result
            MdlMain.Global_FYear = If(FYear.HasValue, FYear.Value, 0)

            If Global_FYear = 2026 Then
                boolPermit20262027 = True
                boolPermit20252026 = True
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
                IsActivated = True
            ElseIf Global_FYear = 2025 Then
                boolPermit20252026 = True
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
                IsActivated = True
            ElseIf Global_FYear = 2024 Then
                boolPermit20242025 = True
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20212022 = True
                boolPermit20202021 = True
                IsActivated = True
            ElseIf Global_FYear = 2023 Then
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20202021 = True
                boolPermit20212022 = True
                IsActivated = True
            ElseIf Global_FYear = 2022 Then
                boolPermit20232024 = True
                boolPermit20222023 = True
                boolPermit20202021 = True
                boolPermit20212022 = True
                IsActivated = True
            ElseIf Global_FYear = 2021 Then
                boolPermit20202021 = True
                boolPermit20212022 = True
                IsActivated = True
            ElseIf Global_FYear = 2020 Then
                boolPermit20202021 = True
                IsActivated = True
            End If
            RegistrationCheckWithWebApp = IsActivated
        Catch ex As Exception

        End Try
    End Function


End Module
