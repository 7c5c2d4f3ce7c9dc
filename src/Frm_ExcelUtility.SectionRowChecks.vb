' Copies and summarises section rows that are held in shared arrays on Activation.AppStartup.
' AppendMatchingRows walks TaxSections and appends each row whose parent matches a section id to
' SummarySections, updating the form's counters as it goes. It relies on the Is... helpers, which
' turn the upper bound of one shared array into a flag, to size its loops. HasMatchingEntry
' searches BatchItems for a section with a given status. BuildReportText takes a first non-blank
' value from _sourceTable and hands it to BuildSectionReport.
Imports Brasatia.WatiN.Core
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports System.Web.HttpUtility
Imports System.Runtime.InteropServices
Imports DevExpress.Spreadsheet
Imports DevExpress.Office.[Native]
Imports ExtExpress
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports BrasatiaDownload
Imports BrasatiaDownload.Ext
Imports DevExpress.Utils
Imports DevExpress.Office.Utils
Imports DevExpress.Data.Utils
Imports DevExpress.XtraSpreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends copies of matching rows after whatever SummarySections already holds. RowsAdded,
    ''' QuantityTotal and DetailValue are only increased here and never reset, so a caller that runs
    ''' it for several sections gets totals across all of them.
    ''' </summary>
    Private Sub AppendMatchingRows(ByVal sectionId As Double)
        Dim destIndex, sourceIndex, lastIndex As Double
        ' A lastIndex of -1 makes the For loop run zero times when TaxSections has no elements.
        ' The other two branches both end at the array's upper bound.
        If IsSourceEmpty() Then
            lastIndex = -1
        ElseIf UBound(Activation.AppStartup.TaxSections, 1) = 0 Then
            lastIndex = 0
        Else
            lastIndex = UBound(Activation.AppStartup.TaxSections, 1)
        End If
        destIndex = 0
        For sourceIndex = 0 To lastIndex
            ' Val reads the leading number of ParentId, so "12" and "12 x" both match section 12.
            ' A blank or non-numeric ParentId becomes 0 and matches only sectionId 0.
            If Val(Activation.AppStartup.TaxSections(CInt(sourceIndex)).ParentId) = sectionId Then
                ' The target slot is recomputed from the current bound on each match. For example,
                ' with rows 0..2 present, the next copy lands at 3. IsResultEmpty covers an
                ' unallocated array, where UBound would throw.
                If IsResultEmpty() Then
                    destIndex = 0
                Else
                    destIndex = UBound(Activation.AppStartup.SummarySections, 1) + 1
                End If
                ' ReDim Preserve grows the array by one element and keeps the existing rows, so
                ' the field copies below must come after it.
                ReDim Preserve Activation.AppStartup.SummarySections(CInt(destIndex))
                RowsAdded += 1
                Activation.AppStartup.SummarySections(CInt(destIndex)).SectionId = Activation.AppStartup.TaxSections(CInt(sourceIndex)).SectionId
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column1 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column1
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column2 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column2
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column3 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column3
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column4 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column4
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column5 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column5
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column6 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column6
                Activation.AppStartup.SummarySections(CInt(destIndex)).Quantity = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Quantity
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column7 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column7
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column8 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column8
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column9 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column9
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column10 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column10
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column11 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column11
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column12 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column12
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column13 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column13
                Activation.AppStartup.SummarySections(CInt(destIndex)).Amount = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Amount
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column14 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column14
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column15 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column15
                Activation.AppStartup.SummarySections(CInt(destIndex)).RunningTotal = Activation.AppStartup.TaxSections(CInt(sourceIndex)).RunningTotal
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column16 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column16
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column17 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column17
                Activation.AppStartup.SummarySections(CInt(destIndex)).ParentId = Activation.AppStartup.TaxSections(CInt(sourceIndex)).ParentId
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column18 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column18
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column19 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column19
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column20 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column20
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column21 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column21
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column22 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column22
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column23 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column23
                Activation.AppStartup.SummarySections(CInt(destIndex)).Column24 = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Column24
                Activation.AppStartup.SummarySections(CInt(destIndex)).Status = Activation.AppStartup.TaxSections(CInt(sourceIndex)).Status
                ' Quantity counts toward QuantityTotal only when Status differs from the decoded
                ' text, while Amount is summed for every matching row. Val turns non-numeric text
                ' into 0.
                If Activation.AppStartup.TaxSections(CInt(sourceIndex)).Status <> Activation.StringDecoder.ReadString(28199) Then
                    QuantityTotal += Val(Activation.AppStartup.TaxSections(CInt(sourceIndex)).Quantity)
                End If
                DetailValue += Val(Activation.AppStartup.TaxSections(CInt(sourceIndex)).Amount)
                destIndex += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True at the first BatchItems row that has the given section id and an upper-cased
    ''' Status equal to the decoded text. Any exception, such as one from a Nothing Status, yields
    ''' False.
    ''' </summary>
    Private Function HasMatchingEntry(ByVal sectionId As Double) As Boolean
        Try
            Dim itemIndex, lastIndex As Double
            ' Both the empty case and the single-element case give lastIndex 0, so element 0 is
            ' always examined. The Try block turns a failure there into False.
            If IsBatchEmpty() Then
                lastIndex = 0
            ElseIf UBound(Activation.AppStartup.BatchItems, 1) = 0 Then
                lastIndex = 0
            Else
                lastIndex = UBound(Activation.AppStartup.BatchItems, 1)
            End If
            For itemIndex = 0 To lastIndex
                If Val(Activation.AppStartup.BatchItems(CInt(itemIndex)).SectionId) = sectionId Then
                    If Activation.AppStartup.BatchItems(CInt(itemIndex)).Status.ToUpper() = Activation.StringDecoder.ReadString(50190) Then
                        Return True
                    End If
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reports True when TaxSections has no elements (UBound -1). On Error Resume Next lets
    ''' execution continue past a failing UBound.
    ''' </summary>
    Private Function IsSourceEmpty() As Boolean
        On Error Resume Next
        Dim upperBound As Long = UBound(Activation.AppStartup.TaxSections, 1)
        If upperBound >= 0 Then
            IsSourceEmpty = False
        Else
            IsSourceEmpty = True
        End If
    End Function

    Private Function IsSecondaryEmpty() As Boolean
        On Error Resume Next
        Dim upperBound As Long = UBound(Activation.AppStartup.HistoryRows, 1)
        If upperBound >= 0 Then
            IsSecondaryEmpty = False
        Else
            IsSecondaryEmpty = True
        End If
    End Function

    ''' <summary>
    ''' The second If assigns in both branches and overwrites the bound check. The function
    ''' therefore returns True exactly when IsAutoMode is False, whatever AuditItems holds.
    ''' </summary>
    Private Function IsEmptyOrDisabled() As Boolean
        On Error Resume Next
        Dim upperBound As Long = UBound(Activation.AppStartup.AuditItems, 1)
        If upperBound >= 0 Then
            IsEmptyOrDisabled = False
        Else
            IsEmptyOrDisabled = True
        End If
        If Activation.AppStartup.IsAutoMode Then
            IsEmptyOrDisabled = False
        Else
            IsEmptyOrDisabled = True
        End If
    End Function

    ''' <summary>
    ''' The test is &gt; 0, so it gives True for a zero-length array (UBound -1) and for one element
    ''' (UBound 0), and False from two elements up. The next two functions apply the same test to
    ''' AuditSections and HistorySections.
    ''' </summary>
    Private Function IsSingleRowSet() As Boolean
        On Error Resume Next
        Dim upperBound As Long = UBound(Activation.AppStartup.BatchItems, 1)
        If upperBound > 0 Then
            IsSingleRowSet = False
        Else
            IsSingleRowSet = True
        End If
    End Function

    Private Function IsSingleTableSet() As Boolean
        On Error Resume Next
        Dim upperBound As Long = UBound(Activation.AppStartup.AuditSections, 1)
        If upperBound > 0 Then
            IsSingleTableSet = False
        Else
            IsSingleTableSet = True
        End If
    End Function

    Private Function IsSingleBatchSet() As Boolean
        On Error Resume Next
        Dim upperBound As Long = UBound(Activation.AppStartup.HistorySections, 1)
        If upperBound > 0 Then
            IsSingleBatchSet = False
        Else
            IsSingleBatchSet = True
        End If
    End Function

    Private Function IsFilterEmpty() As Boolean
        On Error Resume Next
        Dim upperBound As Long = UBound(Activation.AppStartup.SummaryItems, 1)
        If upperBound >= 0 Then
            IsFilterEmpty = False
        Else
            IsFilterEmpty = True
        End If
    End Function

    ''' <summary>
    ''' Unlike the On Error versions above, this catches a UBound failure, such as on an unallocated
    ''' SummarySections, and reports it as empty. AppendMatchingRows relies on this to start at
    ''' index 0.
    ''' </summary>
    Private Function IsResultEmpty() As Boolean
        Dim result As Boolean
        Try
            result = True
            If UBound(Activation.AppStartup.SummarySections, 1) >= 0 Then
                result = False
            End If
        Catch ex As Exception
            result = True
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Fills parts(0) and passes parts to BuildSectionReport. Under On Error Resume Next, a failing
    ''' step is skipped rather than aborting, and the result is whatever builder holds at the end.
    ''' </summary>
    Private Function BuildReportText() As String
        On Error Resume Next
        Dim parts(20) As String
        Dim index As Double
        Dim count As Integer = 0
        Dim builder As New System.Text.StringBuilder()
        index = 0
        count = 0
        index = 0
        ' The query keeps rows for which IsZeroAmountRow returns True and is evaluated lazily when
        ' the For Each below enumerates it.
        Dim rows = From n In _sourceTable.AsEnumerable()
                   Where IsZeroAmountRow(n)
                   Select n
        Dim firstValue As String = ""
        ' Stops at the first row whose column, named by the decoded text, is non-blank after
        ' trimming. If no row qualifies, firstValue stays "".
        For Each n As DataRow In rows
            If Trim(CStr(n(Activation.StringDecoder.ReadString(52677)))) <> "" Then
                firstValue = Trim(CStr(n(Activation.StringDecoder.ReadString(52677))))
                Exit For
            End If
        Next
        ' When DownloadUrl matches, a fixed decoded text replaces firstValue, but only if no
        ' non-blank value was found. Otherwise parts(0) takes firstValue.
        If Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(18055) Then
            If firstValue = "" Then
                parts(CInt(index)) = Activation.StringDecoder.ReadString(82900)
            Else
                parts(CInt(index)) = firstValue
            End If
            index += 1
            ' index is 1 here, the same value the other branch passes as count. Both calls
            ' therefore give BuildSectionReport 1 and a parts array in which only element 0 is
            ' set.
            builder.Append(BuildSectionReport(index, parts))
        Else
            ' Without the DownloadUrl match, no fallback text is used, so parts(0) can be "".
            parts(CInt(index)) = firstValue
            index += 1
            index = 1
            count = 1
            builder.Append(BuildSectionReport(count, parts))
        End If
        BuildReportText = builder.ToString()
    End Function

End Class
