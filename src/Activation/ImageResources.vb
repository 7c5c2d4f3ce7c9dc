' Blank placeholder bitmaps under the names the designers use; the program's own pictures are not available.
Namespace Global.Activation
    ''' <summary>
    ''' Each image below is a shared read-only auto-property, so its bitmap is built once, when the
    ''' class is first used, and every reader gets that same Bitmap object; a caller that disposes
    ''' one breaks it for all later users.
    ''' </summary>
    Public NotInheritable Class ImageResources
        ''' <summary>
        ''' Builds a new square bitmap of size by size pixels with the default 32-bit ARGB pixel
        ''' format.
        ''' </summary>
        Private Shared Function Blank(ByVal size As Integer) As Bitmap
            Return New Bitmap(size, size)
        End Function
        Public Shared ReadOnly Property Apply_16x16 As Bitmap = Blank(16)
        Public Shared ReadOnly Property CANCEL1 As Bitmap = Blank(16)
        Public Shared ReadOnly Property Cancel_16x16 As Bitmap = Blank(16)
        Public Shared ReadOnly Property CloseButton As Bitmap = Blank(16)
        Public Shared ReadOnly Property Edit_16x16 As Bitmap = Blank(16)
        Public Shared ReadOnly Property Filterclear As Bitmap = Blank(16)
        Public Shared ReadOnly Property MasterFilter_16x16 As Bitmap = Blank(16)
        ''' <summary>
        ''' ProgressBar and Video_32x32 are the only 32 by 32 images here; every other image is 16
        ''' by 16.
        ''' </summary>
        Public Shared ReadOnly Property ProgressBar As Bitmap = Blank(32)
        Public Shared ReadOnly Property TextBox_16x16 As Bitmap = Blank(16)
        Public Shared ReadOnly Property Video_32x32 As Bitmap = Blank(32)
        Public Shared ReadOnly Property Zoom_16x16 As Bitmap = Blank(16)
        Public Shared ReadOnly Property add As Bitmap = Blank(16)
        Public Shared ReadOnly Property compare1 As Bitmap = Blank(16)
        Public Shared ReadOnly Property delete As Bitmap = Blank(16)
        Public Shared ReadOnly Property download As Bitmap = Blank(16)
        Public Shared ReadOnly Property edit As Bitmap = Blank(16)
        Public Shared ReadOnly Property filemerge As Bitmap = Blank(16)
        Public Shared ReadOnly Property filter1 As Bitmap = Blank(16)
        Public Shared ReadOnly Property images2 As Bitmap = Blank(16)
        Public Shared ReadOnly Property images4 As Bitmap = Blank(16)
        Public Shared ReadOnly Property save As Bitmap = Blank(16)
        Public Shared ReadOnly Property textimg As Bitmap = Blank(16)
    End Class
End Namespace
