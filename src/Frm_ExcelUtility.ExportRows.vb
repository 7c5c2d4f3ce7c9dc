' Writes each collected error record into a named report worksheet of the spreadsheet control's
' document, one row per record starting at zero-based row 3, then stores the record count in a
' fixed cell. ExportRows reads the form's _errorRecords array and _recordIndex count, which must
' be filled before it runs. It also sets the shared AppStartup workbook and sheet references, so
' later code that uses them sees this document. Records with one particular status get red text
' across their data columns, and other statuses get a label and fill colour in column 31.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Variable"

#Disable Warning All
#End Region 'Variable

#Enable Warning All

#Region "Function For Updating Data from TDSDeduction table"

    Private Sub ExportRows()
        ' Kept as a Double and converted with CInt at every use. Starting at 3 puts the first
        ' record on the fourth sheet row, below the rows above it.
        Dim rowIndex As Double
        Dim colIndex As Integer
        Try
            rowIndex = 3
            Activation.AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            ' The sheet is looked up by a decoded name. If no sheet has that name, the exception
            ' goes to the Catch block before any row is written.
            Activation.AppStartup.ReportSheet = Activation.AppStartup.SourceWorkbook.Worksheets(Activation.StringDecoder.ReadString(29510))
            With Activation.AppStartup.ReportSheet
                ' Loops over the first _recordIndex entries using the class-level _currentIndex.
                ' If _recordIndex is 0, the loop is skipped and only the count cell is written.
                For _currentIndex = 0 To CInt(_recordIndex - 1)
                    .Cells(CInt(rowIndex), 0).SetValue(_errorRecords(_currentIndex).SerialNumber)
                    ' Updates the wait message on every record, with the current index appended to
                    ' a decoded prefix.
                    Activation.AppStartup.ShowWaitMessage(Activation.StringDecoder.ReadString(32253) & _currentIndex)
                    If _errorRecords(_currentIndex).Category = Activation.StringDecoder.ReadString(958) Then
                        ' For this category, columns 12 and 13 depend on which of PanNumber and
                        ' PanReference is blank after trimming. If one is filled, it goes to 13
                        ' and 12 gets a fixed decoded value. If both are filled, 13 gets the
                        ' number and 12 the reference. If both are blank, neither cell is written.
                        If _errorRecords(_currentIndex).PanNumber.Trim() = "" And _errorRecords(_currentIndex).PanReference.Trim() <> "" Then
                            .Cells(CInt(rowIndex), 13).SetValue(_errorRecords(_currentIndex).PanReference)
                            .Cells(CInt(rowIndex), 12).SetValue(Activation.StringDecoder.ReadString(29794))
                        ElseIf _errorRecords(_currentIndex).PanNumber.Trim() <> "" And _errorRecords(_currentIndex).PanReference.Trim() = "" Then
                            .Cells(CInt(rowIndex), 13).SetValue(_errorRecords(_currentIndex).PanNumber)
                            .Cells(CInt(rowIndex), 12).SetValue(Activation.StringDecoder.ReadString(29794))
                        ElseIf _errorRecords(_currentIndex).PanNumber.Trim() <> "" And _errorRecords(_currentIndex).PanReference.Trim() <> "" Then
                            .Cells(CInt(rowIndex), 13).SetValue(_errorRecords(_currentIndex).PanNumber)
                            .Cells(CInt(rowIndex), 12).SetValue(_errorRecords(_currentIndex).PanReference)
                        End If
                    Else
                        ' Other categories copy both fields directly, blanks included.
                        .Cells(CInt(rowIndex), 12).SetValue(_errorRecords(_currentIndex).PanReference)
                        .Cells(CInt(rowIndex), 13).SetValue(_errorRecords(_currentIndex).PanNumber)
                    End If
                    .Cells(CInt(rowIndex), 10).SetValue(_errorRecords(_currentIndex).DeducteeName)
                    ' Val parses only the leading numeric part, so "1500.50abc" becomes 1500.5 and
                    ' non-numeric text becomes 0.
                    .Cells(CInt(rowIndex), 8).SetValue(Val(_errorRecords(_currentIndex).AmountPaid))
                    .Cells(CInt(rowIndex), 9).SetValue(_errorRecords(_currentIndex).PaymentDate)
                    .Cells(CInt(rowIndex), 4).SetValue(Val(_errorRecords(_currentIndex).DeducteeCode))
                    ' TotalAmount is written to three columns: 17, 7 and 24.
                    .Cells(CInt(rowIndex), 17).SetValue(Val(_errorRecords(_currentIndex).TotalAmount))
                    .Cells(CInt(rowIndex), 7).SetValue(Val(_errorRecords(_currentIndex).TotalAmount))
                    .Cells(CInt(rowIndex), 1).SetValue(Val(_errorRecords(_currentIndex).TaxAmount))
                    .Cells(CInt(rowIndex), 2).SetValue(Val(_errorRecords(_currentIndex).SurchargeAmount))
                    .Cells(CInt(rowIndex), 3).SetValue(Val(_errorRecords(_currentIndex).CessAmount))
                    .Cells(CInt(rowIndex), 5).SetValue(Val(_errorRecords(_currentIndex).InterestAmount))
                    ' A blank fee writes a decoded placeholder string instead of a number, so
                    ' column 6 can mix text and numbers.
                    If Trim(_errorRecords(_currentIndex).FeeAmount) <> "" Then
                        .Cells(CInt(rowIndex), 6).SetValue(Val(_errorRecords(_currentIndex).FeeAmount))
                    Else
                        .Cells(CInt(rowIndex), 6).SetValue(Activation.StringDecoder.ReadString(21330))
                    End If
                    .Cells(CInt(rowIndex), 11).SetValue(_errorRecords(_currentIndex).Category)
                    .Cells(CInt(rowIndex), 14).SetValue(_errorRecords(_currentIndex).DeductionDate)
                    ' When the certificate number is blank, column 15 is not touched, so any
                    ' earlier content stays.
                    If Trim(_errorRecords(_currentIndex).CertificateNumber) <> "" Then
                        .Cells(CInt(rowIndex), 15).SetValue(_errorRecords(_currentIndex).CertificateNumber)
                    End If
                    .Cells(CInt(rowIndex), 20).SetValue(Val(_errorRecords(_currentIndex).GrossAmount))
                    .Cells(CInt(rowIndex), 21).SetValue(Val(_errorRecords(_currentIndex).DeductedAmount))
                    .Cells(CInt(rowIndex), 24).SetValue(Val(_errorRecords(_currentIndex).TotalAmount))
                    .Cells(CInt(rowIndex), 25).SetValue(_errorRecords(_currentIndex).PaymentDate)
                    .Cells(CInt(rowIndex), 26).SetValue(_errorRecords(_currentIndex).DeducteeName)
                    ' Prefers PanReference whenever its untrimmed length is above zero, so a
                    ' reference of only spaces still wins over PanNumber.
                    .Cells(CInt(rowIndex), 27).SetValue(IIf(Len(_errorRecords(_currentIndex).PanReference) > 0, _errorRecords(_currentIndex).PanReference, _errorRecords(_currentIndex).PanNumber))
                    ' Column 49 keeps each row tied to its source record's key.
                    .Cells(CInt(rowIndex), 49).SetValue(_errorRecords(_currentIndex).RecordKey)
                    .Cells(CInt(rowIndex), 29).SetValue("")
                    ' Column 30 is filled only on the first data row, and only when it is still
                    ' empty.
                    If .Cells(CInt(rowIndex), 30).DisplayText = "" And rowIndex = 3 Then
                        .Cells(CInt(rowIndex), 30).SetValue(Activation.StringDecoder.ReadString(28448))
                    End If
                    ' Each recognised status gets its own decoded label in column 31, with a
                    ' silver or white fill.
                    If _errorRecords(_currentIndex).Status = Activation.StringDecoder.ReadString(29797) Then
                        .Cells(CInt(rowIndex), 31).SetValue(Activation.StringDecoder.ReadString(29800))
                        .Cells(CInt(rowIndex), 31).FillColor = Color.Silver
                    ElseIf _errorRecords(_currentIndex).Status = Activation.StringDecoder.ReadString(29815) Then
                        .Cells(CInt(rowIndex), 31).SetValue(Activation.StringDecoder.ReadString(29818))
                        .Cells(CInt(rowIndex), 31).FillColor = Color.White
                        .Cells(CInt(rowIndex), 31).SetValue(Activation.StringDecoder.ReadString(29818))
                        .Cells(CInt(rowIndex), 31).FillColor = Color.White
                        .Cells(CInt(rowIndex), 31).Font.Color = Color.Red
                        For colIndex = 0 To 22
                            .Cells(CInt(rowIndex), colIndex).Font.Color = Color.Red
                        Next
                    ElseIf _errorRecords(_currentIndex).Status = Activation.StringDecoder.ReadString(29837) Then
                        .Cells(CInt(rowIndex), 31).SetValue(Activation.StringDecoder.ReadString(29840))
                        .Cells(CInt(rowIndex), 31).FillColor = Color.Silver
                    ElseIf _errorRecords(_currentIndex).Status = Activation.StringDecoder.ReadString(29881) Then
                        .Cells(CInt(rowIndex), 31).SetValue(Activation.StringDecoder.ReadString(29884))
                        .Cells(CInt(rowIndex), 31).FillColor = Color.Silver
                    Else
                        .Cells(CInt(rowIndex), 31).SetValue("")
                        .Cells(CInt(rowIndex), 31).FillColor = Color.White
                    End If
                    ' Stores LineNumber minus one, so "12" becomes 11. CDbl throws on non-numeric
                    ' text, and the Catch block then ends the export at this record.
                    .Cells(CInt(rowIndex), 46).SetValue(CDbl(_errorRecords(_currentIndex).LineNumber) - 1)
                    ' The raw status goes to column 47 and the status message to column 32, next
                    ' to the translated label in column 31.
                    .Cells(CInt(rowIndex), 47).SetValue(_errorRecords(_currentIndex).Status)
                    .Cells(CInt(rowIndex), 32).SetValue(_errorRecords(_currentIndex).StatusMessage)
                    If _errorRecords(_currentIndex).Status = Activation.StringDecoder.ReadString(29815) Then
                        .Cells(CInt(rowIndex), 0).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 1).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 2).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 3).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 4).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 5).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 6).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 7).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 8).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 9).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 10).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 11).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 12).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 13).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 14).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 15).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 16).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 17).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 18).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 19).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 20).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 21).Font.Color = Color.Red
                        .Cells(CInt(rowIndex), 22).Font.Color = Color.Red
                    End If
                    ' Advances one row per record, so row = 3 + record index.
                    rowIndex += 1
                Next
                ' The count is written at row 1, column 40 only after every row succeeds. An
                ' exception earlier skips it.
                .Cells(1, 40).SetValue(_recordIndex)
            End With
        Catch ex As Exception
            ' Rows written before the failure stay in the sheet, and nothing is rethrown to the
            ' caller.
            MsgBox(ex.Message.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

#End Region 'Function For Updating Data from TDSDeduction table
End Class
