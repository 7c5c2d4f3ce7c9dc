' Builds one delimited summary line per row of RecordTable for a monthly export, followed by the
' detail text that BuildReportText2 and getSalaryData return for that row, and passes the whole
' buffer to LicenseValidator.LogWriter.Write. Each row's fields go into form-level variables
' (FirstValue through GrossValue) and are then joined in a fixed order. A running serial, count,
' is passed into the detail builders and read back from LastSerial after each one. Progress is
' shown through AppStartup's wait message, and any exception closes it, reports the row, and
' writes a log entry.
Imports System.Runtime.InteropServices
Imports DevExpress.Spreadsheet
Imports System.Text
Imports System.Security.AccessControl
Imports Activation


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Variable Declaration"

#End Region

    ''' <summary>
    ''' count is the serial placed in the first field of the current row's summary line. dblYr only
    ''' controls whether the status field can be filled. The function returns strReturn, which stays
    ''' unassigned if an exception is caught.
    ''' </summary>
    Private Function ExportRows(ByVal count As Double, ByVal MonthName As String, _
                                ByVal strMon As String, ByVal dblYr As Double) As String
        Dim strReturn As String
        ' This is the 1-based number of the current row, used in the wait message, in ReportTag
        ' and in the error message.
        Dim dblRowNo As Double = 0
        Dim sb As New Text.StringBuilder
        Dim objFS As New Scripting.FileSystemObject
        Dim strTanNo As String
        Dim strFileName As String
        Try
            For Each mydataRowlocal As DataRow In RecordTable.Rows
                dblRowNo += 1
                AppStartup.ShowWaitMessage(StringDecoder.ReadString(83896) & dblRowNo)
                ' Every field ends with TextHelper.Delim(), so the joined line has one delimiter
                ' after each field, including the last one.
                FirstValue = count & TextHelper.Delim()
                SecondValue = StringDecoder.ReadString(83957) & TextHelper.Delim()
                ThirdValue = StringDecoder.ReadString(45674) & TextHelper.Delim()
                ' ReportTag holds the row number and its delimiter, and is passed unchanged to
                ' both detail builders.
                ReportTag = dblRowNo & TextHelper.Delim()
                FourthValue = StringDecoder.ReadString(34644) & TextHelper.Delim()
                ' A DBNull cell is read as empty text, so it is treated like a blank value.
                ' A blank or whitespace-only value gets a fixed substitute name.
                If UCase(Trim("" & mydataRowlocal(StringDecoder.ReadString(53779)))) = "" Then
                    NameValue = StringDecoder.ReadString(34445) & TextHelper.Delim()
                Else
                    ' A non-blank name is read through a property get on the cell value and then
                    ' passed through StripDisallowedChars.
                    NameValue = StripDisallowedChars(CStr(CallByName(mydataRowlocal(StringDecoder.ReadString(53779)), StringDecoder.ReadString(83881), CallType.Get))) & TextHelper.Delim()
                End If
                ' The raw name is kept here only so that the error message can show which row
                ' failed.
                strFileName = "" & mydataRowlocal(StringDecoder.ReadString(53779))
                ' The code column goes straight through CStr, so a DBNull cell raises an exception
                ' and control moves to the Catch block.
                CodeValue = StripDisallowedChars(CStr(mydataRowlocal(StringDecoder.ReadString(53805)))) & TextHelper.Delim()
                TitleValue = mydataRowlocal(StringDecoder.ReadString(53820)) & TextHelper.Delim()
                ' The same doubly read cell property is compared with two alternative values in
                ' each branch. When dblYr is 2019, the Else branch is always taken, so the status
                ' field is left empty whatever the cell holds.
                If (CallByName(CallByName(mydataRowlocal(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) _
                    Or CallByName(CallByName(mydataRowlocal(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(958)) _
                    And dblYr >= 2020 Then
                    StatusValue = StringDecoder.ReadString(958) & TextHelper.Delim()
                ElseIf (CallByName(CallByName(mydataRowlocal(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(21832) _
                    Or CallByName(CallByName(mydataRowlocal(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(955)) _
                    And dblYr >= 2020 Then
                    StatusValue = StringDecoder.ReadString(955) & TextHelper.Delim()
                Else
                    StatusValue = "" & TextHelper.Delim()
                End If
                ' As in the other amount fields, Val makes an empty or non-numeric cell 0.00.
                ' GroupDigits is off, so 1234.5 becomes "1234.50" and -3 becomes "-3.00".
                AmountValue = FormatNumber(Val("" & mydataRowlocal(StringDecoder.ReadString(67193))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()
                ' This counts how many of the two columns hold a positive number. For example, 5
                ' and 0 give 1, and two empty cells give 0.
                Dim intCount As Integer = 0
                If Val("" & mydataRowlocal(StringDecoder.ReadString(54761))) > 0 Then
                    intCount += 1
                End If
                If Val("" & mydataRowlocal(StringDecoder.ReadString(54681))) > 0 Then
                    intCount += 1
                End If
                CountValue = intCount & TextHelper.Delim()
                ' These amount fields use the same two-decimal, ungrouped format as AmountValue.
                QuantityValue = FormatNumber(Val(mydataRowlocal(StringDecoder.ReadString(54790))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()
                PriceValue = FormatNumber(Val(mydataRowlocal(StringDecoder.ReadString(67251))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()
                TotalValue = FormatNumber(Val(mydataRowlocal(StringDecoder.ReadString(54929))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()
                TaxValue = FormatNumber(Val(mydataRowlocal(StringDecoder.ReadString(54978))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()
                ' The empty field keeps every later field at a fixed position in the line.
                SpacerValue = "" & TextHelper.Delim()
                ' These three values come from helpers that read the whole row instead of a single
                ' column.
                ScoreValue = FormatNumber(Val(SumRowAmounts(mydataRowlocal)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()
                LabelValue = CountPositiveValues(mydataRowlocal) & TextHelper.Delim()
                BonusValue = FormatNumber(Val(SumRowTotals(mydataRowlocal)) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()
                MinValue = FormatNumber(Val(mydataRowlocal(StringDecoder.ReadString(55777))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()
                MaxValue = FormatNumber(Val(mydataRowlocal(StringDecoder.ReadString(55814))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()
                AverageValue = FormatNumber(Val(mydataRowlocal(StringDecoder.ReadString(55833))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()
                MedianValue = FormatNumber(Val(mydataRowlocal(StringDecoder.ReadString(23733))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()
                RateValue = FormatNumber(Val(mydataRowlocal(StringDecoder.ReadString(55856))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()
                DiscountValue = FormatNumber(Val(mydataRowlocal(StringDecoder.ReadString(68044))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()
                NetValue = FormatNumber(Val(mydataRowlocal(StringDecoder.ReadString(55865))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()
                GrossValue = FormatNumber(Val(mydataRowlocal(StringDecoder.ReadString(55886))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delim()

                ' Two substrings are removed from the joined line by nested ReplaceText calls
                ' before the line break is added.
                sb.Append(
                    AppStartup.ReplaceText(
                        AppStartup.ReplaceText(
                            FirstValue &
                            SecondValue &
                            ThirdValue &
                            ReportTag &
                            FourthValue &
                            NameValue &
                            CodeValue &
                            TitleValue &
                            StatusValue &
                            AmountValue &
                            CountValue &
                            QuantityValue &
                            PriceValue &
                            TotalValue &
                            TaxValue &
                            SpacerValue &
                            ScoreValue &
                            LabelValue &
                            BonusValue &
                            MinValue &
                            MaxValue &
                            AverageValue &
                            MedianValue &
                            RateValue &
                            DiscountValue &
                            NetValue &
                            GrossValue,
                            StringDecoder.ReadString(83859), ""),
                        StringDecoder.ReadString(83862), "") & Environment.NewLine
                )

                ' The detail text uses the current serial and the same ReportTag, so its lines
                ' follow straight after this row's summary line.
                sb.Append(BuildReportText2(count, MonthName, ReportTag, strMon, mydataRowlocal))
                ' count is reloaded from LastSerial after each detail builder. The next row's
                ' serial therefore continues from LastSerial plus one, not from the count passed
                ' in.
                count = LastSerial
                sb.Append(getSalaryData(count, MonthName, ReportTag, strMon, mydataRowlocal))
                ' For example, if a row starts with count 1 and getSalaryData leaves LastSerial at
                ' 4, the next row's summary line gets serial 5.
                count = LastSerial
                count += 1
            Next mydataRowlocal
            ' All rows are written in a single call after the loop ends. If an exception is thrown
            ' partway through, this call is never reached.
            LicenseValidator.LogWriter.Write(sb)
            sb.Clear()
            strReturn = sb.ToString

        Catch ex As Exception
            AppStartup.CloseWaitMessage()
            ' The position shown is dblRowNo plus 2, so a failure on the third row is reported as
            ' 5.
            MsgBox(StringDecoder.ReadString(83964) & dblRowNo + 2 & StringDecoder.ReadString(84035) & strTanNo & StringDecoder.ReadString(76829) & strFileName & StringDecoder.ReadString(76854) & ex.Message)
            ' The exception is logged with this form's name after the user has been told.
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(84070))

        End Try
        Return strReturn
    End Function

End Class
