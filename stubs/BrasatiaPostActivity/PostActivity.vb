' Stand-in for the vendor's activity-posting client (BrasatiaPostActivity.PostActivity). The program only
' declares fields of this type.
Namespace BrasatiaPostActivity
    Public Class PostActivity
    End Class
End Namespace
