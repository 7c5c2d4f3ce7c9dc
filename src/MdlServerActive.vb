''' <summary>
''' Decides from rows in a MySQL database whether the program may go on, and whether this
''' workstation may take part. Every check goes through ExecuteScalar, which opens a connection from
''' Glb_ConStr, runs one query and returns the first cell as text. The per-year functions each count
''' one marker row in bankdata. CheckServerActivation reads a four-digit year from the deductor
''' sheet and asks whether that year's marker, or any later one, exists. It then runs the date-row
''' check and the client-mapping check, showing a message box at the first step that fails. Years
''' outside the handled range fall back to CheckForServer, which accepts any of the markers listed
''' in isServerAvbl.
''' </summary>
Module MdlServerActive

    ''' <summary>
    ''' Returns True when bankdata holds at least one row whose bankname is one of the listed
    ''' markers. That is the plain marker or any suffixed one from 0809 through 2627. The year the
    ''' caller cares about plays no part here.
    ''' </summary>
    Public Function isServerAvbl() As Boolean
        Dim strQuery As String

        ' count(*) always yields a single row, so ExecuteScalar gets a value whenever the query
        ' itself succeeds.
        strQuery = "select count(*) from bankdata where bankname= 'ServerActive' or bankname= 'ServerActive0809' or bankname= 'ServerActive0910' or bankname= 'ServerActive1011' or bankname= 'ServerActive1112' or bankname = 'ServerActive1213' or bankname= 'ServerActive1314' or bankname = 'ServerActive1415' or bankname = 'ServerActive1516' or bankname= 'ServerActive1617' or bankname= 'ServerActive1718' or bankname= 'ServerActive1819' or bankname= 'ServerActive1920' or bankname = 'ServerActive2021' or bankname= 'ServerActive2122' or bankname= 'ServerActive2223' or bankname= 'ServerActive2324' or bankname= 'ServerActive2425' or bankname= 'ServerActive2526'  or bankname = 'ServerActive2627' "

        ' If ExecuteScalar fails, its result stays Nothing, which Val reads as 0, so the function
        ' returns False. For example, a result of "2" gives True and a failed query gives False.
        If Val(ExecuteScalar(strQuery)) > 0 Then
            isServerAvbl = True
            Exit Function
        Else
            isServerAvbl = False
        End If
        isServerAvbl = False
    End Function

    ''' <summary>
    ''' Reads IsDefaultActive from whichever ActiveUser row the database returns first. It returns
    ''' True only when that value is exactly 1.
    ''' </summary>
    Public Function CheckADPRegistration() As Boolean
        Dim strval As String
        strval = ExecuteScalar("select IsDefaultActive from ActiveUser limit 1")
        ' Val turns an empty, missing or non-numeric value into 0, which lands here. For example,
        ' "0" or no row gives False, "1" gives True, and "2" falls to the final Else and also
        ' gives False.
        If Val(strval) <= 0 Then
            CheckADPRegistration = False
        ElseIf Val(strval) = 1 Then
            CheckADPRegistration = True
        Else
            CheckADPRegistration = False
        End If
    End Function

    ''' <summary>
    ''' Runs a query and returns the first column of the first row as a string. The result is
    ''' Nothing when the query returns no rows or when any exception is raised, because the Catch
    ''' block leaves the return value unassigned. Callers wrap the result in Val, so both cases
    ''' count as 0.
    ''' </summary>
    Public Function ExecuteScalar(ByVal strQuery As String) As String
        Try
            Dim con As New MySql.Data.MySqlClient.MySqlConnection(Glb_ConStr)
            ' Each call builds its own connection from the global connection string, so no
            ' connection is shared between the many calls made during one activation check.
            If con.State = ConnectionState.Closed Then con.Open()
            Dim ADP As New MySql.Data.MySqlClient.MySqlDataAdapter(strQuery, con)
            Dim SRD As New DataSet
            ' Fill returns the number of rows loaded, and VB treats any non-zero count as True.
            ' For example, "select count(*) ..." loads one row, and the cell "3" comes back as the
            ' string "3".
            If ADP.Fill(SRD) Then
                ExecuteScalar = SRD.Tables(0).Rows(0).Item(0).ToString
            End If

            ' The connection is closed only on the normal path; an exception jumps straight to the
            ' Catch.
            If con.State = ConnectionState.Open Then con.Close()
            con = Nothing

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Same template as each fCheckActFor function: the result starts as False and becomes True
    ''' only when at least one bankdata row is named exactly 'ServerActive1920'.
    ''' </summary>
    Public Function fCheckActFor1920() As Boolean
        ' The unstructured handler sends any run-time error in the body to DefaultCurVal, which
        ' returns False. ExecuteScalar already catches its own exceptions, so a failed query
        ' arrives here as a count of 0 rather than as an error.
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor1920 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive1920' "
        ' A count of 2 or more, from duplicate marker rows, still gives True, because only "> 0"
        ' is tested.
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor1920 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function

    ''' <summary>
    ''' Fills the two ByRef arguments with RegKey and CDKey from the first userdata row the database
    ''' returns. The Boolean result says whether a row was read.
    ''' </summary>
    Public Function GetRegistrationCDKey(ByRef RegNo As String, ByRef CDNo As String) As Boolean
        Try
            Dim con As New MySql.Data.MySqlClient.MySqlConnection(Glb_ConStr)
            If con.State = ConnectionState.Closed Then con.Open()
            Dim ADP As New MySql.Data.MySqlClient.MySqlDataAdapter("SELECT RegKey,CDKey FROM userdata Limit 1", con)
            Dim SRD As New DataSet
            ' When userdata is empty, Fill returns 0. The block is then skipped, the caller's
            ' strings keep whatever they held on entry, and the function returns its default of
            ' False.
            If ADP.Fill(SRD) Then
                If SRD.Tables(0).Rows.Count > 0 Then
                    RegNo = SRD.Tables(0).Rows(0).Item(0).ToString
                    CDNo = SRD.Tables(0).Rows(0).Item(1).ToString
                Else
                    RegNo = ""
                    CDNo = ""
                End If
                GetRegistrationCDKey = True
            End If
            If con.State = ConnectionState.Open Then con.Close()
            con = Nothing
        Catch ex As Exception
            ' Any exception, such as a connection failure, reports False. RegNo and CDNo may then
            ' be unchanged or only partly set.
            GetRegistrationCDKey = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when mstcompany has a row whose FinancialYear equals the given integer.
    ''' </summary>
    Public Function CheckFinYearFromMstcompany(ByVal FinYear As Integer) As Boolean
        Dim blnCheck As Boolean = False
        Try
            ' The integer is joined into the SQL as plain digits. For example, with FinYear 2024 a
            ' matching row returns "2024", and Val gives 2024, which equals FinYear, so the result
            ' is True. With no row, Val(Nothing) is 0, so the result is False unless FinYear
            ' itself is 0.
            If Val(ExecuteScalar("SELECT FinancialYear FROM mstcompany where FinancialYear = " & FinYear & " Limit 1")) = Val(FinYear) Then
                blnCheck = True
            End If

            Return blnCheck
        Catch ex As Exception
            CheckFinYearFromMstcompany = False
        End Try
    End Function

    ''' <summary>
    ''' Checks for the 'ServerActive2627' marker. Every year branch of CheckServerActivation lists
    ''' it first in its Or chain.
    ''' </summary>
    Public Function fCheckActFor2627() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor2627 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive2627' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor2627 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function

    ''' <summary>
    ''' Checks for 'ServerActive2526'; the structure matches fCheckActFor1920.
    ''' </summary>
    Public Function fCheckActFor2526() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor2526 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive2526' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor2526 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    Public Function fCheckActFor2425() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor2425 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive2425' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor2425 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    Public Function fCheckActFor2324() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor2324 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive2324' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor2324 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    Public Function fCheckActFor2223() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor2223 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive2223' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor2223 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    Public Function fCheckActFor2122() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor2122 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive2122' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor2122 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    Public Function fCheckActFor2021() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor2021 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive2021' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor2021 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function

    ''' <summary>
    ''' Checks for 'ServerActive1819'. Every year branch from 2008 through 2026 in
    ''' CheckServerActivation accepts this marker.
    ''' </summary>
    Public Function fCheckActFor1819() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor1819 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive1819' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor1819 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    ''' <summary>
    ''' Checks for 'ServerActive1718'. CheckServerActivation accepts it only for years 2017 and
    ''' earlier.
    ''' </summary>
    Public Function fCheckActFor1718() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor1718 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive1718' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor1718 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    Public Function fCheckActFor1617() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor1617 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive1617' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor1617 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    Public Function fCheckActFor1516() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor1516 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive1516' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor1516 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    Public Function fCheckActFor1415() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor1415 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive1415' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor1415 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    Public Function fCheckActFor1314() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor1314 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive1314' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor1314 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    Public Function fCheckActFor1213() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor1213 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive1213' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor1213 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    Public Function fCheckActFor1112() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor1112 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive1112' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor1112 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    ''' <summary>
    ''' Checks for 'ServerActive1011'. CheckServerActivation accepts it only for years 2010 and
    ''' earlier.
    ''' </summary>
    Public Function fCheckActFor1011() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor1011 = False
        fCheckActFor1011 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive1011' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor1011 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    Public Function fCheckActFor0910() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor0910 = False
        fCheckActFor0910 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive0910' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor0910 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    Public Function fCheckActFor0809() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor0809 = False
        fCheckActFor0809 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive0809' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor0809 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    ''' <summary>
    ''' Checks for 'ServerActive0708', following the same template.
    ''' </summary>
    Public Function fCheckActFor0708() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor0708 = False
        fCheckActFor0708 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive0708' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor0708 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    ''' <summary>
    ''' Checks for 'ServerActive0607', following the same template.
    ''' </summary>
    Public Function fCheckActFor0607() As Boolean
        On Error GoTo DefaultCurVal
        Dim strsql As String
        fCheckActFor0607 = False
        fCheckActFor0607 = False
        strsql = "select count(*) from bankdata where bankname= 'ServerActive0607' "
        If Val(ExecuteScalar(strsql)) > 0 Then
            fCheckActFor0607 = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function
    ''' <summary>
    ''' Turns a date into a yyyymmdd number by joining the year with the month and day, each padded
    ''' to two digits, then converting the text with Val.
    ''' </summary>
    Public Function GetDateNumber(ByVal Date_To_Number As Date) As Double
        Dim strNumber As String
        strNumber = Year(Date_To_Number)
        ' Without the padding, 5 March and 30 May would both become 2024 & "3" & "5" style strings
        ' of different widths. With it, 5 March 2024 builds "2024" & "03" & "05" = 20240305.
        If Val(Month(Date_To_Number)) < 10 Then
            strNumber = strNumber & "0" & Month(Date_To_Number)
        Else
            strNumber = strNumber & Month(Date_To_Number)
        End If
        If Val(DateAndTime.Day(Date_To_Number)) < 10 Then
            strNumber = strNumber & "0" & DateAndTime.Day(Date_To_Number)
        Else
            strNumber = strNumber & DateAndTime.Day(Date_To_Number)
        End If
        ' Val parses the joined digits back into a Double, so later dates always give larger
        ' numbers. CheckCurrentDate compares against this value.
        GetDateNumber = Val(strNumber)
    End Function

    ''' <summary>
    ''' Reverses GetDateNumber: it splits a yyyymmdd number into day, month and year. A value of 0
    ''' skips the body and returns the default Date.
    ''' </summary>
    Public Function GetNumberDate(ByVal Number_To_Date As Long) As Date
        If Val(Number_To_Date) <> 0 Then
            ' The Long is implicitly treated as text here. For 20240305, Right(…,4) is "0305", its
            ' last two characters give day "05", its first two give month "03", and Left(…,4)
            ' gives "2024". This builds "05/03/2024", which VB's implicit String-to-Date
            ' conversion reads under the current culture's date order.
            GetNumberDate = Right(Right(Number_To_Date, 4), 2) & "/" & Left(Right(Number_To_Date, 4), 2) & "/" & Left(Number_To_Date, 4)
        End If
    End Function
    ''' <summary>
    ''' Returns True when ActiveUser has a row whose ComputerName, compared in upper case, matches
    ''' either this machine's name or the first address the host name resolves to. When the
    ''' ServerDotnet flag is set, the result is True regardless of the query.
    ''' </summary>
    Public Function CheckValidClient() As Boolean
        Try

            Dim IPAddress As String
            ' Resolves the local host name and takes the first address in the list as a string, so
            ' the client can be registered either by name or by address.
            IPAddress = System.Net.Dns.GetHostByName(System.Net.Dns.GetHostName).AddressList(0).ToString
            ' Both values are upper-cased to match upper(ComputerName) and passed through
            ' MySqlHelper.EscapeString before being placed inside quotes. A count of 0, or a
            ' failed query read as 0, gives False.
            If Val(ExecuteScalar("select count(*) from ActiveUser where upper(ComputerName) = '" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(UCase(My.Computer.Name)) & "' or upper(ComputerName) = '" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(UCase(IPAddress)) & "' ")) <= 0 Then
                CheckValidClient = False
            Else
                CheckValidClient = True
            End If

            ' Applied after the query, so the flag overrides a False result. An exception before
            ' this point skips the override and leaves the default False.
            If ServerDotnet Then
                CheckValidClient = True
            End If

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Returns True when ActiveUser has a row with id -1 whose ComputerName holds today's date in
    ''' yyyymmdd form. Any run-time error gives False.
    ''' </summary>
    Public Function CheckCurrentDate() As Boolean
        On Error GoTo DefaultCurVal
        CheckCurrentDate = False
        ' Str of a positive number adds a leading space, which Trim removes so the text matches
        ' the stored value. For example, on 5 March 2024 the query looks for ComputerName =
        ' '20240305'.
        If Val(ExecuteScalar("select count(*) from ActiveUser where ComputerName = '" & Trim(Str(GetDateNumber(Today.Date))) & "' and id = -1 ")) > 0 Then
            CheckCurrentDate = True
        End If
        Exit Function
DefaultCurVal:
        Return False
    End Function

    ''' <summary>
    ''' The result starts as True and is set to False only by a failing branch, so a year that
    ''' passes every check returns True without further assignment. AccYear is stored in the shared
    ''' AccYear variable as well as used here.
    ''' </summary>
    Public Function CheckServerActivation() As Boolean
        CheckServerActivation = True
        ' The year is the first four characters of the displayed text of a deductor-sheet cell.
        ' That cell is row 30 for "24Q" and row 29 for every other form name, including "26Q" and
        ' "27Q".
        If FormName = "24Q" Then
            AccYear = Left(sheetDeductor.Cells(30, 1).DisplayText.ToString, 4)
        ElseIf FormName = "26Q" Then
            AccYear = Left(sheetDeductor.Cells(29, 1).DisplayText.ToString, 4)
        ElseIf FormName = "27Q" Then
            AccYear = Left(sheetDeductor.Cells(29, 1).DisplayText.ToString, 4)
        Else
            AccYear = Left(sheetDeductor.Cells(29, 1).DisplayText.ToString, 4)
        End If
        ' Logs the step before any database check, so the log shows the check was reached even if
        ' a later query fails.
        CreateLog("Step 6", "CheckServerActivation", "VerifyData_Brasatia_ETDS")
        ' Each year branch from 2026 down to 2008 accepts the marker named for that year or any
        ' later one in the list. For example, AccYear 2016 passes on 'ServerActive1617' or any of
        ' 1718 through 2627, but 'ServerActive1516' alone is not enough.
        If Val(AccYear) = 2026 Then
            ' VB's Or, unlike OrElse, evaluates every operand, so each listed marker query runs
            ' even after one has already returned True.
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1819() Then
                ' For 2018 through 2026 the order is: a marker must exist, then today's date row
                ' must be present, then this workstation must be mapped. The first step that fails
                ' decides which message is shown.
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False

                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2026-2027" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2025 Then
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1819() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2025-2026" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2024 Then
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1819() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2024-2025" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2023 Then
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1819() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2023-2024" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2022 Then
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1819() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2022-2023" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2021 Then
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1819() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2021-2022" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2020 Then
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1819() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2020-2021" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2019 Then
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1819() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2019-2020" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2018 Then
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1819() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2018-2019" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2017 Then
            ' From 2017 downward each branch adds one more, older marker to the chain. Here it is
            ' fCheckActFor1718, which the newer branches leave out.
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1718() Or fCheckActFor1819() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2017-2018" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2016 Then
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1718() Or fCheckActFor1617() Or fCheckActFor1819() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2016-2017" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2015 Then
            ' For 2015 the accepted set grows by 'ServerActive1516', in addition to everything
            ' 2016 accepts.
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1718() Or fCheckActFor1819() Or fCheckActFor1516() Or fCheckActFor1617() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2015-2016" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2014 Then
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1718() Or fCheckActFor1819() Or fCheckActFor1415() Or fCheckActFor1516() Or fCheckActFor1617() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2014-2015" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2013 Then
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1718() Or fCheckActFor1819() Or fCheckActFor1314() Or fCheckActFor1415() Or fCheckActFor1516() Or fCheckActFor1617() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2013-2014" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2012 Then
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1718() Or fCheckActFor1819() Or fCheckActFor1314() Or fCheckActFor1213() Or fCheckActFor1415() Or fCheckActFor1516() Or fCheckActFor1617() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2012-2013" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2011 Then
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1718() Or fCheckActFor1819() Or fCheckActFor1314() Or fCheckActFor1213() Or fCheckActFor1112() Or fCheckActFor1415() Or fCheckActFor1516() Or fCheckActFor1617() Then
                If CheckCurrentDate() Then
                    If (CheckValidClient() = False) Then
                        MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                        CheckServerActivation = False
                    End If
                Else
                    MsgBox("TDSServer is not running." & vbCrLf & "Please restart your TDSServer.", vbCritical)
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2011-2012" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2010 Then
            ' For 2010, 2009 and 2008 the date-row check is not made. A marker plus a mapped
            ' client is enough.
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1718() Or fCheckActFor1819() Or fCheckActFor1314() Or fCheckActFor1213() Or fCheckActFor1112() Or fCheckActFor1011() Or fCheckActFor1415() Or fCheckActFor1516() Or fCheckActFor1617() Then
                If (CheckValidClient() = False) Then
                    MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2010-2011" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2009 Then
            ' Adds 'ServerActive0910' to the 2010 set. The 2008 branch below adds
            ' 'ServerActive0809' on top of that.
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1718() Or fCheckActFor1819() Or fCheckActFor1314() Or fCheckActFor1213() Or fCheckActFor1112() Or fCheckActFor1011() Or fCheckActFor0910() Or fCheckActFor1415() Or fCheckActFor1516() Or fCheckActFor1617() Then
                If (CheckValidClient() = False) Then
                    MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2009-2010" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        ElseIf Val(AccYear) = 2008 Then
            If fCheckActFor2627() Or fCheckActFor2526() Or fCheckActFor2425() Or fCheckActFor2324() Or fCheckActFor2223() Or fCheckActFor2122() Or fCheckActFor2021() Or fCheckActFor1920() Or fCheckActFor1718() Or fCheckActFor1819() Or fCheckActFor1314() Or fCheckActFor1213() Or fCheckActFor1112() Or fCheckActFor1011() Or fCheckActFor0910() Or fCheckActFor0809() Or fCheckActFor1415() Or fCheckActFor1516() Or fCheckActFor1617() Then
                If (CheckValidClient() = False) Then
                    MsgBox("This system is not mapped with TdsServer" & vbCrLf & "Please Add this System to Client List", vbInformation, "Web e-TDS")
                    CheckServerActivation = False
                End If
            Else
                MsgBox("Your TDSServer is not active for 2008-2009" & vbCrLf & "Kindly contact your vendor", vbCritical)
                CheckServerActivation = False
            End If
        Else
            ' Reached for any year not handled above, including non-numeric text, which Val reads
            ' as 0. The outcome then rests only on whether any marker listed in isServerAvbl
            ' exists.
            CreateLog("Step 7", "Before CheckForServer", "VerifyData_Brasatia_ETDS")
            If CheckForServer() = False Then
                CreateLog("Step 7", "After CheckForServer : False", "VerifyData_Brasatia_ETDS")
                CheckServerActivation = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Logs the call, then returns True when isServerAvbl finds any marker row. Otherwise it shows
    ''' a message and returns False.
    ''' </summary>
    Public Function CheckForServer() As Boolean
        CreateLog("Step 8", "CheckForServer", "VerifyData_Brasatia_ETDS")
        Try

            ' isServerAvbl does its own error handling through ExecuteScalar, so an exception
            ' reaching this Catch leaves the result at its default of False without a message.
            If isServerAvbl() Then
                CheckForServer = True
                CreateLog("Step 9", "isServerAvbl : True", "VerifyData_Brasatia_ETDS")
            Else
                CheckForServer = False
                MsgBox("No Server Available")
            End If
        Catch ex As Exception

        End Try
    End Function
End Module
