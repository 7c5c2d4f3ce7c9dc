' Gates a worksheet-driven run on rows found in a MySQL database. CheckLicense reads a
' four-character year from a cell of AppStartup.DataSheet. For each year from 2008 to 2023 it
' requires three things: at least one check from a year-specific list, a post-activity row dated
' today (only for 2011 onward), and an allowed host. Almost every check goes through
' QueryFirstValue, which opens a new connection from LicenseValidator.ProxyUserName, reads the
' first cell of the first row and swallows errors, so callers treat an empty table, a missing
' table and a failed query alike as a value that Val turns into 0. Years outside that range go to
' TryActivateFallback, and results reach the user through message boxes and AppStartup.WriteLog.
Imports ExcelTestVB
Imports System.Net
Namespace Global.Activation
Partial Module LicenseChecks
    ''' <summary>
    ''' Returns True when the first PsrCode value converts through Val to a positive number. For
    ''' example, "3" gives True, while "0", "abc" or a query that returned nothing give False.
    ''' TryActivateFallback uses this as its only test for years that CheckLicense does not list.
    ''' </summary>
    Public Function IsFlagSet() As Boolean
        If val(QueryFirstValue("SELECT PsrCode FROM trustor_branch_auditor")) > 0 Then
            IsFlagSet = True
        Else
            IsFlagSet = False
        End If
    End Function
    ''' <summary>
    ''' Returns True only when the first PsrCode value converts through Val to exactly 1. For
    ''' example, "1" or "1.0" give True, but "2" gives False even though it is positive, and an
    ''' empty result gives False through the outer test. The outer test cannot change the outcome,
    ''' because any value equal to 1 is also greater than 0.
    ''' </summary>
    Public Function IsSingleFlagSet() As Boolean
        Dim d As String
        d = QueryFirstValue("SELECT PsrCode FROM rural_trustor_activitydetail_tab")

        If Val(d) > 0 Then
            If Val(d) = 1 Then
                IsSingleFlagSet = True
            Else
                IsSingleFlagSet = False
            End If
        Else
            IsSingleFlagSet = False
        End If
    End Function
    ''' <summary>
    ''' Returns the first column of the first row of sSql as text. It returns Nothing when the query
    ''' returns no rows, and also when an exception is raised before that cell is read, because the
    ''' Catch block discards the error. Every flag and feature check in this module, and also
    ''' IsRecordValid, IsHostAllowed and HasTodayRecord, reads the database through this function.
    ''' </summary>
    Public Function QueryFirstValue(sSql As String) As String
        Try
        
            ' LicenseValidator.ProxyUserName is passed as the whole connection string. Each call
            ' builds, opens and closes its own connection, so calls share no connection state.
            Dim dbConnection As New MySql.Data.MySqlClient.MySqlConnection(LicenseValidator.ProxyUserName)
            If dbConnection.State = False Then
                dbConnection.Open()
            End If
            Dim da As New MySql.Data.MySqlClient.MySqlDataAdapter(sSql, dbConnection)
            Dim ds As New DataSet

            ' Fill returns the number of rows it loaded, and VB reads a nonzero count as True.
            ' With zero rows the return value is never assigned, so the function yields Nothing.
            If da.Fill(ds) Then
                ' Only the cell at row 0, column 0 is kept. A DBNull cell becomes an empty string
                ' through ToString, which the callers' Val turns into 0.
                QueryFirstValue = ds.Tables(0).Rows(0)(0).ToString
            End If

            If dbConnection.State = ConnectionState.Open Then
                dbConnection.Close()
            End If
            dbConnection = Nothing
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Loads address1 and address2 from the first row of one table into the two ByRef arguments. It
    ''' returns True once Fill has loaded at least one row. When Fill loads no rows, the arguments
    ''' keep whatever the caller passed in and the result stays False. An exception sets the result
    ''' to False and may leave the arguments as they were.
    ''' </summary>
    Public Function TryLoadTwoValues(ByRef RIAdd1 As String, ByRef RIAdd2 As String) As Boolean
        Try
            Dim dbConnection As New MySql.Data.MySqlClient.MySqlConnection(LicenseValidator.ProxyUserName)
            If dbConnection.State = False Then
                dbConnection.Open()
            End If
            Dim da As New MySql.Data.MySqlClient.MySqlDataAdapter("SELECT address1, address2 FROM ruralgosipornritobarticular", dbConnection)
            Dim ds As New DataSet
            ' Fill returns 0 when there are no rows, so this branch is skipped entirely and the
            ' result stays at its default of False.
            If (da.Fill(ds)) Then
                If ds.Tables(0).Rows.Count > 0 Then
                    RIAdd1 = ds.Tables(0).Rows(0)(0).ToString
                    RIAdd2 = ds.Tables(0).Rows(0)(1).ToString
                Else
                    RIAdd1 = ""
                    RIAdd2 = ""
                End If
                TryLoadTwoValues = True
            End If
            If dbConnection.State = ConnectionState.Open Then
                dbConnection.Close()
            End If
            dbConnection = Nothing
        Catch ex As Exception
            TryLoadTwoValues = False
        End Try
    End Function
    ''' <summary>
    ''' Builds a MySQL SHOW COLUMNS query whose table name is the year itself. For 2023, the query
    ''' is "SHOW COLUMNS FROM 2023 Like 'ActDetTabCode'". It returns True only when Val of the first
    ''' returned cell equals the year, and returns False when an exception occurs.
    ''' </summary>
    Public Function IsRecordValid(ByVal reportYearValue As Integer) As Boolean
        Try
            Dim FlagCheckTableColumnAvailable As Boolean = False
            ' In MySQL's SHOW COLUMNS output, the first column is the field name. That name is
            ' what QueryFirstValue returns here, and Val of it is compared with Val of the year.
            If Val(QueryFirstValue("SHOW COLUMNS FROM " & reportYearValue & " Like 'ActDetTabCode'")) = Val(reportYearValue) Then
                FlagCheckTableColumnAvailable = True
            End If
            IsRecordValid = FlagCheckTableColumnAvailable
        Catch ex As Exception
            IsRecordValid = False
        End Try

    End Function

    ''' <summary>
    ''' Checks one table: it reads the first Trustor_Code value and returns True when Val of it is
    ''' positive. Every IsFeature…Enabled function below repeats this pattern against its own column
    ''' and table. CheckLicense calls this one in every year branch.
    ''' </summary>
    Public Function IsFeatureOneEnabled() As Boolean
        On Error GoTo lineNo
        Dim DATA As String
        ' The result is set to False before the query runs. Any runtime error jumps to lineNo,
        ' which only ends the function, so an error returns False.
        IsFeatureOneEnabled = False
        DATA = QueryFirstValue("SELECT Trustor_Code FROM rural_trustor_activitydetail_tab")
        ' Val turns an empty, missing or non-numeric value into 0, so only a value that starts
        ' with a positive number enables the check. For example, "12" does, and "0" or "" do not.
        If Val(DATA) > 0 Then
            IsFeatureOneEnabled = True
        End If
        Exit Function
lineNo:
    End Function
    ''' <summary>
    ''' Same pattern, applied to the first FirmId in firm_businesstype. Every year branch of
    ''' CheckLicense includes this check.
    ''' </summary>
    Public Function IsFeatureTwoEnabled() As Boolean
        On Error GoTo lineNo
        Dim DATA As String
        IsFeatureTwoEnabled = False
        DATA = QueryFirstValue("SELECT FirmId FROM firm_businesstype")


        If Val(DATA) > 0 Then
            IsFeatureTwoEnabled = True
        End If
        Exit Function
lineNo:
    End Function
    ''' <summary>
    ''' Same pattern, applied to the first Rural_code in beneficialownerrural_tab. Every year branch
    ''' of CheckLicense includes this check.
    ''' </summary>
    Public Function IsFeatureThreeEnabled() As Boolean
        On Error GoTo lineNo
        Dim DATA As String
        IsFeatureThreeEnabled = False
        DATA = QueryFirstValue("SELECT Rural_code FROM beneficialownerrural_tab")
        If Val(DATA) > 0 Then
            IsFeatureThreeEnabled = True
        End If
        Exit Function
lineNo:
    End Function
    ''' <summary>
    ''' Same pattern, applied to the first Rural_code in beneficialowner_fund_tab. Every year branch
    ''' of CheckLicense includes this check.
    ''' </summary>
    Public Function IsFeatureFourEnabled() As Boolean
        On Error GoTo lineNo
        Dim DATA As String
        IsFeatureFourEnabled = False
        DATA = QueryFirstValue("SELECT Rural_code FROM beneficialowner_fund_tab")
        If Val(DATA) > 0 Then
            IsFeatureFourEnabled = True
        End If
        Exit Function
lineNo:
    End Function
    ''' <summary>
    ''' Same pattern, applied to the first ruralcode in beneficialowner_partnership_tab.
    ''' CheckLicense includes it for 2017 and every earlier listed year.
    ''' </summary>
    Public Function IsFeatureFiveEnabled() As Boolean
        On Error GoTo lineNo
        Dim DATA As String
        IsFeatureFiveEnabled = False
        DATA = QueryFirstValue("SELECT ruralcode FROM beneficialowner_partnership_tab")
        If Val(DATA) > 0 Then
            IsFeatureFiveEnabled = True
        End If
        Exit Function
lineNo:
    End Function
    ''' <summary>
    ''' Same pattern, applied to the first Rural_code in beneficialowner_proprietor_tab.
    ''' CheckLicense includes it for 2015 and every earlier listed year.
    ''' </summary>
    Public Function IsFeatureSixEnabled() As Boolean
        On Error GoTo lineNo
        Dim DATA As String
        IsFeatureSixEnabled = False
        DATA = QueryFirstValue("SELECT Rural_code FROM beneficialowner_proprietor_tab")
        If Val(DATA) > 0 Then
            IsFeatureSixEnabled = True
        End If
        Exit Function
lineNo:
    End Function
    ''' <summary>
    ''' Same pattern, applied to the first UniqueCode in investor_shareholderrural_tab. CheckLicense
    ''' includes it for 2014 and every earlier listed year.
    ''' </summary>
    Public Function IsFeatureFifteenEnabled() As Boolean
        On Error GoTo lineNo
        Dim DATA As String
        IsFeatureFifteenEnabled = False
        DATA = QueryFirstValue("SELECT UniqueCode FROM investor_shareholderrural_tab")
        If Val(DATA) > 0 Then
            IsFeatureFifteenEnabled = True
        End If
        Exit Function
lineNo:
    End Function

    ''' <summary>
    ''' Same pattern, applied to the first Rural_code in investor_directorrural_tab. CheckLicense
    ''' includes it for 2013 and every earlier listed year.
    ''' </summary>
    Public Function IsFeatureSevenEnabled() As Boolean
        On Error GoTo lineNo
        Dim DATA As String
        IsFeatureSevenEnabled = False
        DATA = QueryFirstValue("SELECT Rural_code FROM investor_directorrural_tab")
        If Val(DATA) > 0 Then
            IsFeatureSevenEnabled = True
        End If
        Exit Function
lineNo:
    End Function
    ''' <summary>
    ''' Same pattern, applied to the first Rural_code in investor_keyshareholderrural_tab.
    ''' CheckLicense includes it for 2012 and every earlier listed year.
    ''' </summary>
    Public Function IsFeatureEightEnabled() As Boolean
        On Error GoTo lineNo
        Dim DATA As String
        IsFeatureEightEnabled = False
        DATA = QueryFirstValue("SELECT Rural_code FROM investor_keyshareholderrural_tab")
        If Val(DATA) > 0 Then
            IsFeatureEightEnabled = True
        End If
        Exit Function
lineNo:
    End Function
    ''' <summary>
    ''' Same pattern, applied to the first Rural_code in investor_partnerrural_tab. CheckLicense
    ''' includes it for 2010, 2009 and 2008.
    ''' </summary>
    Public Function IsFeatureNineEnabled() As Boolean
        On Error GoTo lineNo
        Dim DATA As String
        IsFeatureNineEnabled = False
        DATA = QueryFirstValue("SELECT Rural_code FROM investor_partnerrural_tab")
        If Val(DATA) > 0 Then
            IsFeatureNineEnabled = True
        End If
        Exit Function
lineNo:
    End Function
    ''' <summary>
    ''' Same pattern, applied to the first Rural_code in investor_proprietorrural_tab. CheckLicense
    ''' includes it for 2009 and 2008.
    ''' </summary>
    Public Function IsFeatureTenEnabled() As Boolean
        On Error GoTo lineNo
        Dim DATA As String
        IsFeatureTenEnabled = False
        DATA = QueryFirstValue("SELECT Rural_code FROM investor_proprietorrural_tab")
        If Val(DATA) > 0 Then
            IsFeatureTenEnabled = True
        End If
        Exit Function
lineNo:
    End Function
    ''' <summary>
    ''' Same pattern, applied to the first Rural_code in investor_membersunit_tab. CheckLicense
    ''' includes it only in the 2008 branch.
    ''' </summary>
    Public Function IsFeatureElevenEnabled() As Boolean
        On Error GoTo lineNo
        Dim DATA As String
        IsFeatureElevenEnabled = False
        DATA = QueryFirstValue("SELECT Rural_code FROM investor_membersunit_tab")
        If Val(DATA) > 0 Then
            IsFeatureElevenEnabled = True
        End If
        Exit Function
lineNo:
    End Function
    ''' <summary>
    ''' Same pattern, applied to the first Rural_code in investor_coordinator_tab.
    ''' </summary>
    Public Function IsFeatureTwelveEnabled() As Boolean
        On Error GoTo lineNo
        Dim DATA As String
        IsFeatureTwelveEnabled = False
        DATA = QueryFirstValue("SELECT Rural_code FROM investor_coordinator_tab")
        If Val(DATA) > 0 Then
            IsFeatureTwelveEnabled = True
        End If
        Exit Function
lineNo:
    End Function
    ''' <summary>
    ''' Same pattern, applied to the first ruralcode in investor_benificiary_tab.
    ''' </summary>
    Public Function IsFeatureThirteenEnabled() As Boolean
        On Error GoTo lineNo
        Dim DATA As String
        IsFeatureThirteenEnabled = False
        DATA = QueryFirstValue("SELECT ruralcode FROM investor_benificiary_tab")
        If Val(DATA) > 0 Then
            IsFeatureThirteenEnabled = True
        End If
        Exit Function
lineNo:
    End Function

    ''' <summary>
    ''' Packs a date into a yyyymmdd number by joining the year, a two-digit month and a two-digit
    ''' day, then converting the text with Val. For example, 5 March 2024 becomes "2024", then
    ''' "202403", then "20240305", which gives 20240305. KeyToDate reverses this, and HasTodayRecord
    ''' uses this function to build its date filter.
    ''' </summary>
    Public Function DateToKey(ByVal dateofActivity As Date) As Double
        Dim CM As String
        ' The Integer year is converted implicitly to text, so later parts are appended as
        ' characters rather than added as numbers.
        CM = Year(dateofActivity)
        ' Months 1 to 9 get a leading "0" so that every key has the same width. Without it, March
        ' would append "3", and 5 March 2024 would become 2024305.
        If Val(Month(dateofActivity)) < 10 Then
            CM = CM + "0" & Month(dateofActivity)
        Else
            CM = CM & Month(dateofActivity)
        End If
        ' The day gets the same padding, which keeps the key at eight digits for any date whose
        ' year has four digits.
        If Val(DateAndTime.Day(dateofActivity)) < 10 Then
            CM = CM + "0" & DateAndTime.Day(dateofActivity)
        Else
            CM = CM & DateAndTime.Day(dateofActivity)
        End If
        DateToKey = Val(CM)

    End Function

    ''' <summary>
    ''' Splits a yyyymmdd number back into a date. For example, 20240305 gives the last four
    ''' characters "0305": the day is "05", the month is "03" and the year is "2024". These are
    ''' joined as "05/03/2024" and passed to CDate.
    ''' </summary>
    Public Function KeyToDate(ByVal ExcelSrNo As Long) As Date

        ' A key of 0 leaves the function unassigned, so it returns the default Date value, 1
        ' January 0001.
        If Val(ExcelSrNo) = 0 Then
            Exit Function
        End If
        ' CDate parses the text using the current culture. Under a month-first culture, the
        ' day-first string "05/03/2024" is read with day and month swapped.
        KeyToDate = CDate((Right(Right(CStr(ExcelSrNo), 4), 2) & "/" & Left(Right(CStr(ExcelSrNo), 4), 2) & "/" & Left(CStr(ExcelSrNo), 4)))
    End Function
    ''' <summary>
    ''' Returns True when reverse_accessip_tab has at least one row matching this machine's
    ''' upper-cased name and its first resolved IP address. It also returns True whenever
    ''' LicenseValidator.IsActivated is True.
    ''' </summary>
    Public Function IsHostAllowed() As Boolean
        Try
            Dim strFlagAddress As String
            ' Only the first entry of the host's address list is used. A machine with several
            ' addresses is matched on whichever one the resolver lists first.
            strFlagAddress = System.Net.Dns.GetHostByName(System.Net.Dns.GetHostName).AddressList(0).ToString()

            ' The count comes back as text. Val of "0", or of a Nothing result from a failed
            ' query, is not above zero, so either case gives False.
            If Val(QueryFirstValue("SELECT COUNT(*) FROM reverse_accessip_tab WHERE Machine_name='" & UCase(MyHost.Computer.Name) & "' AND ipaddress='" & UCase(strFlagAddress) & "'")) <= 0 Then
                IsHostAllowed = False
            Else
                IsHostAllowed = True
            End If
            ' This override runs only if no exception occurred earlier. A failure in the host
            ' lookup or the query skips it, and the function returns its default of False.
            If LicenseValidator.IsActivated Then IsHostAllowed = True


        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Returns True when trustor_postactivity_tab has a row whose DateOfActivity falls on today's
    ''' date.
    ''' </summary>
    Public Function HasTodayRecord() As Boolean
        On Error GoTo lineNo
        ' For 5 March 2024, the filter becomes Date('20240305'), which MySQL reads as a date. Str
        ' adds a leading space to a positive number, and Trim removes it. Any returned date text
        ' starts with digits, so Val makes it positive. When no row matches, QueryFirstValue
        ' returns Nothing, Val gives 0, and the result stays at its default of False.
        If Val(QueryFirstValue("SELECT DateOfActivity FROM trustor_postactivity_tab WHERE Date(DateOfActivity)=Date('" & Trim(Str(DateToKey(Today.Date))) & "')")) > 0 Then
            HasTodayRecord = True
        End If
        Exit Function
lineNo:
        ' Reached only through On Error. A runtime error counts as there being no record for
        ' today.
        HasTodayRecord = False
    End Function
    ''' <summary>
    ''' Returns False when the run must stop, after telling the user why. The year comes from the
    ''' worksheet. For years 2008 to 2023 it needs at least one check from that year's list; for
    ''' 2011 to 2023 it also needs HasTodayRecord; then it needs IsHostAllowed. Other years pass
    ''' only if TryActivateFallback passes.
    ''' </summary>
    Public Function CheckLicense() As Boolean
        ' The result starts as True. Each failing branch below shows a message and sets it to
        ' False, so a year branch with no failure returns True.
        CheckLicense = True

        ' One specific DownloadUrl value reads the year from row 30, column 1. Every other value,
        ' including the two other values listed, reads row 29. Only the first four displayed
        ' characters are kept; for example, "2021-22" gives "2021".
        If AppStartup.DownloadUrl = "Word 2003" Then
            AppStartup.VersionText = Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString(), 4)
        ElseIf AppStartup.DownloadUrl = "Word 2007" Then

            AppStartup.VersionText = Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString(), 4)
        ElseIf AppStartup.DownloadUrl = "Word 2010" Then
            AppStartup.VersionText = Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString(), 4)
        Else
            AppStartup.VersionText = Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString(), 4)
        End If

        AppStartup.WriteLog("Processing...", "Checking Pre-Requirements...", "false")
        ' Years 2023 through 2018 all test the same six checks. Each earlier year adds one more
        ' check to the list, so older years accept a wider set of populated tables.
        If Val(AppStartup.VersionText) = 2023 Then
            ' VB's Or evaluates both operands. Every check in the list runs its own database query
            ' even after an earlier one has returned True.
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFourEnabled() Then
                ' The date check comes before the host check. When there is no record for today,
                ' IsHostAllowed is never called and only the date message is shown.
                If HasTodayRecord() = True Then
                    If IsHostAllowed() = False Then
                        MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                        CheckLicense = False
                    End If
                Else
                    Dim mg As MsgBoxResult = MsgBox("Post activity reporting date must be of current date.", MsgBoxStyle.Critical)
                    CheckLicense = False
                End If
            Else
                ' None of the listed checks found a positive value, so the user is told to choose
                ' an earlier year and the run stops.
                MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or before", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2022 Then
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFourEnabled() Then
                If HasTodayRecord() = True Then
                    If IsHostAllowed() = False Then
                        Dim mg As MsgBoxResult = MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                        CheckLicense = False
                    End If
                Else
                    Dim mg As MsgBoxResult = MsgBox("Post activity reporting date must be of current date.", MsgBoxStyle.Critical)
                    CheckLicense = False
                End If
            Else

                Dim mg As MsgBoxResult = MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or before", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2021 Then
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFourEnabled() Then
                If HasTodayRecord() = True Then
                    If IsHostAllowed() = False Then
                        Dim mg As MsgBoxResult = MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                        CheckLicense = False
                    End If
                Else
                    MsgBox("Post activity reporting date must be of current date.", MsgBoxStyle.Critical)
                    CheckLicense = False
                End If
            Else
                MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or earlier", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2020 Then
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFourEnabled() Then
                If HasTodayRecord() = True Then
                    If IsHostAllowed() = False Then
                        MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                        CheckLicense = False
                    End If
                Else
                    Dim mg As MsgBoxResult = MsgBox("Post activity reporting date must be of current date.", MsgBoxStyle.Critical)
                    CheckLicense = False
                End If
            Else
                Dim mg As MsgBoxResult = MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or earlier", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2019 Then
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFourEnabled() Then
                If HasTodayRecord() = True Then
                    If IsHostAllowed() = False Then
                        Dim mg As MsgBoxResult = MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                        CheckLicense = False
                    End If
                Else
                    MsgBox("Post activity reporting date must be of current date.", MsgBoxStyle.Critical)
                    CheckLicense = False
                End If
            Else
                Dim mg As MsgBoxResult = MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or earlier", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2018 Then
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFourEnabled() Then
                If HasTodayRecord() = True Then
                    If IsHostAllowed() = False Then
                        Dim mg As MsgBoxResult = MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                        CheckLicense = False
                    End If
                Else
                    Dim mg As MsgBoxResult = MsgBox("Post activity reporting date must be of current date.", MsgBoxStyle.Critical)
                    CheckLicense = False
                End If
            Else
                Dim mg As MsgBoxResult = MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or earlier", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2017 Then
            ' 2017 adds IsFeatureFiveEnabled to the 2018 list.
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFiveEnabled() Or IsFeatureFourEnabled() Then
                If HasTodayRecord() = True Then
                    If IsHostAllowed() = False Then
                        Dim mg As MsgBoxResult = MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                        CheckLicense = False
                    End If
                Else
                    Dim mg As MsgBoxResult = MsgBox("Post activity reporting date must be of current date.", MsgBoxStyle.Critical)
                    CheckLicense = False
                End If
            Else
                Dim mg As MsgBoxResult = MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or earlier", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2016 Then
            ' 2016 adds IsAdditionalFeatureThreeEnabled to the 2017 list.
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFiveEnabled() Or IsAdditionalFeatureThreeEnabled() Or IsFeatureFourEnabled() Then
                If HasTodayRecord() = True Then
                    If IsHostAllowed() = False Then
                        Dim mg As MsgBoxResult = MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                        CheckLicense = False
                    End If
                Else
                    MsgBox("Post activity reporting date must be of current date.", MsgBoxStyle.Critical)
                    CheckLicense = False
                End If
            Else
                Dim mg As MsgBoxResult = MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or earlier", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2015 Then
            ' 2015 adds IsFeatureSixEnabled to the 2016 list.
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFiveEnabled() Or IsFeatureFourEnabled() Or IsFeatureSixEnabled() Or IsAdditionalFeatureThreeEnabled() Then
                If HasTodayRecord() = True Then
                    If IsHostAllowed() = False Then
                        Dim mg As MsgBoxResult = MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                        CheckLicense = False
                    End If
                Else
                    Dim mg As MsgBoxResult = MsgBox("Post activity reporting date must be of current date.", MsgBoxStyle.Critical)
                    CheckLicense = False
                End If
            Else
                MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or earlier", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2014 Then
            ' 2014 adds IsFeatureFifteenEnabled to the 2015 list.
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFiveEnabled() Or IsFeatureFourEnabled() Or IsFeatureFifteenEnabled() Or IsFeatureSixEnabled() Or IsAdditionalFeatureThreeEnabled() Then
                If HasTodayRecord() = True Then
                    If IsHostAllowed() = False Then
                        Dim mg As MsgBoxResult = MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                        CheckLicense = False
                    End If
                Else
                    MsgBox("Post activity reporting date must be of current date.", MsgBoxStyle.Critical)
                    CheckLicense = False
                End If
            Else
                Dim mg As MsgBoxResult = MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or earlier", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2013 Then
            ' 2013 adds IsFeatureSevenEnabled to the 2014 list.
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFiveEnabled() Or IsFeatureFourEnabled() Or IsFeatureSevenEnabled() Or IsFeatureFifteenEnabled() Or IsFeatureSixEnabled() Or IsAdditionalFeatureThreeEnabled() Then
                If HasTodayRecord() = True Then
                    If IsHostAllowed() = False Then
                        Dim mg As MsgBoxResult = MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                        CheckLicense = False
                    End If
                Else
                    Dim mg As MsgBoxResult = MsgBox("Post activity reporting date must be of current date.", MsgBoxStyle.Critical)
                    CheckLicense = False
                End If
            Else
                Dim mg As MsgBoxResult = MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or earlier", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2012 Then
            ' 2012 adds IsFeatureEightEnabled to the 2013 list.
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFiveEnabled() Or IsFeatureFourEnabled() Or IsFeatureSevenEnabled() Or IsFeatureEightEnabled() Or IsFeatureFifteenEnabled() Or IsFeatureSixEnabled() Or IsAdditionalFeatureThreeEnabled() Then
                If HasTodayRecord() = True Then
                    If IsHostAllowed() = False Then
                        MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                        CheckLicense = False
                    End If
                Else
                    Dim mg As MsgBoxResult = MsgBox("Post activity reporting date must be of current date.", MsgBoxStyle.Critical)
                    CheckLicense = False
                End If
            Else
                MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or earlier", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2011 Then
            ' 2011 adds IsAdditionalFeatureFourEnabled to the 2012 list. This is the earliest year
            ' that still requires HasTodayRecord.
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFiveEnabled() Or IsFeatureFourEnabled() Or IsFeatureSevenEnabled() Or IsFeatureEightEnabled() Or IsAdditionalFeatureFourEnabled() Or IsFeatureFifteenEnabled() Or IsFeatureSixEnabled() Or IsAdditionalFeatureThreeEnabled() Then
                If HasTodayRecord() = True Then
                    If IsHostAllowed() = False Then
                        Dim mg As MsgBoxResult = MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                        CheckLicense = False
                    End If
                Else
                    Dim mg As MsgBoxResult = MsgBox("Post activity reporting date must be of current date.", MsgBoxStyle.Critical)
                    CheckLicense = False
                End If
            Else
                Dim mg As MsgBoxResult = MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or earlier", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2010 Then
            ' 2010 adds IsFeatureNineEnabled to the 2011 list. From this year down there is no
            ' check for today's record: once any listed check passes, only the host check remains.
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFiveEnabled() Or IsFeatureFourEnabled() Or IsFeatureSevenEnabled() Or IsFeatureEightEnabled() Or IsAdditionalFeatureFourEnabled() Or IsFeatureNineEnabled() Or IsFeatureFifteenEnabled() Or IsFeatureSixEnabled() Or IsAdditionalFeatureThreeEnabled() Then
                If IsHostAllowed() = False Then
                    Dim mg As MsgBoxResult = MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                    CheckLicense = False
                End If
            Else
                MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or earlier", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2009 Then
            ' 2009 adds IsFeatureTenEnabled to the 2010 list.
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFiveEnabled() Or IsFeatureFourEnabled() Or IsFeatureSevenEnabled() Or IsFeatureEightEnabled() Or IsAdditionalFeatureFourEnabled() Or IsFeatureNineEnabled() Or IsFeatureTenEnabled() Or IsFeatureFifteenEnabled() Or IsFeatureSixEnabled() Or IsAdditionalFeatureThreeEnabled() Then
                If IsHostAllowed() = False Then
                    Dim mg As MsgBoxResult = MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                    CheckLicense = False
                End If
            Else
                Dim mg As MsgBoxResult = MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or earlier", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        ElseIf Val(AppStartup.VersionText) = 2008 Then
            ' 2008 adds IsFeatureElevenEnabled to the 2009 list, which makes it the longest list.
            If IsFeatureOneEnabled() Or IsFeatureTwoEnabled() Or IsAdditionalFeatureOneEnabled() Or IsFeatureThreeEnabled() Or IsAdditionalFeatureTwoEnabled() Or IsFeatureFiveEnabled() Or IsFeatureFourEnabled() Or IsFeatureSevenEnabled() Or IsFeatureEightEnabled() Or IsAdditionalFeatureFourEnabled() Or IsFeatureNineEnabled() Or IsFeatureTenEnabled() Or IsFeatureElevenEnabled() Or IsFeatureFifteenEnabled() Or IsFeatureSixEnabled() Or IsAdditionalFeatureThreeEnabled() Then
                If IsHostAllowed() = False Then
                    Dim mg As MsgBoxResult = MsgBox("Please login in a computer with network connection, Before proceeding further.", MsgBoxStyle.Information, "Activity Detail")
                    CheckLicense = False
                End If
            Else
                Dim mg As MsgBoxResult = MsgBox("Rural services not available for selected year as it was withdrawn in previous years. Kindly select year 2022 or earlier", MsgBoxStyle.Critical)
                CheckLicense = False
            End If
        Else

            ' Reached for any year outside 2008 to 2023. This includes a cell whose first four
            ' characters are not numeric, because Val then gives 0.
            AppStartup.WriteLog("Completed", "Pre-Requirements are pending", "false")

            ' Only a failed fallback turns the result to False. A passing fallback leaves the
            ' initial True in place.
            If TryActivateFallback() = False Then
                AppStartup.WriteLog("Completed", "Activity Detail Completed", "false")
                CheckLicense = False
            End If
        End If
    End Function
    ''' <summary>
    ''' The fallback for years that CheckLicense does not list. It logs progress and returns True
    ''' only when IsFlagSet finds a positive value; otherwise it shows a message. An exception
    ''' leaves the result at its default of False.
    ''' </summary>
    Public Function TryActivateFallback() As Boolean
        AppStartup.WriteLog("Checking...", "Checking if pre-requirements are pending...", "false")
        Try
            ' IsFlagSet has no error handler of its own, but QueryFirstValue discards query
            ' errors, so a failed query normally shows up here as False rather than as an
            ' exception.
            If IsFlagSet() = True Then
                TryActivateFallback = True
                AppStartup.WriteLog("Proceeding...", "Pre-Requirements are done", "false")
            Else
                TryActivateFallback = False
                ' This is the only place the user is told about the failure; CheckLicense adds
                ' only a log entry before returning False.
                MsgBox("Pending Pre-Requirements")
            End If
        Catch ex As Exception

        End Try

    End Function
End Module
End Namespace
