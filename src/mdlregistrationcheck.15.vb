Imports System.Net.Http
Imports Newtonsoft.Json


Partial Module mdlregistrationcheck
    ''' <summary>
    ''' Sends the user name and password as escaped query values to the CheckSubscription endpoint
    ''' and reads the body as a plain integer. Nothing is returned for a non-success status or a
    ''' body that is not an integer. For example, a body of 5 gives 5, but a JSON-quoted "5" gives
    ''' Nothing.
    ''' </summary>
    Public Async Function GetSubscriptionYearAsync(str_Url As String, userName As String, password As String) As Task(Of Integer?)
        Dim intyear As Integer? = Nothing
        Try
            ' The client field is replaced on each call, so the base address and JSON Accept
            ' header set here are the ones the request below uses.
            client = New HttpClient With {
                .BaseAddress = New Uri(str_Url)
            }
            client.DefaultRequestHeaders.Accept.Clear()
            client.DefaultRequestHeaders.Accept.Add(
                New System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"))

            ' If(..., String.Empty) turns a null argument into an empty query value, because
            ' Uri.EscapeDataString throws on null.
            Dim response = Await client.GetAsync(String.Format("api/RegistrationApi/CheckSubscription?UserName={0}&Password={1}", Uri.EscapeDataString(If(userName, String.Empty)), Uri.EscapeDataString(If(password, String.Empty))))
            If response.IsSuccessStatusCode Then

                Dim result = response.Content.ReadAsStringAsync().Result
                Dim outint As Integer

                ' Integer.TryParse with its default style accepts surrounding whitespace and a
                ' sign, so a body of " 5 " with a trailing newline still parses.
                If Integer.TryParse(result, outint) Then
                    intyear = outint
                Else
                    intyear = Nothing
                End If

            End If
        Catch ex As Exception
            ' Errors from the Uri constructor, the request or reading the body reach the caller
            ' unchanged.
            Throw
        End Try
        Return intyear
    End Function

    ''' <summary>
    ''' Downloads the whole company list and keeps only the entries whose TAN equals tanNo, adding
    ''' each one's ITD password and TAN as a row. The user name and password are not sent. A
    ''' non-success status gives Nothing, and no match gives an empty two-column table.
    ''' </summary>
    Public Async Function GetCompanyListIncomeTax(str_Url As String, userName As String, password As String, tanNo As String) As Task(Of DataTable)

        Try
            Dim dt As New DataTable()
            dt.Columns.Add("ITDPassword")
            dt.Columns.Add("TANNo")
            If client IsNot Nothing Then client.Dispose()
            client = New HttpClient With {
                .BaseAddress = New Uri(str_Url)
            }

            client.DefaultRequestHeaders.Accept.Clear()
            client.DefaultRequestHeaders.Accept.Add(New Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"))

            ' Blocking on .Result with no Await makes this method run synchronously and hand back
            ' an already completed task.
            Dim response = client.GetAsync("Home/GetCompanyListData").Result
            If response.IsSuccessStatusCode Then
                Dim result = response.Content.ReadAsStringAsync().Result
                ' A JSON body of null deserializes to Nothing, and the For Each below then throws.
                Dim Msg = JsonConvert.DeserializeObject(Of List(Of Companymaster))(result)

                For Each data As Companymaster In Msg
                    If data.Company_TANNo = tanNo Then
                        dt.Rows.Add(data.ITDPassword, data.Company_TANNo)
                    End If

                Next
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Requests the registrations for tanNo, passed as an escaped query value, and copies every
    ''' returned entry's user name, password and registration number into a three-column table
    ''' without filtering. A non-success status gives Nothing.
    ''' </summary>
    Public Async Function GetTANRegistrationList(str_Url As String, userName As String, password As String, tanNo As String) As Task(Of DataTable)

        Try
            Dim dt As New DataTable()
            dt.Columns.Add("strUserName")
            dt.Columns.Add("strPassword")
            dt.Columns.Add("tanregno")
            If client IsNot Nothing Then client.Dispose()
            client = New HttpClient With {
                .BaseAddress = New Uri(str_Url)
            }

            client.DefaultRequestHeaders.Accept.Clear()
            client.DefaultRequestHeaders.Accept.Add(New Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"))

            Dim response = client.GetAsync(String.Format("Home/GetTANRegistrationList?TanNo={0}", Uri.EscapeDataString(If(tanNo, String.Empty)))).Result
            If response.IsSuccessStatusCode Then
                Dim result = response.Content.ReadAsStringAsync().Result
                Dim Msg = JsonConvert.DeserializeObject(Of List(Of TanRegistrationDto))(result)

                For Each data As TanRegistrationDto In Msg
                    dt.Rows.Add(data.strUser_Name, data.str_Password, data.tan_regno)
                Next
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Posts the TAN change as form-urlencoded fields; userName and password are not included.
    ''' </summary>
    Public Async Function UpdateTANRegistration(str_Url As String, userName As String, password As String, Tanno As String, userIdname As String, user_password As String, newtanno As String, updatetype As Boolean) As Task(Of Boolean)
        Try
            If client IsNot Nothing Then client.Dispose()
            client = New HttpClient With {
                .BaseAddress = New Uri(str_Url)
            }

            client.DefaultRequestHeaders.Accept.Clear()
            client.DefaultRequestHeaders.Accept.Add(
                New System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"))

            Dim parameters As New Dictionary(Of String, String) From {
                {"Tanno", Tanno},
                {"userIdname", userIdname},
                {"user_password", user_password},
                {"newtanno", newtanno},
                {"updatetype", CStr(updatetype)}
        }


            Dim encodedContent = New FormUrlEncodedContent(parameters)
            Dim response = Await client.PostAsync("Home/UpdateTANRegistration", encodedContent)
            If response.IsSuccessStatusCode Then

                Dim result = response.Content.ReadAsStringAsync().Result

                ' The result depends only on the status code; the body text is read but not
                ' examined.
                Return True
            Else

                Return False

            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
End Module
