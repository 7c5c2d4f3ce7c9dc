Option Strict Off
Option Explicit On
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraEditors
Imports System.Web
Imports RegistrationCommn
Imports System.Text
Imports DevExpress.Spreadsheet
Imports System.Net.Mime.MediaTypeNames

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds up to three report lines from one detail row: one each for NetCommValue, CGST and
    ''' IGST, added only when that value is above zero. sno_ForCommision is ByVal, so the caller
    ''' sees the last serial only through LastSerial. For example, start 5, NetCommValue 100, CGST
    ''' 9, IGST 0 gives serials 6 and 7 and LastSerial 7.
    ''' </summary>
    Private Function BuildReportLine(ByVal sno_ForCommision As Double, ByVal section As String, ByVal month_year As String, ByVal cop_status As String, ByRef row_Detail As DataRow) As String
        ' With this setting, a statement that raises an error is skipped and the next one runs, so
        ' a failed read leaves that variable at its previous value.
        On Error Resume Next
        Dim fso As New Scripting.FileSystemObject
        Dim status_array As Object
        Dim str_commision As New StringBuilder
        Dim mycode As Object
        Dim ret_str As Object
        Dim ret_str2 As Object
        Dim ret_str3 As Object
        Dim ret_str4 As Object
        Dim ret_str5 As Object
        Dim pan_blank As Boolean = False
        ' Reads two nested properties of CommPan by name and compares the result, as a string,
        ' with "No". The flag decides whether the amount fields below are left empty.
        pan_blank = ("" & CallByName(CallByName(row_Detail!CommPan, Activation.StringDecoder.ReadString(83865), CallType.Get), Activation.StringDecoder.ReadString(83881), CallType.Get) = "No")


        ' i counts the lines written within this row. It appears as each line's item number,
        ' separate from the running serial.
        Dim i As Double = 1
        ' Val of the string-concatenated field returns 0 for DBNull, empty or non-numeric text, so
        ' such rows write no line here.
        If Val("" & row_Detail!NetCommValue) > 0 Then
            ' Each line written takes the next serial number, continuing from the value passed in.
            sno_ForCommision = sno_ForCommision + 1
            ret_str = sno_ForCommision & Activation.TextHelper.Seperator()
            ret_str2 = "COM " & Activation.TextHelper.Seperator()
            ret_str3 = section & Activation.TextHelper.Seperator()
            mycode = month_year
            ret_str4 = i & Activation.TextHelper.Seperator()
            ret_str5 = Activation.StringDecoder.ReadString(1029) & Activation.TextHelper.Seperator()
            ' The amount is blanked only when VersionText parses to 2020 or more and pan_blank is
            ' set. In every other case the formatted amount is written.
            If CDbl(Activation.AppStartup.VersionText) >= 2020 Then
                If pan_blank And CDbl(Activation.AppStartup.VersionText) >= 2020 Then
                    status_array = "" & Activation.TextHelper.Seperator()
                Else
                    ' Formats with two decimals, a leading zero, no parentheses for negatives and
                    ' no digit grouping, so 1234.5 becomes "1234.50".
                    status_array = FormatNumber(CStr(Val("" & row_Detail!NetCommValue)), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Seperator()
                End If
            Else
                status_array = FormatNumber(CStr(Val("" & row_Detail!NetCommValue)), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Seperator()
            End If

            Dim ret_str6 As Object = ""
            ' Field order is serial, "COM ", section, month_year, item number, the decoded label,
            ' amount, and then an empty trailing field, ending with a newline.
            str_commision.Append(ret_str & ret_str2 & ret_str3 & mycode & ret_str4 & ret_str5 & status_array & ret_str6 & Environment.NewLine)

            ' Advances the item number, so the CGST line that follows gets 2 when a commission
            ' line was written.
            i = i + 1
        End If


        '---------CGST---------------------------------


        If Val("" & row_Detail!CGST) > 0 Then
            ' The CGST block repeats the commission layout with its own label and amount.
            sno_ForCommision = sno_ForCommision + 1
            ret_str = sno_ForCommision & Activation.TextHelper.Seperator()
            ret_str2 = "COM " & Activation.TextHelper.Seperator()
            ret_str3 = section & Activation.TextHelper.Seperator()
            mycode = month_year
            ret_str4 = i & Activation.TextHelper.Seperator()
            ret_str5 = Activation.StringDecoder.ReadString(1042) & Activation.TextHelper.Seperator()
            If CDbl(Activation.AppStartup.VersionText) >= 2020 Then
                If pan_blank And CDbl(Activation.AppStartup.VersionText) >= 2020 Then
                    status_array = "" & Activation.TextHelper.Seperator()
                Else
                    status_array = FormatNumber(Val("" & row_Detail!CGST), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Seperator()
                End If
            Else
                status_array = FormatNumber(Val("" & row_Detail!CGST), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Seperator()
            End If

            Dim ret_str6 As Object = ""
            str_commision.Append(ret_str & ret_str2 & ret_str3 & mycode & ret_str4 & ret_str5 & status_array & ret_str6 & Environment.NewLine)

            i = i + 1
        End If

        '----------IGST----------------------------------
        If Val("" & row_Detail!IGST) > 0 Then
            ' The IGST block is the last one, so i is not advanced after it.
            sno_ForCommision = sno_ForCommision + 1
            ret_str = sno_ForCommision & Activation.TextHelper.Seperator()
            ret_str2 = "COM " & Activation.TextHelper.Seperator()
            ret_str3 = section & Activation.TextHelper.Seperator()
            mycode = month_year
            ret_str4 = i & Activation.TextHelper.Seperator()
            ret_str5 = Activation.StringDecoder.ReadString(1057) & Activation.TextHelper.Seperator()
            If CDbl(Activation.AppStartup.VersionText) >= 2020 Then
                If pan_blank And CDbl(Activation.AppStartup.VersionText) >= 2020 Then
                    status_array = "" & Activation.TextHelper.Seperator()
                Else
                    status_array = FormatNumber(Val("" & row_Detail!IGST), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Seperator()
                End If
            Else
                status_array = FormatNumber(Val("" & row_Detail!IGST), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Seperator()
            End If

            Dim ret_str6 As Object = ""
            str_commision.Append(ret_str & ret_str2 & ret_str3 & mycode & ret_str4 & ret_str5 & status_array & ret_str6 & Environment.NewLine)
        End If

        ' Stores the final serial in a form-level field so the next call can continue numbering
        ' from it.
        LastSerial = sno_ForCommision
        ' Returns an empty string when none of the three values is above zero.
        BuildReportLine = str_commision.ToString
    End Function
End Class
