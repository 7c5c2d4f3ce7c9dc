' Translates one raw key string into another through a fixed lookup table held in StringDecoder.
' TranslateKey trims and upper-cases its input, compares it in order against strings read from
' StringDecoder by numeric index, and returns the paired output string, or an empty string when
' nothing matches. StringDecoder.ReadString is the only source of both the keys and the results.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The input and the result are plain strings, and the form's other state is neither read nor
    ''' changed, so the result depends only on the argument and on what ReadString returns.
    ''' </summary>
    PRIVATE FUNCTION TranslateKey(BYVAL pi_strRawString AS STRING) AS STRING
        ' Leading and trailing spaces are removed before the match, so " x " and "x" give the same
        ' result; a Nothing argument becomes an empty string here.
        Dim s_strIn_Str As string =  Trim(pi_strRawString)

        ' The empty default is what the caller gets back for any key that no Case matches.
        Dim s_strOut_Str AS String = ""

        ' The input is upper-cased before each comparison, so a key matches a Case regardless of
        ' its original letter case, as long as that Case string is itself upper-case. The Case
        ' strings are read one by one, top to bottom, until one matches, and Select Case runs only
        ' the first matching branch.
        Select Case UCase(s_strIn_Str)
            Case StringDecoder.ReadString(1226): s_strOut_Str = StringDecoder.ReadString(1233)
            ' Here and on some later lines the key and the result use the same index, so a
            ' recognised key is returned unchanged instead of being translated.
            Case StringDecoder.ReadString(34745): s_strOut_Str = StringDecoder.ReadString(34745)
            Case StringDecoder.ReadString(34752): s_strOut_Str = StringDecoder.ReadString(34752)
            Case StringDecoder.ReadString(1242): s_strOut_Str = StringDecoder.ReadString(1249)
            Case StringDecoder.ReadString(1258): s_strOut_Str = StringDecoder.ReadString(1265)
            Case StringDecoder.ReadString(1276): s_strOut_Str = StringDecoder.ReadString(1283)
            Case StringDecoder.ReadString(1292): s_strOut_Str = StringDecoder.ReadString(1299)
            Case StringDecoder.ReadString(1308): s_strOut_Str = StringDecoder.ReadString(1315)
            Case StringDecoder.ReadString(1326): s_strOut_Str = StringDecoder.ReadString(1333)
            Case StringDecoder.ReadString(1342): s_strOut_Str = StringDecoder.ReadString(1349)
            Case StringDecoder.ReadString(1358): s_strOut_Str = StringDecoder.ReadString(1365)
            Case StringDecoder.ReadString(1374): s_strOut_Str = StringDecoder.ReadString(1381)
            ' Different keys may share one result, as these branches and the later ones at indexes
            ' 34547 and 34717 do, so the mapping cannot be reversed to recover the original key.
            Case StringDecoder.ReadString(86144): s_strOut_Str = StringDecoder.ReadString(34759)
            Case StringDecoder.ReadString(86151): s_strOut_Str = StringDecoder.ReadString(34770)
            Case StringDecoder.ReadString(86165): s_strOut_Str = StringDecoder.ReadString(65196)
            Case StringDecoder.ReadString(86123): s_strOut_Str = StringDecoder.ReadString(34689)
            Case StringDecoder.ReadString(86172): s_strOut_Str = StringDecoder.ReadString(34759)
            Case StringDecoder.ReadString(86130): s_strOut_Str = StringDecoder.ReadString(34734)
            Case StringDecoder.ReadString(1390): s_strOut_Str = StringDecoder.ReadString(1397)
            Case StringDecoder.ReadString(86137): s_strOut_Str = StringDecoder.ReadString(52453)
            Case StringDecoder.ReadString(1406): s_strOut_Str = StringDecoder.ReadString(1413)
            Case StringDecoder.ReadString(86032): s_strOut_Str = StringDecoder.ReadString(52378)
            Case StringDecoder.ReadString(85997): s_strOut_Str = StringDecoder.ReadString(65352)
            Case StringDecoder.ReadString(86004): s_strOut_Str = StringDecoder.ReadString(52387)
            Case StringDecoder.ReadString(86011): s_strOut_Str = StringDecoder.ReadString(52396)
            Case StringDecoder.ReadString(86018): s_strOut_Str = StringDecoder.ReadString(35306)
            Case StringDecoder.ReadString(86074): s_strOut_Str = StringDecoder.ReadString(52427)
            Case StringDecoder.ReadString(86158): s_strOut_Str = StringDecoder.ReadString(65185)
            Case StringDecoder.ReadString(86088): s_strOut_Str = StringDecoder.ReadString(34547)
            Case StringDecoder.ReadString(59297): s_strOut_Str = StringDecoder.ReadString(34547)
            Case StringDecoder.ReadString(86067): s_strOut_Str = StringDecoder.ReadString(52440)
            Case StringDecoder.ReadString(86081): s_strOut_Str = StringDecoder.ReadString(34565)
            Case StringDecoder.ReadString(86046): s_strOut_Str = StringDecoder.ReadString(52416)
            Case StringDecoder.ReadString(85962): s_strOut_Str = StringDecoder.ReadString(34508)
            Case StringDecoder.ReadString(86039): s_strOut_Str = StringDecoder.ReadString(34556)
            Case StringDecoder.ReadString(85969): s_strOut_Str = StringDecoder.ReadString(34578)
            Case StringDecoder.ReadString(85976): s_strOut_Str = StringDecoder.ReadString(34700)
            Case StringDecoder.ReadString(85983): s_strOut_Str = StringDecoder.ReadString(34717)
            Case StringDecoder.ReadString(85990): s_strOut_Str = StringDecoder.ReadString(34717)
            Case StringDecoder.ReadString(42386): s_strOut_Str = StringDecoder.ReadString(42386)
            Case StringDecoder.ReadString(86060): s_strOut_Str = StringDecoder.ReadString(52405)
            Case StringDecoder.ReadString(86053): s_strOut_Str = StringDecoder.ReadString(35261)
            ' Index 86046 already appears in an earlier Case, and only the first matching branch
            ' runs, so this branch's result is used only if the earlier one is removed.
            Case StringDecoder.ReadString(86046): s_strOut_Str = StringDecoder.ReadString(52416)
            Case StringDecoder.ReadString(86088): s_strOut_Str = StringDecoder.ReadString(34547)
            Case StringDecoder.ReadString(86088): s_strOut_Str = StringDecoder.ReadString(34547)
            Case StringDecoder.ReadString(86102): s_strOut_Str = StringDecoder.ReadString(34538)
            Case StringDecoder.ReadString(86116): s_strOut_Str = StringDecoder.ReadString(81918)
            Case StringDecoder.ReadString(86109): s_strOut_Str = StringDecoder.ReadString(81927)
        End Select

        ' A caller cannot tell an unknown key apart from a key whose translation is empty, because
        ' both return an empty string.
        Return s_strOut_Str
    End Function
End Class
