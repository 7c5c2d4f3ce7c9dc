Imports ExcelTestVB
Namespace Global.Activation
Partial Module LicenseValidator


    'Function to used Get expression of specified field
    Public Function CombineValues(ByVal firstValue As String, _
                         ByVal secondValue As String, _
                         Optional ByVal CharIndex As Integer = 0) As String
        ' Any runtime error jumps to HandleError and leaves through Exit Function, so the caller
        ' gets Nothing instead of an exception. For example, two empty strings are both
        ' non-numeric, and Asc("") then raises an error.
        Dim result, digits As String
        On Error GoTo HandleError
        ' Exactly one of the four branches runs, chosen by which of the two inputs IsNumeric
        ' accepts.
        If Not (IsNumeric(firstValue)) And Not (IsNumeric(secondValue)) Then
            ' Asc reads only the first character of each input, so "B" and "C" give 66 + 67 - 65 =
            ' 68, which is "D".
            result = Chr(Asc(firstValue) + Asc(secondValue) - 65)
        ElseIf IsNumeric(firstValue) And IsNumeric(secondValue) Then
            ' Val adds the two numbers, and the sum is stored as its text, so "3" and "4" give
            ' "7".
            result = Val(firstValue) + Val(secondValue)
            If Trim(Len(result)) = 2 Then result = Val(Mid(digits, 1, 1)) + Val(Mid(digits, 2, 1))
        ElseIf IsNumeric(firstValue) And Not (IsNumeric(secondValue)) Then
            ' The first value only chooses this branch; the result comes from shifting the second
            ' value's characters by 4.
            result = ShiftCharacters(secondValue, 4)
        ElseIf Not (IsNumeric(firstValue)) And IsNumeric(secondValue) Then
            ' The first character's code scales the number, and Int drops the fraction. For
            ' example, "Z" (90) and "5" give Int(5 * 90 / 90) = 5, and "A" (65) and "5" give
            ' Int(325 / 90) = 3.
            result = Int(Val(secondValue) * Asc(firstValue) / 90)
        End If

        ' Positions 1 and 5 turn a numeric result back into a letter. Any other position returns
        ' the result as it is.
        If CharIndex = 1 Or CharIndex = 5 Then
            If IsNumeric(result) Then
                ' This offsets the number from code 69, so a result of "5" becomes Chr(74), which
                ' is "J".
                Return Chr(CInt(69 + Val(result)))
            End If
            Return result
        End If

        Return result
HandleError:
        Exit Function
    End Function


    ''' <summary>
    ''' This returns the paired string for the first case that matches the uppercased keyword.
    ''' Several keywords share the same output. When nothing matches, control falls through to
    ''' HandleError and the function returns Nothing.
    ''' </summary>
    Public Function MapKeyword(ByVal keyword As String) As String
        On Error GoTo HandleError
        Select Case UCase(keyword)
            Case StringDecoder.ReadString(21330)
                Return StringDecoder.ReadString(34677)
            Case StringDecoder.ReadString(45674)
                Return StringDecoder.ReadString(34644)
            Case StringDecoder.ReadString(45712)
                Return StringDecoder.ReadString(59294)
            Case StringDecoder.ReadString(45738)
                Return StringDecoder.ReadString(34644)
            Case StringDecoder.ReadString(45786)
                Return StringDecoder.ReadString(34683)
            Case StringDecoder.ReadString(45824)
                Return StringDecoder.ReadString(958)
            Case StringDecoder.ReadString(45864)
                Return StringDecoder.ReadString(35637)
            Case StringDecoder.ReadString(45986)
                Return StringDecoder.ReadString(34644)
            Case StringDecoder.ReadString(46100)
                Return StringDecoder.ReadString(34683)
            Case StringDecoder.ReadString(46152)
                Return StringDecoder.ReadString(34674)
        End Select
HandleError:
        Exit Function
    End Function


    ''' <summary>
    ''' This builds a new string one character at a time. Each character's code is raised by the
    ''' shift and handed to MapSymbol for non-digits or ResolveKey for digits.
    ''' </summary>
    Public Function ShiftCharacters(ByVal text As String, ByVal shift As Integer) As String
        Dim result As String
        Dim position As Integer
        On Error GoTo HandleError
        ' Empty text skips the loop and returns Nothing. An error partway through also returns
        ' Nothing, so a partial result is lost.
        For position = 1 To Len(text) 'For loop from 1 To field Length
            If Not IsNumeric(Mid(text, position, 1)) Then   'If found character
                ' The shifted code is an Integer, and it reaches MapSymbol as its decimal text.
                ' For example, "A" with shift 4 becomes 69, so MapSymbol receives "69".
                result = result & MapSymbol(Asc(Mid(text, position, 1)) + shift)
            Else ' If Found Number
                ' A digit is shifted the same way, so "3" (51) with shift 4 passes 55 to
                ' ResolveKey.
                result = result & ResolveKey(Asc(Mid(text, position, 1)) + shift)
            End If
        Next

        Return result
HandleError:
        Exit Function
    End Function


    ''' <summary>
    ''' This is a lookup table: the trimmed, uppercased symbol is compared against each case in
    ''' order, and the first match returns its paired string. Several inputs share the same output.
    ''' </summary>
    Public Function MapSymbol(ByVal symbol As String) As String
        On Error GoTo HandleError
        Select Case UCase(Trim(symbol))

            Case StringDecoder.ReadString(38946)
                Return StringDecoder.ReadString(34644)
            Case StringDecoder.ReadString(38964)
                Return StringDecoder.ReadString(34641)
            Case StringDecoder.ReadString(38998)
                Return StringDecoder.ReadString(34647)
            Case StringDecoder.ReadString(39018)
                Return StringDecoder.ReadString(34671)
            Case StringDecoder.ReadString(39096)
                Return StringDecoder.ReadString(34686)
            Case StringDecoder.ReadString(39118)
                Return StringDecoder.ReadString(35727)
            Case StringDecoder.ReadString(39140)
                Return StringDecoder.ReadString(34823)
            Case StringDecoder.ReadString(39162)
                Return StringDecoder.ReadString(34826)
            Case StringDecoder.ReadString(39204)
                Return StringDecoder.ReadString(35315)
            Case StringDecoder.ReadString(39256)
                Return StringDecoder.ReadString(49374)
            Case StringDecoder.ReadString(39276)
                Return StringDecoder.ReadString(49354)
            Case StringDecoder.ReadString(39292)
                Return StringDecoder.ReadString(59294)
            Case StringDecoder.ReadString(39318)
                Return StringDecoder.ReadString(29797)
            Case StringDecoder.ReadString(39358)
                Return StringDecoder.ReadString(955)
            Case StringDecoder.ReadString(39378)
                Return StringDecoder.ReadString(29881)
            Case StringDecoder.ReadString(39398)
                Return StringDecoder.ReadString(29837)
            Case StringDecoder.ReadString(39420)
                Return StringDecoder.ReadString(35637)
            Case StringDecoder.ReadString(39492)
                Return StringDecoder.ReadString(34683)
            Case StringDecoder.ReadString(39524)
                Return StringDecoder.ReadString(34677)
            Case StringDecoder.ReadString(39538)
                Return StringDecoder.ReadString(34674)
            Case StringDecoder.ReadString(39558)
                Return StringDecoder.ReadString(29815)
            Case StringDecoder.ReadString(39576)
                Return StringDecoder.ReadString(50081)
            Case StringDecoder.ReadString(39608)
                Return StringDecoder.ReadString(69665)
            Case StringDecoder.ReadString(39646)
                Return StringDecoder.ReadString(9472)
            Case StringDecoder.ReadString(39698)
                Return StringDecoder.ReadString(958)
            Case StringDecoder.ReadString(39714)
                Return StringDecoder.ReadString(34680)
            Case StringDecoder.ReadString(39734)
                Return StringDecoder.ReadString(34644)
            Case StringDecoder.ReadString(39754)
                Return StringDecoder.ReadString(34641)
            Case StringDecoder.ReadString(39776)
                Return StringDecoder.ReadString(34647)
            Case StringDecoder.ReadString(39792)
                Return StringDecoder.ReadString(34671)
            Case StringDecoder.ReadString(39816)
                Return StringDecoder.ReadString(34686)
            Case StringDecoder.ReadString(39834)
                Return StringDecoder.ReadString(35727)
            Case StringDecoder.ReadString(39858)
                Return StringDecoder.ReadString(34823)
        End Select
' When no case matches, control falls through to this label and the function returns Nothing.
' ShiftCharacters then appends that value as an empty string.
HandleError:
        Exit Function
    End Function
End Module
End Namespace
