' Checks a three-line key file in a given folder. The first line is split into three fields by a
' decoded delimiter and encoded into codes. The second line's three fields are seeds, and each
' seed is combined with its code into an expected value. The third line must match all three
' expected values. The four private functions share this flow and differ in which file names they
' try, the encoder parameters they pass, whether a 23-character line switches encoders, and
' whether they log. Each resets the shared IsExpired flag once a file is found and its first line
' is read, and any runtime error goes through On Error to a handler that returns False.
Option Strict Off
Option Explicit On

Imports ExcelTestVB
Imports BrasatiaDownload
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.IO
Imports BrasatiaDownload.Ext


Namespace Global.Activation
Partial Module LicenseValidator

    ''' <summary>
    ''' Returns True only when the third line matches values derived from the first two lines.
    ''' headerLine receives the raw first line for the caller, even when that line is empty.
    ''' </summary>
    Private Function TryVerifyHeader(ByVal folderPath As String, ByRef headerLine As String) As Boolean
        ' Any failure below jumps to ErrorHandler, which logs and returns False. That includes a
        ' missing file, a line with fewer than three fields, or a fault in an encoder.
        On Error GoTo ErrorHandler
        Dim fso As New Scripting.FileSystemObject
        Dim reader As StreamReader
        Dim expected1 As String
        Dim expected2 As String
        Dim expected3 As String
        Dim seed1 As String
        Dim seed2 As String
        Dim seed3 As String
        Dim primaryPath As String = folderPath & StringDecoder.ReadString(103085)
        Dim secondaryPath As String = folderPath & StringDecoder.ReadString(77953)
        Dim socketPath As String = folderPath & StringDecoder.ReadString(103036)
        AppStartup.WriteLog(StringDecoder.ReadString(33236), StringDecoder.ReadString(103328), StringDecoder.ReadString(99332))
        ' Candidates are tried in a fixed priority, socketPath first, and only the first existing
        ' file is read. If none exists, the function returns False before IsExpired is touched.
        If fso.FileExists(socketPath) Then
            reader = New StreamReader(socketPath)
        ElseIf fso.FileExists(primaryPath) Then
            reader = New StreamReader(primaryPath)
        ElseIf fso.FileExists(secondaryPath) Then
            reader = New StreamReader(secondaryPath)
        Else
            Return False
        End If


        AppStartup.WriteLog(StringDecoder.ReadString(33412), StringDecoder.ReadString(103328), StringDecoder.ReadString(99332))
        Dim line As String = reader.ReadLine()

        ' headerLine is assigned before the length test, so an empty first line still reaches the
        ' caller.
        headerLine = line
        IsExpired = False
        ' Len of Nothing is 0, so a file with no lines also exits here. The result stays at its
        ' default of False.
        If VB.Len(line) <= 0 Then
            Exit Function
        End If

        Dim code1 As String
        Dim code2 As String
        Dim code3 As String
        ' fields is Object under Option Strict Off, so fields(0) to fields(2) are indexed
        ' late-bound. Fewer than three fields raises an error that goes to ErrorHandler.
        Dim fields As Object = Split(line, StringDecoder.ReadString(21327), , VB.CompareMethod.Text)

        ' The first line's length picks the encoder. For example, a 23-character line uses
        ' ModularEncodeLooped and a 24-character line uses EncodeRollingSix. Each field gets its
        ' own fixed parameter pair, and the same pairs are used in both branches.
        If VB.Len(line) = 23 Then
            code1 = ModularEncodeLooped(fields(0), 7, 2504)
            code2 = ModularEncodeLooped(fields(1), 1, 205)
            code3 = ModularEncodeLooped(fields(2), 4, 7)
        Else
            code1 = EncodeRollingSix(fields(0), 7, 2504)
            code2 = EncodeRollingSix(fields(1), 1, 205)
            code3 = EncodeRollingSix(fields(2), 4, 7)

        End If

        ' The second line holds the three seeds. Each seed is paired with the code at the same
        ' position.
        line = reader.ReadLine()
        fields = Split(line, StringDecoder.ReadString(21327), , VB.CompareMethod.Text)
        seed1 = fields(0)
        seed2 = fields(1)
        seed3 = fields(2)

        ' This length test checks the second line, not the first. The derivation method is
        ' therefore chosen independently of the encoder used above.
        If VB.Len(line) = 23 Then
            expected1 = DeriveKeyCode(seed1, code1)
            expected2 = DeriveKeyCode(seed2, code2)
            expected3 = DeriveKeyCode(seed3, code3)
        Else
            expected1 = DeriveSixPairCode(seed1, code1)
            expected2 = DeriveSixPairCode(seed2, code2)
            expected3 = DeriveSixPairCode(seed3, code3)
        End If


        line = reader.ReadLine()
        fields = Split(line, StringDecoder.ReadString(21327), , VB.CompareMethod.Text)


        ' And does not short-circuit, so all three comparisons run. Trim and UCase make the match
        ' ignore surrounding spaces and letter case.
        If UCase(VB.Trim(expected1)) = UCase(VB.Trim(fields(0))) And UCase(VB.Trim(expected2)) = UCase(VB.Trim(fields(1))) And UCase(VB.Trim(expected3)) = UCase(VB.Trim(fields(2))) Then
            TryVerifyHeader = True
        Else
            TryVerifyHeader = False
        End If


        ' The outcome is logged with its Boolean text appended, so success and failure produce the
        ' same kind of entry.
        AppStartup.WriteLog(StringDecoder.ReadString(33857), StringDecoder.ReadString(103381) & CStr(TryVerifyHeader), StringDecoder.ReadString(99332))
        Exit Function
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
ErrorHandler:
        ' The result is set before logging, so the log entry reports False.
        TryVerifyHeader = False
        AppStartup.WriteLog(StringDecoder.ReadString(103440), StringDecoder.ReadString(103381) & CStr(TryVerifyHeader), StringDecoder.ReadString(99332))

    End Function
    ''' <summary>
    ''' Follows the same three-line check, but tries only the two non-socket file names and always
    ''' uses EncodeRollingSix with DeriveSixPairCode, whatever the line lengths. It does not log.
    ''' </summary>
    Private Function VerifyFile(ByVal folderPath As String) As Boolean

        On Error GoTo ErrorHandler
        Dim fso As New Scripting.FileSystemObject
        Dim reader As StreamReader
        Dim expected2 As String
        Dim expected3 As String
        Dim seed1 As String
        Dim seed2 As String
        Dim seed3 As String
        Dim primaryPath As String = folderPath & StringDecoder.ReadString(103085)
        Dim secondaryPath As String = folderPath & StringDecoder.ReadString(77953)

        If fso.FileExists(primaryPath) Then
            reader = New StreamReader(primaryPath)
        ElseIf fso.FileExists(secondaryPath) Then
            reader = New StreamReader(secondaryPath)
        Else
            Return False
        End If

        Dim line As String = reader.ReadLine()
        IsExpired = False
        If VB.Len(line) <= 0 Then
            ' The result is left at its default of False.
            Exit Function
        End If

        Dim code1 As String
        Dim code2 As String
        Dim code3 As String
        Dim fields As Object = Split(line, StringDecoder.ReadString(21327), , VB.CompareMethod.Text)
        code1 = EncodeRollingSix(fields(0), 7, 2504)
        code2 = EncodeRollingSix(fields(1), 1, 205)
        code3 = EncodeRollingSix(fields(2), 4, 7)
        line = reader.ReadLine()
        fields = Split(line, StringDecoder.ReadString(21327), , VB.CompareMethod.Text)
        seed1 = fields(0)
        seed2 = fields(1)
        seed3 = fields(2)
        Dim expected1 As String = DeriveSixPairCode(seed1, code1)
        expected2 = DeriveSixPairCode(seed2, code2)
        expected3 = DeriveSixPairCode(seed3, code3)
        line = reader.ReadLine()
        fields = Split(line, StringDecoder.ReadString(21327), , VB.CompareMethod.Text)

        If UCase(VB.Trim(expected1)) = UCase(VB.Trim(fields(0))) And UCase(VB.Trim(expected2)) = UCase(VB.Trim(fields(1))) And UCase(VB.Trim(expected3)) = UCase(VB.Trim(fields(2))) Then
            Return True
        End If
        ' This explicit Return keeps a normal mismatch from falling into ErrorHandler. The label
        ' is reached only through On Error.
        Return False
ErrorHandler:
        Return False
    End Function
    ''' <summary>
    ''' Reads a different pair of file names than VerifyFile. The first two encoder calls also use
    ''' different second parameters, 2507 and 204 instead of 2504 and 205, so a file that passes
    ''' VerifyFile will not generally pass here.
    ''' </summary>
    Private Function VerifyAlternateFile(ByVal folderPath As String) As Boolean

        On Error GoTo ErrorHandler
        Dim fso As New Scripting.FileSystemObject
        Dim reader As StreamReader
        Dim expected2 As String
        Dim expected3 As String
        Dim seed1 As String
        Dim seed2 As String
        Dim seed3 As String
        Dim primaryPath As String = folderPath & StringDecoder.ReadString(103465)
        Dim secondaryPath As String = folderPath & StringDecoder.ReadString(77998)


        If fso.FileExists(primaryPath) Then
            reader = New StreamReader(primaryPath)
        ElseIf fso.FileExists(secondaryPath) Then
            reader = New StreamReader(secondaryPath)
        Else
            Return False
        End If

        Dim line As String = reader.ReadLine()
        IsExpired = False
        If VB.Len(line) <= 0 Then
            Exit Function
        End If

        Dim code1 As String
        Dim code2 As String
        Dim code3 As String
        Dim fields As Object = Split(line, StringDecoder.ReadString(21327), , VB.CompareMethod.Text)
        ' The third field keeps the same parameters (4, 7) as the other checks. Only the first two
        ' differ.
        code1 = EncodeRollingSix(fields(0), 7, 2507)
        code2 = EncodeRollingSix(fields(1), 1, 204)
        code3 = EncodeRollingSix(fields(2), 4, 7)
        line = reader.ReadLine()
        fields = Split(line, StringDecoder.ReadString(21327), , VB.CompareMethod.Text)
        seed1 = fields(0)
        seed2 = fields(1)
        seed3 = fields(2)
        Dim expected1 As String = DeriveSixPairCode(seed1, code1)
        expected2 = DeriveSixPairCode(seed2, code2)
        expected3 = DeriveSixPairCode(seed3, code3)
        line = reader.ReadLine()
        fields = Split(line, StringDecoder.ReadString(21327), , VB.CompareMethod.Text)

        If UCase(VB.Trim(expected1)) = UCase(VB.Trim(fields(0))) And UCase(VB.Trim(expected2)) = UCase(VB.Trim(fields(1))) And UCase(VB.Trim(expected3)) = UCase(VB.Trim(fields(2))) Then
            Return True
        End If
        Return False
ErrorHandler:
        Return False
    End Function
    ''' <summary>
    ''' Duplicates TryVerifyHeader's file order, encoder switching and derivation switching, but
    ''' writes no log entries. The result is returned directly rather than through the function
    ''' name.
    ''' </summary>
    Private Function TryVerifyFallbackHeader(ByVal folderPath As String, ByRef headerLine As String) As Boolean
        On Error GoTo ErrorHandler
        Dim fso As New Scripting.FileSystemObject
        Dim reader As StreamReader
        Dim expected1 As String
        Dim expected2 As String
        Dim expected3 As String
        Dim seed1 As String
        Dim seed2 As String
        Dim seed3 As String
        Dim primaryPath As String = folderPath & StringDecoder.ReadString(103085)
        Dim secondaryPath As String = folderPath & StringDecoder.ReadString(77953)
        Dim socketPath As String = folderPath & StringDecoder.ReadString(103036)
        If fso.FileExists(socketPath) Then
            reader = New StreamReader(socketPath)
        ElseIf fso.FileExists(primaryPath) Then
            reader = New StreamReader(primaryPath)
        ElseIf fso.FileExists(secondaryPath) Then
            reader = New StreamReader(secondaryPath)
        Else
            Return False
        End If


        Dim line As String = reader.ReadLine()

        ' As in TryVerifyHeader, the caller receives the first line even when the check later
        ' fails or errors.
        headerLine = line
        IsExpired = False
        If VB.Len(line) <= 0 Then
            Exit Function
        End If

        Dim code1 As String
        Dim code2 As String
        Dim code3 As String
        Dim fields As Object = Split(line, StringDecoder.ReadString(21327), , VB.CompareMethod.Text)

        If VB.Len(line) = 23 Then
            code1 = ModularEncodeLooped(fields(0), 7, 2504)
            code2 = ModularEncodeLooped(fields(1), 1, 205)
            code3 = ModularEncodeLooped(fields(2), 4, 7)
        Else
            code1 = EncodeRollingSix(fields(0), 7, 2504)
            code2 = EncodeRollingSix(fields(1), 1, 205)
            code3 = EncodeRollingSix(fields(2), 4, 7)

        End If

        line = reader.ReadLine()
        fields = Split(line, StringDecoder.ReadString(21327), , VB.CompareMethod.Text)
        seed1 = fields(0)
        seed2 = fields(1)
        seed3 = fields(2)
        ' As above, the seed line's own length decides between DeriveKeyCode and
        ' DeriveSixPairCode.
        If VB.Len(line) = 23 Then
            expected1 = DeriveKeyCode(seed1, code1)
            expected2 = DeriveKeyCode(seed2, code2)
            expected3 = DeriveKeyCode(seed3, code3)
        Else
            expected1 = DeriveSixPairCode(seed1, code1)
            expected2 = DeriveSixPairCode(seed2, code2)
            expected3 = DeriveSixPairCode(seed3, code3)
        End If


        line = reader.ReadLine()
        fields = Split(line, StringDecoder.ReadString(21327), , VB.CompareMethod.Text)

        ' The comparison ignores case and surrounding spaces, and a missing third-line field
        ' raises an error handled below.
        If UCase(VB.Trim(expected1)) = UCase(VB.Trim(fields(0))) And UCase(VB.Trim(expected2)) = UCase(VB.Trim(fields(1))) And UCase(VB.Trim(expected3)) = UCase(VB.Trim(fields(2))) Then
            Return True
        End If
        Return False
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
ErrorHandler:
        Return False
    End Function

End Module

End Namespace
