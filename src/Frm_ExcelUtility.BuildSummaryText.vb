' Builds the detail lines for one row of the form's _rows collection as a single newline-separated
' string. The row index comes from ldthreshhould, and each line takes its serial number from the
' counters argument. AppStartup.VersionText picks the layout. At 2018 or above, up to ten amount
' sections are checked; below that, up to three oldAmount sections are checked. Only sections
' whose amount parses above zero produce a line. Every field gets the value returned by
' TextHelper.GetDTDetailField() appended after it, except the branch field. The serial counter's
' final value is published through LastSerial.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns one line per qualifying section of row CInt(ldthreshhould), in section order, or an
    ''' empty string if none qualify. CInt rounds a fractional index to even, so 2.5 selects row 2.
    ''' With the default of 0, row 0 is used. counters is the serial number before the first line,
    ''' so the first line written gets counters + 1.
    ''' </summary>
    Private Function BuildSummaryText(ByVal counters As Double, ByVal currentYear As String, ByVal cdeductorBranch As String,
                                              ByVal cformNo As String, Optional ByVal ldthreshhould As Double = 0) As String
        ' Runtime errors, such as a row index outside _rows or a version text that CDbl cannot
        ' parse, do not leave the method. Execution carries on with the next statement, and the
        ' caller receives whatever the builder holds at the end.
        On Error Resume Next

        Dim myAxsFileObj As Scripting.FileSystemObject
        myAxsFileObj = New Scripting.FileSystemObject

        ' totalLine numbers lines within this call only and always restarts at 1. counters
        ' continues from the caller's value, so the two numbering columns differ whenever counters
        ' is not zero on entry.
        Dim totalLine As Double
        Dim tmpRefrenceId, PaymentDate, AckNum, DateofFurnishingState, NatureofRemittance, DateofDtl, InterestAfterTax, InterestBeforeTax, InterestAfterTax2, InterestBeforeTax2 As String

        ' Every line produced by either branch is appended to this builder. Nothing else is
        ' accumulated.
        Dim SBDetails As New System.Text.StringBuilder()

        ' Line numbering starts at 1 and advances only after a line is actually appended, so
        ' skipped sections leave no gaps. For example, if only sections 2 and 4 qualify, they get
        ' line numbers 1 and 2.
        totalLine = 1
        ' VersionText is converted to a number on each comparison here and in the override checks
        ' below. For example, "2019" takes the ten-section layout but fails the later 2020 test,
        ' so its amounts are always printed as numbers.
        If CDbl(AppStartup.VersionText) >= 2018 Then

            ' Val reads only the leading numeric part of the text, so empty text, non-numeric text
            ' or a negative value skips the section. For example, "1,500" parses as 1 and still
            ' qualifies, while "abc" parses as 0 and is skipped.
            If Val(_rows(CInt(ldthreshhould)).amount1) > 0 Then
                ' The serial increments before use. With counters = 12 on entry, the first
                ' qualifying section is written as serial 13, the next as 14, and so on.
                counters = counters + 1
                tmpRefrenceId = counters & TextHelper.GetDTDetailField()
                ' Every line in both layouts uses the same decoded value for id 1070 in this
                ' column.
                PaymentDate = StringDecoder.ReadString(1070) & TextHelper.GetDTDetailField()
                ' The currentYear argument is copied into each line unchanged.
                AckNum = currentYear & TextHelper.GetDTDetailField()
                ' The branch value is appended exactly as passed, with no GetDTDetailField value
                ' after it. Whatever the caller supplies sits directly against the line-number
                ' field that follows.
                DateofFurnishingState = cdeductorBranch
                ' The per-call line number, not the serial, goes into this column.
                NatureofRemittance = totalLine & TextHelper.GetDTDetailField()
                ' Each section has its own decoded label id. This section uses 1110, which the
                ' third old-layout section also uses.
                DateofDtl = StringDecoder.ReadString(1110) & TextHelper.GetDTDetailField()

                ' The override applies when two conditions both hold: the row's trimmed,
                ' upper-cased bank/state text equals decoded id 35730, and the version is 2020 or
                ' later. Both sides of And are always evaluated. When it applies, the decoded
                ' value for id 1013 replaces all three value columns of this section.
                If _rows(CInt(ldthreshhould)).nameOftheBankStatePoTime.Trim().ToUpper() = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                    InterestAfterTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                    InterestAfterTax2 = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                Else
                    ' FormatNumber with 2 decimals, a leading zero, no parentheses and no grouping
                    ' turns "1234.5" into "1234.50" and ".5" into "0.50". A value Val cannot read
                    ' becomes "0.00".
                    InterestAfterTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).baseAmount1), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).amount1), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                    ' Sections 1, 9 and 10 fill the third value column from the row's matching tax
                    ' field. The other sections of this layout leave that column empty.
                    InterestAfterTax2 = FormatNumber(Val(_rows(CInt(ldthreshhould)).tax1), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                End If
                ' Fields are written in a fixed order: serial, the 1070 value, year, branch, line
                ' number, section label, then three value columns, followed by a newline.
                ' InterestBeforeTax2 is concatenated last.
                SBDetails.Append(tmpRefrenceId & PaymentDate & AckNum & DateofFurnishingState & NatureofRemittance & DateofDtl _
                    & InterestAfterTax & InterestBeforeTax & InterestAfterTax2 & InterestBeforeTax2 & Environment.NewLine)
                ' The line counter advances only inside the qualifying block, which keeps line
                ' numbers consecutive across the sections actually written.
                totalLine = totalLine + 1
            End If

            ' Sections 2 through 8 write base and amount values but no tax value. Their third
            ' column is set after the override decision, so it stays empty either way.
            If Val(_rows(CInt(ldthreshhould)).amount2) > 0 Then
                counters = counters + 1
                tmpRefrenceId = counters & TextHelper.GetDTDetailField()
                PaymentDate = StringDecoder.ReadString(1070) & TextHelper.GetDTDetailField()
                AckNum = currentYear & TextHelper.GetDTDetailField()
                DateofFurnishingState = cdeductorBranch
                NatureofRemittance = totalLine & TextHelper.GetDTDetailField()
                ' Section 2 is labelled with decoded id 1123.
                DateofDtl = StringDecoder.ReadString(1123) & TextHelper.GetDTDetailField()

                ' Unlike sections 1, 9 and 10, this override replaces only the first two value
                ' columns, because the third is always empty here.
                If _rows(CInt(ldthreshhould)).nameOftheBankStatePoTime.Trim().ToUpper() = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                    InterestAfterTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                Else
                    InterestAfterTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).baseAmount2), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).amount2), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                End If
                ' An empty column still gets its GetDTDetailField suffix, so every line carries
                ' the same number of value columns.
                InterestAfterTax2 = "" & TextHelper.GetDTDetailField()
                SBDetails.Append(tmpRefrenceId & PaymentDate & AckNum & DateofFurnishingState & NatureofRemittance & DateofDtl _
                    & InterestAfterTax & InterestBeforeTax & InterestAfterTax2 & InterestBeforeTax2 & Environment.NewLine)
                totalLine = totalLine + 1
            End If

            ' Section 3 follows the section 2 pattern using baseAmount3 and amount3, labelled with
            ' decoded id 1130.
            If Val(_rows(CInt(ldthreshhould)).amount3) > 0 Then
                counters = counters + 1
                tmpRefrenceId = counters & TextHelper.GetDTDetailField()
                PaymentDate = StringDecoder.ReadString(1070) & TextHelper.GetDTDetailField()
                AckNum = currentYear & TextHelper.GetDTDetailField()
                DateofFurnishingState = cdeductorBranch
                NatureofRemittance = totalLine & TextHelper.GetDTDetailField()
                ' The label ids differ between sections. Reordering these blocks changes which
                ' label follows which line number.
                DateofDtl = StringDecoder.ReadString(1130) & TextHelper.GetDTDetailField()

                If _rows(CInt(ldthreshhould)).nameOftheBankStatePoTime.Trim().ToUpper() = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                    InterestAfterTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                Else
                    InterestAfterTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).baseAmount3), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).amount3), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                End If
                InterestAfterTax2 = "" & TextHelper.GetDTDetailField()
                SBDetails.Append(tmpRefrenceId & PaymentDate & AckNum & DateofFurnishingState & NatureofRemittance & DateofDtl _
                    & InterestAfterTax & InterestBeforeTax & InterestAfterTax2 & InterestBeforeTax2 & Environment.NewLine)
                totalLine = totalLine + 1
            End If

            ' Section 4 reads baseAmount4 and amount4 and is labelled with decoded id 1141.
            If Val(_rows(CInt(ldthreshhould)).amount4) > 0 Then
                counters = counters + 1
                tmpRefrenceId = counters & TextHelper.GetDTDetailField()
                PaymentDate = StringDecoder.ReadString(1070) & TextHelper.GetDTDetailField()
                AckNum = currentYear & TextHelper.GetDTDetailField()
                DateofFurnishingState = cdeductorBranch
                NatureofRemittance = totalLine & TextHelper.GetDTDetailField()
                DateofDtl = StringDecoder.ReadString(1141) & TextHelper.GetDTDetailField()

                If _rows(CInt(ldthreshhould)).nameOftheBankStatePoTime.Trim().ToUpper() = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                    InterestAfterTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                Else
                    InterestAfterTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).baseAmount4), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).amount4), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                End If
                InterestAfterTax2 = "" & TextHelper.GetDTDetailField()
                SBDetails.Append(tmpRefrenceId & PaymentDate & AckNum & DateofFurnishingState & NatureofRemittance & DateofDtl _
                    & InterestAfterTax & InterestBeforeTax & InterestAfterTax2 & InterestBeforeTax2 & Environment.NewLine)
                totalLine = totalLine + 1
            End If

            ' Section 5 reads baseAmount5 and amount5 and is labelled with decoded id 1158.
            If Val(_rows(CInt(ldthreshhould)).amount5) > 0 Then
                counters = counters + 1
                tmpRefrenceId = counters & TextHelper.GetDTDetailField()
                PaymentDate = StringDecoder.ReadString(1070) & TextHelper.GetDTDetailField()
                AckNum = currentYear & TextHelper.GetDTDetailField()
                DateofFurnishingState = cdeductorBranch
                NatureofRemittance = totalLine & TextHelper.GetDTDetailField()
                DateofDtl = StringDecoder.ReadString(1158) & TextHelper.GetDTDetailField()

                If _rows(CInt(ldthreshhould)).nameOftheBankStatePoTime.Trim().ToUpper() = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                    InterestAfterTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                Else
                    InterestAfterTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).baseAmount5), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).amount5), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                End If
                InterestAfterTax2 = "" & TextHelper.GetDTDetailField()
                SBDetails.Append(tmpRefrenceId & PaymentDate & AckNum & DateofFurnishingState & NatureofRemittance & DateofDtl _
                    & InterestAfterTax & InterestBeforeTax & InterestAfterTax2 & InterestBeforeTax2 & Environment.NewLine)
                totalLine = totalLine + 1
            End If

            ' Section 6 has no override check. Its base and amount columns are always formatted
            ' numbers, whatever the bank/state text or version.
            If Val(_rows(CInt(ldthreshhould)).amount6) > 0 Then
                counters = counters + 1
                tmpRefrenceId = counters & TextHelper.GetDTDetailField()
                PaymentDate = StringDecoder.ReadString(1070) & TextHelper.GetDTDetailField()
                AckNum = currentYear & TextHelper.GetDTDetailField()
                DateofFurnishingState = cdeductorBranch
                NatureofRemittance = totalLine & TextHelper.GetDTDetailField()
                DateofDtl = StringDecoder.ReadString(1177) & TextHelper.GetDTDetailField()
                ' The numbers come from the same Val and FormatNumber path as the other sections.
                ' For example, baseAmount6 "250" becomes "250.00".
                InterestAfterTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).baseAmount6), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                InterestBeforeTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).amount6), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                InterestAfterTax2 = "" & TextHelper.GetDTDetailField()
                SBDetails.Append(tmpRefrenceId & PaymentDate & AckNum & DateofFurnishingState & NatureofRemittance & DateofDtl _
                    & InterestAfterTax & InterestBeforeTax & InterestAfterTax2 & InterestBeforeTax2 & Environment.NewLine)
                totalLine = totalLine + 1
            End If

            ' Section 7 reads baseAmount7 and amount7, labelled with decoded id 1194, and has the
            ' override check.
            If Val(_rows(CInt(ldthreshhould)).amount7) > 0 Then
                counters = counters + 1
                tmpRefrenceId = counters & TextHelper.GetDTDetailField()
                PaymentDate = StringDecoder.ReadString(1070) & TextHelper.GetDTDetailField()
                AckNum = currentYear & TextHelper.GetDTDetailField()
                DateofFurnishingState = cdeductorBranch
                NatureofRemittance = totalLine & TextHelper.GetDTDetailField()
                DateofDtl = StringDecoder.ReadString(1194) & TextHelper.GetDTDetailField()

                If _rows(CInt(ldthreshhould)).nameOftheBankStatePoTime.Trim().ToUpper() = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                    InterestAfterTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                Else
                    InterestAfterTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).baseAmount7), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).amount7), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                End If
                InterestAfterTax2 = "" & TextHelper.GetDTDetailField()
                SBDetails.Append(tmpRefrenceId & PaymentDate & AckNum & DateofFurnishingState & NatureofRemittance & DateofDtl _
                    & InterestAfterTax & InterestBeforeTax & InterestAfterTax2 & InterestBeforeTax2 & Environment.NewLine)
                totalLine = totalLine + 1
            End If

            ' Section 8 reads baseAmount8 and amount8, labelled with decoded id 1201, and has the
            ' override check.
            If Val(_rows(CInt(ldthreshhould)).amount8) > 0 Then
                counters = counters + 1
                tmpRefrenceId = counters & TextHelper.GetDTDetailField()
                PaymentDate = StringDecoder.ReadString(1070) & TextHelper.GetDTDetailField()
                AckNum = currentYear & TextHelper.GetDTDetailField()
                DateofFurnishingState = cdeductorBranch
                NatureofRemittance = totalLine & TextHelper.GetDTDetailField()
                DateofDtl = StringDecoder.ReadString(1201) & TextHelper.GetDTDetailField()

                If _rows(CInt(ldthreshhould)).nameOftheBankStatePoTime.Trim().ToUpper() = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                    InterestAfterTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                Else
                    InterestAfterTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).baseAmount8), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).amount8), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                End If
                InterestAfterTax2 = "" & TextHelper.GetDTDetailField()
                SBDetails.Append(tmpRefrenceId & PaymentDate & AckNum & DateofFurnishingState & NatureofRemittance & DateofDtl _
                    & InterestAfterTax & InterestBeforeTax & InterestAfterTax2 & InterestBeforeTax2 & Environment.NewLine)
                totalLine = totalLine + 1
            End If

            ' Section 9 is one of the three sections with a tax column, so its override replaces
            ' all three value columns.
            If Val(_rows(CInt(ldthreshhould)).amount9) > 0 Then
                counters = counters + 1
                tmpRefrenceId = counters & TextHelper.GetDTDetailField()
                PaymentDate = StringDecoder.ReadString(1070) & TextHelper.GetDTDetailField()
                AckNum = currentYear & TextHelper.GetDTDetailField()
                DateofFurnishingState = cdeductorBranch
                NatureofRemittance = totalLine & TextHelper.GetDTDetailField()
                DateofDtl = StringDecoder.ReadString(1208) & TextHelper.GetDTDetailField()

                If _rows(CInt(ldthreshhould)).nameOftheBankStatePoTime.Trim().ToUpper() = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                    InterestAfterTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                    InterestAfterTax2 = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                Else
                    InterestAfterTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).baseAmount9), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).amount9), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                    ' tax9 is formatted like the other amounts. For example, "18" is written as
                    ' "18.00".
                    InterestAfterTax2 = FormatNumber(Val(_rows(CInt(ldthreshhould)).tax9), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                End If
                SBDetails.Append(tmpRefrenceId & PaymentDate & AckNum & DateofFurnishingState & NatureofRemittance & DateofDtl _
                    & InterestAfterTax & InterestBeforeTax & InterestAfterTax2 & InterestBeforeTax2 & Environment.NewLine)
                totalLine = totalLine + 1
            End If

            ' Section 10 is the last section of this layout and mirrors section 9, reading
            ' baseAmount10, amount10 and tax10 under decoded label id 1215.
            If Val(_rows(CInt(ldthreshhould)).amount10) > 0 Then
                counters = counters + 1
                tmpRefrenceId = counters & TextHelper.GetDTDetailField()
                PaymentDate = StringDecoder.ReadString(1070) & TextHelper.GetDTDetailField()
                AckNum = currentYear & TextHelper.GetDTDetailField()
                DateofFurnishingState = cdeductorBranch
                NatureofRemittance = totalLine & TextHelper.GetDTDetailField()
                DateofDtl = StringDecoder.ReadString(1215) & TextHelper.GetDTDetailField()

                If _rows(CInt(ldthreshhould)).nameOftheBankStatePoTime.Trim().ToUpper() = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                    InterestAfterTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                    InterestAfterTax2 = StringDecoder.ReadString(1013) & TextHelper.GetDTDetailField()
                Else
                    InterestAfterTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).baseAmount10), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                    InterestBeforeTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).amount10), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                    InterestAfterTax2 = FormatNumber(Val(_rows(CInt(ldthreshhould)).tax10), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                End If
                SBDetails.Append(tmpRefrenceId & PaymentDate & AckNum & DateofFurnishingState & NatureofRemittance & DateofDtl _
                    & InterestAfterTax & InterestBeforeTax & InterestAfterTax2 & InterestBeforeTax2 & Environment.NewLine)
                totalLine = totalLine + 1
            End If

            ' counters is passed ByVal, so the caller's variable never sees the increments.
            ' The last serial number used reaches the caller only through LastSerial. For
            ' example, counters = 5 with sections 1 and 3 non-zero writes serials 6 and 7 and
            ' leaves LastSerial at 7.
            LastSerial = counters
        Else
            ' In the older layout, at most three lines are produced. Each is keyed on one
            ' oldAmount field, and no override or bank/state check is applied.
            If Val(_rows(CInt(ldthreshhould)).oldAmount1) > 0 Then
                counters = counters + 1
                tmpRefrenceId = counters & TextHelper.GetDTDetailField()
                PaymentDate = StringDecoder.ReadString(1070) & TextHelper.GetDTDetailField()
                AckNum = currentYear & TextHelper.GetDTDetailField()
                DateofFurnishingState = cdeductorBranch
                NatureofRemittance = totalLine & TextHelper.GetDTDetailField()
                ' The old-layout labels are decoded ids 1077, 1088 and 1110, in section order.
                DateofDtl = StringDecoder.ReadString(1077) & TextHelper.GetDTDetailField()
                ' The single old amount goes into the first value column. It is formatted to two
                ' decimals, so "75" becomes "75.00".
                InterestAfterTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).oldAmount1), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                ' The second and third value columns are written empty but keep their suffixes.
                ' Old-layout lines therefore have the same field count as new-layout lines.
                InterestBeforeTax = "" & TextHelper.GetDTDetailField()
                InterestAfterTax2 = "" & TextHelper.GetDTDetailField()
                SBDetails.Append(tmpRefrenceId & PaymentDate & AckNum & DateofFurnishingState & NatureofRemittance & DateofDtl _
                    & InterestAfterTax & InterestBeforeTax & InterestAfterTax2 & InterestBeforeTax2 & Environment.NewLine)
                totalLine = totalLine + 1
            End If

            ' The second old section reads oldAmount2 and follows the same single-value pattern.
            If Val(_rows(CInt(ldthreshhould)).oldAmount2) > 0 Then
                counters = counters + 1
                tmpRefrenceId = counters & TextHelper.GetDTDetailField()
                PaymentDate = StringDecoder.ReadString(1070) & TextHelper.GetDTDetailField()
                AckNum = currentYear & TextHelper.GetDTDetailField()
                DateofFurnishingState = cdeductorBranch
                NatureofRemittance = totalLine & TextHelper.GetDTDetailField()
                DateofDtl = StringDecoder.ReadString(1088) & TextHelper.GetDTDetailField()
                InterestAfterTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).oldAmount2), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                InterestBeforeTax = "" & TextHelper.GetDTDetailField()
                InterestAfterTax2 = "" & TextHelper.GetDTDetailField()
                SBDetails.Append(tmpRefrenceId & PaymentDate & AckNum & DateofFurnishingState & NatureofRemittance & DateofDtl _
                    & InterestAfterTax & InterestBeforeTax & InterestAfterTax2 & InterestBeforeTax2 & Environment.NewLine)
                totalLine = totalLine + 1
            End If

            ' The third old section reads oldAmount3. Its label shares decoded id 1110 with the
            ' first section of the newer layout.
            If Val(_rows(CInt(ldthreshhould)).oldAmount3) > 0 Then
                counters = counters + 1
                tmpRefrenceId = counters & TextHelper.GetDTDetailField()
                PaymentDate = StringDecoder.ReadString(1070) & TextHelper.GetDTDetailField()
                AckNum = currentYear & TextHelper.GetDTDetailField()
                DateofFurnishingState = cdeductorBranch
                NatureofRemittance = totalLine & TextHelper.GetDTDetailField()
                DateofDtl = StringDecoder.ReadString(1110) & TextHelper.GetDTDetailField()
                InterestAfterTax = FormatNumber(Val(_rows(CInt(ldthreshhould)).oldAmount3), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetDTDetailField()
                InterestBeforeTax = "" & TextHelper.GetDTDetailField()
                InterestAfterTax2 = "" & TextHelper.GetDTDetailField()
                SBDetails.Append(tmpRefrenceId & PaymentDate & AckNum & DateofFurnishingState & NatureofRemittance & DateofDtl _
                    & InterestAfterTax & InterestBeforeTax & InterestAfterTax2 & InterestBeforeTax2 & Environment.NewLine)
                totalLine = totalLine + 1
            End If
        End If

        ' Both branches finish here, so LastSerial is set even when no line was written. In
        ' that case it simply equals the incoming counters.
        LastSerial = counters

        ' The text ends with a newline after its last line, or is empty when no section qualified.
        Return SBDetails.ToString()
    End Function

End Class
