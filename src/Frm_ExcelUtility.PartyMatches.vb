' Checks how rows of _sourceTable (keyed by PKID) line up with rows of _dataTable (grouped by
' Col_Group), scoped by AppStartup.VersionText. The year value picks which form column or CX_FY
' value applies. Each function builds its own views or queries over the two shared tables, so they
' can be called in any order once both tables are loaded.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    Private Function FindFirstMatch() As Double
        Dim dtExcelData_Chk As New DataView(_sourceTable)
        Dim dtHDBData_Chk As New DataView(_dataTable)
        ' Only flagged source rows are checked; the distinct PKID list below is taken from this
        ' filtered view.
        dtExcelData_Chk.RowFilter = "Col_Flag = 'Y'"
        dtExcelData_Chk.Sort = "PartyName ASC"

        ' Versions above 2012 keep the form code in C3_Form, earlier ones in C2_Form.
        If CDbl(AppStartup.VersionText) > 2012 Then
            dtHDBData_Chk.RowFilter = "C3_Form = '26QB'"
        Else
            dtHDBData_Chk.RowFilter = "C2_Form = '26QB'"
        End If

        Dim dtParty As DataTable = dtExcelData_Chk.ToTable(True, "PKID")
        Dim iTotalParty As Double = 0
        ' The base form filter is saved so each party's filter is rebuilt from it instead of
        ' wrapping the previous party's filter.
        Dim sFormFilter As String = dtHDBData_Chk.RowFilter
        For Each drParty As DataRow In dtParty.Rows
            dtHDBData_Chk.RowFilter = "(" & sFormFilter & ") AND Col_Group" & " = " & drParty("PKID")
            ' ToTable(True) drops duplicate rows, so identical data rows are tested once.
            For Each drHDBParty As DataRow In dtHDBData_Chk.ToTable(True).Rows

                If CDbl(AppStartup.VersionText) > 2012 Then
                    ' In the newer layout a row counts only if its PAN is not the literal
                    ' "PartyPAN".
                    If Val(LicenseValidator.ToSafeString(drParty("PKID"))) = Val(LicenseValidator.ToSafeString(drHDBParty("Col_Group"))) _
                        And LicenseValidator.ToSafeString(drHDBParty("C7_Pan")) <> "PartyPAN" Then
                        ' Returns iTotalParty + 1 at the first qualifying row; with no qualifying
                        ' row the function falls through and returns 0.
                        FindFirstMatch = iTotalParty + 1
                        Exit Function
                    End If
                Else
                    If LicenseValidator.ToSafeString(drHDBParty("C7_Pan")) <> "" Then
                        If Val(LicenseValidator.ToSafeString(drParty("PKID"))) = Val(LicenseValidator.ToSafeString(drHDBParty("Col_Group"))) _
                            And LicenseValidator.ToSafeString(drHDBParty("C7_Pan")) <> "" Then
                            FindFirstMatch = iTotalParty + 1
                            Exit Function
                        End If
                    Else
                        If Val(LicenseValidator.ToSafeString(drParty("PKID"))) = Val(LicenseValidator.ToSafeString(drHDBParty("Col_Group"))) Then
                            FindFirstMatch = iTotalParty + 1
                            Exit Function
                        End If
                    End If
                End If
            Next

        Next
    End Function

    Private Function CountDistinctMatches() As Double
        Dim chkParty As Integer = 0
        Dim cnt As Integer = 0
        Try
            ' Requiring PKID > 0 keeps the first party from equalling chkParty's starting value of
            ' 0.
            Dim dtParty As DataTable = (New DataView(_sourceTable) With {.RowFilter = "PKID>0"}).ToTable(True, "PKID")
            For Each drParty As DataRow In dtParty.Rows
                For Each dr As DataRow In _dataTable.Rows
                    ' A party is counted once however many data rows share its group. Example:
                    ' PKIDs 3 and 5 against Col_Group values 3, 3, 7 give a count of 1.
                    If dr("Col_Group") = drParty("PKID") Then
                        If drParty("PKID") <> chkParty Then
                            chkParty = drParty("PKID")
                            cnt = cnt + 1
                        End If
                    End If
                Next
            Next
            CountDistinctMatches = cnt
        Catch ex As Exception
            Throw
        End Try

    End Function

    Private Function HasMatchingRows() As Boolean
        Try

            ' True as soon as any data row belongs to the current year value.
            If (From dtrow As DataRow In _dataTable.AsEnumerable()
                Where dtrow("CX_FY") = AppStartup.VersionText).Select(Function(cnt) cnt).Count > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function HasUnmatchedRows() As Boolean
        Try
            Dim matchedCount As Integer = 0
            Dim dtParty = (From drParty As DataRow In _dataTable.AsEnumerable()
                           Where drParty("CX_FY") = AppStartup.VersionText Select drParty)

            For Each drParty As DataRow In dtParty
                Dim drVal = (From drExcel As DataRow In _sourceTable.AsEnumerable()
                             Where drExcel("Col_Group") = drParty("Col_Group") Select drExcel).Distinct()
                If drVal IsNot Nothing AndAlso drVal.Count > 0 Then
                    For Each drRow As DataRow In drVal
                        ' A data row counts as matched once, at the first source row whose PKID
                        ' equals its Col_Group numerically.
                        If Val(drRow("PKID")) = Val(drParty("Col_Group")) Then
                            matchedCount = matchedCount + 1
                            Exit For
                        End If
                    Next
                End If
            Next

            ' dtParty is a deferred query, so Count runs the year filter again. Example: 4
            ' current-year rows with 3 matched returns True.
            If dtParty.Count > matchedCount Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
