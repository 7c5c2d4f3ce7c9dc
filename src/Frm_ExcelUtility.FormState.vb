' Holds the form's working state (flags, counters, a lookup map, fixed-size string arrays and a
' source path) and sets up and tears down the form. Field initializers run before the constructor
' body, so this state exists before InitializeComponent builds the controls.
Imports System.ComponentModel

Partial Public Class Frm_ExcelUtility
    Inherits Form

    Private _lookupMap As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
    Private _changedCount As Integer = 0
    Private _scaleFactor As Double = 0
    Private MinimumAmount As Integer = 0
    Private _isBusy2 As Boolean = False
    Private _isFileSaved As Boolean = False
    Private _updateServerUrl As String = String.Empty
    Private _officeVersionCode As Integer = 0
    Private _isExcelLoaded As Boolean = False
    Private _recordCounter As Integer = 0
    Private _handledClearFlag As Boolean = False
    Private _handledRemoveFlag As Boolean = False
    Private _handledInsertFlag As Boolean = False
    Private _handledCopyFlag As Boolean = False
    Private _dataLoaded As Boolean = False
    Private _hasOpenBatch As Boolean = False
    Private _exportRequested As Boolean = False
    Private _isCancelled As Boolean = False
    Private _maxRetries As Integer = 3
    Private _columnLimit As Integer = 31
    Private _hasHeader As Boolean = False
    ''' <summary>
    ''' The path is read once for each form instance, during field initialization.
    ''' </summary>
    Private _sourcePath As String = Activation.StringDecoder.ReadString(93012)
    ''' <summary>
    ''' Bound 50 gives 51 slots, 0 through 50.
    ''' </summary>
    Private _challanNumbers(50) As String
    Private RunningTotal As Double = 0
    Private RowCount As Double = 0
    ''' <summary>
    ''' Bound 100 gives 101 slots, 0 through 100.
    ''' </summary>
    Private _stateNames(100) As String

    Public Sub New()
        InitializeComponent()
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Owned components are released only when disposing is True, meaning an explicit
            ' Dispose call rather than finalization.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' In Finally, so the base form still disposes even if releasing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
