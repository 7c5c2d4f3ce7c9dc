' Keeps the form's running counters: one call adds to a per-structure count in _dataTable,
' choosing the column by FlagConsolidate; another hands out numbers from the shared
' ActiveSheet3.Volume; a third checks whether _c5Rows holds a Col1 value.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    Private Function IncrementRowCounter(ByVal Struct_ID As Double) As Double

        If FlagConsolidate = True Then

            For Each dr As DataRow In _dataTable.Rows
                If dr("Struct_ID") = Struct_ID Then
                    ' Prefixing "" before Val turns a null or blank count into 0, so the first
                    ' increment stores 1. The function returns 0 when no row has this Struct_ID.
                    dr("Effect_In_3A_Col_3") = Val("" & dr("Effect_In_3A_Col_3")) + 1
                    Return Val("" & dr("Effect_In_3A_Col_3"))
                End If
            Next

        Else

            For Each dr As DataRow In _dataTable.Rows
                If dr("Struct_ID") = Struct_ID Then
                    dr("Effect_In_3A_Col_2") = Val("" & dr("Effect_In_3A_Col_2")) + 1
                    Return Val("" & dr("Effect_In_3A_Col_2"))
                End If
            Next

        End If
    End Function

    Private Function NextCounter() As Double


        Dim Retval As Double = Activation.AppStartup.ActiveSheet3.Volume


        ' Advances the stored Volume and returns the value it held before, with a stored 0
        ' returned as 1.
        Activation.AppStartup.ActiveSheet3.Volume = Retval + 1
        If Retval = 0 Then
            Return 1
        Else
            Return Retval
        End If

    End Function
    Private Function RowExists(ByVal ColName As String) As Boolean


        ' A comparison that raises an error, such as one against a null Col1, is skipped. The
        ' result stays False when no row matches.
        On Error Resume Next
        For Each dr As DataRow In _c5Rows
            Dim matched As Boolean = False
            matched = (dr("Col1") = ColName)
            If matched Then
                Return True
            End If
        Next
    End Function
End Class
