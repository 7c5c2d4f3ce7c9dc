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
    ''' Copies every TaxSections row whose ParentId equals sectionId onto the end of
    ''' SummarySections, one row at a time. It also adds to RowsAdded, QuantityTotal and
    ''' DetailValue, which are never reset here, so repeated calls keep accumulating.
    ''' </summary>
    Private Sub AppendMatchingRows(ByVal sectionId As Double)
        Dim c, e, g As Double
        If IsSourceEmpty() Then
            g = -1
        ElseIf UBound(Activation.AppStartup.TaxSections, 1) = 0 Then
            g = 0
        Else
            ' The highest index, not the count: an upper bound of 4 means rows 0 to 4 are visited.
            g = UBound(Activation.AppStartup.TaxSections, 1)
        End If
        c = 0
        For e = 0 To g
            ' Val turns a non-numeric ParentId into 0, so such rows match only when sectionId is
            ' 0.
            If Val(Activation.AppStartup.TaxSections(CInt(e)).ParentId) = sectionId Then
                ' The slot is recomputed from the current upper bound on every match. Rows already
                ' in SummarySections are kept and new ones are appended after them.
                If IsResultEmpty() Then
                    c = 0
                Else
                    ' Example: with an upper bound of 2 the new row goes to index 3, and the ReDim
                    ' below grows the array to 0..3.
                    c = UBound(Activation.AppStartup.SummarySections, 1) + 1
                End If
                ' Preserve keeps the earlier rows. Without it each match would wipe the summary
                ' built so far.
                ReDim Preserve Activation.AppStartup.SummarySections(CInt(c))
                RowsAdded += 1
                Activation.AppStartup.SummarySections(CInt(c)).SectionId = Activation.AppStartup.TaxSections(CInt(e)).SectionId
                Activation.AppStartup.SummarySections(CInt(c)).Column1 = Activation.AppStartup.TaxSections(CInt(e)).Column1
                Activation.AppStartup.SummarySections(CInt(c)).Column2 = Activation.AppStartup.TaxSections(CInt(e)).Column2
                Activation.AppStartup.SummarySections(CInt(c)).Column3 = Activation.AppStartup.TaxSections(CInt(e)).Column3
                Activation.AppStartup.SummarySections(CInt(c)).Column4 = Activation.AppStartup.TaxSections(CInt(e)).Column4
                Activation.AppStartup.SummarySections(CInt(c)).Column5 = Activation.AppStartup.TaxSections(CInt(e)).Column5
                Activation.AppStartup.SummarySections(CInt(c)).Column6 = Activation.AppStartup.TaxSections(CInt(e)).Column6
                Activation.AppStartup.SummarySections(CInt(c)).Quantity = Activation.AppStartup.TaxSections(CInt(e)).Quantity
                Activation.AppStartup.SummarySections(CInt(c)).Column7 = Activation.AppStartup.TaxSections(CInt(e)).Column7
                Activation.AppStartup.SummarySections(CInt(c)).Column8 = Activation.AppStartup.TaxSections(CInt(e)).Column8
                Activation.AppStartup.SummarySections(CInt(c)).Column9 = Activation.AppStartup.TaxSections(CInt(e)).Column9
                Activation.AppStartup.SummarySections(CInt(c)).Column10 = Activation.AppStartup.TaxSections(CInt(e)).Column10
                Activation.AppStartup.SummarySections(CInt(c)).Column11 = Activation.AppStartup.TaxSections(CInt(e)).Column11
                Activation.AppStartup.SummarySections(CInt(c)).Column12 = Activation.AppStartup.TaxSections(CInt(e)).Column12
                Activation.AppStartup.SummarySections(CInt(c)).Column13 = Activation.AppStartup.TaxSections(CInt(e)).Column13
                Activation.AppStartup.SummarySections(CInt(c)).Amount = Activation.AppStartup.TaxSections(CInt(e)).Amount
                Activation.AppStartup.SummarySections(CInt(c)).Column14 = Activation.AppStartup.TaxSections(CInt(e)).Column14
                Activation.AppStartup.SummarySections(CInt(c)).Column15 = Activation.AppStartup.TaxSections(CInt(e)).Column15
                Activation.AppStartup.SummarySections(CInt(c)).RunningTotal = Activation.AppStartup.TaxSections(CInt(e)).RunningTotal
                Activation.AppStartup.SummarySections(CInt(c)).Column16 = Activation.AppStartup.TaxSections(CInt(e)).Column16
                Activation.AppStartup.SummarySections(CInt(c)).Column17 = Activation.AppStartup.TaxSections(CInt(e)).Column17
                Activation.AppStartup.SummarySections(CInt(c)).ParentId = Activation.AppStartup.TaxSections(CInt(e)).ParentId
                Activation.AppStartup.SummarySections(CInt(c)).Column18 = Activation.AppStartup.TaxSections(CInt(e)).Column18
                Activation.AppStartup.SummarySections(CInt(c)).Column19 = Activation.AppStartup.TaxSections(CInt(e)).Column19
                Activation.AppStartup.SummarySections(CInt(c)).Column20 = Activation.AppStartup.TaxSections(CInt(e)).Column20
                Activation.AppStartup.SummarySections(CInt(c)).Column21 = Activation.AppStartup.TaxSections(CInt(e)).Column21
                Activation.AppStartup.SummarySections(CInt(c)).Column22 = Activation.AppStartup.TaxSections(CInt(e)).Column22
                Activation.AppStartup.SummarySections(CInt(c)).Column23 = Activation.AppStartup.TaxSections(CInt(e)).Column23
                Activation.AppStartup.SummarySections(CInt(c)).Column24 = Activation.AppStartup.TaxSections(CInt(e)).Column24
                Activation.AppStartup.SummarySections(CInt(c)).Status = Activation.AppStartup.TaxSections(CInt(e)).Status
                ' Rows whose Status equals this decoded value still count toward DetailValue but
                ' are left out of QuantityTotal.
                If Activation.AppStartup.TaxSections(CInt(e)).Status <> Activation.StringDecoder.ReadString(28199) Then
                    QuantityTotal += Val(Activation.AppStartup.TaxSections(CInt(e)).Quantity)
                End If
                DetailValue += Val(Activation.AppStartup.TaxSections(CInt(e)).Amount)
                c += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' True when a BatchItems row for sectionId has the decoded status, compared in upper case. Any
    ''' exception, such as a Nothing Status, gives False instead of propagating.
    ''' </summary>
    Private Function HasMatchingEntry(ByVal sectionId As Double) As Boolean
        Try
            Dim e, g As Double
            If IsBatchEmpty() Then
                g = 0
            ElseIf UBound(Activation.AppStartup.BatchItems, 1) = 0 Then
                g = 0
            Else
                g = UBound(Activation.AppStartup.BatchItems, 1)
            End If
            For e = 0 To g
                If Val(Activation.AppStartup.BatchItems(CInt(e)).SectionId) = sectionId Then
                    If Activation.AppStartup.BatchItems(CInt(e)).Status.ToUpper() = Activation.StringDecoder.ReadString(50190) Then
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
    ''' An empty array (upper bound -1) reports True.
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
    ''' Only IsAutoMode decides the returned value, since it overwrites the AuditItems result: False
    ''' when set, True otherwise.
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
    ''' True for an empty array (-1) or exactly one row (0). It is False only from two rows on.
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
    ''' UBound throws on an array that is Nothing. That case and an empty array both report True.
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
    ''' Takes the first trimmed, non-blank value of one column among rows passing IsZeroAmountRow
    ''' and hands it to BuildSectionReport as the first of the parts.
    ''' </summary>
    Private Function BuildReportText() As String
        On Error Resume Next
        ' Holds 21 entries, 0 to 20, but only entry 0 is filled here.
        Dim parts(20) As String
        Dim index As Double
        Dim count As Integer = 0
        Dim builder As New System.Text.StringBuilder()
        index = 0
        count = 0
        index = 0
        Dim rows = From n In _sourceTable.AsEnumerable()
                   Where IsZeroAmountRow(n)
                   Select n
        Dim firstValue As String = ""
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
            ' Both branches pass a count of 1, so BuildSectionReport always receives one part.
            builder.Append(BuildSectionReport(index, parts))
        Else
            parts(CInt(index)) = firstValue
            index += 1
            index = 1
            count = 1
            builder.Append(BuildSectionReport(count, parts))
        End If
        BuildReportText = builder.ToString()
    End Function

End Class
