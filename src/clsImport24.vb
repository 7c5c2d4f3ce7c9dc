' Reads a delimited text file chosen by the user, one line at a time, and sorts each line by the
' record type in field 1 into class-level records: "BD" fills Companyinfo, "CD" fills
' DetailRecord, and "DD", "TOD" and "TSD" each append a row to Tran, TOVoucher and Sal. "TCD" and
' "CCD" lines add amounts to the newest Sal row. Start opens the file, resets the counters and
' calls dataImport, which rewrites variants of a status text to "PROVISIONAL" once the file is
' read. Line order matters: a TOD copies fields from the latest DD, and TCD and CCD write into the
' latest TSD row. Newconsolfile checks the last DD value, so it gives a useful answer only after
' an import.
Imports Activation


Public Class clsImport24
    ''' <summary>
    ''' TranCounter is the number of DD rows in Tran and also the index of the next one. itemCounter
    ''' does the same for TOD rows in TOVoucher. Both are Doubles but are used as array bounds and
    ''' indexes.
    ''' </summary>
    Dim TranCounter, itemCounter As Double
    Dim TOVoucher() As RowCounter.ReportRow
    Dim Sal() As RowCounter.SalaryRow
    Dim Tran() As RowCounter.ItemRow
    ''' <summary>
    ''' Index of the newest Sal row. It is incremented before the row is stored, so the first TSD
    ''' line lands at index 1 and Sal(0) is never filled.
    ''' </summary>
    Dim detailIndex As Double
    Dim DetailRecord As RowCounter.HeaderRecord
    ''' <summary>
    ''' Column labels keyed by a numeric code. cellheader fills them, and datappend uses them to
    ''' turn state codes into text.
    ''' </summary>
    Dim strHeader(100) As String
    Dim strConsolFile As String
    Dim objFSO As Object
    ''' <summary>
    ''' Running serial for TOVoucher rows. Each DD line and the first TOD line set it to 1, and each
    ''' TOD line adds 1.
    ''' </summary>
    Dim lineSequence As Double
    ''' <summary>
    ''' Counts TSD lines. Start does not reset it, so it keeps growing across imports.
    ''' </summary>
    Dim detailCounter As Double
    Dim objFS As Scripting.FileSystemObject
    Dim Companyinfo As RowCounter.EntryRecord
    Dim columnCount As Integer
    Dim rwIndexDef As Integer
    Dim swFileR As System.IO.StreamWriter
    Dim srFileReader As System.IO.StreamReader
    ''' <summary>
    ''' lastRowValue holds field 22 of the most recent DD line and is what Newconsolfile inspects.
    ''' </summary>
    Dim strFileName, lastRowValue, strLocationF As String
    ''' <summary>
    ''' Separator placed between the day, month and year pieces cut from a raw date field, so that
    ''' CDate can parse the result.
    ''' </summary>
    Dim trnSplit As String = "/"
    Dim dtFMT As String = "dd-MM-yyyy"
    ''' <summary>
    ''' Returns True only when the last DD field 22 is exactly 15 characters long and starts with
    ''' "0". For example, "012345678901234" gives True, while "112345678901234" or a 14-character
    ''' value gives False. Before any import, lastRowValue is empty, so the result is False.
    ''' </summary>
    Public Function Newconsolfile() As Boolean
        Dim Hederrec As String
        Dim firstDigit As Int64
        Hederrec = lastRowValue
        ' Left returns text that Val converts to Int64. A first character that is not a digit
        ' gives 0, so the character itself is also compared with "0".
        firstDigit = Val(Microsoft.VisualBasic.Left(Hederrec, 1))
        If Len(Hederrec) = 15 And firstDigit = 0 And Microsoft.VisualBasic.Left(Hederrec, 1) = "0" Then
            Newconsolfile = True
        Else : Newconsolfile = False
        End If
    End Function
    ''' <summary>
    ''' Lets the user pick a file, clears the row counters and runs dataImport on that file.
    ''' </summary>
    Public Sub Start()
        Dim ofDTA As OpenFileDialog
        Dim dlgres As DialogResult

        ofDTA = New OpenFileDialog
        ofDTA.Filter = "All Files |*.txt"

        dlgres = ofDTA.ShowDialog
        ' The counters are cleared whether or not a file is then chosen. The arrays are not
        ' cleared; the next ReDim Preserve sizes them again from index 0.
        TranCounter = 0
        itemCounter = 0
        detailIndex = 0

        Dim fileSystem As New Scripting.FileSystemObject

        If dlgres = DialogResult.OK Then
            strFileName = ofDTA.FileName
        Else
            strFileName = ""
        End If

        'If the Length of File Name 0 Mead the File is not Selected Error Massage is Given

        If Len(strFileName) <= 0 Then
            MsgBox("The File is not Selected")
            Exit Sub
        End If

        ' The True argument lets the reader detect the encoding from a byte order mark.
        ' Try/Finally closes the reader even when dataImport throws, for example when CDate meets
        ' a date it cannot parse or a line has fewer fields than an index it reads.
        Dim fileReader As New System.IO.StreamReader(ofDTA.FileName, True)
        Try
            dataImport(fileReader)
        Finally
            fileReader.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Reads every line to the end of the stream and fills the class-level records by record type,
    ''' then normalises the status text in TOVoucher and Tran. Any Exit Sub on a failed check stops
    ''' at that line, keeps what was read so far and also skips the normalisation loops at the end.
    ''' </summary>
    Private Sub dataImport(ByRef srFileRead As System.IO.StreamReader)
        Dim tvHeadrecord As MsgBoxResult
        Dim TVIEnumrow As Double
        Dim strSplitItem As Object
        Dim tdsDateRwVo As String
        Dim sequenceNo As Integer
        While srFileRead.EndOfStream = False

            ' Fields are numbered from 0, and field 1 holds the record type. strSplitItem is an
            ' Object, so every index is late bound, and reading past the last field raises an
            ' error. CompareMethod.Text makes the delimiter match without regard to case.
            strSplitItem = Split(srFileRead.ReadLine, StringDecoder.ReadString(206), ,
            CompareMethod.Text)

            If strSplitItem(1) = "BD" Then
                Companyinfo.Deductorpan = strSplitItem(2)
                Companyinfo.DeductorTAN = strSplitItem(4)
                Companyinfo.FY = strSplitItem(6)
                Companyinfo.Quarter = strSplitItem(9)
                ' The mode depends only on the length of field 14: exactly 20 characters gives
                ' "REG01", and any other length, including empty, gives "REG02".
                If Len(strSplitItem(14)) = 20 Then
                    Companyinfo.Aknow = "REG01"
                Else
                    Companyinfo.Aknow = "REG02"
                End If
                ' A field that is blank or only spaces is stored as an empty string rather than as
                ' its spaces.
                If Not Trim(strSplitItem(14)) = "" Then
                    Companyinfo.Achknowledgement = strSplitItem(14)
                Else
                    Companyinfo.Achknowledgement = ""
                End If
            ElseIf strSplitItem(1) = "CD" Then
                DetailRecord.RecordMode = strSplitItem(4)
                ' A CD line whose field 4 differs from AppStartup.DownloadUrl ends the whole
                ' import at that line.
                If Not DetailRecord.RecordMode = AppStartup.DownloadUrl Then
                    MsgBox("Please select valid company")
                    Exit Sub
                End If
                DetailRecord.AccountCode = strSplitItem(12)
                DetailRecord.AccountName = strSplitItem(14)
                DetailRecord.Department = strSplitItem(15)
                DetailRecord.DetailFullPeriod = strSplitItem(16)
                ' ReportYear comes from the first four characters of field 16; for example,
                ' "2016..." gives 2016. The TSD branch compares it with 2012, 2015 and 2017 to
                ' decide which fields to read, so the CD line must come before any TSD line.
                RowCounter.ReportYear = Left(DetailRecord.DetailFullPeriod, 4)
                DetailRecord.TCommafin = strSplitItem(17)
                DetailRecord.Counter = strSplitItem(18)
                DetailRecord.Filename = strSplitItem(19)
                DetailRecord.Tsupportfile = strSplitItem(20)
                DetailRecord.Tgencount = strSplitItem(21)
                DetailRecord.Tgennoncou = strSplitItem(22)
                DetailRecord.Tgendebit = strSplitItem(23)
                DetailRecord.TFinan = strSplitItem(24)
                DetailRecord.DetailStateName = strSplitItem(25)
                DetailRecord.TipCount = strSplitItem(26)
                DetailRecord.ChalanCount = strSplitItem(27)
                DetailRecord.TTranCount = strSplitItem(28)
                DetailRecord.TSalcount = strSplitItem(29)
                DetailRecord.Tccace = strSplitItem(30)
                DetailRecord.Ttotaldrawn = Trim(UCase(strSplitItem(31)))
                DetailRecord.Tmonthcount = strSplitItem(32)
                DetailRecord.Trecord = strSplitItem(33)
                DetailRecord.Test = strSplitItem(34)
                DetailRecord.carryforword = strSplitItem(35)
                DetailRecord.filler = strSplitItem(36)
                DetailRecord.fvu = strSplitItem(37)
                DetailRecord.RecordLen = strSplitItem(38)
                DetailRecord.DetailStateNameAlt = strSplitItem(39)
                DetailRecord.Column40 = strSplitItem(40)
                DetailRecord.Blank = strSplitItem(41)
                DetailRecord.Column42 = strSplitItem(42)
                DetailRecord.Column43 = strSplitItem(43)
                DetailRecord.DetailReference = strSplitItem(47)
                ' Fields 54 to 60 are read only from lines longer than 60 fields.
                If UBound(strSplitItem) > 59 Then
                    DetailRecord.DetailExtraA = strSplitItem(54)
                    DetailRecord.Note2 = strSplitItem(55)
                    DetailRecord.Note3 = strSplitItem(56)
                    DetailRecord.Note4 = strSplitItem(57)
                    DetailRecord.Note5 = strSplitItem(58)
                    DetailRecord.Note6 = strSplitItem(59)
                    DetailRecord.Note7 = strSplitItem(60)
                End If

                ' Field 7 or field 8 must be exactly 15 characters long; otherwise the user is
                ' told and the import stops.
                If Not (Len(strSplitItem(7)) = 15 Or Len(strSplitItem(8)) = 15) Then
                    tvHeadrecord = MsgBox("PAN Number is Invalid, Please Check", vbOKOnly)
                    Exit Sub
                End If
                ' Cuts DeductorTAN (BD field 4) into the first 2 characters, the next 2 and up to
                ' 8 more, joined with "/". For example, "15032024" becomes "15/03/2024". IsDate
                ' and CDate read this text in the current culture's date order.
                tdsDateRwVo = Mid(Companyinfo.DeductorTAN, 1, 2) & trnSplit & Mid(Companyinfo.DeductorTAN, 3, 2) & trnSplit & Mid(Companyinfo.DeductorTAN, 5, 8)
                ' AndAlso skips the date test when the value is blank. A value that is not a date
                ' causes no prompt, and the import goes on.
                If Not Trim(Companyinfo.DeductorTAN) = "" AndAlso IsDate(tdsDateRwVo) Then
                    tdsDateRwVo = Format(CDate(tdsDateRwVo), dtFMT)
                    ' Only an answer of No stops the import here; Yes carries on with the rest of
                    ' this CD line.
                    tvHeadrecord = MsgBox("Received Return Date: " & tdsDateRwVo & "Do you want Continue?", vbYesNo)
                    If tvHeadrecord = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
                DetailRecord.DetailStartText = strSplitItem(7)
                DetailRecord.DetailEndText = strSplitItem(8)
                ' Val reads only the leading numeric part, so "12.5abc" gives 12.5 and an empty
                ' field gives 0.
                DetailRecord.AmountValue = Val(strSplitItem(13))
                DetailRecord.Tccace = strSplitItem(30)
                DetailRecord.DetailNote = strSplitItem(45)
                DetailRecord.DetailCodeText = Val(strSplitItem(42))
            ElseIf strSplitItem(1) = "DD" Then
                ' ReDim Preserve grows Tran to TranCounter + 1 elements and keeps the earlier
                ' rows, so the new row sits at index TranCounter.
                ReDim Preserve Tran(TranCounter)
                Tran(TranCounter).Lower_Upper_Deductee_Code = strSplitItem(3)
                Tran(TranCounter).Deductee_Section_Code = strSplitItem(11)
                Tran(TranCounter).Deductee_Amount_Nature_of_Payment = strSplitItem(13)
                Tran(TranCounter).Deductee_REFund_Amount = strSplitItem(15)
                ' Field 17 is turned into a dd-MM-yyyy date only when it is not empty. A value
                ' that is not empty but cannot be parsed makes CDate throw.
                If Len(strSplitItem(17)) > 0 Then
                    Tran(TranCounter).Deductee_ID = Format(CDate(Mid(strSplitItem(17), 1, 2) & trnSplit & Mid(strSplitItem(17), 3, 2) & trnSplit & Mid(strSplitItem(17), 5, 8)), dtFMT)
                End If
                Tran(TranCounter).Dedutee_Amount_Paid = strSplitItem(20)
                Tran(TranCounter).Dedutee_Amount_Reason_for_Nondeduction = strSplitItem(21)
                ' Overwritten by every DD line, so after the import it holds the value from the
                ' last one.
                lastRowValue = strSplitItem(22)
                Tran(TranCounter).challan_No = strSplitItem(22)
                Tran(TranCounter).Status_of_Challan = strSplitItem(23)
                Tran(TranCounter).FLAG = strSplitItem(24)
                Tran(TranCounter).Field25 = strSplitItem(25)
                Tran(TranCounter).Field28 = Val(strSplitItem(28))
                Tran(TranCounter).Field26 = strSplitItem(26)
                Tran(TranCounter).Field35 = strSplitItem(35)
                ' Field 36 is kept, in its original spelling, only when its trimmed, upper-cased
                ' form is "N" or "NO"; for example, " no " is kept as " no ". Any other value is
                ' stored as "".
                If UCase(Trim(strSplitItem(36))) = "N" Then
                    Tran(TranCounter).Field36 = strSplitItem(36)
                ElseIf UCase(Trim(strSplitItem(36))) = "NO" Then
                    Tran(TranCounter).Field36 = strSplitItem(36)
                Else
                    Tran(TranCounter).Field36 = ""
                End If
                Tran(TranCounter).Field37 = strSplitItem(37)
                Tran(TranCounter).LineNumber = strSplitItem(0)
                Tran(TranCounter).RecordType = strSplitItem(1)
                Tran(TranCounter).BatchNumber = strSplitItem(2)
                Tran(TranCounter).Field4 = strSplitItem(4)
                Tran(TranCounter).Field5 = strSplitItem(5)
                Tran(TranCounter).Field29 = strSplitItem(29)
                Tran(TranCounter).Field30 = strSplitItem(30)
                Tran(TranCounter).Field31 = strSplitItem(31)
                Tran(TranCounter).Field32 = strSplitItem(32)
                Tran(TranCounter).Field33 = strSplitItem(33)
                Tran(TranCounter).Field34 = strSplitItem(34)
                Tran(TranCounter).Field38 = strSplitItem(38)
                Tran(TranCounter).Field7 = Val(strSplitItem(7))
                Tran(TranCounter).Field8 = strSplitItem(8)
                Tran(TranCounter).AltField33 = strSplitItem(33)
                Tran(TranCounter).AltField34 = strSplitItem(34)
                Tran(TranCounter).AltField37 = strSplitItem(37)
                ' Fields 39 and 40 are read only when the line has at least 41 fields.
                If UBound(strSplitItem) >= 40 Then
                    Tran(TranCounter).Field39 = strSplitItem(39)
                    Tran(TranCounter).Field40 = strSplitItem(40)
                End If

                TranCounter = TranCounter + 1
                ' Restarts the TOD serial under each DD line, so a new key after this DD gets a
                ' serial counted from 1.
                lineSequence = 1
            ElseIf strSplitItem(1) = "TOD" Then
                ' The TOD row starts from values copied out of the latest DD row, Tran(TranCounter
                ' - 1). For this reason a TOD line must follow at least one DD line.
                ReDim Preserve TOVoucher(itemCounter)
                ' When the DD row's Field5 is "N" (in any case), ChallanTax takes the DD section
                ' code and ChallanExtra is copied too. Otherwise, ChallanTax is 0 and ChallanExtra
                ' is left unset.
                If UCase(Tran(TranCounter - 1).Field5) = "N" Then
                    TOVoucher(itemCounter).ChallanSection = Tran(TranCounter - 1).Dedutee_Amount_Paid
                    TOVoucher(itemCounter).ChallanSerial = Tran(TranCounter - 1).Lower_Upper_Deductee_Code
                    TOVoucher(itemCounter).ChallanTax = Tran(TranCounter - 1).Deductee_Section_Code
                    TOVoucher(itemCounter).ChallanExtra = Tran(TranCounter - 1).Field26
                Else
                    TOVoucher(itemCounter).ChallanSection = Tran(TranCounter - 1).Dedutee_Amount_Paid
                    TOVoucher(itemCounter).ChallanSerial = Tran(TranCounter - 1).Lower_Upper_Deductee_Code
                    TOVoucher(itemCounter).ChallanTax = 0
                End If
                TOVoucher(itemCounter).Field7 = strSplitItem(7)
                TOVoucher(itemCounter).AccountName = strSplitItem(9)
                TOVoucher(itemCounter).Field10 = strSplitItem(10)
                TOVoucher(itemCounter).Field11 = strSplitItem(11)
                TOVoucher(itemCounter).DeducteeKey = strSplitItem(12)
                ' The serial is reused per key. For example, after a DD line, the TODs with keys
                ' A, B, A get serials 1, 2, 1: A gets 1, B is not found by tcol and gets
                ' lineSequence 2, and the second A is found with serial 1. tcol searches all
                ' earlier TOD rows, including those under earlier DD lines.
                If itemCounter = 0 Then
                    lineSequence = 1
                    TOVoucher(itemCounter).DeducteeSerial = lineSequence
                Else
                    sequenceNo = tcol(TOVoucher(itemCounter).DeducteeKey, itemCounter - 1)
                    ' tcol returns 0 when no earlier row has the key, and the current lineSequence
                    ' is used in that case.
                    If sequenceNo = 0 Then
                        TOVoucher(itemCounter).DeducteeSerial = lineSequence
                    Else
                        TOVoucher(itemCounter).DeducteeSerial = sequenceNo
                    End If
                End If
                TOVoucher(itemCounter).Dedutee_Amount_Reason_for_Nondeduction = strSplitItem(13)
                TOVoucher(itemCounter).challan_No = strSplitItem(14)
                TOVoucher(itemCounter).Status_of_Challan = strSplitItem(15)
                TOVoucher(itemCounter).Field18 = strSplitItem(18)
                TOVoucher(itemCounter).Field21 = strSplitItem(21)
                ' Each date field is converted only when it is not blank. It is cut into day,
                ' month and year with "/", formatted as dd-MM-yyyy and parsed back into a Date.
                If Len(strSplitItem(22)) > 0 And Trim(strSplitItem(22)) <> "" Then
                    TOVoucher(itemCounter).PaidDate = CDate(Format(CDate(Mid(strSplitItem(22), 1, 2) & trnSplit & Mid(strSplitItem(22), 3, 2) & trnSplit & Mid(strSplitItem(22), 5, 8)), dtFMT))
                End If
                If Len(strSplitItem(23)) > 0 And Trim(strSplitItem(23)) <> "" Then
                    TOVoucher(itemCounter).DeductedDate = CDate(Format(CDate(Mid(strSplitItem(23), 1, 2) & trnSplit & Mid(strSplitItem(23), 3, 2) & trnSplit & Mid(strSplitItem(23), 5, 8)), dtFMT))
                End If
                If Len(strSplitItem(24)) > 0 And Trim(strSplitItem(24)) <> "" Then
                    TOVoucher(itemCounter).DepositDate = CDate(Format(CDate(Mid(strSplitItem(24), 1, 2) & trnSplit & Mid(strSplitItem(24), 3, 2) & trnSplit & Mid(strSplitItem(24), 5, 8)), dtFMT))
                End If
                TOVoucher(itemCounter).Field25 = Val(strSplitItem(25))
                TOVoucher(itemCounter).Field27 = strSplitItem(27)
                TOVoucher(itemCounter).AltField7 = strSplitItem(7)
                TOVoucher(itemCounter).LineNumber = strSplitItem(0)
                TOVoucher(itemCounter).RecordType = strSplitItem(1)
                TOVoucher(itemCounter).BatchNumber = strSplitItem(2)
                TOVoucher(itemCounter).Field3 = strSplitItem(3)
                TOVoucher(itemCounter).Field4 = strSplitItem(4)
                TOVoucher(itemCounter).Field5 = strSplitItem(5)
                TOVoucher(itemCounter).Field6 = strSplitItem(6)
                TOVoucher(itemCounter).Field8 = strSplitItem(8)
                TOVoucher(itemCounter).Field9 = strSplitItem(9)
                TOVoucher(itemCounter).Field16 = strSplitItem(16)
                TOVoucher(itemCounter).Field26 = strSplitItem(26)
                TOVoucher(itemCounter).Field28 = strSplitItem(28)
                TOVoucher(itemCounter).Field29 = strSplitItem(29)
                ' Stored trimmed and upper-cased, unlike the fields around it.
                TOVoucher(itemCounter).Field30 = UCase(Trim(strSplitItem(30)))
                TOVoucher(itemCounter).AltField4 = strSplitItem(4)
                TOVoucher(itemCounter).Field31 = strSplitItem(31)

                itemCounter = itemCounter + 1
                lineSequence = lineSequence + 1
            ElseIf strSplitItem(1) = "TSD" Then
                ' Both counters go up before the new row is stored, so Sal holds rows 1 to
                ' detailIndex.
                detailCounter = detailCounter + 1
                detailIndex = detailIndex + 1
                ReDim Preserve Sal(detailIndex)
                Sal(detailIndex).SerialText = detailIndex
                Sal(detailIndex).Field3 = strSplitItem(3)
                Sal(detailIndex).Field6 = strSplitItem(6)
                Sal(detailIndex).Field7 = strSplitItem(7)
                Sal(detailIndex).Field8 = strSplitItem(8)
                Sal(detailIndex).Field9 = strSplitItem(9)
                If Len(strSplitItem(10)) > 0 Then
                    Sal(detailIndex).FromDate = Format(CDate(Mid(strSplitItem(10), 1, 2) & trnSplit & Mid(strSplitItem(10), 3, 2) & trnSplit & Mid(strSplitItem(10), 5, 8)), dtFMT)
                End If
                If Len(strSplitItem(11)) > 0 Then
                    Sal(detailIndex).ToDate = Format(CDate(Mid(strSplitItem(11), 1, 2) & trnSplit & Mid(strSplitItem(11), 3, 2) & trnSplit & Mid(strSplitItem(11), 5, 8)), dtFMT)
                End If
                Sal(detailIndex).Field12 = strSplitItem(12)
                ' Only a first value: GrossAmount is replaced a little later by field 22 and again
                ' on each TCD line that follows.
                Sal(detailIndex).GrossAmount = strSplitItem(16)
                Sal(detailIndex).Field17 = strSplitItem(17)
                Sal(detailIndex).AltField17 = strSplitItem(17)
                ' Lines for years after 2012 are also read up to field 39, so they need at least
                ' 40 fields. CBankNum is set only in this branch.
                If RowCounter.ReportYear > 2012 Then
                    Sal(detailIndex).Field18 = strSplitItem(18)
                    Sal(detailIndex).Field21 = strSplitItem(21)
                    Sal(detailIndex).CBankNum = strSplitItem(34)
                    Sal(detailIndex).Field35 = strSplitItem(35)
                    Sal(detailIndex).Field22 = strSplitItem(22)
                    Sal(detailIndex).Field23 = strSplitItem(23)
                    Sal(detailIndex).Field37 = strSplitItem(37)
                    Sal(detailIndex).Field36 = strSplitItem(36)
                    Sal(detailIndex).Field38 = strSplitItem(38)
                    ' Field 38 ends as a value whose trimmed, upper-cased form is "N" or "NO". It
                    ' starts from field 38, falls back to field 39 when blank or not N/NO, and is
                    ' forced to "N" if neither fits. For example, field 38 "Y" with field 39 "NO"
                    ' gives "NO", and "Y" with "Y" gives "N".
                    If UCase(Trim(Sal(detailIndex).Field38)) = "" Then
                        Sal(detailIndex).Field38 = strSplitItem(39)
                    End If
                    If UCase(Trim(Sal(detailIndex).Field38)) <> "NO" And UCase(Trim(Sal(detailIndex).Field38)) <> "N" Then
                        Sal(detailIndex).Field38 = strSplitItem(39)
                    End If
                    If UCase(Trim(Sal(detailIndex).Field38)) <> "NO" And UCase(Trim(Sal(detailIndex).Field38)) <> "N" Then
                        Sal(detailIndex).Field38 = "N"
                    End If
                Else
                    Sal(detailIndex).Field18 = strSplitItem(18)
                    Sal(detailIndex).Field21 = strSplitItem(21)
                    Sal(detailIndex).Field22 = strSplitItem(22)
                End If
                Sal(detailIndex).GrossAmount = strSplitItem(22)
                Sal(detailIndex).Field24 = strSplitItem(24)
                Sal(detailIndex).AltField23 = strSplitItem(23)
                Sal(detailIndex).AltField24 = strSplitItem(24)
                Sal(detailIndex).Field25 = strSplitItem(25)
                Sal(detailIndex).Field26 = strSplitItem(26)
                Sal(detailIndex).Field27 = strSplitItem(27)
                Sal(detailIndex).Field28 = strSplitItem(28)
                Sal(detailIndex).Field29 = strSplitItem(29)
                Sal(detailIndex).AltField18 = strSplitItem(18)
                Sal(detailIndex).Field31 = strSplitItem(31)
                ' Years after 2015 read up to field 66, so the line needs at least 67 fields. The
                ' first test on field 40 ignores case, but the second is case-sensitive and
                ' re-reads fields 36 to 39. For example, field 40 "NO" leaves Field39 as field 39,
                ' while "no" leaves it as field 40.
                If RowCounter.ReportYear > 2015 Then
                    Sal(detailIndex).Field39 = strSplitItem(39)
                    If UCase(Trim(strSplitItem(40))) = "NO" Or UCase(Trim(strSplitItem(40))) = "N" Then
                        Sal(detailIndex).Field39 = strSplitItem(40)
                    End If
                    If Trim(strSplitItem(40)) = "N" Or Trim(strSplitItem(40)) = "NO" Then
                        Sal(detailIndex).Field36 = strSplitItem(36)
                        Sal(detailIndex).Field37 = strSplitItem(37)
                        Sal(detailIndex).Field38 = strSplitItem(38)
                        Sal(detailIndex).Field39 = strSplitItem(39)
                    End If
                    Sal(detailIndex).Field40 = strSplitItem(40)
                    Sal(detailIndex).Field41 = strSplitItem(41)
                    Sal(detailIndex).Field42 = strSplitItem(42)
                    Sal(detailIndex).Field43 = strSplitItem(43)
                    Sal(detailIndex).Field44 = strSplitItem(44)
                    Sal(detailIndex).Field45 = strSplitItem(45)
                    Sal(detailIndex).Field46 = strSplitItem(46)
                    Sal(detailIndex).Field47 = strSplitItem(47)
                    Sal(detailIndex).Field48 = strSplitItem(48)
                    Sal(detailIndex).Field49 = strSplitItem(49)
                    Sal(detailIndex).Field50 = strSplitItem(50)
                    Sal(detailIndex).Field51 = strSplitItem(51)
                    Sal(detailIndex).Field52 = strSplitItem(52)
                    Sal(detailIndex).Field53 = strSplitItem(53)
                    Sal(detailIndex).HeadTDSDepoGond = strSplitItem(54)
                    Sal(detailIndex).TDSDepo = strSplitItem(55)
                    Sal(detailIndex).ChanSur = strSplitItem(56)
                    Sal(detailIndex).ChanHealth = strSplitItem(57)
                    Sal(detailIndex).ChanTotal = strSplitItem(58)
                    Sal(detailIndex).InRate = strSplitItem(59)
                    Sal(detailIndex).ChanInt = strSplitItem(60)
                    Sal(detailIndex).Field61 = strSplitItem(61)
                    Sal(detailIndex).Field62 = strSplitItem(62)
                    Sal(detailIndex).Field63 = strSplitItem(63)
                    Sal(detailIndex).Field64 = strSplitItem(64)
                    Sal(detailIndex).Field65 = strSplitItem(65)
                    Sal(detailIndex).Field66 = strSplitItem(66)
                    ' Fields 61 and 62 are first stored as raw text. When they are not empty, they
                    ' are replaced by their dd-MM-yyyy form, and text that cannot be parsed makes
                    ' CDate throw.
                    If Len(strSplitItem(61)) > 0 Then
                        Sal(detailIndex).Field61 = Format(CDate(Mid(strSplitItem(61), 1, 2) & trnSplit & Mid(strSplitItem(61), 3, 2) & trnSplit & Mid(strSplitItem(61), 5, 8)), dtFMT)
                    End If
                    If Len(strSplitItem(62)) > 0 Then
                        Sal(detailIndex).Field62 = Format(CDate(Mid(strSplitItem(62), 1, 2) & trnSplit & Mid(strSplitItem(62), 3, 2) & trnSplit & Mid(strSplitItem(62), 5, 8)), dtFMT)
                    End If
                End If
                If RowCounter.ReportYear > 2017 Then
                    ' Lines with fewer than 79 fields get blanks for fields 67 to 78 instead of
                    ' being indexed past the end.
                    If UBound(strSplitItem) < 78 Then
                        Sal(detailIndex).TDSPayMoreThnOnelak = "" : Sal(detailIndex).InterestAmount = "" : Sal(detailIndex).LateFeeAmt = "" : Sal(detailIndex).AlBankCharge = "" : Sal(detailIndex).TotalDepoAmt = "" : Sal(detailIndex).Field72 = "" : Sal(detailIndex).chanDate = "" : Sal(detailIndex).FillerChalanYr = "" : Sal(detailIndex).Field75 = "" : Sal(detailIndex).Field76 = "" : Sal(detailIndex).Field77 = "" : Sal(detailIndex).Field78 = ""
                    Else
                        Sal(detailIndex).TDSPayMoreThnOnelak = strSplitItem(67) : Sal(detailIndex).InterestAmount = strSplitItem(68) : Sal(detailIndex).LateFeeAmt = strSplitItem(69) : Sal(detailIndex).AlBankCharge = strSplitItem(70) : Sal(detailIndex).TotalDepoAmt = strSplitItem(71) : Sal(detailIndex).Field72 = strSplitItem(72) : Sal(detailIndex).chanDate = strSplitItem(73) : Sal(detailIndex).FillerChalanYr = strSplitItem(74) : Sal(detailIndex).Field75 = strSplitItem(75) : Sal(detailIndex).Field76 = strSplitItem(76) : Sal(detailIndex).Field77 = strSplitItem(77) : Sal(detailIndex).Field78 = strSplitItem(78)
                    End If
                    ' When CBankNum is positive and field 67 is empty or zero, CBankNum is copied
                    ' into TDSPayMoreThnOnelak. For example, CBankNum "500" with an empty field 67
                    ' gives "500".
                    If Val(Sal(detailIndex).CBankNum) > 0 Then
                        If Val(Sal(detailIndex).TDSPayMoreThnOnelak) = 0 Then
                            Sal(detailIndex).TDSPayMoreThnOnelak = Sal(detailIndex).CBankNum

                        End If
                    End If
                End If
            ElseIf strSplitItem(1) = "TCD" Then
                ' Writes into the latest TSD row, so a TCD line must follow a TSD line. The type
                ' in field 5 picks the target, the amount is in field 6, and other types change
                ' nothing.
                If strSplitItem(5) = "FEES" Then
                    Sal(detailIndex).FeesAmount = strSplitItem(6)
                ElseIf strSplitItem(5) = "SURCHG" Then
                    Sal(detailIndex).SurchrgeAmnt = strSplitItem(6)
                ElseIf strSplitItem(5) = "OTHER" Then
                    Sal(detailIndex).OtherAMount = strSplitItem(6)
                End If
                ' Recomputed after every TCD line as fees plus surcharge; OtherAMount is not
                ' included. For example, FEES 100 followed by SURCHG 20 gives 100 and then 120.
                Sal(detailIndex).GrossAmount = Val(Sal(detailIndex).FeesAmount) + Val(Sal(detailIndex).SurchrgeAmnt)

            ElseIf strSplitItem(1) = "CCD" Then
                ' Sets one component of the latest TSD row based on the type in field 5, with the
                ' amount in field 6. "SURCHG" and "360" both write BankchargeSurcharge, so the
                ' later line wins. Types that match no branch are ignored.
                If strSplitItem(5) = "FEES" Then
                    Sal(detailIndex).BankChargesFees = strSplitItem(6)
                ElseIf strSplitItem(5) = "SURCHG" Then
                    Sal(detailIndex).BankchargeSurcharge = strSplitItem(6)
                ElseIf strSplitItem(5) = "360" Then
                    Sal(detailIndex).BankchargeSurcharge = strSplitItem(6)
                ElseIf strSplitItem(5) = "OLDINT" Then
                    Sal(detailIndex).BankChargesOthers = strSplitItem(6)
                ElseIf strSplitItem(5) = "OLDFEE" Then
                    Sal(detailIndex).Component1 = strSplitItem(6)
                ElseIf strSplitItem(5) = StringDecoder.ReadString(1130) Then
                    Sal(detailIndex).Component2 = strSplitItem(6)
                ElseIf strSplitItem(5) = StringDecoder.ReadString(1141) Then
                    Sal(detailIndex).Component3 = strSplitItem(6)
                ElseIf strSplitItem(5) = StringDecoder.ReadString(1158) Then
                    Sal(detailIndex).Component4 = strSplitItem(6)
                ElseIf strSplitItem(5) = StringDecoder.ReadString(1177) Then
                    Sal(detailIndex).Component5 = strSplitItem(6)
                ElseIf strSplitItem(5) = StringDecoder.ReadString(1194) Then
                    Sal(detailIndex).Component6 = strSplitItem(6)
                ElseIf strSplitItem(5) = StringDecoder.ReadString(1201) Then
                    Sal(detailIndex).Component7 = strSplitItem(6)
                ElseIf strSplitItem(5) = StringDecoder.ReadString(1208) Then
                    Sal(detailIndex).Component8 = strSplitItem(6)
                ElseIf strSplitItem(5) = StringDecoder.ReadString(1215) Then
                    Sal(detailIndex).Component9 = strSplitItem(6)
                End If
            End If
        End While
        objFS = Nothing
        ' Maps each listed spelling, compared upper-cased, to "PROVISIONAL", and the last branch
        ' swaps one decoded text for another. Any other value is left as it is.
        For TVIEnumrow = 0 To itemCounter - 1

            If UCase(TOVoucher(TVIEnumrow).ChallanSection) = "PROVIS" Then
                TOVoucher(TVIEnumrow).ChallanSection = "PROVISIONAL"
            ElseIf UCase(TOVoucher(TVIEnumrow).ChallanSection) = "PROVISIOR" Then
                TOVoucher(TVIEnumrow).ChallanSection = "PROVISIONAL"
            ElseIf UCase(TOVoucher(TVIEnumrow).ChallanSection) = "PROVISIONL" Then
                TOVoucher(TVIEnumrow).ChallanSection = "PROVISIONAL"
            ElseIf UCase(TOVoucher(TVIEnumrow).ChallanSection) = "PROVISIONM" Then
                TOVoucher(TVIEnumrow).ChallanSection = "PROVISIONAL"
            ElseIf UCase(TOVoucher(TVIEnumrow).ChallanSection) = "PROVISIONI" Then
                TOVoucher(TVIEnumrow).ChallanSection = "PROVISIONAL"
            ElseIf UCase(TOVoucher(TVIEnumrow).ChallanSection) = "PROVISIONS" Then
                TOVoucher(TVIEnumrow).ChallanSection = "PROVISIONAL"
            ElseIf UCase(TOVoucher(TVIEnumrow).ChallanSection) = "PROVISIONW" Then
                TOVoucher(TVIEnumrow).ChallanSection = "PROVISIONAL"
            ElseIf UCase(TOVoucher(TVIEnumrow).ChallanSection) = "PROVISIONC" Then
                TOVoucher(TVIEnumrow).ChallanSection = "PROVISIONAL"
            ElseIf UCase(TOVoucher(TVIEnumrow).ChallanSection) = "PROVISION" Then
                TOVoucher(TVIEnumrow).ChallanSection = "PROVISIONAL"
            ElseIf UCase(TOVoucher(TVIEnumrow).ChallanSection) = "PROVISIOF" Then
                TOVoucher(TVIEnumrow).ChallanSection = "PROVISIONAL"
            ElseIf UCase(TOVoucher(TVIEnumrow).ChallanSection) = "PROVISIOE" Then
                TOVoucher(TVIEnumrow).ChallanSection = "PROVISIONAL"
            ElseIf UCase(TOVoucher(TVIEnumrow).ChallanSection) = StringDecoder.ReadString(1406) Then
                TOVoucher(TVIEnumrow).ChallanSection = StringDecoder.ReadString(1413)
            End If

        Next
        ' Tran needs its own pass because TOD rows copied Dedutee_Amount_Paid before either array
        ' was normalised, so fixing one array does not fix the other.
        For TVIEnumrow = 0 To TranCounter - 1

            If UCase(Tran(TVIEnumrow).Dedutee_Amount_Paid) = "PROVIS" Then
                Tran(TVIEnumrow).Dedutee_Amount_Paid = "PROVISIONAL"
            ElseIf UCase(Tran(TVIEnumrow).Dedutee_Amount_Paid) = "PROVISIOR" Then
                Tran(TVIEnumrow).Dedutee_Amount_Paid = "PROVISIONAL"
            ElseIf UCase(Tran(TVIEnumrow).Dedutee_Amount_Paid) = "PROVISIONL" Then
                Tran(TVIEnumrow).Dedutee_Amount_Paid = "PROVISIONAL"
            ElseIf UCase(Tran(TVIEnumrow).Dedutee_Amount_Paid) = "PROVISIONM" Then
                Tran(TVIEnumrow).Dedutee_Amount_Paid = "PROVISIONAL"
            ElseIf UCase(Tran(TVIEnumrow).Dedutee_Amount_Paid) = "PROVISIONI" Then
                Tran(TVIEnumrow).Dedutee_Amount_Paid = "PROVISIONAL"
            ElseIf UCase(Tran(TVIEnumrow).Dedutee_Amount_Paid) = "PROVISIONS" Then
                Tran(TVIEnumrow).Dedutee_Amount_Paid = "PROVISIONAL"
            ElseIf UCase(Tran(TVIEnumrow).Dedutee_Amount_Paid) = "PROVISIONW" Then
                Tran(TVIEnumrow).Dedutee_Amount_Paid = "PROVISIONAL"
            ElseIf UCase(Tran(TVIEnumrow).Dedutee_Amount_Paid) = "PROVISIONC" Then
                Tran(TVIEnumrow).Dedutee_Amount_Paid = "PROVISIONAL"
            ElseIf UCase(Tran(TVIEnumrow).Dedutee_Amount_Paid) = "PROVISION" Then
                Tran(TVIEnumrow).Dedutee_Amount_Paid = "PROVISIONAL"
            ElseIf UCase(Tran(TVIEnumrow).Dedutee_Amount_Paid) = "PROVISIOF" Then
                Tran(TVIEnumrow).Dedutee_Amount_Paid = "PROVISIONAL"
            ElseIf UCase(Tran(TVIEnumrow).Dedutee_Amount_Paid) = "PROVISIOE" Then
                Tran(TVIEnumrow).Dedutee_Amount_Paid = "PROVISIONAL"
            ElseIf UCase(Tran(TVIEnumrow).Dedutee_Amount_Paid) = StringDecoder.ReadString(1406) Then
                Tran(TVIEnumrow).Dedutee_Amount_Paid = StringDecoder.ReadString(1413)
            End If

        Next

    End Sub
    ''' <summary>
    ''' Calls cellheader first so that strHeader is filled. It then replaces each state field
    ''' holding a code from 1 to 99 with the upper-cased label at that index. Each loop stops at the
    ''' first match, and a value matching no index is left unchanged.
    ''' </summary>
    Private Sub datappend(ByVal detailRec As RowCounter.HeaderRecord)
        Dim twindex As Double
        Call cellheader()

        For twindex = 1 To 99

            ' The field is compared with a number through late-bound conversion, so text such as
            ' "9" matches index 9.
            If detailRec.DetailStateNameAlt = twindex Then
                detailRec.DetailStateNameAlt = UCase(strHeader(twindex))
                Exit For
            End If
        Next
        For twindex = 1 To 99
            If detailRec.DetailStateName = twindex Then
                detailRec.DetailStateName = UCase(strHeader(twindex))

                Exit Sub

            End If
        Next

    End Sub

    Public Sub FillWorksheet(ByVal excelApp As Object)

    End Sub

    Private Sub Chnaghead()

    End Sub

    ''' <summary>
    ''' Fills the labels at indexes 1 to 35 and 99. The other slots stay unset, so codes 36 to 98
    ''' have no label.
    ''' </summary>
    Private Sub cellheader()

        strHeader(1) = "Deductor's PAN"
        strHeader(2) = "PAN of the deductee/ deduction and payment responsible"
        strHeader(3) = "Deductor's Name or name of the person deducting and of payment responsible"
        strHeader(4) = "Address of the Deductor or Responsible for Deduction and Payment: FLAT / DOOR / BLOCK"
        strHeader(5) = "Address of the Deductor or Responsible for Deduction and Payment: Name of Premises / Building / Village"
        strHeader(6) = "Address of the Deductor or Responsible for Deduction and Payment: Road / Street / Lane / Post Office"
        strHeader(7) = "Address of the Deductor or Responsible for Deduction and Payment: Area / Location"
        strHeader(8) = "Address of the Deductor or Responsible for Deduction and Payment: Town / city / district"
        strHeader(9) = "Address of the Deductor or Responsible for Deduction and Payment: State"
        strHeader(10) = "Address of the Deductor or Responsible for Deduction and Payment: Country Code"
        strHeader(11) = "Address of the Deductor or Responsible for Deduction and Payment: PIN Code"
        strHeader(12) = "Address of the Deductor or Responsible for Deduction and Payment: Telephone"
        strHeader(13) = "Address of the Deductor or Responsible for Deduction and Payment: Email Id"
        strHeader(14) = "Assesment Year of the TDS:"
        strHeader(15) = "Deductor's TAN of the DDO/ Branch"
        strHeader(16) = "Name of the Deductor's DDO/ Branch"
        strHeader(17) = "Address of the DDO or Branch: Name of Premises / Building / Village"
        strHeader(18) = "Address of the DDO or Branch: Road / Street / Lane / Post Office"
        strHeader(19) = "Address of the DDO or Branch:Area / Location"
        strHeader(20) = "Address of the DDO or Branch:Town / city / district"
        strHeader(21) = "Address of the DDO or Branch:Country Name"
        strHeader(22) = "Address of the DDO or Branch:Phone Number"
        strHeader(23) = "Address of the DDO or Branch:Email Id"
        strHeader(24) = "Motherâ€™s Name"
        strHeader(25) = "Father's Name"
        strHeader(26) = "Section Code of the ITAct"
        strHeader(27) = "Amount Paid/Credited"
        strHeader(28) = "TDS Amount"
        strHeader(29) = "Month"
        strHeader(30) = "Year"
        strHeader(31) = "Amount Paid/Credited in Arrears/Refund"
        strHeader(32) = "TDS Amount paid/ Credited in Arrears/Refund"
        strHeader(33) = "Date of Payment/ Credit in Arrears/Refund"
        strHeader(34) = "Month in Which Arrear AMount was Deducted"
        strHeader(35) = "Year in Which Arrear Amount was Deducted"
        strHeader(99) = "Any, Others"
    End Sub
    ''' <summary>
    ''' Searches TOVoucher from index 0 through Ecountry, inclusive, for the first row whose
    ''' DeducteeKey equals the given key, and returns that row's DeducteeSerial. It returns 0 when
    ''' there is no match, which the caller takes as "not seen yet".
    ''' </summary>
    Private Function tcol(ByVal EcountryRecord As String, ByVal Ecountry As Double) As Double
        Dim ecount As Double
        For ecount = 0 To Ecountry
            If TOVoucher(ecount).DeducteeKey = EcountryRecord Then

                tcol = TOVoucher(ecount).DeducteeSerial
                Exit Function
            End If
        Next
        tcol = 0
    End Function

End Class
