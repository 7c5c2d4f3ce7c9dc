' Stands in for DevExpress.XtraEditors LabelControl, TextEdit and SimpleButton: the WinForms Label,
' TextBox and Button with the appearance members the designer sets.
Namespace DevExpress.XtraEditors
    ''' <summary>
    ''' UseFont and UseForeColor are only stored and never read, so the font and colour reach the
    ''' control whatever these flags hold, while DevExpress applies an appearance setting only when
    ''' its Use flag is on.
    ''' </summary>
    Public Class AppearanceOptions
        Public Property UseFont As Boolean
        Public Property UseForeColor As Boolean
    End Class

    ''' <summary>Font and colour written through to the owning control.</summary>
    Public Class AppearanceObject
        Private ReadOnly _owner As Control

        Friend Sub New(owner As Control)
            _owner = owner
        End Sub

        Public ReadOnly Property Options As New AppearanceOptions

        Public Property Font As Font
            Get
                Return _owner.Font
            End Get
            Set(value As Font)
                _owner.Font = value
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _owner.ForeColor
            End Get
            Set(value As Color)
                _owner.ForeColor = value
            End Set
        End Property
    End Class

    Public Class LabelControl
        Inherits Label

        Public Sub New()
            AutoSize = True
            Appearance = New AppearanceObject(Me)
        End Sub

        Public ReadOnly Property Appearance As AppearanceObject
    End Class

    Public Class RepositoryItemTextEdit
        Implements System.ComponentModel.ISupportInitialize

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class TextEdit
        Inherits TextBox
        Public ReadOnly Property Properties As New RepositoryItemTextEdit
    End Class

    Public Class ImageOptions
        Private ReadOnly _owner As ButtonBase

        Friend Sub New(owner As ButtonBase)
            _owner = owner
        End Sub

        Public Property Image As Image
            Get
                Return _owner.Image
            End Get
            Set(value As Image)
                _owner.Image = value
                _owner.ImageAlign = ContentAlignment.MiddleLeft
            End Set
        End Property
    End Class

    Public Class SimpleButton
        Inherits Button

        Public Sub New()
            Appearance = New AppearanceObject(Me)
            ImageOptions = New ImageOptions(Me)
        End Sub

        Public ReadOnly Property Appearance As AppearanceObject
        Public ReadOnly Property ImageOptions As ImageOptions
    End Class
End Namespace
