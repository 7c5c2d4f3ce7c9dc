' Stand-in for Visual Basic's GetObject (COM binding to a file's application or a moniker). A Module in
' the global namespace, so unqualified GetObject calls bind here before Microsoft.VisualBasic's.
' A workbook path gives the Excel stand-in's workbook; anything else fails as on a machine without COM.
Public Module GetObjectModule
    Private ReadOnly WorkbookTypes As String() = {".xls", ".xlsx", ".xlsm", ".xlsb", ".xltx", ".xltm"}

    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        If String.IsNullOrEmpty([Class]) AndAlso Not String.IsNullOrEmpty(PathName) AndAlso
           Array.IndexOf(WorkbookTypes, IO.Path.GetExtension(PathName).ToLowerInvariant()) >= 0 Then
            If Not IO.File.Exists(PathName) Then Throw New Exception("File name or class name not found during Automation operation.")
            Return Microsoft.Office.Interop.Excel.Workbook.Load(PathName, Nothing)
        End If
        Throw New Exception("Cannot create ActiveX component.")
    End Function
End Module
