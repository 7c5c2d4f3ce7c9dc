' Checks numeric staff codes against the staff arrays held on AppStartup and copies missing staff
' records into AuditItems. AddMissingRow first asks IsValueAbsentSafe whether the code is already
' in AuditItems. If it is not, it finds the first matching record in BatchItems and appends a
' field-by-field copy, growing AuditItems by one slot. IsValueAbsent does the same lookup against
' HistoryRows. Every comparison passes staff_id through Val, so codes match by number, not by
' text.
Imports System.Data.OleDb
Imports System.Math
Imports MySql.Data.MySqlClient
Imports WatiN.Core
Imports BrasatiaDownload
Imports BrasatiaPostActivity
Imports System.Data.SqlClient
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Spreadsheet.Functions
Imports DevExpress.Office.API.Internal
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


#Region "TDS EXCEL"

    ''' <summary>
    ''' Returns False only when a HistoryRows entry has the given code. When IsSecondaryEmpty
    ''' returns True the scan is skipped and the code counts as absent.
    ''' </summary>
    Private Function IsValueAbsent(cStaffCodeNew As Double) As Boolean
        Dim StaffCodeDuplicate As Boolean
        Dim rowIndex As Double
        If IsSecondaryEmpty() = False Then
            For rowIndex = 0 To UBound(AppStartup.HistoryRows, 1)
                ' Val reads the leading number of staff_id, so "0042" and "42" both equal 42, and
                ' a non-numeric id gives 0.
                If Val(AppStartup.HistoryRows(rowIndex).staff_id) = cStaffCodeNew Then
                    StaffCodeDuplicate = True
                    Exit For
                End If
            Next
        End If
        If StaffCodeDuplicate Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Appends at most one record per call. It appends nothing when the code is already in
    ''' AuditItems or is not found in BatchItems.
    ''' </summary>
    Private Sub AddMissingRow(cStaffCodeNew As Double)
        If IsValueAbsentSafe(cStaffCodeNew) Then
            Dim batchIndex As Double
            Dim nextUBOUND_Staffvairable As Double
            ' Only the first BatchItems entry with the code is copied, because the Exit For below
            ' ends the search.
            For batchIndex = 0 To UBound(AppStartup.BatchItems, 1)
                If Val(AppStartup.BatchItems(batchIndex).staff_id) = cStaffCodeNew Then

                    ' If AuditItems is not yet allocated, UBound throws and control jumps to L0
                    ' with the index still 0, so the ReDim creates a one-element array. Otherwise
                    ' an array whose upper bound is 3 gets its new record at index 4.
                    On Error GoTo L0
                    nextUBOUND_Staffvairable = UBound(AppStartup.AuditItems, 1) + 1
L0:
                    ' Preserve keeps the existing audit entries while adding the new last slot.
                    ReDim Preserve AppStartup.AuditItems(nextUBOUND_Staffvairable)

                    ' Fields are copied one by one, so a field added to the record type reaches
                    ' AuditItems only if it is also copied here.
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).staff_id = AppStartup.BatchItems(batchIndex).staff_id
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).father_name = AppStartup.BatchItems(batchIndex).father_name
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).staff_Name = AppStartup.BatchItems(batchIndex).staff_Name
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).Staff_EName = AppStartup.BatchItems(batchIndex).Staff_EName
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).address1 = AppStartup.BatchItems(batchIndex).address1
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).address2 = AppStartup.BatchItems(batchIndex).address2
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).address3 = AppStartup.BatchItems(batchIndex).address3
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).address4 = AppStartup.BatchItems(batchIndex).address4
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).sex = AppStartup.BatchItems(batchIndex).sex
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).pan_no = AppStartup.BatchItems(batchIndex).pan_no
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).designation = AppStartup.BatchItems(batchIndex).designation
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).date_of_birth = AppStartup.BatchItems(batchIndex).date_of_birth
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).date_of_joining = AppStartup.BatchItems(batchIndex).date_of_joining
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).date_of_leaving = AppStartup.BatchItems(batchIndex).date_of_leaving
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).category = AppStartup.BatchItems(batchIndex).category
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).city = AppStartup.BatchItems(batchIndex).city
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).state = AppStartup.BatchItems(batchIndex).state
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).pin_code = AppStartup.BatchItems(batchIndex).pin_code
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).phone_no = AppStartup.BatchItems(batchIndex).phone_no
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).email = AppStartup.BatchItems(batchIndex).email
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).department = AppStartup.BatchItems(batchIndex).department
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).branch = AppStartup.BatchItems(batchIndex).branch
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).bank_name = AppStartup.BatchItems(batchIndex).bank_name
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).account_no = AppStartup.BatchItems(batchIndex).account_no
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).ifsc_code = AppStartup.BatchItems(batchIndex).ifsc_code
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).grade = AppStartup.BatchItems(batchIndex).grade
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).location = AppStartup.BatchItems(batchIndex).location
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).status = AppStartup.BatchItems(batchIndex).status
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).remarks = AppStartup.BatchItems(batchIndex).remarks
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Does the same lookup as IsValueAbsent, but against AuditItems and gated by
    ''' IsEmptyOrDisabled. Any exception is reported as absent.
    ''' </summary>
    Private Function IsValueAbsentSafe(cStaffCodeNew As Double) As Boolean
        Dim StaffCodeDuplicate As Boolean
        Dim rowIndex As Double
        Try
            If Not IsEmptyOrDisabled() Then
                For rowIndex = 0 To UBound(AppStartup.AuditItems, 1)
                    ' Val on the Double argument turns it into text and back, so the comparison
                    ' stays numeric.
                    If Val(AppStartup.AuditItems(rowIndex).staff_id) = Val(cStaffCodeNew) Then
                        StaffCodeDuplicate = True
                        Exit For
                    End If
                Next
            End If
            If StaffCodeDuplicate Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' An exception, for example UBound on an unallocated AuditItems, makes the code count
            ' as absent. AddMissingRow then goes on to create the first entry.
            Return True
        End Try
    End Function

#End Region

End Class
