Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Function CountMatchingRows(ByVal CDR As Double) As Double
        Dim DV As DataView = New DataView(_sourceTable)
        ' CDR becomes text in the invariant number format, which the filter expression
        ' can parse.
        DV.RowFilter = "Challan" & " = " & CDR.ToString(System.Globalization.CultureInfo.InvariantCulture) & Activation.StringDecoder.ReadString(50406)
        Return DV.Count
    End Function
    Private Function FormatDateKey(ByVal sDate As Date) As String
        ' Only colons and slashes are removed; spaces and other culture-dependent separators
        ' remain in the key.
        Return Replace(Replace(CStr(sDate), ":", ""), "/", "")
    End Function
End Class
