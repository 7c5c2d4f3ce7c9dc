' Stand-in for the vendor's WebControlCS theme list (WebControlCS.ThemeType); the program names Office2003.
Namespace WebControlCS
    Public Enum ThemeType
        Office2003
    End Enum
End Namespace
