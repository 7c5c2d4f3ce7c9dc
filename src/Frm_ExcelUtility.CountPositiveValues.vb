' Counts how many of fifteen fixed columns in a data row hold a number greater than zero, looking
' up each column name at run time through Activation.StringDecoder.ReadString.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region " Functions "


#End Region

#Region " 16 "

#End Region

#Region " 24A "

    ''' <summary>
    ''' Returns the tally as a Double. The row is passed ByRef but never reassigned, so the caller's
    ''' variable is left unchanged.
    ''' </summary>
    Private Function CountPositiveValues(ByRef row As DataRow) As Double
        Try
            Dim count As Double = 0R

            ' Joining the cell to an empty string turns a DBNull or Nothing cell into text, and
            ' Val then reads only the leading number. Blank or non-numeric text gives 0 and is not
            ' counted; "12abc" gives 12 and counts, while "-3" does not.
            If Val("" & row(Activation.StringDecoder.ReadString(55011))) > 0 Then
                count += 1
            End If
            If Val("" & row(Activation.StringDecoder.ReadString(55063))) > 0 Then
                count += 1
            End If
            If Val("" & row(Activation.StringDecoder.ReadString(55123))) > 0 Then
                count += 1
            End If
            If Val("" & row(Activation.StringDecoder.ReadString(55263))) > 0 Then
                count += 1
            End If

            If Val("" & row(Activation.StringDecoder.ReadString(55331))) > 0 Then
                count += 1
            End If
            If Val("" & row(Activation.StringDecoder.ReadString(55383))) > 0 Then
                count += 1
            End If

            If Val("" & row(Activation.StringDecoder.ReadString(55435))) > 0 Then
                count += 1
            End If
            If Val("" & row(Activation.StringDecoder.ReadString(67458))) > 0 Then
                count += 1
            End If
            If Val("" & row(Activation.StringDecoder.ReadString(67537))) > 0 Then
                count += 1
            End If
            If Val("" & row(Activation.StringDecoder.ReadString(67610))) > 0 Then
                count += 1
            End If
            If Val("" & row(Activation.StringDecoder.ReadString(67683))) > 0 Then
                count += 1
            End If
            If Val("" & row(Activation.StringDecoder.ReadString(67762))) > 0 Then
                count += 1
            End If
            If Val("" & row(Activation.StringDecoder.ReadString(67835))) > 0 Then
                count += 1
            End If
            If Val("" & row(Activation.StringDecoder.ReadString(67914))) > 0 Then
                count += 1
            End If

            If Val("" & row(Activation.StringDecoder.ReadString(55581))) > 0 Then
                count += 1
            End If
            Return count
        Catch ex As Exception
            ' Any exception, such as a column name missing from the row's table, makes the result
            ' 0 rather than a partial tally.
            Return 0

        End Try

    End Function

#End Region

#Region " 24B "

#End Region

End Class
