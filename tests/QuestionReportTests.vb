' Drives Question_Report.aspx as a browser does, on the site that test.sh starts and fills with
' tests/data.sql. The reports run from today-20 to today-10.
Public Class QuestionReportTests

    ''' <summary>
    ''' Relative paths such as "SignIn.axd?StaffID=3" resolve against this root through Client's
    ''' BaseAddress, and the signed-out check uses it in full with a client that has no BaseAddress.
    ''' </summary>
    Private Const Site As String = "http://127.0.0.1:8080/"
    Private ReadOnly StartDate As Date = Date.Today.AddDays(-20)
    ''' <summary>
    ''' Not ReadOnly, because the February check moves it. EndDay copies its day only when the
    ''' instance is built, so a test that changes EndDate must also set EndDay.
    ''' </summary>
    Private EndDate As Date = Date.Today.AddDays(-10)
    ' The end day as posted, which a test may set to a day that EndDate's month lacks.
    Private EndDay As Integer = EndDate.Day
    ''' <summary>
    ''' The CookieContainer keeps the session cookie that the sign-in sets, so later requests from
    ''' this instance are signed in as staff 3. Each instance has its own cookies, so separate
    ''' instances get separate sessions.
    ''' </summary>
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {.BaseAddress = New Uri(Site)}

    Private Function GetPage(path As String) As String
        ' HttpClientHandler follows redirects by default, so the sign-in's redirect returns the
        ' report page's HTML. .Result blocks, and a failed status comes back as an exception.
        Return Client.GetStringAsync(path).Result
    End Function

    ' Signs in as staff 3, opens the page and posts it back with the shop, the date range and the
    ' ticked boxes, each written as "QDDn=OptionID".
    Private Function Report(shopID As String, ParamArray ticks() As String) As String
        ' The page's first render supplies the hidden "__" fields that a postback must send back
        ' with the form values.
        Dim html As String = GetPage("SignIn.axd?StaffID=3")
        Dim fields As New List(Of KeyValuePair(Of String, String))
        ' Only hidden inputs written with name, id and value in exactly this order are picked up.
        For Each m As Match In Regex.Matches(html, "<input type=""hidden"" name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            fields.Add(KeyValuePair.Create(m.Groups(1).Value, m.Groups(2).Value))
        Next
        ' The ticks are added after the fixed fields. Each one becomes its own pair, so "QDD0=102"
        ' and "QDD0=103" post as two boxes of one question.
        For Each field In {"ddlProductLevel=" & shopID, "btnViewReport=View Report",
                           "ddlSDay=" & StartDate.Day, "ddlSMonth=" & StartDate.Month, "ddlSYear=" & StartDate.Year,
                           "ddlEDay=" & EndDay, "ddlEMonth=" & EndDate.Month, "ddlEYear=" & EndDate.Year}.Concat(ticks)
            ' "ddlSDay=5" splits to ("ddlSDay", "5"). Only the first two parts are kept.
            Dim nameAndValue() As String = field.Split("="c)
            fields.Add(KeyValuePair.Create(nameAndValue(0), nameAndValue(1)))
        Next
        ' FormUrlEncodedContent encodes the values, so "View Report" is sent as a form-encoded
        ' string.
        Return Client.PostAsync("Question_Report.aspx", New FormUrlEncodedContent(fields)).Result.Content.ReadAsStringAsync().Result
    End Function

    ' The grid's rows under its header, each as its shown cells joined by "|".
    Private Shared Function GridRows(html As String) As String()
        ' Singleline lets ".*?" cross line breaks. With no gResult table, Value is "" and no rows
        ' come back, which the nothing-ticked test expects.
        Dim grid As String = Regex.Match(html, "<table[^>]*id=""gResult"".*?</table>", RegexOptions.Singleline).Value
        ' Skip(1) drops the header row. A row with no <td> cells becomes "", which is the {""}
        ' that the empty-layout test expects.
        Return Regex.Matches(grid, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Skip(1).
            Select(Function(r) String.Join("|", Regex.Matches(r.Groups(1).Value, "<td[^>]*>(.*?)</td>").Select(Function(c) c.Groups(1).Value))).ToArray()
    End Function

    ' A drop-down list's options as "value:text", the selected one marked with a leading "*".
    Private Shared Function Options(html As String, id As String) As String()
        Dim list As String = Regex.Match(html, "<select name=""" & id & """.*?</select>", RegexOptions.Singleline).Value
        ' The "*" is added only when selected="selected" comes before value.
        Return Regex.Matches(list, "<option (selected=""selected"" )?value=""([^""]*)"">([^<]*)</option>").
            Select(Function(m) If(m.Groups(1).Success, "*", "") & m.Groups(2).Value & ":" & m.Groups(3).Value).ToArray()
    End Function

    <Fact>
    Public Sub Open_ListsTheStaffsShopsTodayAndABlockPerQuestionWithOptions()
        Dim html As String = GetPage("SignIn.axd?StaffID=3")
        ' Only staff 3's shops appear, in this order, each text written as code:name.
        Assert.Equal({"7:S07:Branch Seven", "5:S05:สาขาห้า"}, Options(html, "ddlProductLevel"))
        For Each list In {"ddlS", "ddlE"}
            ' Both date ranges start with today selected. The month's text is its invariant
            ' English name, as DropDownListDate.Month gives.
            Assert.Contains($"*{Date.Today.Day}:{Date.Today.Day}", Options(html, list & "Day"))
            Assert.Contains($"*{Date.Today.Month}:{Date.Today.ToString("MMMM", CultureInfo.InvariantCulture)}", Options(html, list & "Month"))
            Assert.Contains($"*{Date.Today.Year}:{Date.Today.Year}", Options(html, list & "Year"))
        Next
        ' Several boxes share one question's name, so Distinct leaves one name per question, in
        ' page order.
        Assert.Equal({"QDD0", "QDD1", "QDD2", "QDD4", "QDD5", "QDD6"},
                     Regex.Matches(html, "type=""checkbox"" name=""(\w+)""").Select(Function(m) m.Groups(1).Value).Distinct())
        Assert.DoesNotContain("Gone", html)
        ' A client without the session cookie is not signed in, so only the placeholder shop is
        ' listed.
        Dim signedOut As String = New HttpClient().GetStringAsync(Site & "Question_Report.aspx").Result
        Assert.Equal({"-1:--- No Shop ---"}, Options(signedOut, "ddlProductLevel"))
    End Sub

    <Fact>
    Public Sub SelectAll_TheFormAndFunctionsThatTheLinksCallAreThere()
        ' xUnit builds a new instance for each Fact, so this request carries no session and checks
        ' only the markup.
        Dim html As String = GetPage("Question_Report.aspx")
        Assert.Contains("<form name=""form1""", html)
        Assert.Contains("onClick=""CheckAll(document.form1.QDD0)""", html)
        Assert.Contains("onClick=""UnCheckAll(document.form1.QDD0)""", html)
        Assert.Contains("function CheckAll(field)", html)
        Assert.Contains("function UnCheckAll(field)", html)
    End Sub

    <Fact>
    Public Sub ViewReport_TwoQuestionsCrossTheirTickedAnswers()
        ' Row 1 worked through: 2 of 6 items is 33.33%, 1 of 3 bills is 33.33%, 100.00 of 240.00
        ' is 41.67%, 100.00 per bill and 2.00 items per bill. The total row gives 240/3 = 80.00.
        Dim html As String = Report("5", "QDD0=102", "QDD0=103", "QDD1=201", "QDD1=202")
        Assert.Equal({"ชาย",
                      "1|ชาย, Young|2|33.33|1|33.33|100.00|41.67|100.00|2.00",
                      "2|ชาย, Old|1|16.67|1|33.33|50.00|20.83|50.00|1.00",
                      "หญิง",
                      "3|หญิง, Young|3|50.00|1|33.33|90.00|37.50|90.00|3.00",
                      "4|หญิง, Old|0|0.00|0|0.00|0.00|0.00|0|0",
                      "รวมทั้งสิ้น|6|100%|3|100%|240.00|100%|80.00|2.00"}, GridRows(html))
        Dim period As String = StartDate.ToString("d MMMM yyyy", CultureInfo.InvariantCulture) & "-" & EndDate.ToString("d MMMM yyyy", CultureInfo.InvariantCulture)
        Assert.Contains("รายงานวิเคราะห์ลูกค้า(ตามคำถาม-คำตอบ) S05:สาขาห้า <br/>(" & period & ")", html)
        ' 31 February runs to the month's last day.
        EndDate = New Date(Date.Today.Year, 2, 1)
        EndDay = 31
        ' DaysInMonth gives 28 or 29, depending on the year.
        period = StartDate.ToString("d MMMM yyyy", CultureInfo.InvariantCulture) & "-" & Date.DaysInMonth(Date.Today.Year, 2) & " February " & Date.Today.Year
        Assert.Contains("(ตามคำถาม-คำตอบ) S05:สาขาห้า <br/>(" & period & ")", Report("5", "QDD0=102", "QDD1=201"))
    End Sub

    <Fact>
    Public Sub Print_ShowsOnlyAfterAReport()
        Assert.DoesNotContain("window.print()", GetPage("Question_Report.aspx"))
        Assert.Contains("<a href=""javascript:window.print();"">", Report("5", "QDD0=102"))
    End Sub

    <Fact>
    Public Sub ViewReport_NothingTickedAsksForAQuestion()
        Dim html As String = Report("5")
        Assert.Contains("<div id=""ResultHeaderText"">ต้องเลือกคำถามอย่างน้อย 1 คำถาม</div>", html)
        Assert.Empty(GridRows(html))
    End Sub

    ' Bill 2 on the end date counts. Bill 4 a day later, bill 5 of shop 7, bills 6 (no receipt)
    ' and 7 (not finished), and bill 1's drink and set lines do not.
    <Fact>
    Public Sub ViewReport_OneQuestionNumbersByOptionAndFiltersTheSales()
        ' For shop 5, the first ticked option shows only its heading, with no numbered row. For
        ' ชาย, 150.00 of 240.00 is 62.50%, and 150.00 over 2 bills is 75.00.
        Dim shop5() As String = {"ไม่ระบุ",
                                 "ชาย", "2|ชาย|3|50.00|2|66.67|150.00|62.50|75.00|1.50",
                                 "หญิง", "3|หญิง|3|50.00|1|33.33|90.00|37.50|90.00|3.00",
                                 "รวมทั้งสิ้น|6|100%|3|100%|240.00|100%|80.00|2.00"}
        Dim shop7() As String = {"ชาย", "1|ชาย|11|100.00|1|100.00|1,100.00|100.00|1,100.00|11.00",
                                 "รวมทั้งสิ้น|11|100%|1|100%|1,100.00|100%|1,100.00|11.00"}
        Assert.Equal(shop5, GridRows(Report("5", "QDD0=101", "QDD0=102", "QDD0=103")))
        Assert.Equal(shop7, GridRows(Report("7", "QDD0=102")))
        ' People who report at the same time each get their own shop's figures.
        Dim together = Enumerable.Range(0, 10).Select(Function(n) Task.Factory.StartNew(Function() GridRows(
            If(n Mod 2 = 0, New QuestionReportTests().Report("5", "QDD0=101", "QDD0=102", "QDD0=103"), New QuestionReportTests().Report("7", "QDD0=102"))),
            TaskCreationOptions.LongRunning)).ToArray()
        ' Even tasks ran shop 5 and odd tasks shop 7. Each task used a fresh instance and so its
        ' own session.
        For n = 0 To 9
            Assert.Equal(If(n Mod 2 = 0, shop5, shop7), together(n).Result)
        Next
    End Sub

    <Fact>
    Public Sub ViewReport_ThreeQuestionsLeaveOutUntickedAnswers()
        ' Old was not ticked, so only Young, First combinations appear. The totals are 190.00 over
        ' 2 bills = 95.00, and 100/190 = 52.63%.
        Assert.Equal({"ชาย", "1|ชาย, Young, First|2|40.00|1|50.00|100.00|52.63|100.00|2.00",
                      "หญิง", "2|หญิง, Young, First|3|60.00|1|50.00|90.00|47.37|90.00|3.00",
                      "รวมทั้งสิ้น|5|100%|2|100%|190.00|100%|95.00|2.50"},
                     GridRows(Report("5", "QDD0=102", "QDD0=103", "QDD1=201", "QDD2=301")))
    End Sub

    <Fact>
    Public Sub ViewReport_MoreThanFiveQuestionsGiveTheEmptyLayout()
        ' Six questions are ticked, one over five. The page then gives a grid with a single empty
        ' row and no print link.
        Dim html As String = Report("5", "QDD0=102", "QDD1=201", "QDD2=301", "QDD4=601", "QDD5=701", "QDD6=801")
        Assert.Equal({""}, GridRows(html))
        Assert.DoesNotContain("window.print()", html)
    End Sub

End Class
