' Stand-in for System.Runtime.InteropServices.Marshal.FinalReleaseComObject, which refuses anything but a COM
' object (the COM stand-ins are plain classes). A class in the global namespace, so unqualified Marshal binds
' here before the imported one. Releasing the last hold on the Excel stand-in's Application ends it as Excel
' ends: its workbooks close unsaved.
Public NotInheritable Class Marshal
    Public Shared Function FinalReleaseComObject(o As Object) As Integer
        If o IsNot Nothing AndAlso o.GetType().IsCOMObject Then Return System.Runtime.InteropServices.Marshal.FinalReleaseComObject(o)
        If TypeOf o Is Microsoft.Office.Interop.Excel.Application Then DirectCast(o, Microsoft.Office.Interop.Excel.Application).CloseAll()
        Return 0
    End Function
End Class
