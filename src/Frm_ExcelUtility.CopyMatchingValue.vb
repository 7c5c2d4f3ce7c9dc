' Makes the active work item the main work item, but only when its report name equals the string
' that Activation.StringDecoder returns for key 62722.
Imports System.Security
Imports System.Xml.XPath
Imports BrasatiaDownload
Imports BrasatiaDownload.Ext
Imports WatiN.Core.Native.Windows
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraSpreadsheet.Services
Imports DevExpress.Utils
Imports System.Threading.Thread
Imports DevExpress.Office.History
Imports DevExpress.Office.Services.Implementation
Imports VB = Microsoft.VisualBasic
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region " TDs Details "

    Private Sub CopyMatchingValue()
        ' When the names differ, nothing happens and MainWorkItem keeps its earlier value.
        If Activation.AppStartup.ActiveWorkItem.ReportName = Activation.StringDecoder.ReadString(62722) Then
            Activation.AppStartup.MainWorkItem = Activation.AppStartup.ActiveWorkItem
        End If
    End Sub

#End Region

End Class
