' Merges two delimited TDS text files into one output file that the user picks. The two input
' paths come from the picker buttons; cmdMerge_Click then checks both files, asks for the save
' path and calls Compare2Files. Compare2Files compares the header fields of the two files and then
' calls CreateReport. CreateReport writes the combined records to a toCopy.Key file beside file 1,
' and cmdMerge_Click copies that file to the save path and launches a display script. All methods
' share the form-level reader and writer fields and the running totals, so SetZeroToAmount must
' run before each merge.
Imports System.IO
Imports Activation

''' <summary>
''' Every record is one line split on DC, and field 1 holds the record type (AmendmentNum, CON, FD,
''' BD, CR). Methods choose how to treat a line by that field, and field 0 carries the line's
''' sequence number.
''' </summary>
Public Class FrmFileMerger

    ''' <summary>
    ''' These streams are shared by every method, and each method opens them anew. The catch blocks
    ''' close whichever ones are not Nothing, so the error path in cmdMerge_Click can release
    ''' streams that a called method left open.
    ''' </summary>
    Dim strmread1, strmread2, strmread3 As StreamReader
    ''' <summary>
    ''' The methods reassign this one writer in turn, so it refers only to the file most recently
    ''' opened.
    ''' </summary>
    Dim strmwrite As StreamWriter

    ''' <summary>
    ''' Sent as keystrokes by step 4 of SendExcelKeys.
    ''' </summary>
    Dim strInvFile As String

    ''' <summary>
    ''' Running line or sequence counter. ValidateTDSAmount and the copy routines add one for each
    ''' line they read, and CreateFileBackup adds one for each line it writes as field 0.
    ''' </summary>
    Dim gResDouble As Double
    ''' <summary>
    ''' Challan and deductee totals. The second Replace_Except_48_49 overload adds to them, and
    ''' CopyDatafromOneFile and AddBCRecordToFile read them back. SetZeroToAmount resets them before
    ''' each merge.
    ''' </summary>
    Dim totalSis As Double
    Dim totalChallan As Double
    Dim gTotal_TDS_BC As Double
    Dim totalChallan_Bc As Double
    ''' <summary>
    ''' Counter written into field 3 by CreateFileBackup. The AmendmentNum case of the second
    ''' Replace_Except_48_49 overload also sets it from field 48. SetZeroToAmount does not reset it,
    ''' so it keeps its value from one merge to the next.
    ''' </summary>
    Dim Chno_BC As Double
    Dim totalSis_bc As Double
    ''' <summary>
    ''' Incremented nowhere in the shown methods. SetZeroToAmount only clears it.
    ''' </summary>
    Dim totalCol49_BC As Double
    Dim miCnt As Integer

    ''' <summary>
    ''' Save path chosen in the dialog. AddBCRecordToFile writes to it, CreateFileBackup appends to
    ''' it, and OpenMergedTDSFiles copies it into strInputFile.
    ''' </summary>
    Dim strOUTPUT As String
    Dim strInputFile As String
    ''' <summary>
    ''' Upper-cased last three characters of each input path. chk1 is kept because the second
    ''' Replace_Except_48_49 overload compares it with strForm to decide whether to blank a line's
    ''' last field.
    ''' </summary>
    Dim chk1, chk4 As String
    ''' <summary>
    ''' Notes gathered during the checks and shown in the success message. Compare2Files and
    ''' CreateReport clear it at the start.
    ''' </summary>
    Dim strRemark As String
    Dim strForm As String
    Dim Tempstr As String
    Dim TDSFileName As String
    Dim strFilePath As String
    Dim TempStr1 As String

    ''' <summary>
    ''' File-system object that SendExcelKeys uses at step 4 to test whether a file exists before
    ''' sending strInvFile.
    ''' </summary>
    Dim o_excel_challan As Scripting.FileSystemObject


    ''' <summary>
    ''' Clears both path boxes, so a merge cannot start until both files have been picked again.
    ''' </summary>
    Private Sub FrmFileMerger_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtFile1.Text = ""
        txtFile2.Text = ""


    End Sub


    ''' <summary>
    ''' Runs the whole merge: checks the inputs, prepares the save path, validates the pair and
    ''' builds the merged file, copies it to the save path, then copies the helper files and opens
    ''' the result. Each failure branch clears both path boxes and closes the wait message before
    ''' leaving.
    ''' </summary>
    Private Sub cmdMerge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMerge.Click
        Try
            Dim FN1, FN2 As String
            Dim KeyFile1 As String
            Dim tmpPassword As String
            tmpPassword = ""
            FN1 = txtFile1.Text
            FN2 = txtFile2.Text
            ' Or evaluates both comparisons; an empty value in either box stops the merge before
            ' any file is touched.
            If FN1 = "" Or FN2 = "" Then
                MsgBox("Please Select File 1 Or File 2", MsgBoxStyle.Information)
                Exit Sub
            End If

            ' Only the last three characters are compared after upper-casing, so "a.tds" and
            ' "b.TDS" both give "TDS" and pass the check.
            chk1 = UCase(Microsoft.VisualBasic.Right(FN1, 3))
            chk4 = UCase(Microsoft.VisualBasic.Right(FN2, 3))
            ' A matching case with no body means equal extensions fall through, and any other
            ' value reaches Case Else and ends the merge.
            Select Case chk1
                Case chk4
                Case Else
                    MsgBox("Both Files must have same type", MsgBoxStyle.Information)
                    Exit Sub
            End Select

            sDlg.Filter = "TDS File (*.tds)|*.tds"
            ' The suggested file name comes from the string table; this is not the user's input
            ' file name.
            sDlg.FileName = StringDecoder.ReadString(17009)

            If sDlg.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            strOUTPUT = sDlg.FileName
            Dim strSaveFile As String = Trim(sDlg.FileName)
            ' Takes the folder part of the save path by finding the last backslash in the reversed
            ' string. For "C:\out\m.tds" (12 characters) the reversed string has "\" at position
            ' 6, so Left keeps 12-6 = 6 characters, "C:\out". With no backslash, InStr returns 0
            ' and the whole path is kept.
            Dim p1 As String = Microsoft.VisualBasic.Left(strSaveFile, Microsoft.VisualBasic.Len(strSaveFile) - InStr(1, StrReverse(strSaveFile), "\"))
            strFilePath = p1
            p1 = RowCounter.ReplaceStr(p1)
            ' Creating and closing the writer makes an empty file at the raw save path. TempStr1
            ' keeps that raw path before the ReplaceStr form replaces it.
            strmwrite = New IO.StreamWriter(strSaveFile)
            strmwrite.Close()

            TempStr1 = strSaveFile
            ' From here on strSaveFile is the ReplaceStr form of the path. That path is deleted
            ' now and becomes the FileCopy target later.
            strSaveFile = RowCounter.ReplaceStr(strSaveFile)
            System.IO.File.Delete(strSaveFile)


            ' Clears the shared totals and counters left by any earlier merge.
            SetZeroToAmount()
            Application.DoEvents()
            ' File existence is checked only after the save dialog, so a missing input still
            ' leaves the empty save file that was created above.
            If Not IO.File.Exists(FN1) Or Not IO.File.Exists(FN2) Then
                MsgBox("One of the Files could not be found", MsgBoxStyle.Information)
                txtFile1.Text = ""
                txtFile2.Text = ""
                Exit Sub
            End If


            Dim bAddAll As Boolean
            bAddAll = False

            AppStartup.ShowWaitMessage("")


            Application.DoEvents()

            ' Compare2Files closes its own wait message; the one opened just above is closed on
            ' each exit path of this handler. bAddAll and tmpPassword are passed ByRef and come
            ' back holding whatever Compare2Files left in them.
            If Not Compare2Files(FN1, FN2, bAddAll, tmpPassword) Then
                txtFile1.Text = ""
                txtFile2.Text = ""
                AppStartup.CloseWaitMessage()
                Exit Sub

            End If

            'Process All the Data of both files
            KeyFile1 = Microsoft.VisualBasic.Left(FN1, Microsoft.VisualBasic.Len(FN1) - InStr(1, StrReverse(FN1), "\")) & "toCopy.Key"

            ' The toCopy.Key path built just above uses the same expression as CreateReport, so
            ' the two must stay identical or this copy will not find the file. Compare2Files
            ' resets bAddAll to False, so the copy runs after each successful comparison.
            If bAddAll = False Then
                FileCopy(KeyFile1, strSaveFile)
            End If

            ' When the option value matches this string-table entry, CreateFileBackup appends file
            ' 1's records (other than the FD, BD, CON and AmendmentNum types) to the output after
            ' the copied merge.
            If tmpPassword = StringDecoder.ReadString(17109) Then
                CreateFileBackup(FN1, strOUTPUT)
            End If

            ' The intermediate key file beside file 1 is removed only after it has been copied.
            System.IO.File.Delete(KeyFile1)

            txtFile1.Text = ""
            txtFile2.Text = ""
            AppStartup.CloseWaitMessage()
            MsgBox("Merge Successfully Completed " & vbCrLf & strRemark, MsgBoxStyle.Information)
            ' The helper files are copied from the application folder into the output folder only
            ' if they exist. Unlike toCopy.Key above, these paths join the folder and the name
            ' with a backslash.
            If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\toCopy.Key") Then
                FileCopy(My.Application.Info.DirectoryPath & "\toCopy.Key", p1 & "\toCopy.Key")
            End If
            If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\SetBoxMarker.bat") Then
                FileCopy(My.Application.Info.DirectoryPath & "\SetBoxMarker.bat", p1 & "\SetBoxMarker.bat")
            End If

            ' Opening Merged Files After Merge
            Call OpenMergedTDSFiles()

        Catch exc As Exception

            ' Closes whichever shared streams are open so the files are not left locked after a
            ' failure.
            If Not strmwrite Is Nothing Then strmwrite.Close()
            If Not strmread2 Is Nothing Then strmread2.Close()
            If Not strmread1 Is Nothing Then strmread1.Close()
            AppStartup.CloseWaitMessage()
            AppStartup.WriteLog(exc, Me.Name, " Error In File Merge Data ")
            MsgBox("Error In File Merge Data", MsgBoxStyle.Information)

        End Try
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Puts the path picked in the open dialog into the first box. A cancelled or empty choice
    ''' leaves the box unchanged.
    ''' </summary>
    Private Sub Command1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command1.Click
        oDlg.Filter = "TDS Files (*.TDS)|*.TDS"

        If oDlg.ShowDialog = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        If oDlg.FileName = "" Then
            MsgBox("No File Selected")
            Exit Sub
        End If

        txtFile1.Text = oDlg.FileName

    End Sub

    ''' <summary>
    ''' Same as the first picker, but fills the second box from the same shared dialog.
    ''' </summary>
    Private Sub Command2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command2.Click
        oDlg.Filter = "TDS Files (*.TDS)|*.TDS"

        If oDlg.ShowDialog = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        If oDlg.FileName = "" Then
            MsgBox("No File Selected")
            Exit Sub
        End If

        txtFile2.Text = oDlg.FileName
    End Sub

    ''' <summary>
    ''' Rewrites strChallan into strOUTPUT with the totals placed in its AmendmentNum records. The
    ''' output is deleted first and then opened for append, so it ends up holding only this copy.
    ''' Blank lines are dropped and errors are logged.
    ''' </summary>
    Private Sub AddBCRecordToFile(ByVal strChallan As String, ByVal totalChallan_Bc As Double, _
                              ByVal totalSis_bc As Double)

        'Update challan totals in the output file
        Dim strINput As String
        Dim strOutputFile As String


        Try

                ' The output is deleted before it is opened for append, so the file ends up
                ' holding only what this loop writes.
                strOutputFile = strOUTPUT
                If System.IO.File.Exists(strOutputFile) Then
                    IO.File.Delete(strOutputFile)
                End If


                strmread3 = New IO.StreamReader(strChallan)
                strmwrite = New IO.StreamWriter(strOutputFile, True)

                While strmread3.EndOfStream = False
                    strINput = strmread3.ReadLine

                    ' Rewrites only AmendmentNum lines: field 3 gets the deductee total and field
                    ' 46 the challan total. The trailing DC on field 46 inserts an empty field
                    ' after it.
                    strINput = Replace_Except_48_49(strINput, CStr(totalSis_bc), 3)
                    strINput = Replace_Except_48_49(strINput, CStr(totalChallan_Bc) & DC, 46)

                    ' Fields 48 and 49 are replaced only when the shared totals are positive, so a
                    ' zero total leaves the original values on the line.
                    If gTotal_TDS_BC > 0 Then
                        strINput = Replace_Except_48_49(strINput, CStr(gTotal_TDS_BC), 48)
                    End If

                    If totalCol49_BC > 0 Then
                        strINput = Replace_Except_48_49(strINput, CStr(totalCol49_BC) & DC, 49)
                    End If


                    If Len(Trim(strINput)) > 0 Then
                        strmwrite.WriteLine(strINput)
                    End If

                End While

                strmread3.Close()
                strmread3.Dispose()
                strmwrite.Close()
                strmwrite.Dispose()


        Catch exc As Exception
            If Not strmread3 Is Nothing Then strmread3.Close()
            If Not strmwrite Is Nothing Then strmwrite.Close()
            AppStartup.WriteLog(exc, Me.Name, " Error In File Merge Data ")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the file whose name is strInputFile with each "OUT" replaced by "INP". The replace
    ''' is binary, so it is case sensitive. Any error is ignored.
    ''' </summary>
    Private Sub DeleteAllFiles()
        Try
            If IO.File.Exists(Replace(strInputFile, "OUT", "INP", 1, -1, CompareMethod.Binary)) Then
                IO.File.Delete(Replace(strInputFile, "OUT", "INP", 1, -1, CompareMethod.Binary))
            End If
        Catch exc As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Builds the merged content in four paired passes over both files and writes it to toCopy.Key
    ''' beside Fn1, overwriting any earlier copy. Records grouped under the challan whose field 5
    ''' matches string-table entry 17449 come first, with combined totals. Records under entry 17454
    ''' follow. Each pass reopens both readers because a pass may stop partway through a file.
    ''' </summary>
    Private Sub CreateReport(ByVal Fn1 As String, ByVal Fn2 As String)
        Dim tmpStr, strNewLine, KeyFile As String
        Dim tmpSplitData
        Dim strVoucher As String
        Dim chTotal As Integer = 0
        Dim chCount As Integer = 0

        strRemark = ""

        Try

            ' Pass 1 collects the first-group totals from file 1. It adds field 46 and field 3 of
            ' each matching challan, and stops at the first second-group challan after counting
            ' it. chCount is therefore the number of first-group challans plus one.
            strmread1 = New IO.StreamReader(Fn1)
            strmread2 = New IO.StreamReader(Fn2)

            'Challan totals of file 1
            While strmread1.EndOfStream = False

                tmpStr = strmread1.ReadLine
                tmpSplitData = Split(tmpStr, DC, , CompareMethod.Text)

                If tmpSplitData(1) = AmendmentNum Then

                    If tmpSplitData(5) = StringDecoder.ReadString(17449) Then
                        totalChallan = totalChallan + Val(tmpSplitData(46))
                        chTotal = chTotal + Val(tmpSplitData(3))
                        strVoucher = CStr(tmpSplitData(5))
                        chCount = chCount + 1
                    ElseIf tmpSplitData(5) = StringDecoder.ReadString(17454) Then
                        chCount = chCount + 1
                        Exit While
                    End If

                End If

            End While

            'Challan totals of file 2
            While strmread2.EndOfStream = False

                tmpStr = strmread2.ReadLine
                tmpSplitData = Split(tmpStr, DC, , CompareMethod.Text)

                ' Only the first AmendmentNum line of file 2 is added, whatever its field 5 holds.
                ' For example, file 1 with field 3 = 2 and field 46 = 100, plus file 2 with 3 and
                ' 50, gives chTotal 5 and totalChallan 150.
                If tmpSplitData(1) = AmendmentNum Then
                    totalChallan = totalChallan + Val(tmpSplitData(46))
                    chTotal = chTotal + Val(tmpSplitData(3))
                    strVoucher = CStr(tmpSplitData(5))
                    Exit While
                End If

            End While

            strmread1.Close()
            strmread2.Close()

            strmread1 = New IO.StreamReader(Fn1)
            strmread2 = New IO.StreamReader(Fn2)

            ' Pass 2 writes file 1's header and first-group records. iLine counts every line
            ' appended to sbData across all the later passes.
            Dim VoucherNo As String = ""
            Dim sbData As New System.Text.StringBuilder
            Dim iLine As Integer = 0

            While strmread1.EndOfStream = False

                tmpStr = strmread1.ReadLine
                tmpSplitData = Split(tmpStr, DC, , CompareMethod.Text)

                If tmpSplitData(1) = AmendmentNum Or tmpSplitData(1) = CON Or tmpSplitData(1) = FD Or tmpSplitData(1) = BD Then

                    ' The CON line gets chCount as counted in pass 1. The second-group increment
                    ' made in pass 3 comes later and is not included.
                    If tmpSplitData(1) = CON Then
                        iLine = iLine + 1
                        strNewLine = Replace_NoSplit(tmpStr, CStr(chCount), 8)

                        If Len(strNewLine) > 0 Then
                            sbData.AppendLine(strNewLine)
                        End If

                    ElseIf tmpSplitData(1) = AmendmentNum Then
                        ' The loop leaves at the first challan that is not in the first group, so
                        ' file 1's second-group records are not copied here.
                        VoucherNo = CStr(tmpSplitData(5))
                        If VoucherNo <> StringDecoder.ReadString(17449) Then
                            Exit While
                        End If

                        iLine = iLine + 1
                        ' The first-group challan line carries the combined totals from both files
                        ' in place of its own values.
                        strNewLine = Replace_NoSplit(tmpStr, CStr(chTotal), 3)
                        strNewLine = Replace_NoSplit(strNewLine, CStr(totalChallan), 46)

                        If Len(strNewLine) > 0 Then
                            sbData.AppendLine(strNewLine)
                        End If

                    ElseIf VoucherNo = StringDecoder.ReadString(17449) Then
                        ' Detail lines under the first group keep their own numbering and have
                        ' only their last field blanked.
                        iLine = iLine + 1
                        sbData.AppendLine(Replace_NoSplit(tmpStr, "", UBound(tmpSplitData)))
                    End If

                End If

            End While

            ' VoucherNo carries over from the file 1 pass, so detail lines in file 2 that come
            ' before its first challan line are copied if file 1 ended in the first group.
            While strmread2.EndOfStream = False

                tmpStr = strmread2.ReadLine
                tmpSplitData = Split(tmpStr, DC, , CompareMethod.Text)

                ' Header and challan lines of file 2 are never written. Any other line under the
                ' first group is renumbered in field 0 with the running iLine.
                If tmpSplitData(1) = AmendmentNum Or tmpSplitData(1) = CON Then

                    If tmpSplitData(1) = CON Then

                    ElseIf tmpSplitData(1) = AmendmentNum Then
                        VoucherNo = CStr(tmpSplitData(5))
                        If VoucherNo = StringDecoder.ReadString(17454) Then
                            Exit While
                        End If
                    End If

                ElseIf VoucherNo = StringDecoder.ReadString(17449) Then
                    iLine = iLine + 1
                    sbData.AppendLine(Replace_NoSplit(tmpStr, CStr(iLine), 0))
                End If

            End While

            ' The totals are cleared so that passes 3 and 4 can collect the second-group totals.
            ' chCount is kept.
            totalChallan = 0
            chTotal = 0

            strmread1.Close()
            strmread2.Close()

            strmread1 = New IO.StreamReader(Fn1)
            strmread2 = New IO.StreamReader(Fn2)

            ' Pass 3 adds the first second-group challan from each file to the totals and bumps
            ' chCount once, for file 1's challan.
            While strmread1.EndOfStream = False

                tmpStr = strmread1.ReadLine
                tmpSplitData = Split(tmpStr, DC, , CompareMethod.Text)

                If tmpSplitData(1) = AmendmentNum Then
                    If tmpSplitData(5) = StringDecoder.ReadString(17454) Then
                        totalChallan = totalChallan + Val(tmpSplitData(46))
                        chTotal = chTotal + Val(tmpSplitData(3))
                        strVoucher = CStr(tmpSplitData(5))
                        chCount = chCount + 1
                        Exit While
                    End If
                End If

            End While

            While strmread2.EndOfStream = False

                tmpStr = strmread2.ReadLine
                tmpSplitData = Split(tmpStr, DC, , CompareMethod.Text)

                If tmpSplitData(1) = AmendmentNum Then
                    If tmpSplitData(5) = StringDecoder.ReadString(17454) Then
                        totalChallan = totalChallan + Val(tmpSplitData(46))
                        chTotal = chTotal + Val(tmpSplitData(3))
                        strVoucher = CStr(tmpSplitData(5))
                        Exit While
                    End If
                End If

            End While

            strmread1.Close()
            strmread2.Close()

            strmread1 = New IO.StreamReader(Fn1)
            strmread2 = New IO.StreamReader(Fn2)

            ' Pass 4 writes file 1's second-group challan with the combined totals and renumbers
            ' its detail lines. File 2's detail lines under that group follow, but its challan
            ' line is not written.
            While strmread1.EndOfStream = False

                tmpStr = strmread1.ReadLine
                tmpSplitData = Split(tmpStr, DC, , CompareMethod.Text)

                If tmpSplitData(1) = AmendmentNum Or tmpSplitData(1) = CON Then

                    If tmpSplitData(1) = CON Then

                    ElseIf tmpSplitData(1) = AmendmentNum Then
                        VoucherNo = CStr(tmpSplitData(5))
                        If VoucherNo = StringDecoder.ReadString(17454) Then
                            iLine = iLine + 1
                            strNewLine = Replace_NoSplit(tmpStr, CStr(iLine), 0)
                            strNewLine = Replace_NoSplit(strNewLine, CStr(chTotal), 3)
                            ' The DC appended to field 46 adds an empty field after it, as in
                            ' AddBCRecordToFile.
                            strNewLine = Replace_NoSplit(strNewLine, CStr(totalChallan) & DC, 46)

                            If Len(strNewLine) > 0 Then
                                sbData.AppendLine(strNewLine)
                            End If
                        End If
                    End If

                ElseIf VoucherNo = StringDecoder.ReadString(17454) Then
                    ' VoucherNo keeps the group of the last challan read, so each following detail
                    ' line is copied only while that group is the second one.
                    iLine = iLine + 1
                    strNewLine = Replace_NoSplit(tmpStr, CStr(iLine), 0)

                    If Len(strNewLine) > 0 Then
                        sbData.AppendLine(strNewLine)
                    End If
                End If

            End While

            While strmread2.EndOfStream = False

                tmpStr = strmread2.ReadLine
                tmpSplitData = Split(tmpStr, DC, , CompareMethod.Text)

                If tmpSplitData(1) = AmendmentNum Or tmpSplitData(1) = CON Then

                    If tmpSplitData(1) = CON Then

                    ElseIf tmpSplitData(1) = AmendmentNum Then
                        VoucherNo = CStr(tmpSplitData(5))
                    End If

                ElseIf VoucherNo = StringDecoder.ReadString(17454) Then
                    iLine = iLine + 1
                    strNewLine = Replace_NoSplit(tmpStr, CStr(iLine), 0)

                    If Len(strNewLine) > 0 Then
                        sbData.AppendLine(strNewLine)
                    End If
                End If

            End While

            strmread1.Close()
            strmread2.Close()

            ' The key file path is file 1's folder as cut by the reversed-string search, joined
            ' directly to "toCopy.Key". cmdMerge_Click rebuilds the same path to copy it.
            KeyFile = Microsoft.VisualBasic.Left(Fn1, Microsoft.VisualBasic.Len(Fn1) - InStr(1, StrReverse(Fn1), "\")) & "toCopy.Key"
            strmwrite = New IO.StreamWriter(KeyFile, False)
            ' Writing the whole StringBuilder at once means nothing reaches the key file unless
            ' all four passes finish.
            strmwrite.Write(sbData)
            strmwrite.Close()
            strmwrite.Dispose()

        Catch exc As Exception
            ' The catch calls Close on the writer and readers without checking for Nothing.
            strmwrite.Close()
            strmwrite.Dispose()
            strmread1.Close()
            strmread2.Close()
            AppStartup.WriteLog(exc, Me.Name, " Error In File Merge  ")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the first two lines of both files agree on the checked fields and
    ''' CreateReport has run. Each rejection shows a message and returns False.
    ''' </summary>
    Private Function Compare2Files(ByVal strInputFile1 As String, ByVal strInputFile2 As String, _
                                  ByRef bAddAll As Boolean, ByRef strOption As String) As Boolean
        'compare 2 files        COMPULSORY

        Dim Strinput1, Strinput2 As String
        Dim dblinput1, dblinput2 As Object

        ' strRemark is cleared here and again in CreateReport, so only the financial-year note
        ' from this method survives into the success message.
        strRemark = ""
        bAddAll = False

        Try

            strmread1 = New IO.StreamReader(strInputFile1)
            strmread2 = New IO.StreamReader(strInputFile2)

            Strinput1 = strmread1.ReadLine
            Strinput2 = strmread2.ReadLine
            dblinput1 = Split(Strinput1, DC, , CompareMethod.Text)
            dblinput2 = Split(Strinput2, DC, , CompareMethod.Text)

            'Check If Financial Year of both file are Same
            If dblinput1(7) <> dblinput2(7) Then
                ' A year mismatch is only a warning. Answering Yes continues and adds a
                ' string-table note to strRemark.
                If MsgBox("Two different Financial Year is not allowed " & vbCrLf &
                        "Would you like to proceed ? " & vbCrLf & "System Entered Amount will Match." & vbCrLf &
                        "Later Please Add all Entry for particular Missing Deductee ",
                        vbYesNo) = MsgBoxResult.No Then
                    strmread1.Close()
                    strmread2.Close()
                    Compare2Files = False
                    Exit Function
                End If

                strRemark = strRemark & StringDecoder.ReadString(17630)

            End If

            ' The second lines are read and both readers are closed before any field check, so the
            ' early exits below have no streams left open.
            dblinput1 = "" : dblinput2 = ""
            Strinput1 = strmread1.ReadLine
            Strinput2 = strmread2.ReadLine
            strmread1.Close()
            strmread2.Close()

            dblinput1 = Split(Strinput1, DC, , CompareMethod.Text)
            dblinput2 = Split(Strinput2, DC, , CompareMethod.Text)


            'Check If deductor and deductee details of both data are Same


            If dblinput1(4) <> dblinput2(4) Then
                MsgBox("Tax Deductor is different of Both files" & vbCrLf & "Please Check", MsgBoxStyle.Information)
                Compare2Files = False
                Exit Function
            End If

            If dblinput1(15) <> dblinput2(15) Then
                MsgBox("PAN No. of Deductor is different of Both files" & vbCrLf & "Please check", MsgBoxStyle.Information)

                Compare2Files = False
                Exit Function
            End If


            If dblinput1(16) <> dblinput2(16) Then
                MsgBox("Deductee Name is different of both files" & vbCrLf & "Please check", MsgBoxStyle.Information)
                Compare2Files = False
                Exit Function
            End If


            If dblinput1(17) <> dblinput2(17) Then
                MsgBox("TDS Code is not Same of both files" & vbCrLf & "Please check", MsgBoxStyle.Information)
                Compare2Files = False
                Exit Function
            End If


            ' Rejected when field 17 is "194" and field 4 is "N". Both files are known to agree on
            ' these fields by this point.
            If dblinput1(17) = "194" And dblinput1(4) = "N" Then
                MsgBox("Currently revise File for 194 with Non Salaried data is not supported", MsgBoxStyle.Information)
                Compare2Files = False
                Exit Function
            End If


            AppStartup.ShowWaitMessage("")
            ' The merge content is built only after every check has passed.
            CreateReport(strInputFile1, strInputFile2)
            AppStartup.CloseWaitMessage()
            Compare2Files = True


        Catch exc As Exception
            Compare2Files = False
            If Not strmread1 Is Nothing Then strmread1.Close()
            If Not strmread2 Is Nothing Then strmread2.Close()
            AppStartup.WriteLog(exc, Me.Name, " Error In File Merge  ")
            MsgBox("Error In File Merge Data", MsgBoxStyle.Information)
        End Try
    End Function

    ''' <summary>
    ''' Reads the second file and returns True at the first FD line whose field 3, taken as an
    ''' integer, is below TDSAmount. An error returns False.
    ''' </summary>
    Private Function ValidateTDSAmount(ByVal TDSAmount As Integer) As Boolean
        ValidateTDSAmount = False
        gResDouble = 0

        'Read 2nd file for growing challan number
        strmread1 = New IO.StreamReader(txtFile2.Text)

        Try

            ' gResDouble counts each line read, not just the matching ones.
            While strmread1.EndOfStream = False
                Application.DoEvents()
                Dim tmpInstr As String = strmread1.ReadLine

                gResDouble = gResDouble + 1
                Dim tmpSplit
                tmpSplit = Split(tmpInstr, DC, , CompareMethod.Text)

                If tmpSplit(1) = FD Then


                    If CInt(Val(tmpSplit(3))) < TDSAmount Then

                        ValidateTDSAmount = True
                        Exit While
                    End If

                End If

                Application.DoEvents()
            End While

            strmread1.Close()
        Catch exc As Exception
            strmread1.Close()
            ValidateTDSAmount = False
        End Try

    End Function


    ''' <summary>
    ''' Writes the FD lines of the second file whose field 3 is below TDSAmount to the given writer,
    ''' each renumbered by the second Replace_Except_48_49 overload. The strmwrite parameter hides
    ''' the form-level field of the same name.
    ''' </summary>
    Private Sub ChallanGreatherToTDSAmount_BC(ByVal TDSAmount As Integer, ByRef strmwrite As System.IO.StreamWriter)
        Dim tmpInstr, tmpInstr1 As String

        Dim tmpSplit
        Dim intSr As Integer = 0
        gResDouble = 0


        strmread1 = New IO.StreamReader(txtFile2.Text)


        Try


            While strmread1.EndOfStream = False
                Application.DoEvents()
                tmpInstr = strmread1.ReadLine
                gResDouble = gResDouble + 1
                tmpSplit = Split(tmpInstr, DC, , CompareMethod.Text)

                If tmpSplit(1) = FD Then

                    ' intSr keeps the last FD value, so the BD lines after an FD are written only
                    ' when that FD passed the test.
                    intSr = Val(tmpSplit(3))


                    If TDSAmount > intSr Then

                        ' gResDouble is passed ByRef, so the overload adds one to it for a
                        ' renumbered line on top of the one added per line read.
                        tmpInstr1 = Replace_Except_48_49(tmpInstr, gResDouble)
                        If Len(Trim(tmpInstr1)) > 0 Then
                            strmwrite.WriteLine(tmpInstr1)
                        End If
                    End If

                ElseIf tmpSplit(1) = BD AndAlso TDSAmount > intSr Then

                    tmpInstr1 = Replace_Except_48_49(tmpInstr, gResDouble)
                    If Len(Trim(tmpInstr1)) > 0 Then
                        strmwrite.WriteLine(tmpInstr1)
                    End If

                End If

                Application.DoEvents()


            End While

            strmread1.Close()
        Catch exc As Exception
            strmread1.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Appends the second file's selected records to the first file, then calls AddBCRecordToFile
    ''' to write a copy of the first file with the totals into strOUTPUT.
    ''' </summary>
    Private Sub CopyDatafromOneFile(ByVal strInputFile1 As String, ByVal strInputFile2 As String, ByVal strOptionSelected As String)

        Dim strNewInput As String
        Dim tmpSplit, tmpSplit1
        Dim strVoucherNo As String = ""
        gResDouble = 0


        strmread1 = New IO.StreamReader(strInputFile1)


        Try

            '----- Traverse File 1 ----'
            While strmread1.EndOfStream = False
                Application.DoEvents()
                Dim tmpInstr As String = strmread1.ReadLine
                gResDouble = gResDouble + 1
                tmpSplit = Split(tmpInstr, DC, , CompareMethod.Text)

                ' The totals are assigned, not added, so they end holding the values from the last
                ' AmendmentNum line of file 1.
                If tmpSplit(1) = AmendmentNum Then
                    totalChallan = Val(tmpSplit(46))
                    totalSis = Val(tmpSplit(3))

                    totalSis_bc = Val(tmpSplit(3))

                    ' Fields 48 and 49 are taken only when field 4 is "N". Otherwise they stay at
                    ' the values SetZeroToAmount left.
                    If tmpSplit(4) = "N" Then
                        gTotal_TDS_BC = Val(tmpSplit(48))

                        totalChallan_Bc = gTotal_TDS_BC
                        totalCol49_BC = Val(tmpSplit(49))

                    End If

                End If

                Application.DoEvents()
            End While
            strmread1.Close()

            '---------------- For Challan and SIS ---------------------'
            ' Data of File 2 is appended to File 1
            strmread2 = New IO.StreamReader(strInputFile2)
            ' The second argument True opens file 1 for append, so the selected lines of file 2
            ' are added after its existing content.
            strmwrite = New IO.StreamWriter(strInputFile1, True)

            While strmread2.EndOfStream = False
                Application.DoEvents()
                Dim tmpInstr2 As String = strmread2.ReadLine
                tmpSplit1 = Split(tmpInstr2, DC, , CompareMethod.Text)

                If tmpSplit1(1) = AmendmentNum Then strVoucherNo = CStr(tmpSplit1(5))

                ' CON lines pass this test, but the overload returns an empty string for CON and
                ' AmendmentNum lines, so the blank check below drops them. The AmendmentNum lines
                ' still add their totals to the shared fields.
                If strVoucherNo = strOptionSelected Or tmpSplit1(1) = CON Then
                    strNewInput = Replace_Except_48_49(tmpInstr2, gResDouble)

                    If Len(Trim(strNewInput)) > 0 Then
                        strmwrite.WriteLine(strNewInput)
                    End If
                End If

                Application.DoEvents()
            End While
            strmread2.Close()
            strmwrite.Close()

            ' totalChallan now holds file 1's last challan amount plus each selected file 2
            ' challan. For example, 100 plus 40 gives 140 in field 46 of the output.
            AddBCRecordToFile(strInputFile1, totalChallan, totalSis_bc)

        Catch exc As Exception

            strmread2.Close()
            strmwrite.Close()

        End Try
    End Sub

    ''' <summary>
    ''' Copies file 1 into the file at strInputFile2, replacing its content: the CON header with its
    ''' last seven fields blanked, and the challan and detail lines of the selected voucher with
    ''' their last field blanked.
    ''' </summary>
    Private Sub CopyDatafromOneFile_BC(ByVal strInputFile1 As String, ByVal strInputFile2 As String, ByVal strOptionSelected As String)

        ' Challan Fetching
        Dim StrInput As String   ' For Writing
        Dim tmpInstr As String ' For Reading

        Dim strVoucherNo As String = ""

        Dim tmpSplit


        strmread1 = New IO.StreamReader(strInputFile1)
        strmwrite = New IO.StreamWriter(strInputFile2)

        While strmread1.EndOfStream = False
            tmpInstr = strmread1.ReadLine
            tmpSplit = Split(tmpInstr, DC, , CompareMethod.Text)

            If tmpSplit(1) = AmendmentNum Or tmpSplit(1) = CON Or tmpSplit(1) = FD Or tmpSplit(1) = BD Then

                If tmpSplit(1) = CON Then

                    ' Blanks the last seven fields one at a time, counting back from UBound. Each
                    ' call keeps the field count unchanged.
                    StrInput = Replace_NoSplit(tmpInstr, "", UBound(tmpSplit))
                    StrInput = Replace_NoSplit(StrInput, "", UBound(tmpSplit) - 1)
                    StrInput = Replace_NoSplit(StrInput, "", UBound(tmpSplit) - 2)
                    StrInput = Replace_NoSplit(StrInput, "", UBound(tmpSplit) - 3)
                    StrInput = Replace_NoSplit(StrInput, "", UBound(tmpSplit) - 4)
                    StrInput = Replace_NoSplit(StrInput, "", UBound(tmpSplit) - 5)
                    StrInput = Replace_NoSplit(StrInput, "", UBound(tmpSplit) - 6)

                    If Len(StrInput) > 0 Then
                        strmwrite.WriteLine(StrInput)
                    End If
                Else
                    'save header
                    If tmpSplit(1) = AmendmentNum Then
                        strVoucherNo = CStr(tmpSplit(5))
                    End If

                    ' strVoucherNo changes only on AmendmentNum lines, so FD and BD lines follow
                    ' the voucher of the challan above them.
                    If strVoucherNo = strOptionSelected Then
                        strmwrite.WriteLine(Replace_NoSplit(tmpInstr, "", UBound(tmpSplit)))
                    End If
                End If

            End If
        End While
        strmread1.Close()
        strmwrite.Close()
    End Sub

    ''' <summary>
    ''' Launches one of two display scripts through wscript, chosen by the version number, then
    ''' points strInputFile at the merged output and starts Timer2.
    ''' </summary>
    Private Sub OpenMergedTDSFiles()

        Timer1.Enabled = False

        Dim TDSFileName_Step2 As String
        Dim strScript As String

        ' Val reads the leading number of VersionText, so any text that does not start with a
        ' number gives 0 and selects the second script.
        If Val(AppStartup.VersionText) > 2009 Then
            strScript = My.Application.Info.DirectoryPath & "\showexcel.vbs"
            TDSFileName_Step2 = "wscript.exe " & Chr(34) & RowCounter.ReplaceStr(strScript) & Chr(34)
        Else
            strScript = My.Application.Info.DirectoryPath & "\ShowExcel_2009.vbs"
            TDSFileName_Step2 = "wscript.exe " & Chr(34) & RowCounter.ReplaceStr(strScript) & Chr(34)
        End If

        ' Shell starts the script and returns without waiting for it to finish.
        Shell(TDSFileName_Step2, AppWinStyle.NormalFocus)
        strInputFile = strOUTPUT

        Timer2.Interval = 2500
        Timer2.Enabled = True
    End Sub

    Private Function CheckStartingTDSXMLFiles(ByVal fileName As String) As Integer

        Dim strReadSplit
        Dim i, IntCount As Integer


        strmread1 = New IO.StreamReader(fileName)
        ' Only the first line of the file is examined.
        strReadSplit = Split(strmread1.ReadLine, DC)

        For i = 0 To UBound(strReadSplit)
            If strReadSplit(i) = CON Then
                ' When any field on the line equals CON, field 8 plus one is taken as the count.
                ' For example, field 8 = "4" gives 5.
                IntCount = strReadSplit(8) + 1
            End If
        Next i

        strmread1.Close()

        MsgBox(IntCount)

    End Function


    ''' <summary>
    ''' Called once per merge before any file is read, so totals from an earlier run do not carry
    ''' into the new merge.
    ''' </summary>
    Private Sub SetZeroToAmount()
        'Set Initial Variable to zero value

        gResDouble = 0
        totalSis = 0
        totalChallan = 0
        gTotal_TDS_BC = 0
        totalChallan_Bc = 0
        totalSis_bc = 0
        totalCol49_BC = 0
        miCnt = 0

    End Sub


    ''' <summary>
    ''' Appends to the target each source line whose type is none of FD, BD, CON or AmendmentNum.
    ''' Field 0 is renumbered from the running gResDouble, field 3 gets Chno_BC, and the last field
    ''' is blanked.
    ''' </summary>
    Private Sub CreateFileBackup(ByVal SourceName As String, ByVal targetName As String)
        Try

            strmread1 = New IO.StreamReader(SourceName)
            strmwrite = New IO.StreamWriter(targetName, True)

            Do While strmread1.EndOfStream = False

                Dim tmpStr As String
                Dim strSplitData
                Dim tmpLine As String = strmread1.ReadLine
                strSplitData = Split(tmpLine, DC, , CompareMethod.Text)

                If strSplitData(1) <> FD Then

                    If strSplitData(1) <> BD Then
                        If strSplitData(1) <> CON Then
                            If strSplitData(1) <> AmendmentNum Then

                                ' Only CR lines advance Chno_BC, so the lines after a CR share its
                                ' number. For CR, X, CR, X starting from 0, field 3 becomes 1, 1,
                                ' 2, 2 and field 0 becomes 1, 2, 3, 4.
                                If strSplitData(1) = CR Then

                                    gResDouble = gResDouble + 1
                                    Chno_BC = Chno_BC + 1
                                    tmpStr = Replace_NoSplit(tmpLine, gResDouble, 0)
                                    tmpStr = Replace_NoSplit(tmpStr, Chno_BC, 3)
                                    tmpStr = Replace_NoSplit(tmpStr, "", UBound(strSplitData))

                                    If Len(tmpStr) > 0 Then

                                        strmwrite.WriteLine(tmpStr)

                                    End If

                                Else

                                    gResDouble = gResDouble + 1
                                    tmpStr = Replace_NoSplit(tmpLine, gResDouble, 0)
                                    tmpStr = Replace_NoSplit(tmpStr, Chno_BC, 3)
                                    tmpStr = Replace_NoSplit(tmpStr, "", UBound(strSplitData))

                                    If Len(tmpStr) > 0 Then

                                        strmwrite.WriteLine(tmpStr)

                                    End If

                                End If

                            End If

                        End If

                    End If

                End If

            Loop

            strmread1.Close()
            strmwrite.Close()

        Catch exc As Exception
            strmread1.Close()
            strmwrite.Close()

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the line from its DC-split fields and puts replaceby in place of field noSplit. For
    ''' fields a, b, c with noSplit 1 and "x", the result is a DC x DC c. If noSplit is beyond the
    ''' last field, the line comes back unchanged. A replaceby that contains DC adds fields.
    ''' </summary>
    Private Function Replace_NoSplit(ByVal instr As String, ByVal replaceby As String, ByVal noSplit As Integer) As String
        'This string is used to Change Appropriate 
        'line as per seql no. and cahnge their details

        'this function will only replace small string in whole string 
        'that fit among two delimiters
        Dim i As Integer
        Dim tmpStr As String = ""
        Dim tmpSplitData

        tmpSplitData = Split(instr, DC, , CompareMethod.Text)

        For i = 0 To UBound(tmpSplitData)
            If i = noSplit Then
                If noSplit = 0 Then
                    tmpStr = replaceby
                Else
                    tmpStr = tmpStr & DC & replaceby
                End If
            Else

                If i = 0 Then
                    tmpStr = tmpSplitData(i)
                Else
                    tmpStr = tmpStr & DC & tmpSplitData(i)
                End If

            End If
        Next i

        Replace_NoSplit = tmpStr
    End Function

    ''' <summary>
    ''' Same replacement as Replace_NoSplit, but only on AmendmentNum lines. Every other line is
    ''' returned as it was.
    ''' </summary>
    Private Function Replace_Except_48_49(ByVal instr As String, ByVal replaceby As String, ByVal noSplit As Integer) As String
        'This string is used to Change Appropriate 
        'line as per seql no. and cahnge their details

        'this function will only replace small string in whole string 
        'that fit among two delimiters
        Dim i As Integer
        Dim tmpStr As String = ""
        Dim tmpSplitData

        tmpSplitData = Split(instr, DC, , CompareMethod.Text)

        If tmpSplitData(1) = AmendmentNum Then

            For i = 0 To UBound(tmpSplitData)
                If i = noSplit Then
                    If noSplit = 0 Then
                        tmpStr = replaceby
                    Else
                        tmpStr = tmpStr & DC & replaceby
                    End If
                Else

                    If i = 0 Then
                        tmpStr = tmpSplitData(i)
                    Else
                        tmpStr = tmpStr & DC & tmpSplitData(i)
                    End If

                End If
            Next i
        Else
            tmpStr = instr
        End If
        Replace_Except_48_49 = tmpStr
    End Function

    ''' <summary>
    ''' Renumbers a detail line in field 0 from the ByRef Sr counter. CON lines are turned into an
    ''' empty string, and AmendmentNum lines are added to the shared totals and also turned into an
    ''' empty string. Callers drop the empty lines.
    ''' </summary>
    Private Function Replace_Except_48_49(ByVal instr As String, ByRef Sr As Double) As String
        'Renumber the line and collect the challan totals
        Dim i As Integer
        Dim tmpStr As String
        Dim tmpSplitData

        Replace_Except_48_49 = ""
        tmpStr = instr
        tmpSplitData = Split(instr, DC, , CompareMethod.Text)


        ' Each field from index 1 on is tested, not only the type field. The CON and AmendmentNum
        ' cases leave at their first match.
        For i = 1 To UBound(tmpSplitData)


            Select Case tmpSplitData(i)

                Case CON
                    tmpStr = ""
                    Replace_Except_48_49 = tmpStr
                    GoTo endFun

                Case AmendmentNum

                    ' Adds the challan's field 46 and field 3 to the shared totals. For "N"
                    ' challans, fields 48 and 49 are added too, and Chno_BC is set from field 48.
                    totalChallan = totalChallan + Val(tmpSplitData(46))
                    totalSis_bc = totalSis_bc + Val(tmpSplitData(3))

                    If tmpSplitData(4) = "N" Then
                        gTotal_TDS_BC = gTotal_TDS_BC + Val(tmpSplitData(48))
                        Chno_BC = Val(tmpSplitData(48))
                        totalCol49_BC = totalCol49_BC + Val(tmpSplitData(49))
                    End If
                    tmpStr = ""
                    Replace_Except_48_49 = tmpStr
                    GoTo endFun

                Case FD


                    Sr = Sr + 1
                    tmpStr = Replace_NoSplit(tmpStr, Sr, 0)


                    totalSis = totalSis + 1
                    ' The line above is overridden at once, so totalSis ends holding this FD's
                    ' field 3. The BD lines that follow reuse that value.
                    totalSis = Val(tmpSplitData(3))
                    tmpStr = Replace_NoSplit(tmpStr, totalSis, 3)

                    ' When the first file's extension differs from strForm, the last field of each
                    ' renumbered line is blanked.
                    If chk1 <> strForm Then
                        tmpStr = Replace_NoSplit(tmpStr, "", UBound(tmpSplitData))
                    End If

                Case BD
                    Sr = Sr + 1
                    tmpStr = Replace_NoSplit(tmpStr, Sr, 0)
                    tmpStr = Replace_NoSplit(tmpStr, totalSis, 3)

                    If chk1 <> strForm Then
                        tmpStr = Replace_NoSplit(tmpStr, "", UBound(tmpSplitData))
                    End If

                Case CR
                    Sr = Sr + 1
                    tmpStr = Replace_NoSplit(tmpStr, Sr, 0)

                    If chk1 <> strForm Then
                        tmpStr = Replace_NoSplit(tmpStr, "", UBound(tmpSplitData))
                    End If

                ' Two further record types, read from the string table, are renumbered the same
                ' way as CR.
                Case StringDecoder.ReadString(1070)
                    Sr = Sr + 1
                    tmpStr = Replace_NoSplit(tmpStr, Sr, 0)

                    If chk1 <> strForm Then
                        tmpStr = Replace_NoSplit(tmpStr, "", UBound(tmpSplitData))
                    End If

                Case StringDecoder.ReadString(1022)
                    Sr = Sr + 1
                    tmpStr = Replace_NoSplit(tmpStr, Sr, 0)

                    If chk1 <> strForm Then
                        tmpStr = Replace_NoSplit(tmpStr, "", UBound(tmpSplitData))
                    End If


            End Select

        Next i

        ' Lines that match no case come back unchanged, apart from any field 0 and 3 rewrites made
        ' above.
        Replace_Except_48_49 = tmpStr

endFun:
    End Function

    ''' <summary>
    ''' Sends one keystroke string to the window that has focus, chosen by intStep from 1 to 12.
    ''' Errors are ignored.
    ''' </summary>
    Private Sub SendExcelKeys(ByVal intStep As Integer)
        Try
            If intStep = 1 Then
                ' Step 1 pauses for three seconds before typing the lower-cased path of
                ' strInputFile.
                System.Threading.Thread.Sleep(3000)
                SendKeys.Send(LCase(strInputFile))
            ElseIf intStep = 2 Then
                SendKeys.Send(StringDecoder.ReadString(18274))
            ElseIf intStep = 3 Then
                SendKeys.Send(StringDecoder.ReadString(18274))
            ElseIf intStep = 4 Then
                ' Step 4 sends strInvFile only when the named file exists, and then releases the
                ' file-system object.
                If o_excel_challan.FileExists(StringDecoder.ReadString(18285)) Then
                    SendKeys.Send(strInvFile)
                    o_excel_challan = Nothing
                Else
                    SendKeys.Send("")
                End If
            ElseIf intStep = 5 Then
                SendKeys.Send(StringDecoder.ReadString(18274))
            ElseIf intStep = 6 Then
                SendKeys.Send(StringDecoder.ReadString(18274))
            ElseIf intStep = 7 Then
                ' Step 7 types the folder of strInputFile, cut at its last backslash.
                SendKeys.Send(Microsoft.VisualBasic.Left(strInputFile, Microsoft.VisualBasic.Len(strInputFile) - InStr(1, StrReverse(strInputFile), "\")))
            ElseIf intStep = 8 Then
                SendKeys.Send(StringDecoder.ReadString(18274))
            ElseIf intStep = 9 Then
                SendKeys.Send(StringDecoder.ReadString(18274))
            ElseIf intStep = 10 Then
                SendKeys.Send(StringDecoder.ReadString(18274))
            ElseIf intStep = 11 Then
                SendKeys.Send(StringDecoder.ReadString(18274))
            ElseIf intStep = 12 Then
                ' The last step also stops Timer2.
                SendKeys.Send(Str(32))
                Timer2.Enabled = False
            End If
        Catch exc As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Polls for the INP-named counterpart of strInputFile and stops when it appears or after 120
    ''' ticks. The static counter is reset in both cases, so the next time the timer is enabled it
    ''' starts again from zero.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Static iCount As Integer
        Try
            iCount = iCount + 1
            If iCount <= 120 Then
                If IO.File.Exists(Replace(strInputFile, "OUT", "INP", 1, -1, CompareMethod.Binary)) Then
                    Timer1.Enabled = False
                    iCount = 0
                End If
            Else
                Timer1.Enabled = False
                iCount = 0
            End If
        Catch exc As Exception

        End Try
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

    End Sub


End Class
