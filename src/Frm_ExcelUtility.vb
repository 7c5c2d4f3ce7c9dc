Imports System.Runtime.Serialization.Formatters.Binary
Imports RegistrationCommn.RegistrationCommn
Imports Excel = Microsoft.Office.Interop.Excel
Imports MySql.Data.MySqlClient
Imports ExtExpress
Imports System.Runtime.InteropServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Because these menu items are WithEvents, any method of this class whose Handles clause names
    ''' one is attached to it. Assigning a new object to the field moves those handlers from the old
    ''' item to the new one. Friend access lets other code in the same assembly reach them.
    ''' </summary>
    Friend WithEvents AddmultipleRowMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteAllWithinchallanMainMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddMultipleRowMainMenu As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Handlers declared with Handles SpreadsheetControl2 fire only after an instance has been
    ''' assigned here. While the field holds Nothing, touching any member through it throws
    ''' NullReferenceException.
    ''' </summary>
    Friend WithEvents SpreadsheetControl2 As DevExpress.XtraSpreadsheet.SpreadsheetControl

    ''' <summary>
    ''' Any code holding the form can set Public fields like this one, so their value at a given
    ''' moment also depends on callers outside this class. A Boolean starts as False.
    ''' </summary>
    Public FlagConsolidate As Boolean
    ''' <summary>
    ''' Amounts are binary Double, so equality between sums is exact to the last bit. For example,
    ''' 0.1 + 0.2 gives 0.30000000000000004 and is not equal to 0.3.
    ''' </summary>
    Private _batchSize As Double
    ''' <summary>
    ''' Integer arithmetic in Visual Basic is overflow-checked unless the project turns that off.
    ''' Counting past 2,147,483,647 therefore raises OverflowException instead of wrapping to a
    ''' negative number.
    ''' </summary>
    Private _challanSerial As Integer
    ''' <summary>
    ''' String fields start as Nothing. The = operator treats Nothing and a zero-length string as
    ''' equal, but reading Length or calling Trim on Nothing throws NullReferenceException.
    ''' String.IsNullOrEmpty covers both states.
    ''' </summary>
    Public GetHashValueConsolidated As String
    Private ItemType As String
    Private _isBusy As Boolean
    Private _taxSectionCount As Double
    Public boolCreated As Boolean
    Public flgExceedPAN As Boolean
    Private _challanNumberText As String
    Private _sourceLine As String
    Private _deducteePanText As String
    Private _employeePanText As String
    Private _baseFileName As String
    Private _folderPath As String
    Private _filePathToSend As String
    Private _quarterText As String
    Private _hasC5Rows As Boolean
    Private _currentDeductee As Activation.RowCounter.DeducteeRecord
    Private _currentChallan As Activation.RowCounter.ChallanRecord
    Private _currentSalary As Activation.RowCounter.SalaryRow
    ''' <summary>
    ''' Repeated addition compounds the rounding of binary fractions. Adding 0.1 ten times from 0
    ''' gives 0.9999999999999999, not 1, so comparing a running total with an expected sum needs
    ''' rounding or a tolerance first.
    ''' </summary>
    Private _runningTotal As Double
    ''' <summary>
    ''' Counters held as Double stay exact for whole numbers up to 2^53. Converting back with CInt
    ''' rounds halves to even: CInt(2.5) is 2 and CInt(3.5) is 4.
    ''' </summary>
    Private RowsAdded As Double
    Private QuantityTotal As Double
    Private DetailValue As Double
    ''' <summary>
    ''' These public flags start as False and keep whatever value was last assigned until some code
    ''' sets them again. That includes a value set during an earlier operation on the same form
    ''' instance.
    ''' </summary>
    Public IsInterestAmtMismatch As Boolean
    Public IsChallanInterestBlank As Boolean
    ''' <summary>
    ''' A whole row count stored in this Double stays exact. Comparing it with an Integer row number
    ''' widens that number to Double first.
    ''' </summary>
    Public ExcelRowLmt35 As Double
    Private LastRow As Double
    Private LastSerial As Double
    ''' <summary>
    ''' Excel rows and columns are numbered from 1. If one of these indexes addresses a cell through
    ''' interop, it must move off its starting value of 0 first, because row or column 0 raises a
    ''' COM error.
    ''' </summary>
    Private _currentIndex As Integer
    Private _deducteeCount As Integer
    ''' <summary>
    ''' Fields typed As Object compile member calls only with Option Strict Off, and those calls are
    ''' then bound at run time. A misspelled member shows up as a MissingMemberException when it is
    ''' called, not as a build error.
    ''' </summary>
    Public obj As Object
    ''' <summary>
    ''' This field is late-bound like obj. Setting it to Nothing only drops this reference; if it
    ''' held an Excel COM object, that object goes away when its wrapper is released with
    ''' Marshal.ReleaseComObject or collected.
    ''' </summary>
    Public excelSheet1 As Object
    ''' <summary>
    ''' If this holds a cell value read through Excel interop, numbers arrive as Double, text as
    ''' String and an empty cell as Nothing. The value's type needs checking before it is converted.
    ''' </summary>
    Private _excelCellValue As Object
    Private _totalAmount As Double
    Private Options As Activation.RowCounter.ReportOptions
    Private _salaryAmount As Double
    Private RecordIndex As Double
    Private _exportFilePath As String
    ''' <summary>
    ''' Arrays start as Nothing, not as empty. Length or For Each on one throws
    ''' NullReferenceException until it is assigned, while ReDim Preserve on a Nothing array simply
    ''' allocates it.
    ''' </summary>
    Private _deducteeRecords As Activation.RowCounter.SheetRow()
    Private _reportSettings As Activation.RowCounter.HeaderRecord
    Private _panRecords As Activation.RowCounter.Record()
    Private _errorRecords As Activation.RowCounter.ItemRow()
    Private ChallanEntries As Activation.RowCounter.ChallanDetail()
    Private Sections As Activation.RowCounter.ReportLine()
    Private _rows As Activation.RowCounter.SalaryRow()
    Private _recordIndex As Double
    Private _rowCount As Double
    Private _records As Activation.RowCounter.ReportRow()
    ''' <summary>
    ''' Assigning another array, such as _rows, to this field makes both names refer to the same
    ''' array, so a write through either shows in both. A separate copy needs Clone or Array.Copy.
    ''' Even then, when the element type is a class, only the object references are copied, not the
    ''' objects.
    ''' </summary>
    Private _salaryRecordsBackup As Activation.RowCounter.SalaryRow()
    ''' <summary>
    ''' Math.Round with a digits argument rounds halves to even by default. Math.Round(0.125, 2)
    ''' gives 0.12 and Math.Round(0.375, 2) gives 0.38, since both inputs are exact in binary.
    ''' MidpointRounding.AwayFromZero gives 0.13 for the first.
    ''' </summary>
    Private _roundedAmount As Double
    ''' <summary>
    ''' Until it is assigned this holds 0, which is DialogResult.None.
    ''' </summary>
    Private _dialogResult As System.Windows.Forms.DialogResult
    ''' <summary>
    ''' Two amounts that print the same can differ in the last bit, leaving a tiny nonzero Double
    ''' difference. A test for a zero balance or difference needs to round first or compare against
    ''' a small tolerance.
    ''' </summary>
    Private _balanceAmount As Double
    Private _cellText As String
    Private _differenceAmount As Double
    ''' <summary>
    ''' This is an Office interop COM object. While the field holds it, the runtime callable wrapper
    ''' keeps a COM reference, which can keep the Excel process alive until it is released or
    ''' finalized.
    ''' </summary>
    Private _interopDataTable As Excel.DataTable
    Private InitialMatchCount As Double
    Private _isConsolidated As Boolean
    Private _isTemplateLoaded As Boolean
    Private _excessAmount As Double
    Private _validationResult As Activation.RowCounter.EntryRecord
    Private _panNumberText As String
    Private _challanDateText As String
    Private _bankNameText As String
    Private _bsrCodeText As String
    Private _addedRowCount As Double
    Private _interestTotal As Double
    Private _challanRowCount As Integer
    Private _salaryRowCount As Integer
    Private _consolCode As String
    Private _targetFileName As String
    ''' <summary>
    ''' Each DataTable field holds a reference, so assigning one table to two fields shares it.
    ''' DataTable.Copy gives an independent table with the same schema and rows.
    ''' </summary>
    Private _deducteeTable As System.Data.DataTable
    ''' <summary>
    ''' A DataRow array, such as one from DataTable.Select, is empty rather than Nothing when no row
    ''' matches. Its elements are still the table's own rows, so a change made through an element
    ''' changes the table. After row.Delete, reading the row's fields throws
    ''' DeletedRowInaccessibleException.
    ''' </summary>
    Private _c5Rows As System.Data.DataRow()
    Private _challanRows As System.Data.DataRow()
    Private _sourceTable As System.Data.DataTable
    Private _dataTable As System.Data.DataTable
    Private _resultTable As System.Data.DataTable
    Private RecordTable As System.Data.DataTable
    ''' <summary>
    ''' If this receives Range.Value of a multi-cell range through Excel interop, it holds a
    ''' two-dimensional Object array indexed from 1. For A1:C2 the bounds are 1 to 2 for rows and 1
    ''' to 3 for columns, and (1, 1) is A1. A single cell gives a scalar instead of an array.
    ''' </summary>
    Private _sheetData As Object
    ''' <summary>
    ''' Each of these String fields starts as Nothing and is independent of the others. Their
    ''' meaning comes only from the code that assigns and reads them.
    ''' </summary>
    Private _employeeCodeText As String
    Private _employeeDesignationText As String
    Private _employeeDepartmentText As String
    Private _employeeAddressText As String
    Private _employerNameText As String
    Private _employerAddressText As String
    Private _employerPanText As String
    Private _employerTanText As String
    Private _assessmentYearText As String
    Private _paymentModeText As String
    Private _paymentDateText As String
    Private _receiptNumberText As String
    Private _receiptDateText As String
    Private _challanSectionText As String
    Private Header As String
    Private _challanInterestText As String
    Private _challanFeeText As String
    Private _challanOtherText As String
    Private _challanTotalText As String
    Private _challanStatusText As String
    Private _challanBankText As String
    Private _challanBranchText As String
    Private _challanCityText As String
    Private _challanStateText As String
    Private _challanPinText As String
    Private _challanRemarksText As String
    Private _salaryHeadText As String
    Private _salaryPeriodText As String
    Private _salaryGradeText As String
    Private _salaryBasisText As String
    Private _salaryNoteText As String
    Private _salaryCodeText As String
    Private _salaryNameText As String
    Private _salaryUnitText As String
    Private _salaryRateText As String
    Private _salaryQuantityText As String
    Private _salaryValueText As String
    Private _salaryStatusText As String
    Private _salaryRemarksText As String
    Private _salaryOtherText As String
    Private _salaryTotalText As String
    Private _salaryBalanceText As String
    Private _salaryDifferenceText As String
    Private _salaryRoundText As String
    Private _salaryCreditText As String
    Private _salaryDebitText As String
    Private _salaryOpeningText As String
    Private _salaryClosingText As String
    Private _salaryRefText As String
    Private _salaryBatchText As String
    Private _salaryChannelText As String
    Private _salaryModeText As String
    Private _salaryCycleText As String
    Private _salaryTypeText As String
    Private _salarySourceText As String
    Private _salaryTargetText As String
    Private _salaryLabelText As String
    Private _salaryFormulaText As String
    Private _salaryResultText As String
    Private _salaryCheckText As String
    Private _salaryErrorText As String
    Private _salaryWarningText As String
    Private _salaryInfoText As String
    Private _salaryDetailText As String
    Private _salaryExtraText As String
    Private _salaryAuxText As String
    Private _salaryMiscText As String
    Private _salaryReserveText As String
    Private _salaryOverrideText As String
    Private _salaryFooterText As String
    Private _salaryHeaderText As String
    Private _salaryDescriptionText As String
    Private _salaryOwnerText As String
    Private _salaryAliasText As String
    Private _salaryKeyText As String
    Private _salaryIdText As String
    Private _salaryLinkText As String
    Private _salaryFileText As String
    Private _salaryPathText As String
    Private _salaryStampText As String
    Private _salaryMarkText As String
    Private _salaryTagText As String
    Private _salaryFlagText As String
    Private _salaryGroupText As String
    Private _salaryStageText As String
    Private _salaryVersionText As String
    Private _salaryRevisionText As String
    Private _salarySequenceText As String
    Private _salaryIndexText As String
    Private _salaryCounterText As String
    Private _salaryTimestampText As String
    Private _salaryUserText As String
    Private _salaryMachineText As String
    Private _salaryLocationText As String
    Private _salaryCommentText As String
    Private _salaryReferenceText As String
    Private _salaryContactText As String
    Private _salaryEmailText As String
    Private _salaryPhoneText As String
    Private _salaryAddressText As String
    Private _salaryCityText As String
    Private _salaryStateText As String
    Private _salaryPinText As String
    Private _salaryCountryText As String
    Private _salaryCurrencyText As String
    ''' <summary>
    ''' The numbered note fields are separate variables, not elements of an array, so a loop cannot
    ''' reach them by index. Code that fills or clears them has to name each one.
    ''' </summary>
    Private _salaryNoteTwoText As String
    Private _salaryNoteThreeText As String
    Private _salaryNoteFourText As String
    Private _salaryNoteFiveText As String
    Private _salaryNoteSixText As String
    Private _salaryNoteSevenText As String
    Private _salaryNoteEightText As String
    Private _salaryNoteNineText As String
    Private _salaryNoteTenText As String
    Private _salaryNoteElevenText As String
    Private _salaryNoteTwelveText As String
    Private _salaryNoteThirteenText As String
    Private _salaryNoteFourteenText As String
    Private _salaryNoteFifteenText As String
    Private _salaryNoteSixteenText As String
    Private _salaryNoteSeventeenText As String
    Private _salaryNoteEighteenText As String
    Private _salaryNoteNineteenText As String
    Private _salaryNoteTwentyText As String
    Private _salaryNoteTwentyOneText As String
    Private _salaryNoteTwentyTwoText As String
    Private _salaryNoteTwentyThreeText As String
    Private _salaryNoteTwentyFourText As String
    Private _salaryNoteTwentyFiveText As String
    Private _salaryNoteTwentySixText As String
    Private _salaryNoteTwentySevenText As String
    Private _salaryNoteTwentyEightText As String
    Private _salaryNoteTwentyNineText As String
    Private _salaryNoteThirtyText As String
    Private _salaryNoteThirtyOneText As String
    Private _salaryNoteThirtyTwoText As String
    Private _salaryNoteThirtyThreeText As String
    Private _salaryNoteThirtyFourText As String
    Private _salaryNoteThirtyFiveText As String
    Private _salaryNoteThirtySixText As String
    Private _salaryNoteThirtySevenText As String
    Private _salaryNoteThirtyEightText As String
    Private _salaryNoteThirtyNineText As String
    Private _salaryNoteFortyText As String
    Private _salaryNoteFortyOneText As String
    Private _salaryNoteFortyTwoText As String
    Private _salaryNoteFortyThreeText As String
    Private _salaryNoteFortyFourText As String
    Private _salaryNoteFortyFiveText As String
    Private _salaryNoteFortySixText As String
    Private _salaryNoteFortySevenText As String
    Private _salaryNoteFortyEightText As String
    Private _salaryNoteFortyNineText As String
    Private _salaryNoteFiftyText As String
    Private _salaryNoteFiftyOneText As String
    Private _salaryNoteFiftyTwoText As String
    Private _salaryNoteFiftyThreeText As String
    Private SectionTitle As String
    Private _salaryNoteFiftyFiveText As String
    Private _salaryNoteFiftySixText As String
    Private _salaryNoteFiftySevenText As String
    Private _salaryNoteFiftyEightText As String
    Private _salaryNoteFiftyNineText As String
    Private _salaryNoteSixtyText As String
    Private _salaryNoteSixtyOneText As String
    Private _salaryNoteSixtyTwoText As String
    Private _salaryNoteSixtyThreeText As String
    Private DefaultSectionName As String
    Private _salaryNoteSixtyFiveText As String
    Private _salaryNoteSixtySixText As String
    Private _salaryNoteSixtySevenText As String
    ''' <summary>
    ''' The field holds Nothing until a Stopwatch is created, for example with Stopwatch.StartNew.
    ''' Elapsed keeps adding across Stop and Start pairs and returns to zero only through Reset or
    ''' Restart.
    ''' </summary>
    Private _runStopwatch As Stopwatch
    ''' <summary>
    ''' If these text fields carry numbers, CDbl and Double.Parse follow the current culture.
    ''' "1,234.50" reads as 1234.5 where a period marks decimals, but not where a comma does.
    ''' Double.Parse with CultureInfo.InvariantCulture gives the same result everywhere.
    ''' </summary>
    Private FirstValue As String
    Private SecondValue As String
    Private ThirdValue As String
    Private ReportTag As String
    Private FourthValue As String
    Private NameValue As String
    Private CodeValue As String
    Private TitleValue As String
    Private StatusValue As String
    Private AmountValue As String
    Private CountValue As String
    Private QuantityValue As String
    Private PriceValue As String
    Private TotalValue As String
    Private TaxValue As String
    Private SpacerValue As String
    Private ScoreValue As String
    Private LabelValue As String
    Private BonusValue As String
    Private MinValue As String
    Private MaxValue As String
    Private AverageValue As String
    Private MedianValue As String
    Private RateValue As String
    Private DiscountValue As String
    Private NetValue As String
    Private GrossValue As String
    Private _salaryNoteNinetyFiveText As String
    Private _salaryNoteNinetySixText As String
    Private _salaryNoteNinetySevenText As String
    Private _salaryNoteNinetyEightText As String
    Private _salaryNoteNinetyNineText As String
    Private _salaryNoteHundredText As String
    Private _salaryNoteHundredOneText As String
    Private _salaryNoteHundredTwoText As String
    Private _salaryNoteHundredThreeText As String
    Private _salaryNoteHundredFourText As String
    Private _salaryNoteHundredFiveText As String
    Private _salaryNoteHundredSixText As String
    Private _salaryNoteHundredSevenText As String
    Private _salaryNoteHundredEightText As String
    Private _salaryNoteHundredNineText As String
    Private _salaryNoteHundredTenText As String
    Private _salaryNoteHundredElevenText As String
    Private _salaryNoteHundredTwelveText As String
    Private _salaryNoteHundredThirteenText As String
    Private _salaryNoteHundredFourteenText As String
    Private _salaryNoteHundredFifteenText As String
    Private _salaryNoteHundredSixteenText As String
    Private _salaryNoteHundredSeventeenText As String
    Private _salaryNoteHundredEighteenText As String
    Private _salaryNoteHundredNineteenText As String
    Private _salaryNoteHundredTwentyText As String
    Private _salaryNoteHundredTwentyOneText As String
    Private _salaryNoteHundredTwentyTwoText As String
    Private _salaryNoteHundredTwentyThreeText As String
    Private _salaryNoteHundredTwentyFourText As String
    Private _salaryNoteHundredTwentyFiveText As String
    Private _salaryNoteHundredTwentySixText As String
    Private _salaryNoteHundredTwentySevenText As String
    Private _salaryNoteHundredTwentyEightText As String
    Private _salaryNoteHundredTwentyNineText As String
    Private _salaryNoteHundredThirtyText As String
    Private _salaryNoteHundredThirtyOneText As String
    Private _salaryNoteHundredThirtyTwoText As String
    Private _salaryNoteHundredThirtyThreeText As String
    Private _salaryNoteHundredThirtyFourText As String
    Private _salaryNoteHundredThirtyFiveText As String
    Private _salaryNoteHundredThirtySixText As String
    Private _salaryNoteHundredThirtySevenText As String
    Private _salaryNoteHundredThirtyEightText As String
    Private _salaryNoteHundredThirtyNineText As String
    Private _salaryNoteHundredFortyText As String
    Private _salaryNoteHundredFortyOneText As String
    Private _salaryNoteHundredFortyTwoText As String
    Private _salaryNoteHundredFortyThreeText As String
    Private _salaryNoteHundredFortyFourText As String
    Private _salaryNoteHundredFortyFiveText As String
    Private _salaryNoteHundredFortySixText As String
    Private _salaryNoteHundredFortySevenText As String
    Private _salaryNoteHundredFortyEightText As String
    Private _salaryNoteHundredFortyNineText As String
    Private _salaryNoteHundredFiftyText As String
    Private _salaryNoteHundredFiftyOneText As String
    Private _salaryNoteHundredFiftyTwoText As String
    Private _salaryNoteHundredFiftyThreeText As String
    Private _salaryNoteHundredFiftyFourText As String
    Private _salaryNoteHundredFiftyFiveText As String
    ''' <summary>
    ''' This Integer starts at 0. If it indexes a zero-based collection, 0 is the first entry and a
    ''' value equal to the count is past the end.
    ''' </summary>
    Private _currentPageIndex As Integer


#Region " Form Controls "

    ''' <summary>
    ''' Passing -1 for both sizes asks Windows to trim this process's working set. Pages are moved
    ''' out rather than freed, so memory still in use comes back through page faults on the next
    ''' access. The call returns nonzero on success, and SetLastError lets Marshal.GetLastWin32Error
    ''' report the failure code.
    ''' </summary>
    Private Shared Function SetProcessWorkingSetSize(ByVal process As IntPtr, _
            ByVal minimumWorkingSetSize As Integer, _
            ByVal maximumWorkingSetSize As Integer) As Integer
        ' New IntPtr(Integer) keeps the sign, so -1 becomes a pointer-sized value with all bits
        ' set in both 32-bit and 64-bit processes. A size above 2,147,483,647 cannot pass through
        ' this wrapper, because its parameters are Integer.
        Return SetProcessWorkingSetSizeNative(process, New IntPtr(minimumWorkingSetSize), New IntPtr(maximumWorkingSetSize))
    End Function

    ''' <summary>
    ''' ExactSpelling binds the entry point by exactly this name, with no A or W suffix, and CharSet
    ''' has no effect because no string is passed. The native size parameters are pointer-sized,
    ''' hence IntPtr. The native BOOL comes back as an Integer that the wrapper returns unchanged.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="SetProcessWorkingSetSize", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function SetProcessWorkingSetSizeNative(ByVal process As IntPtr, _
            ByVal minimumWorkingSetSize As IntPtr, _
            ByVal maximumWorkingSetSize As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Replaces the Windows call of the same name. The callers wait with a zero timeout so that the
    ''' form's messages are handled during a long loop: this lets pending messages run
    ''' (Application.DoEvents) and returns 0 at once. The handles are not waited on.
    ''' </summary>
    Public Shared Function CoWaitForMultipleHandles(ByVal dwFlags As Integer, ByVal dwTimeout As Integer, ByVal cHandles As Integer, ByVal pHandles() As IntPtr, ByRef lpdwindex As Integer) As Integer
        ' DoEvents runs every message waiting in the queue. Click, timer and close handlers of
        ' this or other forms can therefore run inside this call and change the fields above
        ' before it returns. dwFlags, dwTimeout, cHandles and pHandles are ignored, and lpdwindex
        ' keeps whatever the caller passed.
        Application.DoEvents()
        ' The result is 0 whatever the arguments, so a caller checking the return code for a
        ' timeout or a signaled handle always sees the same value.
        Return 0
    End Function
    ''' <summary>
    ''' CharSet.Unicode binds the wide-character entry point. Either argument may be Nothing to
    ''' match any class or any title. Only top-level windows are searched, and IntPtr.Zero comes
    ''' back when none matches.
    ''' </summary>
    <DllImport("USER32.DLL", CharSet:=CharSet.Unicode)> _
            Public Shared Function FindWindow(lpClassName As String, lpWindowName As String) As IntPtr
    End Function

    ''' <summary>
    ''' Windows may refuse to bring another window to the front while this process is not in the
    ''' foreground, and the call then returns False. Only a True result shows that the switch
    ''' happened.
    ''' </summary>
    <DllImport("USER32.DLL")> _
           Public Shared Function SetForegroundWindow(hWnd As IntPtr) As Boolean
    End Function

#End Region


End Class
