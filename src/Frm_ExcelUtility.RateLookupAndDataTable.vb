' Maps a section code to a fixed rate, filters text down to an allowed character set, and builds
' the empty DataTable schema held in the form's _dataTable field. Every string compared against,
' kept or used as a column name comes from StringDecoder.ReadString with a numeric key, so the
' literal values are not visible here. The functions do not call each other, and only
' InitializeTable writes form state, replacing _dataTable each time it runs.
#Region "Imports"

Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.Win32
Imports System.Math
Imports System.Threading.Thread
Imports WMPLib
Imports System.Data.SqlClient
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports MySql.Data.MySqlClient
Imports DevExpress.XtraEditors
Imports BrasatiaPostActivity
Imports Activation

#End Region

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


#Region "Functions"


    ''' <summary>
    ''' Compares the normalized section against a fixed sequence of keys and returns the rate of the
    ''' first match, or 0 when no key matches.
    ''' </summary>
    Private Function LookupRate(ByVal mSection As String, ByVal mMode As Integer) As Double
        Dim mApplicableRate As Double = 0

        ' Trimming and uppercasing lets " abc " and "ABC" reach the same branch; a Nothing section
        ' throws here before any comparison is made.
        mSection = mSection.Trim.ToUpper

        ' Branches are tested top to bottom and only the first equal key sets the rate, so the
        ' order of the chain decides the result whenever more than one condition holds.
        If mSection = StringDecoder.ReadString(52378) Then
            mApplicableRate = 40

        ElseIf mSection = StringDecoder.ReadString(42386) Then
            mApplicableRate = 20

        ElseIf mSection = StringDecoder.ReadString(52387) Then
            mApplicableRate = 20

        ElseIf mSection = StringDecoder.ReadString(52396) Then
            mApplicableRate = 20

        ElseIf mSection = StringDecoder.ReadString(35306) Then
            mApplicableRate = 10

        ElseIf mSection = StringDecoder.ReadString(52405) Then
            mApplicableRate = 10

        ElseIf mSection = StringDecoder.ReadString(35261) Then
            mApplicableRate = 5

        ElseIf mSection = StringDecoder.ReadString(52416) Then
            mApplicableRate = 10

        ElseIf mSection = StringDecoder.ReadString(34547) Then
            mApplicableRate = 10

        ElseIf mSection = StringDecoder.ReadString(52427) Then
            mApplicableRate = 40

        ElseIf mSection = StringDecoder.ReadString(52440) Then
            mApplicableRate = 10

        ElseIf mSection = StringDecoder.ReadString(34556) Then
            mApplicableRate = 10

        ElseIf mSection = StringDecoder.ReadString(52453) Then
            mApplicableRate = 20

        ElseIf mSection = StringDecoder.ReadString(52462) And AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
            mApplicableRate = 10

        ElseIf mSection = StringDecoder.ReadString(52481) Then
            mApplicableRate = 20

        ElseIf mSection = StringDecoder.ReadString(52500) And AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
            mApplicableRate = 60

        ElseIf mSection = StringDecoder.ReadString(34565) Then
            mApplicableRate = 25

        End If

        ' A section that matched no branch reaches here still holding the initial 0.
        Return mApplicableRate

    End Function

    ''' <summary>
    ''' Walks the input one character at a time, keeping each character found in the allowed set and
    ''' appending a fixed replacement string for any other, so the output has one segment per input
    ''' character. For example, with X and Y allowed and # not, "X#Y" becomes X, the replacement,
    ''' then Y. Empty input returns an empty string; Nothing throws at ToCharArray.
    ''' </summary>
    Private Function StripDisallowedChars(ByVal mvarText As String) As String

        ' To Remove Special Characters

        Dim mvarInChars() As Char = StringDecoder.ReadString(52519).ToCharArray

        Dim mvarChars() As Char = mvarText.ToCharArray
        Dim mvari As Integer
        Dim mvarOutPutString As String = ""
        Dim mvarChar As String = ""

        Dim str As String

        For mvari = 0 To mvarChars.Length - 1
            mvarChar = mvarChars(mvari)

            ' mvarChar holds a one-character string, so this filter yields either that character
            ' or an empty string, and the empty case selects the replacement below.
            str = New String(mvarChar.Where(Function(c) mvarInChars.Contains(c)).ToArray())

            If str = "" Then
                mvarOutPutString = mvarOutPutString + StringDecoder.ReadString(29794)
            Else
                mvarOutPutString = mvarOutPutString + str
            End If
        Next

        StripDisallowedChars = mvarOutPutString

    End Function

    ''' <summary>
    ''' Discards any previous table and builds a new table with no rows and 33 columns: 4 Int32, 15
    ''' Decimal and 14 String, in the order they are added. Rows put into it must hold values
    ''' convertible to each column's type; a Decimal column, for instance, rejects non-numeric text.
    ''' </summary>
    Private Sub InitializeTable()
        Try

            _dataTable = Nothing

            _dataTable = New DataTable

            ' Columns.Add throws on a duplicate name. The empty Catch then leaves _dataTable
            ' holding only the columns added before the failure, and no error is reported to the
            ' caller.
            _dataTable.Columns.Add(StringDecoder.ReadString(24119), GetType(System.Int32))
            _dataTable.Columns.Add(StringDecoder.ReadString(52677), GetType(System.String))
            _dataTable.Columns.Add(StringDecoder.ReadString(52692), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(23733), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(52717), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(52744), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(52779), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(52820), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(52835), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(52888), GetType(System.String))
            _dataTable.Columns.Add(StringDecoder.ReadString(52911), GetType(System.String))
            _dataTable.Columns.Add(StringDecoder.ReadString(52926), GetType(System.String))
            _dataTable.Columns.Add(StringDecoder.ReadString(52973), GetType(System.String))
            _dataTable.Columns.Add(StringDecoder.ReadString(53034), GetType(System.String))
            _dataTable.Columns.Add(StringDecoder.ReadString(53061), GetType(System.String))
            _dataTable.Columns.Add(StringDecoder.ReadString(24065), GetType(System.String))
            _dataTable.Columns.Add(StringDecoder.ReadString(53096), GetType(System.String))
            _dataTable.Columns.Add(StringDecoder.ReadString(53115), GetType(System.Int32))
            _dataTable.Columns.Add(StringDecoder.ReadString(53140), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(53173), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(53218), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(53285), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(53314), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(53337), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(53396), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(53457), GetType(System.Decimal))
            _dataTable.Columns.Add(StringDecoder.ReadString(53500), GetType(System.String))
            _dataTable.Columns.Add(StringDecoder.ReadString(53523), GetType(System.String))
            _dataTable.Columns.Add(StringDecoder.ReadString(53578), GetType(System.String))
            _dataTable.Columns.Add(StringDecoder.ReadString(53621), GetType(System.String))
            _dataTable.Columns.Add(StringDecoder.ReadString(53646), GetType(System.Int32))
            _dataTable.Columns.Add(StringDecoder.ReadString(53667), GetType(System.Int32))
            _dataTable.Columns.Add(StringDecoder.ReadString(53700), GetType(System.String))

        Catch ex As Exception
        End Try
    End Sub

#End Region


End Class
