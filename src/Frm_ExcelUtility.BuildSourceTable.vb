' Builds the typed column layout of _sourceTable, a DataTable held in a field shared across the
' partial class Frm_ExcelUtility. BuildSourceTable replaces that field with a fresh table and adds
' 58 columns in a fixed order. Each column name is fetched at run time from
' Activation.StringDecoder.ReadString by an integer key, and each column is typed as Int32,
' Decimal or String. Because columns are added in sequence, a column's ordinal equals its position
' in this list, so any code that addresses columns by index depends on this order. No rows are
' added here.
Imports System.Data.OleDb
Imports DevExpress.Spreadsheet
Imports DevExpress.Office.Utils
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Menu
Imports System.Data.SqlClient

Partial Public Class Frm_ExcelUtility
    Inherits Form

#Region "Variables"
#End Region

#Region "Public Methods"


    ''' <summary>
    ''' Takes no input and returns nothing; its only result is the new schema left in _sourceTable.
    ''' Calling it again rebuilds the table from scratch.
    ''' </summary>
    Private Sub BuildSourceTable()
        ' If any step throws, the empty Catch ends the method without a report. For example,
        ' Columns.Add raises DuplicateNameException when two keys give the same name. _sourceTable
        ' then keeps only the columns added before the failure, so later ordinals and the column
        ' count differ from the full layout.
        Try

            ' Assigning a new DataTable drops this field's reference to the previous one. Any
            ' other holder of the old table still sees its columns and rows, while code reading
            ' _sourceTable gets an empty table with a fresh schema.
            _sourceTable = Nothing
            _sourceTable = New DataTable
            ' This first column sits at ordinal 0 and holds Int32. It accepts values from
            ' -2147483648 to 2147483647, and a stored value outside that range fails when the row
            ' is set. Columns allow DBNull by default, so rows may leave any column empty.
            Dim dcSrNo As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(24119), GetType(Int32))
            Dim dcName As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(52677), GetType(String))
            Dim dcEmployeeType As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(57694), GetType(String))
            Dim Worklocation As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(57719), GetType(String))
            Dim dcTdsApplicability As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(57764), GetType(String))
            Dim dcWorkMode As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(57781), GetType(String))
            Dim dcRemark As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(57820), GetType(String))
            ' Decimal columns like this one keep exact numeric values. A value that cannot convert
            ' to Decimal is rejected when it is assigned to a row.
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(57849), GetType(Decimal))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(57892), GetType(Decimal))
            Dim dcColumn10 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(57935), GetType(String))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(57978), GetType(String))
            Dim dcColumn12 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58011), GetType(String))
            Dim dcColumn13 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58056), GetType(String))
            ' The names for this key and the next two are read from keys well below the
            ' surrounding run. The position in the table, not the key, fixes the ordinal: here it
            ' is 13.
            Dim dcColumn14 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(15639), GetType(Decimal))
            Dim dcColumn15 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(23733), GetType(Decimal))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(52717), GetType(Decimal))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58095), GetType(Decimal))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58144), GetType(String))
            Dim dcColumn19 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58191), GetType(String))
            Dim dcColumn20 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(23811), GetType(Decimal))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58228), GetType(String))
            Dim dcColumn22 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58257), GetType(String))
            Dim dcColumn23 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58298), GetType(Decimal))
            Dim dcColumn24 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58329), GetType(String))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58372), GetType(Decimal))
            Dim dcColumn26 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58389), GetType(String))
            Dim dcColumn27 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58398), GetType(Decimal))
            Dim dcColumn28 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58441), GetType(Decimal))
            Dim dcColumn29 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58496), GetType(Decimal))
            Dim dcColumn30 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58553), GetType(String))
            Dim dcColumn31 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58588), GetType(Decimal))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(53457), GetType(Decimal))
            Dim dcColumn33 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(53621), GetType(String))
            ' This column is the second Int32 one, at ordinal 33, since it is the 34th column
            ' added.
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58629), GetType(Int32))
            Dim dcColumn35 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58650), GetType(Decimal))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58665), GetType(Decimal))
            Dim dcColumn37 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58692), GetType(Decimal))
            Dim dcColumn38 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58709), GetType(String))
            Dim dcColumn39 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58736), GetType(String))
            Dim dcColumn40 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58775), GetType(String))
            Dim dcColumn41 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58790), GetType(String))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58819), GetType(String))
            Dim dcColumn43 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58846), GetType(String))
            Dim dcColumn44 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58869), GetType(String))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58898), GetType(String))
            Dim dcColumn46 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58927), GetType(String))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58952), GetType(String))
            Dim dcColumn48 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58985), GetType(String))
            ' This column is the third and last Int32 one, at ordinal 48.
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(58996), GetType(Int32))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(59003), GetType(String))
            Dim dcColumn51 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(59018), GetType(String))
            Dim dcColumn52 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(59037), GetType(String))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(59052), GetType(String))
            Dim dcColumn54 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(59089), GetType(String))
            Dim dcColumn55 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(59126), GetType(String))
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(59163), GetType(String))
            Dim dcColumn57 As DataColumn = _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(59204), GetType(String))
            ' This is the final column, at ordinal 57. After this line, Columns.Count is 58, made
            ' up of 3 Int32, 17 Decimal and 38 String columns.
            _sourceTable.Columns.Add(Activation.StringDecoder.ReadString(59263), GetType(String))

        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
