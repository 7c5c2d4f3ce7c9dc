' Turns the amount columns of one DataRow into either a sum or quote-separated detail text.
' SumRowAmounts and SumRowTotals each add only the positive values of a fixed set of columns.
' SumRowTotals covers a larger set that starts with the same three columns. BuildReportText2
' writes up to two DTL lines and hands the last record number back through the LastSerial field
' shared by the class. Callers pass in the running record count, then read LastSerial after the
' call so that numbering carries on across rows.
Imports WatiN.Core
Imports System.Text
Imports System.Drawing.Drawing2D
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraSpreadsheet.Commands.Runtime
Imports DevExpress.XtraSpreadsheet.Services
Imports DevExpress.Office.History
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports DevExpress.Data
Imports Scripting
Imports MySql.Data.MySqlClient

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds chrPostOffice, chrAecs and chrRbi, counting each only when it is above zero. For
    ''' example, "150", an empty value and "-20" give 150. If a column lookup throws, the exception
    ''' is swallowed and the function returns the Double default of 0.
    ''' </summary>
    Private Function SumRowAmounts(ByRef drRow As DataRow) As Double

        Dim receipt_count_16_28 As Double
        Dim dAllOtherMode As Double = 0

        Try

            ' Concatenating with "" turns DBNull into an empty string, and Val then reads an empty
            ' or non-numeric string as 0, so such a column adds nothing.
            If Val("" & drRow("chrPostOffice")) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow("chrPostOffice"))
            End If

            If Val("" & drRow("chrAecs")) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow("chrAecs"))
            End If

            If Val("" & drRow("chrRbi")) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow("chrRbi"))
            End If

            receipt_count_16_28 = dAllOtherMode

            Return receipt_count_16_28
        Catch ex As Exception

        End Try


    End Function

    ''' <summary>
    ''' Writes one DTL line for each non-zero amount, chrDirtyChq as code 20 and then chrDirectorChq
    ''' as code 21. recordCount is the last record number used, and each line takes the next one.
    ''' For example, recordCount 5 with both amounts set writes records 6 and 7 and leaves
    ''' LastSerial at 7.
    ''' </summary>
    Private Function BuildReportText2(ByVal recordCount As Double, ByVal headerText As String, ByVal tagText As String, ByVal statusText As String, ByRef drRow As DataRow) As String

        Dim fso As FileSystemObject = New FileSystemObject
        Dim sb As StringBuilder = New StringBuilder
        ' Serial numbers restart at 1 on every call. The second line gets 2 only when a
        ' dirty-cheque line was written first; otherwise the director-cheque line gets 1.
        Dim iSlNo As Double = 1

        Try

            If Val("" & drRow("chrDirtyChq")) > 0 Then
                recordCount = recordCount + 1

                ' Each field carries a trailing double-quote character (Chr(34)) as its separator.
                ' The tag is appended exactly as given, with no quote added after it.
                Dim sRecNo = recordCount & Chr(34)
                Dim sRecType = "DTL" & Chr(34)
                Dim sHeader = headerText & Chr(34)
                Dim sTag = tagText
                Dim sSlNo = iSlNo & Chr(34)

                Dim sCode = "20" & Chr(34)
                Dim sAmount As String
                ' For Q1 or Q1TCS filings, the amount field stays empty (only its quote) once
                ' VersionText read as a number reaches 2020. If VersionText is not numeric, CDbl
                ' throws, and the handler below shows the message.
                If ("" & drRow("cbFilingFor") = "Q1" Or "" & drRow("cbFilingFor") = "Q1TCS") And CDbl(Activation.AppStartup.VersionText) >= 2020 Then
                    sAmount = "" & Chr(34)
                Else
                    ' Formats with two decimals, a leading zero, no parentheses and no digit
                    ' grouping, so 1234.5 becomes "1234.50".
                    sAmount = FormatNumber(Val("" & drRow("chrDirtyChq")), 2, TriState.True, TriState.False, TriState.False) & Chr(34)
                End If

                Dim sRemark As String = ""

                Dim x = Val("" & drRow("chrDirtyChq"))
                ' The field order is record number, DTL, header, tag, serial, code, amount, and an
                ' empty remark, and each line ends with a newline.
                sb.Append(sRecNo & sRecType & sHeader & sTag & sSlNo & sCode & sAmount & sRemark & System.Environment.NewLine)
                iSlNo = iSlNo + 1
            End If

            If Val("" & drRow("chrDirectorChq")) > 0 Then
                recordCount = recordCount + 1
                Dim sRecNo = recordCount & Chr(34)
                Dim sRecType = "DTL" & Chr(34)
                Dim sHeader = headerText & Chr(34)
                Dim sTag = tagText
                Dim sSlNo = iSlNo & Chr(34)
                Dim sCode = "21" & Chr(34)
                Dim sAmount As String

                ' This applies the same empty-amount rule as the dirty-cheque line.
                If ("" & drRow("cbFilingFor") = "Q1" Or "" & drRow("cbFilingFor") = "Q1TCS") And CDbl(Activation.AppStartup.VersionText) >= 2020 Then
                    sAmount = "" & Chr(34)
                Else
                    sAmount = FormatNumber(Val("" & drRow("chrDirectorChq")), 2, TriState.True, TriState.False, TriState.False) & Chr(34)
                End If

                Dim sRemark As String = ""

                Dim x = Val("" & drRow("chrDirectorChq"))
                sb.Append(sRecNo & sRecType & sHeader & sTag & sSlNo & sCode & sAmount & sRemark & System.Environment.NewLine)
            End If

            ' This hands the last record number used back to the caller. On an exception it is not
            ' updated, the error is shown, and the function returns Nothing.
            LastSerial = recordCount

            ' Assigning to the function name sets the return value. The method returns the built
            ' text, which is empty when neither amount is positive.
            BuildReportText2 = sb.ToString

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same positive-only summing as SumRowAmounts over fifteen columns: the first three,
    ''' seven more named columns, and five whose names are built at run time. A lookup failure on
    ''' any column discards the partial sum, and the function returns 0.
    ''' </summary>
    Private Function SumRowTotals(ByRef drRow As DataRow) As Double

        Dim receipt_count_16_28 As Double
        Dim dAllOtherMode As Double = 0

        Try

            If Val("" & drRow("chrPostOffice")) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow("chrPostOffice"))
            End If

            If Val("" & drRow("chrAecs")) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow("chrAecs"))
            End If

            If Val("" & drRow("chrRbi")) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow("chrRbi"))
            End If

            If Val("" & drRow("chrDemandDraft")) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow("chrDemandDraft"))
            End If

            If Val("" & drRow("chrNetBanking")) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow("chrNetBanking"))
            End If

            If Val("" & drRow("chrFormProcessed")) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow("chrFormProcessed"))
            End If

            If Val("" & drRow("chrClearanceMemo")) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow("chrClearanceMemo"))
            End If

            If Val("" & drRow("chrRemitPrev")) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow("chrRemitPrev"))
            End If

            If Val("" & drRow("chrRemitPrevThroughForm24g")) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow("chrRemitPrevThroughForm24g"))
            End If

            If Val("" & drRow("chrChallanToChallan")) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow("chrChallanToChallan"))
            End If

            ' This column name and the four after it are produced by
            ' Activation.StringDecoder.ReadString from fixed ids. Each name is looked up twice,
            ' once for the test and once for the add.
            If Val("" & drRow(Activation.StringDecoder.ReadString(67731))) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow(Activation.StringDecoder.ReadString(67731)))
            End If

            If Val("" & drRow(Activation.StringDecoder.ReadString(67806))) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow(Activation.StringDecoder.ReadString(67806)))
            End If

            If Val("" & drRow(Activation.StringDecoder.ReadString(67883))) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow(Activation.StringDecoder.ReadString(67883)))
            End If

            If Val("" & drRow(Activation.StringDecoder.ReadString(67954))) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow(Activation.StringDecoder.ReadString(67954)))
            End If

            If Val("" & drRow(Activation.StringDecoder.ReadString(55673))) > 0 Then
                dAllOtherMode = dAllOtherMode + Val("" & drRow(Activation.StringDecoder.ReadString(55673)))
            End If

            ' Negative entries are skipped rather than subtracted, so values of 100, -30 and 50
            ' sum to 150.
            receipt_count_16_28 = dAllOtherMode

            Return receipt_count_16_28
        Catch ex As Exception

        End Try


    End Function

End Class
