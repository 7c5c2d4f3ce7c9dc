' Builds delimited text lines, one for each qualifying row of the form's _sourceTable, and hands
' them in batches to LicenseValidator.LogWriter. getFinalString first scans the rows whose
' Section1 is "195" to set _isTemplateLoaded. It then walks the remaining rows, copies each field
' into the shared _currentChallan object, and appends the field plus TextHelper.Separator() in a
' fixed column order. Many fields depend on the row's type cell (column
' StringDecoder.ReadString(53621)) and on FinYear thresholds of 2012, 2016 and 2023. Line
' numbering comes from RowCounter.RecordNumber and from the fileNo argument.
Imports Activation
Imports Microsoft.VisualBasic.CompilerServices

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' FinYear is a String but is compared with numbers below, so Option Strict Off converts it to
    ''' Double at each comparison. A non-numeric FinYear therefore throws InvalidCastException at
    ''' the first year check. fileNo only seeds the per-row serial value. Form16Val is written
    ''' unchanged into every line's Ordinal field.
    ''' </summary>
    Private Function getFinalString(Form1895Val As Double, Form16Val As Double, FinYear As String, fileNo As Double) As String

        ' Counts the lines appended to sb since the last flush to the LogWriter. It starts at 0
        ' and is reset to 0 on each flush.
        Dim table1RowCount As Double
        Dim sb As New System.Text.StringBuilder()
        Dim fso As New Scripting.FileSystemObject()
        Dim lineStr As String
        Dim addressStr As String
        ' Local copy of fileNo that is incremented once per written row, so the caller's fileNo is
        ' not changed.
        Dim serialNo As Double = fileNo

        ' Both filters compare the Section1 text exactly. A cell holding " 195" or "195.0" does
        ' not equal "195", so such a row lands in rowsToWrite rather than rowsToCheck.
        Dim rowsToWrite As IEnumerable(Of DataRow) = _sourceTable.AsEnumerable.Where(Function(x) x.Item("Section1").ToString <> "195").[Select](Function(x) x)
        Dim rowsToCheck As IEnumerable(Of DataRow) = _sourceTable.AsEnumerable.Where(Function(x) x.Item("Section1").ToString = "195").[Select](Function(x) x)

        ' Sets _isTemplateLoaded when any Section1 = "195" row has a zero in column
        ' ReadString(15639), and stops at the first match. This method never sets the flag back to
        ' False, so a True value left by an earlier call stays.
        For Each row1 As DataRow In rowsToCheck
            ' The Object-to-Integer comparison is late-bound, so a cell holding text such as
            ' "0.00" converts to 0 and matches. A text cell that cannot be read as a number throws
            ' instead.
            If row1.Item(StringDecoder.ReadString(15639)) = 0 Then
                _isTemplateLoaded = True
                Exit For
            End If
        Next

        For Each row As DataRow In rowsToWrite

            ' Only rows whose ReadString(15639) value is zero or negative become lines. Val reads
            ' leading digits and returns 0 for blank or non-numeric text, so "" and "abc" are
            ' written while "12.5" is skipped. The "" & prefix turns a null cell into an empty
            ' string before Val reads it.
            If Val("" & row.Item(StringDecoder.ReadString(15639))) <= 0 Then
                lineStr = ""

                ' RowCounter.RecordNumber is not reset here, so numbering continues from whatever
                ' value it held before the call. For example, if it held 4, the first line gets 5.
                RowCounter.RecordNumber += 1
                _currentChallan.RowNumber = CStr(RowCounter.RecordNumber)
                lineStr += _currentChallan.RowNumber & TextHelper.Separator()

                ' Every line carries the same fixed header text in its second field.
                _currentChallan.Header = StringDecoder.ReadString(961)
                lineStr += _currentChallan.Header & TextHelper.Separator()

                ' The Code field is the form's _totalAmount, so it is identical on every line of
                ' one call.
                _currentChallan.Code = CStr(_totalAmount)
                lineStr += _currentChallan.Code & TextHelper.Separator()

                _currentChallan.Ordinal = CStr(Form16Val)
                lineStr += _currentChallan.Ordinal & TextHelper.Separator()

                ' Incrementing before use makes the first written row get fileNo + 1. With fileNo
                ' = 100, rows get 101, 102, and so on. Skipped rows do not consume a number.
                serialNo += 1
                _currentChallan.Quantity = CStr(serialNo)
                lineStr += _currentChallan.Quantity & TextHelper.Separator()

                ' If the type cell matches none of the three values, an empty field is appended for
                ' this position. StatusText is then empty, and the Unit check below reads that
                ' value.
                If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52093) Then
                    _currentChallan.StatusText = StringDecoder.ReadString(29815)
                    lineStr += _currentChallan.StatusText & TextHelper.Separator()
                ElseIf row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                    _currentChallan.StatusText = StringDecoder.ReadString(34671)
                    lineStr += _currentChallan.StatusText & TextHelper.Separator()
                ElseIf row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                    _currentChallan.StatusText = StringDecoder.ReadString(34644)
                    lineStr += _currentChallan.StatusText & TextHelper.Separator()
                Else
                    _currentChallan.StatusText = ""
                    lineStr += _currentChallan.StatusText & TextHelper.Separator()
                End If

                ' ShortCode is always empty, but its separator keeps the field count the same on
                ' every line.
                _currentChallan.ShortCode = ""
                lineStr += _currentChallan.ShortCode & TextHelper.Separator()

                ' For the ReadString(52274) row type the Description field is blank. Otherwise it
                ' comes from column ReadString(57694), and a null cell becomes "".
                If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                    _currentChallan.Description = ""
                    lineStr += _currentChallan.Description & TextHelper.Separator()
                Else
                    _currentChallan.Description = "" & row.Item(StringDecoder.ReadString(57694))
                    lineStr += _currentChallan.Description & TextHelper.Separator()
                End If

                ' For the ReadString(50190) type, Name2 is blank. For the other types, RowExists
                ' is consulted with the text of column ReadString(57719). When it returns True,
                ' that text is used; otherwise column ReadString(58553) is used.
                If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                    _currentChallan.Name2 = ""
                    lineStr += _currentChallan.Name2 & TextHelper.Separator()
                Else
                    ' CStr throws on a DBNull cell, unlike the "" & concatenations used elsewhere.
                    ' An empty ReadString(57719) cell therefore stops the method here for any row
                    ' type other than ReadString(50190).
                    If RowExists(CStr(row.Item(StringDecoder.ReadString(57719)))) Then
                        _currentChallan.Name2 = CStr(row.Item(StringDecoder.ReadString(57719)))
                    Else
                        _currentChallan.Name2 = "" & row.Item(StringDecoder.ReadString(58553))
                    End If
                    lineStr += _currentChallan.Name2 & TextHelper.Separator()
                End If

                ' Owner is the CStr of column ReadString(57719) whichever branch runs, so a DBNull
                ' cell throws for every row type.
                If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                    _currentChallan.Owner = CStr(row.Item(StringDecoder.ReadString(57719)))
                Else
                    _currentChallan.Owner = CStr(row.Item(StringDecoder.ReadString(57719)))
                End If
                lineStr += _currentChallan.Owner & TextHelper.Separator()

                ' Notes is blank for the ReadString(50190) type. Otherwise it is column
                ' ReadString(57781) passed through AppStartup.FormatAmountToWidth with width 10.
                If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                    _currentChallan.Notes = ""
                Else
                    _currentChallan.Notes = AppStartup.FormatAmountToWidth("" & row.Item(StringDecoder.ReadString(57781)), 10)
                End If
                lineStr += _currentChallan.Notes & TextHelper.Separator()

                ' The Tag source is chosen in order. The ReadString(50190) and ReadString(52093)
                ' types use column ReadString(57764), and the ReadString(52274) type uses column
                ' ReadString(57781). Any other type uses column ReadString(57764) only when column
                ' ReadString(57781) holds non-blank text, and is blank otherwise. VB's Or
                ' evaluates both comparisons.
                If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Or row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52093) Then
                    _currentChallan.Tag = AppStartup.FormatAmountToWidth("" & row.Item(StringDecoder.ReadString(57764)), 10)
                ElseIf row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                    _currentChallan.Tag = AppStartup.FormatAmountToWidth("" & row.Item(StringDecoder.ReadString(57781)), 10)
                ElseIf Len(Trim("" & row.Item(StringDecoder.ReadString(57781)))) > 0 Then
                    _currentChallan.Tag = AppStartup.FormatAmountToWidth("" & row.Item(StringDecoder.ReadString(57764)), 10)
                Else
                    _currentChallan.Tag = ""
                End If
                lineStr += _currentChallan.Tag & TextHelper.Separator()

                ' Reference is blank for the ReadString(52274) type. Otherwise the cell text goes
                ' through StripDisallowedChars before it is written; CStr here throws on a null
                ' cell.
                If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                    _currentChallan.Reference = ""
                    lineStr += _currentChallan.Reference & TextHelper.Separator()
                Else
                    _currentChallan.Reference = StripDisallowedChars(CStr(row.Item(StringDecoder.ReadString(57820))))
                    lineStr += _currentChallan.Reference & TextHelper.Separator()
                End If

                ' Because the filter above admitted only values of zero or below, Weight is always
                ' zero or negative, for example "" gives "0.00" and "-3" gives "-3.00". The
                ' FormatNumber arguments ask for 2 decimals, a leading zero, no parentheses for
                ' negatives and no digit grouping.
                _currentChallan.Weight = FormatNumber(Val("" & row.Item(StringDecoder.ReadString(15639))), 2, TriState.True, TriState.False, TriState.False)
                lineStr += _currentChallan.Weight & TextHelper.Separator()

                ' Val stops at the first character it cannot read, so a cell of "1,500" yields 1
                ' and is written as "1.00", while "1500" becomes "1500.00". The Height and Total
                ' fields below follow the same rule.
                _currentChallan.Width2 = FormatNumber(Val("" & row.Item(StringDecoder.ReadString(23733))), 2, TriState.True, TriState.False, TriState.False)
                lineStr += _currentChallan.Width2 & TextHelper.Separator()

                _currentChallan.Height = FormatNumber(Val("" & row.Item(StringDecoder.ReadString(52717))), 2, TriState.True, TriState.False, TriState.False)
                lineStr += _currentChallan.Height & TextHelper.Separator()

                _currentChallan.Total = FormatNumber(Val("" & row.Item(StringDecoder.ReadString(58095))), 2, TriState.True, TriState.False, TriState.False)
                lineStr += _currentChallan.Total & TextHelper.Separator()

                ' Discount is blank for the ReadString(50190) type and a 2-decimal number for
                ' every other type.
                If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                    _currentChallan.Discount = ""
                    lineStr += _currentChallan.Discount & TextHelper.Separator()
                Else
                    _currentChallan.Discount = FormatNumber(Val("" & row.Item(StringDecoder.ReadString(58588))), 2, TriState.True, TriState.False, TriState.False)
                    lineStr += _currentChallan.Discount & TextHelper.Separator()
                End If

                If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                    _currentChallan.Tax = FormatNumber(Val("" & row.Item(StringDecoder.ReadString(23811))), 2, TriState.True, TriState.False, TriState.False)
                    lineStr += _currentChallan.Tax & TextHelper.Separator()
                Else
                    ' As in the branch above, an empty or non-numeric cell becomes "0.00". The
                    ' Subtotal and Rate fields below do the same.
                    _currentChallan.Tax = FormatNumber(Val("" & row.Item(StringDecoder.ReadString(23811))), 2, TriState.True, TriState.False, TriState.False)
                    lineStr += _currentChallan.Tax & TextHelper.Separator()
                End If

                ' Subtotal is blank for the ReadString(50190) type. Otherwise it is column
                ' ReadString(53457) as a 2-decimal number.
                If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                    _currentChallan.Subtotal = ""
                    lineStr += _currentChallan.Subtotal & TextHelper.Separator()
                Else
                    _currentChallan.Subtotal = FormatNumber(Val("" & row.Item(StringDecoder.ReadString(53457))), 2, TriState.True, TriState.False, TriState.False)
                    lineStr += _currentChallan.Subtotal & TextHelper.Separator()
                End If

                _currentChallan.Remarks = ""
                lineStr += _currentChallan.Remarks & TextHelper.Separator()

                ' The Rate field and the two date fields after it are blank for the
                ' ReadString(52274) type.
                If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                    _currentChallan.Rate = ""
                    lineStr += _currentChallan.Rate & TextHelper.Separator()
                Else
                    _currentChallan.Rate = FormatNumber(Val("" & row.Item(StringDecoder.ReadString(57849))), 2, TriState.True, TriState.False, TriState.False)
                    lineStr += _currentChallan.Rate & TextHelper.Separator()
                End If

                If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                    _currentChallan.DueDate = ""
                    lineStr += _currentChallan.DueDate & TextHelper.Separator()
                Else
                    ' CDate throws on an empty or unparseable cell, so for non-ReadString(52274)
                    ' rows the due-date column must hold a valid date. FormatDateKey then produces
                    ' the written text.
                    _currentChallan.DueDate = FormatDateKey(CDate("" & row.Item(StringDecoder.ReadString(57935))))
                    lineStr += _currentChallan.DueDate & TextHelper.Separator()
                End If

                If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                    _currentChallan.StartDate = ""
                    lineStr += _currentChallan.StartDate & TextHelper.Separator()
                Else
                    ' This step depends on Total having been set earlier in this iteration. Total
                    ' was formatted without digit grouping, so Val reads it back whole: "1500.00"
                    ' gives 1500, which is above 0, so the date is written. "0.00" leaves
                    ' StartDate blank, and CDate is not called on that cell.
                    If Val(_currentChallan.Total) > 0 Then
                        _currentChallan.StartDate = FormatDateKey(CDate("" & row.Item(StringDecoder.ReadString(58144))))
                    Else
                        _currentChallan.StartDate = ""
                    End If
                    lineStr += _currentChallan.StartDate & TextHelper.Separator()
                End If

                ' EndDate is always blank; only its separator is written.
                _currentChallan.EndDate = ""
                lineStr += _currentChallan.EndDate & TextHelper.Separator()

                If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                    _currentChallan.Category = ""
                    lineStr += _currentChallan.Category & TextHelper.Separator()
                Else
                    ' Category uses 4 decimals rather than 2, so 0.1 is written as "0.1000".
                    _currentChallan.Category = FormatNumber(Val("" & row.Item(StringDecoder.ReadString(58011))), 4, TriState.True, TriState.False, TriState.False)
                    lineStr += _currentChallan.Category & TextHelper.Separator()
                End If

                _currentChallan.Channel = ""
                lineStr += _currentChallan.Channel & TextHelper.Separator()

                ' For FinYear above 2012 the Region field is always blank, whatever the row type.
                ' For 2012 and earlier it is blank only for the ReadString(52274) type and
                ' otherwise holds column ReadString(57978).
                If FinYear > 2012 Then
                    _currentChallan.Region = ""
                    lineStr += _currentChallan.Region & TextHelper.Separator()
                ElseIf row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                    _currentChallan.Region = ""
                    lineStr += _currentChallan.Region & TextHelper.Separator()
                Else
                    _currentChallan.Region = CStr(row.Item(StringDecoder.ReadString(57978)))
                    lineStr += _currentChallan.Region & TextHelper.Separator()
                End If

                _currentChallan.Prefix = ""
                lineStr += _currentChallan.Prefix & TextHelper.Separator()

                ' The Unit check applies only when StatusText holds the ReadString(34671) value. A
                ' Microsoft.VisualBasic.Strings member, named by ReadString(264), is called
                ' late-bound on the cell text. If its result equals any of three values, Unit is
                ' blank; otherwise Unit is the raw cell text. Every other status writes the raw
                ' text.
                If _currentChallan.StatusText = StringDecoder.ReadString(34671) Then
                    If NewLateBinding.LateGet(Nothing, GetType(Strings), StringDecoder.ReadString(264), New Object() {"" & row.Item(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(34644) Or NewLateBinding.LateGet(Nothing, GetType(Strings), StringDecoder.ReadString(264), New Object() {"" & row.Item(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(34641) Or NewLateBinding.LateGet(Nothing, GetType(Strings), StringDecoder.ReadString(264), New Object() {"" & row.Item(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(958) Then
                        _currentChallan.Unit = ""
                    Else
                        _currentChallan.Unit = "" & row.Item(StringDecoder.ReadString(58329))
                    End If
                Else
                    _currentChallan.Unit = "" & row.Item(StringDecoder.ReadString(58329))
                End If
                lineStr += _currentChallan.Unit & TextHelper.Separator()

                _currentChallan.Suffix = ""
                lineStr += _currentChallan.Suffix & TextHelper.Separator()

                _currentChallan.Comment = ""
                lineStr += _currentChallan.Comment & TextHelper.Separator()

                ' Phone and Email are filled only when FinYear is above 2012 and the type is not
                ' ReadString(52274). Phone is the trimmed cell passed through getSectionCode27,
                ' and Email is the CStr of its column.
                If FinYear > 2012 Then
                    If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                        _currentChallan.Phone = ""
                        _currentChallan.Email = ""
                    Else
                        _currentChallan.Phone = getSectionCode27(Trim(CStr(row.Item(StringDecoder.ReadString(52677)))))
                        _currentChallan.Email = CStr(row.Item(StringDecoder.ReadString(58709)))
                    End If
                Else
                    _currentChallan.Phone = ""
                    _currentChallan.Email = ""
                End If
                lineStr += _currentChallan.Phone & TextHelper.Separator()
                lineStr += _currentChallan.Email & TextHelper.Separator()

                ' The address parts follow the same year and type rule as Phone. City and Country
                ' are mapped through RowCounter.GetCityName and RowCounter.GetCountryCode.
                If FinYear > 2012 Then
                    If row.Item(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                        _currentChallan.Street = ""
                        _currentChallan.City = ""
                        _currentChallan.Zip = ""
                        _currentChallan.Country = ""
                    Else
                        _currentChallan.Street = Trim("" & row.Item(StringDecoder.ReadString(58775)))
                        _currentChallan.City = RowCounter.GetCityName(Trim(CStr(row.Item(StringDecoder.ReadString(58790)))))
                        _currentChallan.Zip = Trim(CStr(row.Item(StringDecoder.ReadString(58819))))
                        _currentChallan.Country = RowCounter.GetCountryCode(CStr(row.Item(StringDecoder.ReadString(58846))))
                    End If
                Else
                    _currentChallan.Street = ""
                    _currentChallan.City = ""
                    _currentChallan.Zip = ""
                    _currentChallan.Country = ""
                End If
                ' Street, City and Zip are appended here. Country is appended later, just before
                ' the Note field, so its column sits after Zip.
                lineStr += _currentChallan.Street & TextHelper.Separator()
                lineStr += _currentChallan.City & TextHelper.Separator()
                lineStr += _currentChallan.Zip & TextHelper.Separator()

                ' From FinYear 2016, six address cells are joined with the ReadString(29794)
                ' separator. The running text is trimmed after each join, so spaces around the
                ' cells and at the ends do not build up.
                If FinYear >= 2016 Then
                    addressStr = ""
                    addressStr = Trim("" & row.Item(StringDecoder.ReadString(58869)))
                    addressStr = Trim(addressStr)
                    addressStr = addressStr & StringDecoder.ReadString(29794) & Trim("" & row.Item(StringDecoder.ReadString(58898)))
                    addressStr = Trim(addressStr)
                    addressStr = addressStr & StringDecoder.ReadString(29794) & Trim("" & row.Item(StringDecoder.ReadString(58927)))
                    addressStr = Trim(addressStr)
                    addressStr = addressStr & StringDecoder.ReadString(29794) & Trim("" & row.Item(StringDecoder.ReadString(58952)))
                    addressStr = Trim(addressStr)
                    addressStr = addressStr & StringDecoder.ReadString(29794) & Trim("" & row.Item(StringDecoder.ReadString(58985)))
                    addressStr = Trim(addressStr)
                    addressStr = addressStr & StringDecoder.ReadString(29794) & Trim("" & row.Item(StringDecoder.ReadString(58996)))
                    addressStr = Trim(addressStr)

                    ' This test picks between the branches by whether the trimmed column
                    ' ReadString(57719) text equals one of three fixed values. Only the first
                    ' branch reads the note, fax, mobile and joined-address columns.
                    If FinYear >= 2016 And (Trim(CStr(row.Item(StringDecoder.ReadString(57719)))) = StringDecoder.ReadString(34445) Or Trim(CStr(row.Item(StringDecoder.ReadString(57719)))) = StringDecoder.ReadString(34466) Or Trim(CStr(row.Item(StringDecoder.ReadString(57719)))) = StringDecoder.ReadString(34487)) Then
                        _currentChallan.Note = Trim("" & row.Item(StringDecoder.ReadString(59003)))
                        _currentChallan.Fax = Trim("" & row.Item(StringDecoder.ReadString(59018)))
                        _currentChallan.Website = addressStr
                        _currentChallan.Mobile = Trim("" & row.Item(StringDecoder.ReadString(59037)))
                        If row.Item(StringDecoder.ReadString(52677)) = StringDecoder.ReadString(34556) Then
                            If Val("" & row.Item(StringDecoder.ReadString(58398))) > 0 Then
                                _currentChallan.Landline = FormatNumber(Val("" & row.Item(StringDecoder.ReadString(58398))), 2, TriState.True, TriState.False, TriState.False)
                            Else
                                _currentChallan.Landline = StringDecoder.ReadString(1013)
                            End If
                        Else
                            _currentChallan.Landline = ""
                        End If
                        _currentChallan.Department = ""
                        _currentChallan.Title = ""
                        _currentChallan.Salutation = ""
                        _currentChallan.Nickname = ""
                        _currentChallan.Alias = ""
                        If FinYear >= 2023 Then
                            _currentChallan.Gender = Trim("" & row.Item(StringDecoder.ReadString(59263)))
                        Else
                            _currentChallan.Gender = ""
                        End If
                        _currentChallan.Nationality = ""
                        _currentChallan.Occupation = ""
                        _currentChallan.Employer = ""
                        _currentChallan.Memo = ""
                    Else
                        _currentChallan.Note = ""
                        _currentChallan.Fax = ""
                        _currentChallan.Website = ""
                        _currentChallan.Mobile = ""
                        If row.Item(StringDecoder.ReadString(52677)) = StringDecoder.ReadString(34556) Then
                            If Val("" & row.Item(StringDecoder.ReadString(58398))) > 0 Then
                                _currentChallan.Landline = FormatNumber(Val("" & row.Item(StringDecoder.ReadString(58398))), 2, TriState.True, TriState.False, TriState.False)
                            Else
                                _currentChallan.Landline = StringDecoder.ReadString(1013)
                            End If
                        Else
                            _currentChallan.Landline = ""
                        End If
                        _currentChallan.Department = ""
                        _currentChallan.Title = ""
                        _currentChallan.Salutation = ""
                        _currentChallan.Nickname = ""
                        _currentChallan.Alias = ""
                        If FinYear >= 2023 Then
                            _currentChallan.Gender = Trim("" & row.Item(StringDecoder.ReadString(59263)))
                        Else
                            _currentChallan.Gender = ""
                        End If
                        _currentChallan.Nationality = ""
                        _currentChallan.Occupation = ""
                        _currentChallan.Employer = ""
                        _currentChallan.Memo = ""
                    End If
                Else
                    _currentChallan.Note = ""
                    _currentChallan.Fax = ""
                    _currentChallan.Website = ""
                    _currentChallan.Mobile = ""
                    If row.Item(StringDecoder.ReadString(52677)) = StringDecoder.ReadString(34556) Then
                        If Val("" & row.Item(StringDecoder.ReadString(58398))) > 0 Then
                            _currentChallan.Landline = FormatNumber(Val("" & row.Item(StringDecoder.ReadString(58398))), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            _currentChallan.Landline = StringDecoder.ReadString(1013)
                        End If
                    Else
                        _currentChallan.Landline = ""
                    End If
                    _currentChallan.Department = ""
                    _currentChallan.Title = ""
                    _currentChallan.Salutation = ""
                    _currentChallan.Nickname = ""
                    _currentChallan.Alias = ""
                    If FinYear >= 2023 Then
                        _currentChallan.Gender = Trim("" & row.Item(StringDecoder.ReadString(59263)))
                    Else
                        _currentChallan.Gender = ""
                    End If
                    _currentChallan.Nationality = ""
                    _currentChallan.Occupation = ""
                    _currentChallan.Employer = ""
                    _currentChallan.Memo = ""
                End If

                _currentChallan.Note = ""
                _currentChallan.Fax = ""
                _currentChallan.Website = ""
                _currentChallan.Mobile = ""
                ' Landline is filled only when column ReadString(52677) equals the
                ' ReadString(34556) value. A positive amount is written with 2 decimals, so "250"
                ' gives "250.00". Zero, blank or non-numeric text writes the fixed
                ' ReadString(1013) text instead.
                If row.Item(StringDecoder.ReadString(52677)) = StringDecoder.ReadString(34556) Then
                    If Val("" & row.Item(StringDecoder.ReadString(58398))) > 0 Then
                        _currentChallan.Landline = FormatNumber(Val("" & row.Item(StringDecoder.ReadString(58398))), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        _currentChallan.Landline = StringDecoder.ReadString(1013)
                    End If
                Else
                    _currentChallan.Landline = ""
                End If
                _currentChallan.Department = ""
                _currentChallan.Title = ""
                _currentChallan.Salutation = ""
                _currentChallan.Nickname = ""
                _currentChallan.Alias = ""
                ' Gender is read from column ReadString(59263) only when FinYear is 2023 or later;
                ' earlier years write a blank field.
                If FinYear >= 2023 Then
                    _currentChallan.Gender = Trim("" & row.Item(StringDecoder.ReadString(59263)))
                Else
                    _currentChallan.Gender = ""
                End If
                _currentChallan.Nationality = ""
                _currentChallan.Occupation = ""
                _currentChallan.Employer = ""
                _currentChallan.Memo = ""

                ' The rest of the line is written in this fixed order. Moving any of these appends
                ' shifts every later column for whatever reads the output.
                lineStr += _currentChallan.Country & TextHelper.Separator()
                lineStr += _currentChallan.Note & TextHelper.Separator()
                lineStr += _currentChallan.Fax & TextHelper.Separator()
                lineStr += _currentChallan.Website & TextHelper.Separator()
                lineStr += _currentChallan.Mobile & TextHelper.Separator()
                lineStr += _currentChallan.Landline & TextHelper.Separator()
                lineStr += _currentChallan.Department & TextHelper.Separator()
                lineStr += _currentChallan.Title & TextHelper.Separator()
                lineStr += _currentChallan.Salutation & TextHelper.Separator()
                lineStr += _currentChallan.Nickname & TextHelper.Separator()
                lineStr += _currentChallan.Alias & TextHelper.Separator()
                lineStr += _currentChallan.Gender & TextHelper.Separator()
                lineStr += _currentChallan.Nationality & TextHelper.Separator()
                lineStr += _currentChallan.Occupation & TextHelper.Separator()
                lineStr += _currentChallan.Employer & TextHelper.Separator()
                ' xplaceHidetxt receives the whole line, including its trailing separator. The
                ' newline is added after that call, so the newline never passes through it and
                ' every line ends with a separator.
                lineStr = xplaceHidetxt(lineStr & _currentChallan.Memo & TextHelper.Separator()) & System.Environment.NewLine

                ' _currentChallan is one shared object overwritten on each iteration, so after the
                ' loop it holds the last written row's values.
                sb.Append(lineStr)

                ' The check runs before the increment. With continuous rows, the first flush
                ' happens when row 10001 has been appended, so it writes 10001 lines. Each later
                ' flush writes 10000 lines, since the counter restarts at 1 after a reset.
                If table1RowCount = 10000 Then
                    table1RowCount = 0
                    LicenseValidator.LogWriter.Write(sb)
                    sb.Clear()
                End If
                table1RowCount += 1
            End If
        Next

        ' The counter ends between 1 and 10000 after any written row. When it is below 10000, the
        ' remaining lines are written and sb is cleared. When exactly 10000 lines are pending,
        ' this flush is skipped and they stay in sb.
        If (table1RowCount < 10000) Then
            table1RowCount = 0
            LicenseValidator.LogWriter.Write(sb)
            sb.Clear()
        End If

        ' The returned text is whatever is still in sb after the final step. That is empty when
        ' the last flush ran, and holds the pending lines when it was skipped.
        Return sb.ToString

    End Function

End Class
