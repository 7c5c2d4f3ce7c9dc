''' <summary>
''' Plain data holder that carries a block of text, several descriptive strings and one flag, each
''' exposed as a read-write property over its own private field with no checks or conversions.
''' </summary>
Public Class ClassData
    ''' <summary>
    ''' Every string field starts as an empty string rather than Nothing, so unassigned values read
    ''' back as empty; a caller can still store Nothing through a setter.
    ''' </summary>
    Private _cTextData As String = ""
    Private _cFormType As String = ""
    Private _cFormName As String = ""
    Private _cHashvalue As String = ""
    Private _cFinyear As String = ""
    Private _cQtrPeriod As String = ""
    ''' <summary>
    ''' Stays False until a caller sets it.
    ''' </summary>
    Private _cBookEntry As Boolean = False
    Public Property TextFileData() As String
        Get
            Return Me._cTextData
        End Get
        Set(ByVal value As String)
            Me._cTextData = value
        End Set
    End Property
    Public Property FormType() As String
        Get
            Return Me._cFormType
        End Get
        Set(ByVal value As String)
            Me._cFormType = value
        End Set
    End Property
    Public Property FormName() As String
        Get
            Return Me._cFormName
        End Get
        Set(ByVal value As String)
            Me._cFormName = value
        End Set
    End Property
    ''' <summary>
    ''' Stored exactly as given; this class never computes or compares it against TextFileData, so
    ''' callers must keep the two consistent.
    ''' </summary>
    Public Property HashValue() As String
        Get
            Return Me._cHashvalue
        End Get
        Set(ByVal value As String)
            Me._cHashvalue = value
        End Set
    End Property
    Public Property strFinYear() As String
        Get
            Return Me._cFinyear
        End Get
        Set(ByVal value As String)
            Me._cFinyear = value
        End Set
    End Property
    Public Property QtrPeriod() As String
        Get
            Return Me._cQtrPeriod
        End Get
        Set(ByVal value As String)
            Me._cQtrPeriod = value
        End Set
    End Property
    Public Property BookEntry() As Boolean
        Get
            Return Me._cBookEntry
        End Get
        Set(ByVal value As Boolean)
            Me._cBookEntry = value
        End Set
    End Property
End Class
