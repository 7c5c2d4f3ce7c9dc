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
    ''' Reports True when no row in AppStartup.HistoryRows has this code. When IsSecondaryEmpty()
    ''' returns True the scan is skipped, so the code is always reported absent.
    ''' </summary>
    Private Function IsValueAbsent(cStaffCodeNew As Double) As Boolean
        Dim StaffCodeDuplicate As Boolean
        Dim xxx As Double
        If IsSecondaryEmpty() = False Then
            For xxx = 0 To UBound(AppStartup.HistoryRows, 1)
                ' Val compares the codes as numbers, so a stored "007" matches 7.
                If Val(AppStartup.HistoryRows(xxx).staff_id) = cStaffCodeNew Then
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
    ''' Copies the first batch row whose code matches into a new slot at the end of
    ''' AppStartup.AuditItems, but only if the audit list does not already hold that code.
    ''' </summary>
    Private Sub AddMissingRow(cStaffCodeNew As Double)
        If IsValueAbsentSafe(cStaffCodeNew) Then
            Dim XYZ As Double
            Dim nextUBOUND_Staffvairable As Double
            For XYZ = 0 To UBound(AppStartup.BatchItems, 1)
                If Val(AppStartup.BatchItems(XYZ).staff_id) = cStaffCodeNew Then

                    ' If AuditItems has never been allocated, UBound throws and execution jumps to
                    ' L0 with the index still 0, so the ReDim creates a one-element array.
                    On Error GoTo L0
                    ' For example, an upper bound of 4 (five rows) gives index 5, and the ReDim
                    ' below grows the array to six rows.
                    nextUBOUND_Staffvairable = UBound(AppStartup.AuditItems, 1) + 1
L0:
                    ReDim Preserve AppStartup.AuditItems(nextUBOUND_Staffvairable)

                    AppStartup.AuditItems(nextUBOUND_Staffvairable).staff_id = AppStartup.BatchItems(XYZ).staff_id
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).father_name = AppStartup.BatchItems(XYZ).father_name
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).staff_Name = AppStartup.BatchItems(XYZ).staff_Name
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).Staff_EName = AppStartup.BatchItems(XYZ).Staff_EName
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).address1 = AppStartup.BatchItems(XYZ).address1
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).address2 = AppStartup.BatchItems(XYZ).address2
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).address3 = AppStartup.BatchItems(XYZ).address3
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).address4 = AppStartup.BatchItems(XYZ).address4
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).sex = AppStartup.BatchItems(XYZ).sex
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).pan_no = AppStartup.BatchItems(XYZ).pan_no
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).designation = AppStartup.BatchItems(XYZ).designation
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).date_of_birth = AppStartup.BatchItems(XYZ).date_of_birth
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).date_of_joining = AppStartup.BatchItems(XYZ).date_of_joining
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).date_of_leaving = AppStartup.BatchItems(XYZ).date_of_leaving
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).category = AppStartup.BatchItems(XYZ).category
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).city = AppStartup.BatchItems(XYZ).city
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).state = AppStartup.BatchItems(XYZ).state
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).pin_code = AppStartup.BatchItems(XYZ).pin_code
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).phone_no = AppStartup.BatchItems(XYZ).phone_no
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).email = AppStartup.BatchItems(XYZ).email
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).department = AppStartup.BatchItems(XYZ).department
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).branch = AppStartup.BatchItems(XYZ).branch
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).bank_name = AppStartup.BatchItems(XYZ).bank_name
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).account_no = AppStartup.BatchItems(XYZ).account_no
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).ifsc_code = AppStartup.BatchItems(XYZ).ifsc_code
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).grade = AppStartup.BatchItems(XYZ).grade
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).location = AppStartup.BatchItems(XYZ).location
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).status = AppStartup.BatchItems(XYZ).status
                    AppStartup.AuditItems(nextUBOUND_Staffvairable).remarks = AppStartup.BatchItems(XYZ).remarks
                    ' Only the first matching batch row is copied, so duplicate codes in the batch
                    ' add one record.
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Any exception during the scan, including UBound on an unallocated array, counts as absent. A
    ''' failed lookup therefore lets AddMissingRow append the record.
    ''' </summary>
    Private Function IsValueAbsentSafe(cStaffCodeNew As Double) As Boolean
        Dim StaffCodeDuplicate As Boolean
        Dim xxx As Double
        Try
            If Not IsEmptyOrDisabled() Then
                For xxx = 0 To UBound(AppStartup.AuditItems, 1)
                    If Val(AppStartup.AuditItems(xxx).staff_id) = Val(cStaffCodeNew) Then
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
            Return True
        End Try
    End Function

#End Region

End Class
