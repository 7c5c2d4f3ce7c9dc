' MdlMain's log and text helpers; AppStartup (their newer twin) calls the same work as
' TextHelper.WriteEntry and TextHelper.ToText, so these hand over to those.
Module mdlData
    Public Sub WriteErrorLog(ByVal text As String, ByVal fileName As String)
        Activation.TextHelper.WriteEntry(text, fileName)
    End Sub
End Module

Module UtilityFunction
    Public Function DBNullToStr(ByVal value As Object) As String
        Return Activation.TextHelper.ToText(value)
    End Function
End Module
