' Turns the form's _sourceTable into delimited text, one line per kept row, and passes the text in
' batches to LicenseValidator.LogWriter. Each field is first stored on the shared _currentChallan
' record and then appended to the line, so after a run that record holds the last row's values. A
' row type column decides, field by field, whether a value is copied, reformatted or left blank,
' and the financial year turns some fields on or off. Numbering uses the shared
' RowCounter.RecordNumber and a local sequence, and a pre-scan may set _isTemplateLoaded.
Imports Scripting
Imports Activation
Imports Microsoft.VisualBasic.CompilerServices

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one delimited line for each kept row of _sourceTable and writes the lines through
    ''' LicenseValidator.LogWriter in batches. financialYear is a String but is compared with
    ''' numbers below, so it must hold a numeric year. A non-numeric year throws, and the Catch
    ''' then shows the error and the function returns Nothing. startSequence seeds the running
    ''' sequence, so numbering can continue from an earlier run.
    ''' </summary>
    Private Function BuildReportText3(ByVal taxAmount As Double, ByVal challanSerial As Double, ByVal financialYear As String, ByVal startSequence As Double) As String
        Dim contents As String
        ' output collects finished lines between writes to LogWriter; it is cleared after each
        ' write.
        Dim output As New System.Text.StringBuilder
        ' pendingCount counts the lines appended since the last write. It is a Double but only
        ' ever holds whole numbers.
        Dim pendingCount As Double
        Dim fso As Scripting.FileSystemObject
        fso = New Scripting.FileSystemObject
        ' sequence numbers only the rows of the 50190 type. For example, with startSequence 5 the
        ' first such row gets 6 and the next gets 7, while rows of other types keep their stored
        ' quantity.
        Dim sequence As Double
        sequence = startSequence
        ' A non-deleted row whose filter cell is present and equal to 0 sets _isTemplateLoaded to
        ' True; this method sets the flag but never clears it. Because AndAlso tests IsNull first,
        ' a DBNull cell is never compared with 0.
        Dim zeroRows = From zeroRow In _sourceTable Where zeroRow.RowState <> DataRowState.Deleted AndAlso Not zeroRow.IsNull(StringDecoder.ReadString(15639)) AndAlso zeroRow(StringDecoder.ReadString(15639)) = 0 Select zeroRow
        For Each foundRow As DataRow In zeroRows
            If foundRow(StringDecoder.ReadString(15639)) = 0 Then
                _isTemplateLoaded = True
                Exit For
            End If
        Next
        ' Deleted rows are left out because reading their fields would throw
        ' DeletedRowInaccessibleException.
        Dim reportRows = From reportRow In _sourceTable Where reportRow.RowState <> DataRowState.Deleted Select reportRow

        ' An exception from any row ends the whole build. The Catch then shows the error and
        ' returns Nothing, and batches already written stay written.
        Try
            For Each r As DataRow In reportRows

                ' Rows with a positive filter value are skipped. Prefixing "" turns DBNull into an
                ' empty string, and Val of empty or non-numeric text is 0, so such rows are kept.
                ' Val("12abc") is 12, so that row is skipped.
                If Val("" & r(StringDecoder.ReadString(15639))) > 0 Then
                    Continue For
                End If
                contents = ""


                ' RecordNumber is not reset here, so line numbers continue from any earlier run
                ' that used the same counter. It counts only rows that pass the filter.
                RowCounter.RecordNumber += 1
                ' Every field is stored on _currentChallan and appended with a trailing
                ' TextHelper.Delimiter. The field order is therefore fixed, and the last field
                ' also ends in a delimiter.
                With _currentChallan
                    .RowNumber = RowCounter.RecordNumber
                    contents += .RowNumber & TextHelper.Delimiter

                    .Header = StringDecoder.ReadString(961)
                    contents += .Header & TextHelper.Delimiter

                    ' The code field takes the form-level _totalAmount and the ordinal takes
                    ' challanSerial, so both values repeat on every line of a run.
                    .Code = _totalAmount
                    contents += .Code & TextHelper.Delimiter
                    .Ordinal = challanSerial
                    contents += .Ordinal & TextHelper.Delimiter

                    If r(StringDecoder.ReadString(58298)) = 8 Or r(StringDecoder.ReadString(58298)) = 9 Then
                        Dim here As Boolean = (r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190))

                    End If

                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        sequence += 1
                        .Quantity = sequence
                    Else
                        ' Rows of other types copy the quantity cell as it is, and the sequence
                        ' does not move.
                        .Quantity = r(StringDecoder.ReadString(24119))

                    End If
                    contents += .Quantity & TextHelper.Delimiter

                    ' A row with none of these three type values gets an empty status field, so
                    ' later fields keep their places.
                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52093) Then
                        .StatusText = StringDecoder.ReadString(29815)
                        contents += .StatusText & TextHelper.Delimiter

                    ElseIf r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                        .StatusText = StringDecoder.ReadString(34671)
                        contents += .StatusText & TextHelper.Delimiter
                    ElseIf r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        .StatusText = StringDecoder.ReadString(34644)
                        contents += .StatusText & TextHelper.Delimiter
                    Else
                        .StatusText = ""
                        contents += .StatusText & TextHelper.Delimiter
                    End If

                    .ShortCode = ""
                    contents += .ShortCode & TextHelper.Delimiter

                    ' The 52274 type gets an empty description; every other type copies the
                    ' description cell.
                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                        .Description = ""
                        contents += .Description & TextHelper.Delimiter
                    Else
                        .Description = r(StringDecoder.ReadString(57694))
                        contents += .Description & TextHelper.Delimiter
                    End If

                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        .Name2 = ""
                        contents += .Name2 & TextHelper.Delimiter
                    Else
                        ' The space-replaced value is used only when RowExists accepts it.
                        ' Otherwise the fallback cell is used, and "" & turns DBNull into an empty
                        ' string.
                        If RowExists(SpaceReplace(r(StringDecoder.ReadString(57719)))) Then
                            .Name2 = SpaceReplace(r(StringDecoder.ReadString(57719)))
                        Else
                            .Name2 = "" & r(StringDecoder.ReadString(58553))
                        End If
                        contents += .Name2 & TextHelper.Delimiter

                    End If

                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        .Owner = SpaceReplace(r(StringDecoder.ReadString(57719)))
                    Else
                        .Owner = SpaceReplace(r(StringDecoder.ReadString(57719)))
                    End If
                    contents += .Owner & TextHelper.Delimiter

                    ' Notes is blank for the 50190 type. For other types it is the 57781 cell
                    ' passed to FormatAmountToWidth with width 10.
                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        .Notes = ""
                    Else
                        .Notes = AppStartup.FormatAmountToWidth("" & r(StringDecoder.ReadString(57781)), 10)
                    End If
                    contents += .Notes & TextHelper.Delimiter

                    ' The 50190 and 52093 types always format the 57764 cell. The 52274 type
                    ' formats the 57781 cell whenever it is non-empty. Any other type formats the
                    ' 57764 cell only when the 57781 cell has text left after Trim. So a cell
                    ' holding "  " gives another type an empty tag, while the 52274 type would
                    ' pass the spaces to FormatAmountToWidth.
                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Or r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52093) Then
                        .Tag = AppStartup.FormatAmountToWidth(r(StringDecoder.ReadString(57764)), 10)
                    Else
                        If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                            If Len("" & r(StringDecoder.ReadString(57781))) > 0 Then
                                .Tag = AppStartup.FormatAmountToWidth("" & r(StringDecoder.ReadString(57781)), 10)
                            Else
                                .Tag = ""
                            End If
                        Else
                            If Len(Trim("" & r(StringDecoder.ReadString(57781)))) > 0 Then
                                .Tag = AppStartup.FormatAmountToWidth(r(StringDecoder.ReadString(57764)), 10)
                            Else
                                .Tag = ""
                            End If

                        End If

                    End If
                    contents += .Tag & TextHelper.Delimiter
                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                        .Reference = ""
                        contents += .Reference & TextHelper.Delimiter
                    Else
                        ' The reference cell goes through StripDisallowedChars. The 52274 type
                        ' gets an empty field instead.
                        .Reference = StripDisallowedChars("" & r(StringDecoder.ReadString(57820)))
                        contents += .Reference & TextHelper.Delimiter
                    End If


                    ' FormatNumber keeps two decimals and a leading zero, with no digit grouping.
                    ' In a culture that uses "." as the decimal separator, a cell holding 1234.5
                    ' becomes "1234.50", and an empty or non-numeric cell becomes "0.00".
                    .Weight = FormatNumber(Val("" & r(StringDecoder.ReadString(15639))), 2, TriState.True, TriState.False, TriState.False)
                    contents += .Weight & TextHelper.Delimiter

                    .Width2 = FormatNumber(Val("" & r(StringDecoder.ReadString(23733))), 2, TriState.True, TriState.False, TriState.False)
                    contents += .Width2 & TextHelper.Delimiter

                    .Height = FormatNumber(Val("" & r(StringDecoder.ReadString(52717))), 2, TriState.True, TriState.False, TriState.False)
                    contents += .Height & TextHelper.Delimiter
                    .Total = FormatNumber(Val("" & r(StringDecoder.ReadString(58095))), 2, TriState.True, TriState.False, TriState.False)
                    contents += .Total & TextHelper.Delimiter

                    ' Discount is blank for the 50190 type; other types get the formatted 85893
                    ' cell.
                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        .Discount = ""
                        contents += .Discount & TextHelper.Delimiter
                    Else
                        .Discount = FormatNumber(Val("" & r(StringDecoder.ReadString(85893))), 2, TriState.True, TriState.False, TriState.False)
                        contents += .Discount & TextHelper.Delimiter
                    End If

                    ' Both branches format the same tax cell, so every row type gets a two-decimal
                    ' tax field.
                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        .Tax = FormatNumber(Val("" & r(StringDecoder.ReadString(23811))), 2, TriState.True, TriState.False, TriState.False)
                        contents += .Tax & TextHelper.Delimiter
                    Else
                        ' As in the branch above, an empty or non-numeric cell becomes 0.00.
                        .Tax = FormatNumber(Val("" & r(StringDecoder.ReadString(23811))), 2, TriState.True, TriState.False, TriState.False)
                        contents += .Tax & TextHelper.Delimiter
                    End If
                    ' Subtotal is blank for the 50190 type and formatted to two decimals for the
                    ' others.
                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        .Subtotal = ""
                        contents += .Subtotal & TextHelper.Delimiter
                    Else
                        .Subtotal = FormatNumber(Val("" & r(StringDecoder.ReadString(53457))), 2, TriState.True, TriState.False, TriState.False)
                        contents += .Subtotal & TextHelper.Delimiter
                    End If

                    ' Remarks is blank for the 52274 type. For other types it is the 57892 cell
                    ' with two decimals.
                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                        .Remarks = ""
                    Else
                        .Remarks = FormatNumber(Val("" & r(StringDecoder.ReadString(57892))), 2, TriState.True, TriState.False, TriState.False)
                    End If
                    contents += .Remarks & TextHelper.Delimiter


                    ' Rate follows the same rule as remarks: blank for the 52274 type, otherwise
                    ' two decimals.
                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                        .Rate = ""
                        contents += .Rate & TextHelper.Delimiter
                    Else
                        .Rate = FormatNumber(Val("" & r(StringDecoder.ReadString(57849))), 2, TriState.True, TriState.False, TriState.False)
                        contents += .Rate & TextHelper.Delimiter
                    End If

                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                        .DueDate = ""
                    Else
                        ' CDate of an empty or non-date cell throws, which ends the whole build
                        ' through the Catch. Only rows of the 52274 type skip this conversion.
                        .DueDate = FormatDateKey(CDate("" & r(StringDecoder.ReadString(57935))))
                    End If
                    contents += .DueDate & TextHelper.Delimiter

                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                        .StartDate = ""
                        contents += .StartDate & TextHelper.Delimiter
                    Else
                        ' The start date is filled only when the formatted total is positive. Val
                        ' reads "1234.50" as 1234.5 because no grouping separators were written,
                        ' whereas "1,234.50" would read as 1. A zero total leaves the start date
                        ' empty without parsing its cell, so a blank date cell throws only when
                        ' the total is positive.
                        If Val(.Total) > 0 Then
                            .StartDate = FormatDateKey(CDate("" & r(StringDecoder.ReadString(58144))))
                        Else
                            .StartDate = ""
                        End If
                        contents += .StartDate & TextHelper.Delimiter
                    End If
                    .EndDate = ""
                    contents += .EndDate & TextHelper.Delimiter

                    If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                        .Category = ""
                        contents += .Category & TextHelper.Delimiter

                    Else
                        ' Category keeps four decimals, so 0.5 becomes "0.5000".
                        .Category = FormatNumber(Val("" & r(StringDecoder.ReadString(58011))), 4, TriState.True, TriState.False, TriState.False)
                        contents += .Category & TextHelper.Delimiter
                    End If

                    .Channel = ""
                    contents += .Channel & TextHelper.Delimiter

                    ' Comparing the String year with a number converts the year to a number, so
                    ' "2013" > 2012 holds. From 2013 on the region is always blank. Up to 2012 it
                    ' comes from the 57978 cell, except for the 52274 type.
                    If financialYear > 2012 Then
                        .Region = ""
                        contents += .Region & TextHelper.Delimiter

                    Else
                        If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                            .Region = ""
                            contents += .Region & TextHelper.Delimiter
                        Else
                            .Region = "" & r(StringDecoder.ReadString(57978))
                            contents += .Region & TextHelper.Delimiter
                        End If
                    End If

                    .Prefix = ""
                    contents += .Prefix & TextHelper.Delimiter
                    ' This test reads the status text set above, so it relies on the status branch
                    ' having run first. Or does not short-circuit, so the late-bound Strings call
                    ' on the unit cell runs three times. The unit is blanked when the result
                    ' equals any of the three compared strings.
                    If .StatusText = StringDecoder.ReadString(34671) Then
                        If NewLateBinding.LateGet(Nothing, GetType(Strings), StringDecoder.ReadString(264), New Object() {"" & r(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(34644) Or NewLateBinding.LateGet(Nothing, GetType(Strings), StringDecoder.ReadString(264), New Object() {"" & r(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(34641) Or NewLateBinding.LateGet(Nothing, GetType(Strings), StringDecoder.ReadString(264), New Object() {"" & r(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(958) Then
                            .Unit = ""
                        Else
                            .Unit = "" & r(StringDecoder.ReadString(58329))
                        End If
                    Else
                        .Unit = "" & r(StringDecoder.ReadString(58329))
                    End If
                    contents += .Unit & TextHelper.Delimiter
                    ' Suffix and Comment are filled only from 2017 on, and only for rows whose
                    ' 57719 cell matches one of three values. The comment cell is kept only when
                    ' the trimmed suffix equals the 958 string. Every path appends both fields, so
                    ' the field count stays the same.
                    If financialYear >= 2017 Then
                        If r(StringDecoder.ReadString(57719)) = StringDecoder.ReadString(34487) Or r(StringDecoder.ReadString(57719)) = StringDecoder.ReadString(34466) Or r(StringDecoder.ReadString(57719)) = StringDecoder.ReadString(34445) Then
                            If Trim("" & r(StringDecoder.ReadString(59163))) = StringDecoder.ReadString(958) Then
                                .Suffix = Trim("" & r(StringDecoder.ReadString(59163)))
                                .Comment = Trim("" & r(StringDecoder.ReadString(59204)))
                                contents += .Suffix & TextHelper.Delimiter
                                contents += .Comment & TextHelper.Delimiter

                            Else
                                .Suffix = Trim("" & r(StringDecoder.ReadString(59163)))
                                .Comment = ""
                                contents += .Suffix & TextHelper.Delimiter
                                contents += .Comment & TextHelper.Delimiter

                            End If
                        Else
                            .Suffix = ""
                            contents += .Suffix & TextHelper.Delimiter
                            .Comment = ""
                            contents += .Comment & TextHelper.Delimiter

                        End If
                    Else
                        .Suffix = ""
                        contents += .Suffix & TextHelper.Delimiter
                        .Comment = ""
                        contents += .Comment & TextHelper.Delimiter

                    End If

                    ' Phone and email are filled only after 2012 and not for the 52274 type. The
                    ' phone is trimmed, but the email is copied as it is.
                    If financialYear > 2012 Then
                        If r(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                            .Phone = ""
                            .Email = ""
                        Else
                            .Phone = Trim("" & r(StringDecoder.ReadString(52677)))
                            .Email = "" & r(StringDecoder.ReadString(58709))
                        End If
                    Else
                        .Phone = ""
                        .Email = ""
                    End If
                    contents += .Phone & TextHelper.Delimiter
                    contents += .Email & TextHelper.Delimiter


                    ' Street gets one of two fixed strings only when the trimmed, upper-cased unit
                    ' cell matches one of two values. The choice between them rests on the same
                    ' 59052 test that decides City and Zip below.
                    If Trim("" & r(StringDecoder.ReadString(58329))).ToUpper = StringDecoder.ReadString(35727) Or Trim("" & r(StringDecoder.ReadString(58329))).ToUpper = StringDecoder.ReadString(34823) Then
                        If Trim("" & r(StringDecoder.ReadString(59052))).ToUpper = StringDecoder.ReadString(35730) Or Trim("" & r(StringDecoder.ReadString(59052))).ToUpper = StringDecoder.ReadString(958) Then
                            .Street = StringDecoder.ReadString(958)
                        Else
                            .Street = StringDecoder.ReadString(955)
                        End If
                    Else
                        .Street = ""
                    End If


                    ' City is the trimmed 59089 cell passed to PreAddZero with length 5. Zip is
                    ' the 59126 cell read as a date, formatted with a pattern, and then stripped
                    ' of three substrings. A blank or non-date cell there makes CDate throw and
                    ' ends the build.
                    If Trim("" & r(StringDecoder.ReadString(59052))).ToUpper = StringDecoder.ReadString(35730) Or Trim("" & r(StringDecoder.ReadString(59052))).ToUpper = StringDecoder.ReadString(958) Then
                        .City = PreAddZero(Trim("" & r(StringDecoder.ReadString(59089))), 5)
                        .Zip = Replace(Replace(Replace(CDate("" & r(StringDecoder.ReadString(59126))).ToString(StringDecoder.ReadString(83842)), StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "")

                    Else
                        .City = ""
                        .Zip = ""
                    End If
                    .Country = ""


                    ' These four fields are appended only after all of them are set, so their
                    ' order stays fixed whichever branch filled them.
                    contents += .Street & TextHelper.Delimiter
                    contents += .City & TextHelper.Delimiter
                    contents += .Zip & TextHelper.Delimiter
                    contents += .Country & TextHelper.Delimiter

                    ' These fields are always empty, but each still adds a delimiter so every line
                    ' keeps its full width. Of this group, only Gender is taken from the row, and
                    ' only from 2023 on.
                    .Note = ""
                    .Fax = ""
                    .Website = ""
                    .Mobile = ""
                    .Landline = ""
                    .Department = ""
                    .Title = ""
                    .Salutation = ""
                    .Nickname = ""
                    .Alias = ""
                    If financialYear >= 2023 Then
                        .Gender = Trim("" & r(StringDecoder.ReadString(59263)))
                    Else
                        .Gender = ""
                    End If

                    .Nationality = ""
                    .Occupation = ""
                    .Employer = ""
                    .Memo = ""

                    contents += .Note & TextHelper.Delimiter
                    contents += .Fax & TextHelper.Delimiter
                    contents += .Website & TextHelper.Delimiter
                    contents += .Mobile & TextHelper.Delimiter
                    contents += .Landline & TextHelper.Delimiter
                    contents += .Department & TextHelper.Delimiter
                    contents += .Title & TextHelper.Delimiter
                    contents += .Salutation & TextHelper.Delimiter
                    contents += .Nickname & TextHelper.Delimiter
                    contents += .Alias & TextHelper.Delimiter


                    contents += .Gender & TextHelper.Delimiter
                    contents += .Nationality & TextHelper.Delimiter
                    contents += .Occupation & TextHelper.Delimiter
                    contents += .Employer & TextHelper.Delimiter


                    ' xplaceHidetxt runs over the whole line, including its final delimiter,
                    ' before the line break is added, so it never sees Environment.NewLine.
                    contents = xplaceHidetxt(contents + .Memo & TextHelper.Delimiter) & Environment.NewLine

                    output.Append(contents)
                    ' The check runs before pendingCount is incremented. As a result, the first
                    ' write holds 10001 lines and each later write holds 10000. Clearing the
                    ' builder after each write keeps memory bounded for large tables.
                    If pendingCount = 10000 Then
                        pendingCount = 0
                        LicenseValidator.LogWriter.Write(output)
                        output.Clear()
                    End If

                End With
                pendingCount += 1
            Next
            ' After the loop, pendingCount is between 1 and 10000 if any row was kept, and 0 if
            ' none was. In the 0 case, the empty builder is still written.
            If pendingCount < 10000 Then
                pendingCount = 0
                LicenseValidator.LogWriter.Write(output)
                output.Clear()
            End If

            ' The return value is whatever output still holds, and once the flush above has
            ' cleared it, that is an empty string.
            BuildReportText3 = output.ToString
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
End Class
