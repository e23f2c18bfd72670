' Builds a sales analysis report for one shop and date range, with transactions grouped by the
' answers recorded against chosen questions. Page_Load opens the shared connection objCnn, renders
' one checkbox group per question through QuestionView on every request, and on first load fills
' the date and shop lists. On the button click, btnViewReport_Click reads the posted groups QDD0,
' QDD1 and so on by question row index. It then calls QuestionReportData to total sales per answer
' combination in temporary tables on objCnn, and expands one to five selected questions into
' header, detail and summary rows. gResult_RowDataBound then styles those rows by their LineType.
Imports System
Imports System.Data
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports DbUtilsModule
Imports ClsBackOffice

Partial Class Questions_Question_Report
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Connection shared by every query on the page. Page_Load replaces this initial instance with
    ''' the one from EstablishConnection before any query runs. The temporary tables built in
    ''' QuestionReportData live on it, so every step of one report must use this same object.
    ''' </summary>
    Dim objCnn As New MySqlConnection
    ''' <summary>
    ''' Helper whose EstablishConnection, List and sqlExecute calls carry all database work here.
    ''' List returns a DataTable and is also used to run the insert in QuestionReportData.
    ''' </summary>
    Dim objDB As New CDBUtil

    ''' <summary>
    ''' The connection is set first because QuestionView queries through it. QuestionView runs on
    ''' postbacks too, so the checkbox markup is rebuilt before the page renders again. The
    ''' generated inputs carry no checked attribute, so earlier ticks come back cleared after each
    ''' postback.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        objCnn = objDB.EstablishConnection()
        QuestionView()
        If Page.IsPostBack = False Then
            ' Binding comes first so that each SelectedValue below is checked against real items;
            ' setting a value that no item holds raises an error.
            DateDropdonwlist()
            ' CStr gives unpadded numbers such as "5" or "12", so the day, month and year lists
            ' must hold values in that same form for today's date to be selected. The end
            ' selection starts on the same day, giving a one-day range.
            ddlSDay.SelectedValue = CStr(DateTime.Now.Day)
            ddlSMonth.SelectedValue = CStr(DateTime.Now.Month)
            ddlSYear.SelectedValue = CStr(DateTime.Now.Year)
            ddlEDay.SelectedValue = CStr(DateTime.Now.Day)
            ddlEMonth.SelectedValue = CStr(DateTime.Now.Month)
            ddlEYear.SelectedValue = CStr(DateTime.Now.Year)
            ' Runs only on first load, so the shop list is not rebound on postbacks. If the
            ' session holds no StaffID, CInt of Nothing yields 0 and the shop query runs for staff
            ' 0.
            ShowProductLevel(CInt(Session("StaffID")))
        End If
    End Sub

    ''' <summary>
    ''' Fills the shop list with the product levels the staff member can reach, leaving out levels 1
    ''' and 2. Both branches bind the same way; only an empty result adds a placeholder item.
    ''' </summary>
    Private Sub ShowProductLevel(ByVal StaffID As Integer)
        Dim dt As DataTable = ListShop(CStr(StaffID), "1,2")
        If dt.Rows.Count > 0 Then
            ddlProductLevel.DataTextField = "ShopName"
            ddlProductLevel.DataValueField = "ProductLevelID"
            ddlProductLevel.DataSource = dt
            ddlProductLevel.DataBind()
        Else
            ddlProductLevel.DataTextField = "ShopName"
            ddlProductLevel.DataValueField = "ProductLevelID"
            ddlProductLevel.DataSource = dt
            ddlProductLevel.DataBind()
            ' The placeholder takes value -1. When it is submitted, QuestionReportData sees ShopID
            ' -1, its ShopID > 0 test fails, and no shop condition is added to the sales query.
            ddlProductLevel.Items.Insert(0, "--- No Shop ---")
            ddlProductLevel.Items(0).Value = "-1"
        End If
    End Sub
    ''' <summary>
    ''' Renders one block per question that has at least one option, each holding a scrolling list
    ''' of option checkboxes. Every checkbox of the question at row index j in QuestionData is named
    ''' QDDj and has its OptionID as its value, so the browser posts the ticked IDs as one
    ''' comma-joined field. btnViewReport_Click finds the groups by the same row index, not by
    ''' QDDID. A question without options is skipped but still uses its index, so names can have
    ''' gaps, such as QDD0 and QDD2 with no QDD1.
    ''' </summary>
    Private Sub QuestionView()
        Dim dtQuestion As DataTable = QuestionData()
        ' An empty argument adds no IN clause, so every option of every undeleted question is
        ' loaded once and then filtered in memory per question.
        Dim dtQuestionOption As DataTable = QuestionOption("")
        Dim strFillter As String = ""
        Dim drQuestionOption() As DataRow
        Dim strHTML As String = ""

        strHTML = "<div style=""float:left; width:100%;"">"
        If dtQuestion.Rows.Count > 0 Then
            For j As Integer = 0 To dtQuestion.Rows.Count - 1
                ' DataTable.Select filter such as QDDID=7 picks this question's options from the
                ' preloaded table.
                strFillter = "QDDID=" & dtQuestion.Rows(j)("QDDID")
                drQuestionOption = dtQuestionOption.Select(strFillter)
                ' GetUpperBound(0) is -1 for an empty result array, so this test means at least
                ' one option row matched.
                If drQuestionOption.GetUpperBound(0) >= 0 Then
                    strHTML = strHTML + "<div style=""float:left; width:200px;"">"
                    strHTML = strHTML + "<table class=""uiInfoTable"">"
                    strHTML = strHTML + "<tbody>"
                    strHTML = strHTML + "<tr>"
                    strHTML = strHTML + "<td colspan=""2"" class=""data"">"
                    strHTML = strHTML & "<span>" & dtQuestion.Rows(j)("QDDName") & "</span>"
                    strHTML = strHTML + "</td>"
                    strHTML = strHTML + "</tr>"
                    strHTML = strHTML + "<tr>"
                    strHTML = strHTML + "<td colspan=""2"" class=""data"">"
                    ' The links hand the whole same-named checkbox group document.form1.QDDj to
                    ' the client functions CheckAll and UnCheckAll. They therefore depend on the
                    ' page form being named form1 and on those functions being present in the
                    ' page.
                    strHTML = strHTML + "<div style=""float:left; width:200px; text-align:left;""><span class=""text""><a href=""#"" onClick=""CheckAll(document.form1.QDD" & j & ")"">Select All</a> - <a href=""#"" onClick=""UnCheckAll(document.form1.QDD" & j & ")"">Clear All</a></div>"
                    strHTML = strHTML + "</td>"
                    strHTML = strHTML + "</tr>"
                    strHTML = strHTML + "<tr>"
                    strHTML = strHTML + "<td colspan=""2"" class=""data"">"
                    ' Panel_j wraps the options in a fixed 100px box that scrolls when a question
                    ' has many options.
                    strHTML = strHTML + "<div id=""Panel_" & j & """ style=""border-width:1px;border-style:solid;height:100px;overflow:auto;margin-left:2px;""> "
                    strHTML = strHTML & "<table id=""QDD" & j & """ class=""Text"" border=""0"">"
                    For i As Integer = 0 To drQuestionOption.Length - 1
                        strHTML = strHTML + "<tr>"
                        ' The id QDOi restarts at 0 for each question. Grouping and posting rely
                        ' only on the name QDDj, and the value carries the OptionID that
                        ' QuestionValueList1 later parses.
                        strHTML = strHTML + "<td><input id=""QDO" & i & """ type=""checkbox"" name=""QDD" & j & """ value=""" & drQuestionOption(i)("OptionID") & """/><label>" & drQuestionOption(i)("OptionName") & "</label></td> "
                        strHTML = strHTML + "</tr>"
                    Next
                    strHTML = strHTML + "</table>"
                    strHTML = strHTML + "</div>"
                    strHTML = strHTML + "</td>"
                    strHTML = strHTML + "</tr>"
                    strHTML = strHTML + "</tbody>"
                    strHTML = strHTML + "</table>"
                    strHTML = strHTML + "</div>"
                End If
            Next
        Else
            ' Shown in red in place of any question block when QuestionDefineData has no undeleted
            ' rows.
            strHTML = strHTML + "<span class=""redText"">ไม่พบคำถามในระบบ</span>"
        End If
        strHTML = strHTML + "</div>"
        ' QDDCondition receives the markup as raw HTML, not as server controls, so the ticked
        ' values come back only through Request.Form.
        QDDCondition.InnerHtml = strHTML
    End Sub
    'OptionID1= 2,3,4
    'OptionID2=4,5,6
    Public Function QuestionValueList1(ByVal QDDID As String) As String
        ' Returns the comma list of ticked option IDs for one checkbox group name, or "" when the
        ' group posted nothing. Browsers send one field per ticked box, and Request.Form joins
        ' same-named values with commas, for example "4,5,6". Each piece is kept only if
        ' Integer.TryParse accepts it, and it is rewritten from the parsed number, so "4, 05,x"
        ' becomes "4,5". An unticked group is absent from the form, which also yields "".
        Dim Str As String = ""
        If Not Request.Form(QDDID) Is Nothing Then
            Dim strValueList As String = Request.Form(QDDID)
            Dim strarrValue() As String = strValueList.Split(",")
            Dim intValue As Integer
            For i As Integer = 0 To strarrValue.Length - 1
                ' Pieces that fail to parse are dropped silently, with no message, and the rest
                ' keep their posted order.
                If Integer.TryParse(strarrValue(i), intValue) Then
                    If Str = "" Then
                        Str = intValue.ToString()
                    Else
                        Str = Str + "," + intValue.ToString()
                    End If
                End If
            Next
        End If
        Return Str
    End Function
    ''' <summary>
    ''' Produces the report. It resolves the date range, gathers the ticked questions in row order,
    ''' and fetches totals grouped by their answers. It then expands every combination of ticked
    ''' options into rows of dtPrepairData and copies those into dtResult with percentage columns
    ''' and a summary row before binding gResult. Row indexes here must match the ones QuestionView
    ''' used when rendering, so both depend on QuestionData returning its rows in the same order
    ''' each time.
    ''' </summary>
    Protected Sub btnViewReport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnViewReport.Click
        Dim dtQuestion As DataTable = QuestionData()
        Dim dtQuestionOption As DataTable = QuestionOption("")
        Dim strSearch As String = ""
        Dim ds As New DataSet
        Dim strQuestionOption As String = ""
        Dim strOptionIDList As String = ""
        Dim StartDate As Date
        Dim EndDate As Date
        Dim strOptionList As String
        Dim dr As DataRow
        Dim dt As DataTable
        Dim dtPrepairData As DataTable
        Dim dtResult As DataTable
        Dim strarrQDDID() As String
        Dim intQDDID() As Integer
        Dim strarrOptionID() As String
        Dim strarrOptionID1() As String
        Dim strarrOptionID2() As String
        Dim strarrOptionID3() As String
        Dim strarrOptionID4() As String
        Dim drOption() As DataRow
        Dim i, j, z, u, v, w As Integer
        Dim dtQuestionSelect As DataTable
        Dim strfillterData As String
        Dim drRecord() As DataRow
        Dim iNumber As Integer = 0
        Dim strProductGroupCode As String
        ' A day that the month lacks, such as day 31 of a 30-day month, becomes its last day.
        StartDate = New Date(ddlSYear.SelectedValue, ddlSMonth.SelectedValue, Math.Min(CInt(ddlSDay.SelectedValue), Date.DaysInMonth(ddlSYear.SelectedValue, ddlSMonth.SelectedValue)))
        ' The end date is clamped the same way. Nothing orders the two dates, so an end before the
        ' start makes the SaleDate range in QuestionReportData match no sales.
        EndDate = New Date(ddlEYear.SelectedValue, ddlEMonth.SelectedValue, Math.Min(CInt(ddlEDay.SelectedValue), Date.DaysInMonth(ddlEYear.SelectedValue, ddlEMonth.SelectedValue)))
        ' ReDim Preserve to upper bound -1 gives zero-length arrays, so Length starts at 0 and
        ' each later ReDim Preserve x(x.Length) appends exactly one slot at index Length - 1.
        ReDim Preserve strarrQDDID(-1)
        ReDim Preserve intQDDID(-1)
        Dim dr1 As DataRow
        Dim TotalItemAll As Integer
        Dim TotalBillAll As Integer
        Dim TotalPriceAll As Decimal
        Dim TotalAvgPerHeadAll As Decimal
        Dim TotalItemPerBillAll As Integer

        ' Grand totals across all matched detail rows. They become the denominators of the percent
        ' columns and the figures of the summary line.
        TotalItemAll = 0
        TotalBillAll = 0
        TotalPriceAll = 0
        TotalAvgPerHeadAll = 0
        TotalItemPerBillAll = 0
        ' Walks questions by row index i, matching the QDDi names QuestionView gave the groups.
        ' Each question with ticks appends its QDDID to intQDDID and its option list to
        ' strarrQDDID at the same position, and all lists are merged into strOptionIDList. For
        ' example, ticks 4,5 in row 0 and 9 in row 2 give two entries, lists "4,5" and "9", and
        ' the merged "4,5,9".
        For i = 0 To dtQuestion.Rows.Count - 1
            strSearch = "QDD"
            strSearch &= i
            ' QuestionValueList1 re-reads Request.Form on each of its calls here, and all of them
            ' return the same text within one request.
            If QuestionValueList1(strSearch) <> "" Then
                ' The QDDID goes in first and its option list second, both at the new last index,
                ' which keeps the two arrays aligned by position.
                ReDim Preserve intQDDID(intQDDID.Length)
                intQDDID(intQDDID.Length - 1) = CInt(dtQuestion.Rows(i)("QDDID"))
                ReDim Preserve strarrQDDID(strarrQDDID.Length)
                strarrQDDID(strarrQDDID.Length - 1) = QuestionValueList1(strSearch)

                If strOptionIDList = "" Then
                    strOptionIDList = QuestionValueList1(strSearch)
                Else
                    strOptionIDList = strOptionIDList + "," + QuestionValueList1(strSearch)
                End If
            End If
        Next

        ' With no ticked option anywhere, the handler writes a message into the result header and
        ' stops before any report query runs.
        If strOptionIDList = "" Then
            ResultHeaderText.InnerHtml = "ต้องเลือกคำถามอย่างน้อย 1 คำถาม"
            Exit Sub
        End If
        strProductGroupCode = ""
        ' Text stored for the selected shop, which QuestionReportData places inside NOT IN(...) to
        ' leave product groups out; "" means nothing is excluded. The placeholder shop gives
        ' CInt("-1"), so the lookup runs with KeyID -1.
        strProductGroupCode = ListFilterProductGroup(CInt(ddlProductLevel.SelectedValue))
        ' The dates pass through DbUtils.FormatDate and are spliced straight into the SQL
        ' comparison, so its output must already be a complete SQL date literal. The returned
        ' table has one column OptionID<QDDID> per ticked question, plus summed TotalBill,
        ' TotalItem and TotalPrice.
        dt = QuestionReportData(CInt(ddlProductLevel.SelectedValue), DbUtils.FormatDate(StartDate), DbUtils.FormatDate(EndDate), intQDDID, strProductGroupCode)
        ' PrepairColumn supplies both work tables in one DataSet, and they are fetched back by
        ' name.
        ds = PrepairColumn()
        dtPrepairData = ds.Tables("dtPrepairData")
        dtResult = ds.Tables("dtResult")
        strOptionList = ""

        ' Each case nests one loop per ticked question, in the order collected above, so only one
        ' to five questions are handled. Six or more match no case, leave dtPrepairData empty and
        ' end in the no-result grid. Every option of the first question first adds a header row
        ' whose TotalItem is the marker "-1", then detail rows for each combination with the later
        ' questions.
        Select Case intQDDID.Length
            Case 1
                ' Split on a list without a comma would also give a one-item array, so both
                ' branches produce the same array: "4,5" becomes {"4","5"} and "9" becomes {"9"}.
                If strarrQDDID(0).IndexOf(",") >= 0 Then
                    strOptionList = strarrQDDID(0)
                    strarrOptionID = strOptionList.Split(",")
                Else
                    ReDim Preserve strarrOptionID(-1)
                    ReDim Preserve strarrOptionID(strarrOptionID.Length)
                    strarrOptionID(strarrOptionID.Length - 1) = strarrQDDID(0)
                End If
                ' Case 1 differs from the deeper cases in two ways. NO is the option's position in
                ' the list, not a running number. An option with no matching sales adds only its
                ' header row, with no zero detail row.
                For i = 0 To strarrOptionID.Length - 1
                    'Data Option 
                    dr = dtPrepairData.NewRow()
                    ' The header label joins the names of every option row with this OptionID,
                    ' using ", ". It is stored in NO, which RowDataBound later stretches across
                    ' the whole row.
                    strfillterData = "OptionID=" + strarrOptionID(i).ToString() + ""
                    drOption = dtQuestionOption.Select(strfillterData)
                    strQuestionOption = ""
                    If drOption.GetUpperBound(0) >= 0 Then
                        For k As Integer = 0 To drOption.Length - 1
                            If strQuestionOption = "" Then
                                strQuestionOption = drOption(k)("OptionName")
                            Else
                                strQuestionOption += ", " + drOption(k)("OptionName")
                            End If
                        Next
                    End If
                    ' The work table's columns are all strings, so the header is recognised later
                    ' only by TotalItem holding the text "-1"; its other fields stay empty.
                    dr("NO") = strQuestionOption
                    dr("QuestionName") = ""
                    dr("TotalItem") = "-1"
                    dr("TotalBill") = ""
                    dr("TotalPrice") = ""
                    dr("AvgPerHead") = ""
                    dr("ItemPerBill") = ""
                    dtPrepairData.Rows.Add(dr)
                    If strarrOptionID(i).ToString() = "" Then
                        Exit For
                    End If
                    ' The dt columns are named after the QDDID, so question 7 with option 4 gives
                    ' the filter OptionID7=4. Because dt is grouped by exactly the ticked OptionID
                    ' columns, a filter naming all of them matches at most one row. Sales with no
                    ' recorded answer carry a null there and never match.
                    strfillterData = "OptionID" + intQDDID(0).ToString() + "=" + strarrOptionID(i).ToString()
                    drRecord = dt.Select(strfillterData)
                    If drRecord.GetUpperBound(0) >= 0 Then
                        For z = 0 To drRecord.Length - 1
                            dr = dtPrepairData.NewRow()
                            ' For example, the second ticked option gets NO 2.
                            dr("NO") = i + 1
                            strfillterData = "OptionID=" + strarrOptionID(i).ToString()
                            drOption = dtQuestionOption.Select(strfillterData)
                            If drOption.GetUpperBound(0) >= 0 Then
                                dr("QuestionName") = drOption(0)("OptionName")
                            End If
                            dr("TotalItem") = drRecord(z)("TotalItem")
                            dr("TotalBill") = drRecord(z)("TotalBill")
                            ' Measures per row: AvgPerHead is price per bill and ItemPerBill is
                            ' items per bill, where TotalBill counts transactions. A row with
                            ' TotalPrice 1500, TotalBill 3 and TotalItem 7 shows 1,500.00, 500.00
                            ' and 2.33 under a culture using comma grouping and a dot decimal.
                            dr("TotalPrice") = Format((drRecord(z)("TotalPrice")), "#,##0.00")
                            dr("AvgPerHead") = Format((drRecord(z)("TotalPrice") / drRecord(z)("TotalBill")), "#,##0.00")
                            dr("ItemPerBill") = Format((drRecord(z)("TotalItem") / drRecord(z)("TotalBill")), "#,##0.00")
                            TotalItemAll = TotalItemAll + drRecord(z)("TotalItem")
                            TotalBillAll = TotalBillAll + drRecord(z)("TotalBill")
                            TotalPriceAll = TotalPriceAll + drRecord(z)("TotalPrice")
                            TotalAvgPerHeadAll = TotalAvgPerHeadAll + (drRecord(z)("TotalPrice") / drRecord(z)("TotalBill"))
                            TotalItemPerBillAll = TotalItemPerBillAll + (drRecord(z)("TotalItem") / drRecord(z)("TotalBill"))
                            dtPrepairData.Rows.Add(dr)
                        Next
                    End If
                Next

            ' Two questions: the outer loop walks the options of the first and the inner loop
            ' those of the second, while iNumber counts detail rows across the whole report. With
            ' options {4,5} and {8,9}, the rows come out as header 4, 1 (4,8), 2 (4,9), header 5,
            ' 3 (5,8), 4 (5,9).
            Case 2
                If strarrQDDID(0).IndexOf(",") >= 0 Then
                    strOptionList = strarrQDDID(0)
                    strarrOptionID = strOptionList.Split(",")
                Else
                    ReDim Preserve strarrOptionID(-1)
                    ReDim Preserve strarrOptionID(strarrOptionID.Length)
                    strarrOptionID(strarrOptionID.Length - 1) = strarrQDDID(0)
                End If
                For i = 0 To strarrOptionID.Length - 1
                    ' The second question's array is rebuilt on every outer pass, and each rebuild
                    ' gives the same items.
                    If strarrQDDID(1).IndexOf(",") >= 0 Then
                        strOptionList = strarrQDDID(1)
                        strarrOptionID1 = strOptionList.Split(",")
                    Else
                        ReDim Preserve strarrOptionID1(-1)
                        ReDim Preserve strarrOptionID1(strarrOptionID1.Length)
                        strarrOptionID1(strarrOptionID1.Length - 1) = strarrQDDID(1)
                    End If
                    'Data Option 
                    dr = dtPrepairData.NewRow()
                    strfillterData = "OptionID=" + strarrOptionID(i).ToString() + ""
                    drOption = dtQuestionOption.Select(strfillterData)
                    strQuestionOption = ""
                    If drOption.GetUpperBound(0) >= 0 Then
                        For k As Integer = 0 To drOption.Length - 1
                            If strQuestionOption = "" Then
                                strQuestionOption = drOption(k)("OptionName")
                            Else
                                strQuestionOption += ", " + drOption(k)("OptionName")
                            End If
                        Next
                    End If
                    dr("NO") = strQuestionOption
                    dr("QuestionName") = ""
                    dr("TotalItem") = "-1"
                    dr("TotalBill") = ""
                    dr("TotalPrice") = ""
                    dr("AvgPerHead") = ""
                    dr("ItemPerBill") = ""
                    dtPrepairData.Rows.Add(dr)
                    For j = 0 To strarrOptionID1.Length - 1
                        If strarrOptionID(i).ToString() = "" Or strarrOptionID1(j).ToString() = "" Then
                            Exit For
                        End If
                        ' Both keys must match, for example OptionID7=4 AND OptionID9=8, which
                        ' picks that pair's single grouped row if any sale answered both ways.
                        strfillterData = "OptionID" + intQDDID(0).ToString() + "=" + strarrOptionID(i).ToString() + " AND OptionID" + intQDDID(1).ToString() + "=" + strarrOptionID1(j).ToString()
                        drRecord = dt.Select(strfillterData)
                        If drRecord.GetUpperBound(0) >= 0 Then
                            For z = 0 To drRecord.Length - 1
                                dr = dtPrepairData.NewRow()
                                ' The detail label collects the names of the combined options with
                                ' one IN filter. The names follow the order in which Select
                                ' returns the option rows, which need not be the order of the
                                ' questions.
                                strfillterData = "OptionID IN(" + strarrOptionID(i).ToString() + "," + strarrOptionID1(j).ToString() + ")"
                                drOption = dtQuestionOption.Select(strfillterData)
                                strQuestionOption = ""
                                If drOption.GetUpperBound(0) >= 0 Then
                                    For k As Integer = 0 To drOption.Length - 1
                                        If strQuestionOption = "" Then
                                            strQuestionOption = drOption(k)("OptionName")
                                        Else
                                            strQuestionOption += ", " + drOption(k)("OptionName")
                                        End If
                                    Next
                                End If
                                iNumber = iNumber + 1
                                dr("NO") = iNumber
                                dr("QuestionName") = strQuestionOption
                                dr("TotalItem") = drRecord(z)("TotalItem")
                                dr("TotalBill") = drRecord(z)("TotalBill")
                                dr("TotalPrice") = Format((drRecord(z)("TotalPrice")), "#,##0.00")
                                dr("AvgPerHead") = Format((drRecord(z)("TotalPrice") / drRecord(z)("TotalBill")), "#,##0.00")
                                dr("ItemPerBill") = Format((drRecord(z)("TotalItem") / drRecord(z)("TotalBill")), "#,##0.00")
                                TotalItemAll = TotalItemAll + drRecord(z)("TotalItem")
                                TotalBillAll = TotalBillAll + drRecord(z)("TotalBill")
                                TotalPriceAll = TotalPriceAll + drRecord(z)("TotalPrice")
                                TotalAvgPerHeadAll = TotalAvgPerHeadAll + (drRecord(z)("TotalPrice") / drRecord(z)("TotalBill"))
                                TotalItemPerBillAll = TotalItemPerBillAll + (drRecord(z)("TotalItem") / drRecord(z)("TotalBill"))
                                dtPrepairData.Rows.Add(dr)
                            Next
                        Else
                            ' A combination with no sales still gets a numbered row with zero
                            ' measures, so every pair appears and the numbering covers all
                            ' combinations.
                            dr = dtPrepairData.NewRow()
                            strfillterData = "OptionID IN(" + strarrOptionID(i).ToString() + "," + strarrOptionID1(j).ToString() + ")"
                            drOption = dtQuestionOption.Select(strfillterData)
                            strQuestionOption = ""
                            If drOption.GetUpperBound(0) >= 0 Then
                                For k As Integer = 0 To drOption.Length - 1
                                    If strQuestionOption = "" Then
                                        strQuestionOption = drOption(k)("OptionName")
                                    Else
                                        strQuestionOption += ", " + drOption(k)("OptionName")
                                    End If
                                Next
                            End If
                            iNumber = iNumber + 1
                            dr("NO") = iNumber
                            dr("QuestionName") = strQuestionOption
                            dr("TotalItem") = 0
                            dr("TotalBill") = 0
                            dr("TotalPrice") = Format((0), "#,##0.00")
                            dr("AvgPerHead") = 0
                            dr("ItemPerBill") = 0
                            dtPrepairData.Rows.Add(dr)
                        End If
                    Next
                Next

            ' Three questions add a third nested level with the same header, detail and zero-row
            ' pattern. Ticking 2, 3 and 2 options gives 2 header rows and 2 by 3 by 2, that is 12,
            ' numbered rows.
            Case 3
                If strarrQDDID(0).IndexOf(",") >= 0 Then
                    strOptionList = strarrQDDID(0)
                    strarrOptionID = strOptionList.Split(",")
                Else
                    ReDim Preserve strarrOptionID(-1)
                    ReDim Preserve strarrOptionID(strarrOptionID.Length)
                    strarrOptionID(strarrOptionID.Length - 1) = strarrQDDID(0)
                End If
                For i = 0 To strarrOptionID.Length - 1
                    If strarrQDDID(1).IndexOf(",") >= 0 Then
                        strOptionList = strarrQDDID(1)
                        strarrOptionID1 = strOptionList.Split(",")
                    Else
                        ReDim Preserve strarrOptionID1(-1)
                        ReDim Preserve strarrOptionID1(strarrOptionID1.Length)
                        strarrOptionID1(strarrOptionID1.Length - 1) = strarrQDDID(1)
                    End If
                    'Data Option 
                    dr = dtPrepairData.NewRow()
                    strfillterData = "OptionID=" + strarrOptionID(i).ToString() + ""
                    drOption = dtQuestionOption.Select(strfillterData)
                    strQuestionOption = ""
                    If drOption.GetUpperBound(0) >= 0 Then
                        For k As Integer = 0 To drOption.Length - 1
                            If strQuestionOption = "" Then
                                strQuestionOption = drOption(k)("OptionName")
                            Else
                                strQuestionOption += ", " + drOption(k)("OptionName")
                            End If
                        Next
                    End If
                    dr("NO") = strQuestionOption
                    dr("QuestionName") = ""
                    dr("TotalItem") = "-1"
                    dr("TotalBill") = ""
                    dr("TotalPrice") = ""
                    dr("AvgPerHead") = ""
                    dr("ItemPerBill") = ""
                    dtPrepairData.Rows.Add(dr)
                    For j = 0 To strarrOptionID1.Length - 1
                        ' The third list is rebuilt inside the second loop so it is ready for each
                        ' pair of outer options.
                        If strarrQDDID(2).IndexOf(",") >= 0 Then
                            strOptionList = strarrQDDID(2)
                            strarrOptionID2 = strOptionList.Split(",")
                        Else
                            ReDim Preserve strarrOptionID2(-1)
                            ReDim Preserve strarrOptionID2(strarrOptionID2.Length)
                            strarrOptionID2(strarrOptionID2.Length - 1) = strarrQDDID(2)
                        End If
                        For z = 0 To strarrOptionID2.Length - 1
                            If strarrOptionID(i).ToString() = "" Or strarrOptionID1(j).ToString() = "" Or strarrOptionID2(z).ToString() = "" Then
                                Exit For
                            End If
                            ' Filter with three keys, for example OptionID7=4 AND OptionID9=8 AND
                            ' OptionID12=15, again matching at most one grouped row.
                            strfillterData = "OptionID" + intQDDID(0).ToString() + "=" + strarrOptionID(i).ToString() + " AND OptionID" + intQDDID(1).ToString() + "=" + strarrOptionID1(j).ToString() + " AND OptionID" + intQDDID(2).ToString() + "=" + strarrOptionID2(z).ToString()
                            drRecord = dt.Select(strfillterData)
                            If drRecord.GetUpperBound(0) >= 0 Then
                                For u = 0 To drRecord.Length - 1
                                    dr = dtPrepairData.NewRow()
                                    strfillterData = "OptionID IN(" + strarrOptionID(i).ToString() + "," + strarrOptionID1(j).ToString() + "," + strarrOptionID2(z).ToString() + ")"
                                    drOption = dtQuestionOption.Select(strfillterData)
                                    strQuestionOption = ""
                                    If drOption.GetUpperBound(0) >= 0 Then
                                        For k As Integer = 0 To drOption.Length - 1
                                            If strQuestionOption = "" Then
                                                strQuestionOption = drOption(k)("OptionName")
                                            Else
                                                strQuestionOption += ", " + drOption(k)("OptionName")
                                            End If
                                        Next
                                    End If
                                    iNumber = iNumber + 1
                                    dr("NO") = iNumber
                                    dr("QuestionName") = strQuestionOption
                                    dr("TotalItem") = drRecord(u)("TotalItem")
                                    dr("TotalBill") = drRecord(u)("TotalBill")
                                    dr("TotalPrice") = Format((drRecord(u)("TotalPrice")), "#,##0.00")
                                    dr("AvgPerHead") = Format((drRecord(u)("TotalPrice") / drRecord(u)("TotalBill")), "#,##0.00")
                                    dr("ItemPerBill") = Format((drRecord(u)("TotalItem") / drRecord(u)("TotalBill")), "#,##0.00")
                                    TotalItemAll = TotalItemAll + drRecord(u)("TotalItem")
                                    TotalBillAll = TotalBillAll + drRecord(u)("TotalBill")
                                    TotalPriceAll = TotalPriceAll + drRecord(u)("TotalPrice")
                                    TotalAvgPerHeadAll = TotalAvgPerHeadAll + (drRecord(u)("TotalPrice") / drRecord(u)("TotalBill"))
                                    TotalItemPerBillAll = TotalItemPerBillAll + (drRecord(u)("TotalItem") / drRecord(u)("TotalBill"))
                                    dtPrepairData.Rows.Add(dr)
                                Next
                            Else
                                dr = dtPrepairData.NewRow()
                                strfillterData = "OptionID IN(" + strarrOptionID(i).ToString() + "," + strarrOptionID1(j).ToString() + "," + strarrOptionID2(z).ToString() + ")"
                                drOption = dtQuestionOption.Select(strfillterData)
                                strQuestionOption = ""
                                If drOption.GetUpperBound(0) >= 0 Then
                                    For k As Integer = 0 To drOption.Length - 1
                                        If strQuestionOption = "" Then
                                            strQuestionOption = drOption(k)("OptionName")
                                        Else
                                            strQuestionOption += ", " + drOption(k)("OptionName")
                                        End If
                                    Next
                                End If
                                iNumber = iNumber + 1
                                dr("NO") = iNumber
                                dr("QuestionName") = strQuestionOption
                                dr("TotalItem") = 0
                                dr("TotalBill") = 0
                                dr("TotalPrice") = Format((0), "#,##0.00")
                                dr("AvgPerHead") = 0
                                dr("ItemPerBill") = 0
                                dtPrepairData.Rows.Add(dr)
                            End If
                        Next
                    Next
                Next

            ' Four questions: each level rebuilds the next list before looping over it. The detail
            ' and zero rows follow the two-question pattern, with a four-key filter and a four-ID
            ' label.
            Case 4
                If strarrQDDID(0).IndexOf(",") >= 0 Then
                    strOptionList = strarrQDDID(0)
                    strarrOptionID = strOptionList.Split(",")
                Else
                    ReDim Preserve strarrOptionID(-1)
                    ReDim Preserve strarrOptionID(strarrOptionID.Length)
                    strarrOptionID(strarrOptionID.Length - 1) = strarrQDDID(0)
                End If
                For i = 0 To strarrOptionID.Length - 1
                    If strarrQDDID(1).IndexOf(",") >= 0 Then
                        strOptionList = strarrQDDID(1)
                        strarrOptionID1 = strOptionList.Split(",")
                    Else
                        ReDim Preserve strarrOptionID1(-1)
                        ReDim Preserve strarrOptionID1(strarrOptionID1.Length)
                        strarrOptionID1(strarrOptionID1.Length - 1) = strarrQDDID(1)
                    End If
                    'Data Option 
                    dr = dtPrepairData.NewRow()
                    strfillterData = "OptionID=" + strarrOptionID(i).ToString() + ""
                    drOption = dtQuestionOption.Select(strfillterData)
                    strQuestionOption = ""
                    If drOption.GetUpperBound(0) >= 0 Then
                        For k As Integer = 0 To drOption.Length - 1
                            If strQuestionOption = "" Then
                                strQuestionOption = drOption(k)("OptionName")
                            Else
                                strQuestionOption += ", " + drOption(k)("OptionName")
                            End If
                        Next
                    End If
                    dr("NO") = strQuestionOption
                    dr("QuestionName") = ""
                    dr("TotalItem") = "-1"
                    dr("TotalBill") = ""
                    dr("TotalPrice") = ""
                    dr("AvgPerHead") = ""
                    dr("ItemPerBill") = ""
                    dtPrepairData.Rows.Add(dr)
                    For j = 0 To strarrOptionID1.Length - 1
                        If strarrQDDID(2).IndexOf(",") >= 0 Then
                            strOptionList = strarrQDDID(2)
                            strarrOptionID2 = strOptionList.Split(",")
                        Else
                            ReDim Preserve strarrOptionID2(-1)
                            ReDim Preserve strarrOptionID2(strarrOptionID2.Length)
                            strarrOptionID2(strarrOptionID2.Length - 1) = strarrQDDID(2)
                        End If

                        For z = 0 To strarrOptionID2.Length - 1
                            If strarrQDDID(3).IndexOf(",") >= 0 Then
                                strOptionList = strarrQDDID(3)
                                strarrOptionID3 = strOptionList.Split(",")
                            Else
                                ReDim Preserve strarrOptionID3(-1)
                                ReDim Preserve strarrOptionID3(strarrOptionID3.Length)
                                strarrOptionID3(strarrOptionID3.Length - 1) = strarrQDDID(3)
                            End If
                            For u = 0 To strarrOptionID3.Length - 1
                                If strarrOptionID(i).ToString() = "" Or strarrOptionID1(j).ToString() = "" Or strarrOptionID2(z).ToString() = "" Or strarrOptionID3(u).ToString() = "" Then
                                    Exit For
                                End If
                                ' The four-key filter on dt, as in the smaller cases, finds at
                                ' most one grouped row.
                                strfillterData = "OptionID" + intQDDID(0).ToString() + "=" + strarrOptionID(i).ToString() + " AND OptionID" + intQDDID(1).ToString() + "=" + strarrOptionID1(j).ToString() + " AND OptionID" + intQDDID(2).ToString() + "=" + strarrOptionID2(z).ToString() + " AND OptionID" + intQDDID(3).ToString() + "=" + strarrOptionID3(u).ToString()
                                drRecord = dt.Select(strfillterData)
                                If drRecord.GetUpperBound(0) >= 0 Then
                                    For v = 0 To drRecord.Length - 1
                                        dr = dtPrepairData.NewRow()
                                        strfillterData = "OptionID IN(" + strarrOptionID(i).ToString() + "," + strarrOptionID1(j).ToString() + "," + strarrOptionID2(z).ToString() + "," + strarrOptionID3(u).ToString() + ")"
                                        drOption = dtQuestionOption.Select(strfillterData)
                                        strQuestionOption = ""
                                        If drOption.GetUpperBound(0) >= 0 Then
                                            For k As Integer = 0 To drOption.Length - 1
                                                If strQuestionOption = "" Then
                                                    strQuestionOption = drOption(k)("OptionName")
                                                Else
                                                    strQuestionOption += ", " + drOption(k)("OptionName")
                                                End If
                                            Next
                                        End If
                                        iNumber = iNumber + 1
                                        dr("NO") = iNumber
                                        dr("QuestionName") = strQuestionOption
                                        dr("TotalItem") = drRecord(v)("TotalItem")
                                        dr("TotalBill") = drRecord(v)("TotalBill")
                                        dr("TotalPrice") = Format((drRecord(v)("TotalPrice")), "#,##0.00")
                                        dr("AvgPerHead") = Format((drRecord(v)("TotalPrice") / drRecord(v)("TotalBill")), "#,##0.00")
                                        dr("ItemPerBill") = Format((drRecord(v)("TotalItem") / drRecord(v)("TotalBill")), "#,##0.00")
                                        TotalItemAll = TotalItemAll + drRecord(v)("TotalItem")
                                        TotalBillAll = TotalBillAll + drRecord(v)("TotalBill")
                                        TotalPriceAll = TotalPriceAll + drRecord(v)("TotalPrice")
                                        TotalAvgPerHeadAll = TotalAvgPerHeadAll + (drRecord(v)("TotalPrice") / drRecord(v)("TotalBill"))
                                        TotalItemPerBillAll = TotalItemPerBillAll + (drRecord(v)("TotalItem") / drRecord(v)("TotalBill"))
                                        dtPrepairData.Rows.Add(dr)
                                    Next
                                Else
                                    dr = dtPrepairData.NewRow()
                                    strfillterData = "OptionID IN(" + strarrOptionID(i).ToString() + "," + strarrOptionID1(j).ToString() + "," + strarrOptionID2(z).ToString() + "," + strarrOptionID3(u).ToString() + ")"
                                    drOption = dtQuestionOption.Select(strfillterData)
                                    strQuestionOption = ""
                                    If drOption.GetUpperBound(0) >= 0 Then
                                        For k As Integer = 0 To drOption.Length - 1
                                            If strQuestionOption = "" Then
                                                strQuestionOption = drOption(k)("OptionName")
                                            Else
                                                strQuestionOption += ", " + drOption(k)("OptionName")
                                            End If
                                        Next
                                    End If
                                    iNumber = iNumber + 1
                                    dr("NO") = iNumber
                                    dr("QuestionName") = strQuestionOption
                                    dr("TotalItem") = 0
                                    dr("TotalBill") = 0
                                    dr("TotalPrice") = Format((0), "#,##0.00")
                                    dr("AvgPerHead") = 0
                                    dr("ItemPerBill") = 0
                                    dtPrepairData.Rows.Add(dr)
                                End If
                            Next
                        Next
                    Next
                Next
            ' Five questions, the deepest case handled. The row count is the product of the option
            ' counts: three options on each question give 3 header rows and 243 numbered rows,
            ' each costing one Select on dt and one on the option table.
            Case 5
                If strarrQDDID(0).IndexOf(",") >= 0 Then
                    strOptionList = strarrQDDID(0)
                    strarrOptionID = strOptionList.Split(",")
                Else
                    ReDim Preserve strarrOptionID(-1)
                    ReDim Preserve strarrOptionID(strarrOptionID.Length)
                    strarrOptionID(strarrOptionID.Length - 1) = strarrQDDID(0)
                End If
                For i = 0 To strarrOptionID.Length - 1
                    If strarrQDDID(1).IndexOf(",") >= 0 Then
                        strOptionList = strarrQDDID(1)
                        strarrOptionID1 = strOptionList.Split(",")
                    Else
                        ReDim Preserve strarrOptionID1(-1)
                        ReDim Preserve strarrOptionID1(strarrOptionID1.Length)
                        strarrOptionID1(strarrOptionID1.Length - 1) = strarrQDDID(1)
                    End If
                    'Data Option 
                    dr = dtPrepairData.NewRow()
                    strfillterData = "OptionID=" + strarrOptionID(i).ToString() + ""
                    drOption = dtQuestionOption.Select(strfillterData)
                    strQuestionOption = ""
                    If drOption.GetUpperBound(0) >= 0 Then
                        For k As Integer = 0 To drOption.Length - 1
                            If strQuestionOption = "" Then
                                strQuestionOption = drOption(k)("OptionName")
                            Else
                                strQuestionOption += ", " + drOption(k)("OptionName")
                            End If
                        Next
                    End If
                    dr("NO") = strQuestionOption
                    dr("QuestionName") = ""
                    dr("TotalItem") = "-1"
                    dr("TotalBill") = ""
                    dr("TotalPrice") = ""
                    dr("AvgPerHead") = ""
                    dr("ItemPerBill") = ""
                    dtPrepairData.Rows.Add(dr)
                    For j = 0 To strarrOptionID1.Length - 1
                        If strarrQDDID(2).IndexOf(",") >= 0 Then
                            strOptionList = strarrQDDID(2)
                            strarrOptionID2 = strOptionList.Split(",")
                        Else
                            ReDim Preserve strarrOptionID2(-1)
                            ReDim Preserve strarrOptionID2(strarrOptionID2.Length)
                            strarrOptionID2(strarrOptionID2.Length - 1) = strarrQDDID(2)
                        End If

                        For z = 0 To strarrOptionID2.Length - 1
                            If strarrQDDID(3).IndexOf(",") >= 0 Then
                                strOptionList = strarrQDDID(3)
                                strarrOptionID3 = strOptionList.Split(",")
                            Else
                                ReDim Preserve strarrOptionID3(-1)
                                ReDim Preserve strarrOptionID3(strarrOptionID3.Length)
                                strarrOptionID3(strarrOptionID3.Length - 1) = strarrQDDID(3)
                            End If
                            For u = 0 To strarrOptionID3.Length - 1
                                If strarrQDDID(4).IndexOf(",") >= 0 Then
                                    strOptionList = strarrQDDID(4)
                                    strarrOptionID4 = strOptionList.Split(",")
                                Else
                                    ReDim Preserve strarrOptionID4(-1)
                                    ReDim Preserve strarrOptionID4(strarrOptionID4.Length)
                                    strarrOptionID4(strarrOptionID4.Length - 1) = strarrQDDID(4)
                                End If
                                For v = 0 To strarrOptionID4.Length - 1
                                    If strarrOptionID(i).ToString() = "" Or strarrOptionID1(j).ToString() = "" Or strarrOptionID2(z).ToString() = "" Or strarrOptionID3(u).ToString() = "" Or strarrOptionID4(v).ToString() = "" Then
                                        Exit For
                                    End If
                                    ' All five OptionID columns must match. A sale missing an
                                    ' answer to any ticked question holds a null in that column
                                    ' and is never counted here.
                                    strfillterData = "OptionID" + intQDDID(0).ToString() + "=" + strarrOptionID(i).ToString() + " AND OptionID" + intQDDID(1).ToString() + "=" + strarrOptionID1(j).ToString() + " AND OptionID" + intQDDID(2).ToString() + "=" + strarrOptionID2(z).ToString() + " AND OptionID" + intQDDID(3).ToString() + "=" + strarrOptionID3(u).ToString() + " AND OptionID" + intQDDID(4).ToString() + "=" + strarrOptionID4(v).ToString()
                                    drRecord = dt.Select(strfillterData)
                                    If drRecord.GetUpperBound(0) >= 0 Then
                                        For w = 0 To drRecord.Length - 1

                                            dr = dtPrepairData.NewRow()
                                            strfillterData = "OptionID IN(" + strarrOptionID(i).ToString() + "," + strarrOptionID1(j).ToString() + "," + strarrOptionID2(z).ToString() + "," + strarrOptionID3(u).ToString() + "," + strarrOptionID4(v).ToString() + ")"
                                            drOption = dtQuestionOption.Select(strfillterData)
                                            strQuestionOption = ""
                                            If drOption.GetUpperBound(0) >= 0 Then
                                                For k As Integer = 0 To drOption.Length - 1
                                                    If strQuestionOption = "" Then
                                                        strQuestionOption = drOption(k)("OptionName")
                                                    Else
                                                        strQuestionOption += ", " + drOption(k)("OptionName")
                                                    End If
                                                Next
                                            End If
                                            iNumber = iNumber + 1
                                            dr("NO") = iNumber
                                            dr("QuestionName") = strQuestionOption
                                            dr("TotalItem") = drRecord(w)("TotalItem")
                                            dr("TotalBill") = drRecord(w)("TotalBill")
                                            dr("TotalPrice") = Format((drRecord(w)("TotalPrice")), "#,##0.00")
                                            dr("AvgPerHead") = Format((drRecord(w)("TotalPrice") / drRecord(w)("TotalBill")), "#,##0.00")
                                            dr("ItemPerBill") = Format((drRecord(w)("TotalItem") / drRecord(w)("TotalBill")), "#,##0.00")
                                            TotalItemAll = TotalItemAll + drRecord(w)("TotalItem")
                                            TotalBillAll = TotalBillAll + drRecord(w)("TotalBill")
                                            TotalPriceAll = TotalPriceAll + drRecord(w)("TotalPrice")
                                            TotalAvgPerHeadAll = TotalAvgPerHeadAll + (drRecord(w)("TotalPrice") / drRecord(w)("TotalBill"))
                                            TotalItemPerBillAll = TotalItemPerBillAll + (drRecord(w)("TotalItem") / drRecord(w)("TotalBill"))
                                            dtPrepairData.Rows.Add(dr)
                                        Next
                                    Else
                                        dr = dtPrepairData.NewRow()
                                        strfillterData = "OptionID IN(" + strarrOptionID(i).ToString() + "," + strarrOptionID1(j).ToString() + "," + strarrOptionID2(z).ToString() + "," + strarrOptionID3(u).ToString() + "," + strarrOptionID4(v).ToString() + ")"
                                        drOption = dtQuestionOption.Select(strfillterData)
                                        strQuestionOption = ""
                                        If drOption.GetUpperBound(0) >= 0 Then
                                            For k As Integer = 0 To drOption.Length - 1
                                                If strQuestionOption = "" Then
                                                    strQuestionOption = drOption(k)("OptionName")
                                                Else
                                                    strQuestionOption += ", " + drOption(k)("OptionName")
                                                End If
                                            Next
                                        End If
                                        iNumber = iNumber + 1
                                        dr("NO") = iNumber
                                        dr("QuestionName") = strQuestionOption
                                        dr("TotalItem") = 0
                                        dr("TotalBill") = 0
                                        dr("TotalPrice") = Format((0), "#,##0.00")
                                        dr("AvgPerHead") = 0
                                        dr("ItemPerBill") = 0
                                        dtPrepairData.Rows.Add(dr)
                                    End If
                                Next
                            Next
                        Next
                    Next
                Next
        End Select
        Dim TotalAvgPerHead As Decimal = 0
        Dim TotalItemPerBill As Decimal = 0

        ' Copies the work rows into dtResult in order. A row whose TotalItem is the "-1" marker
        ' becomes an option header with LineType 0. Every other row becomes a detail row with
        ' LineType 1 and gains percent columns against the grand totals. A summary row with
        ' LineType 2 is added last, and only when there is at least one work row.
        If dtPrepairData.Rows.Count > 0 Then
            For i = 0 To dtPrepairData.Rows.Count - 1
                If dtPrepairData.Rows(i)("TotalItem") = "-1" Then
                    'Line Option
                    dr1 = dtResult.NewRow
                    ' For a header row, NO holds the option name written in the Select Case above.
                    dr1("NO") = dtPrepairData.Rows(i)("NO")
                    dr1("QuestionName") = ""
                    dr1("TotalItem") = ""
                    dr1("PercentItem") = ""
                    dr1("TotalBill") = ""
                    dr1("PercentBill") = ""
                    dr1("TotalPrice") = ""
                    dr1("PercentPrice") = ""
                    dr1("AvgPerHead") = ""
                    dr1("ItemPerBill") = ""
                    dr1("LineType") = 0
                    dtResult.Rows.Add(dr1)
                Else
                    'Line Detail
                    dr1 = dtResult.NewRow
                    dr1("NO") = dtPrepairData.Rows(i)("NO")
                    dr1("QuestionName") = dtPrepairData.Rows(i)("QuestionName")
                    dr1("TotalItem") = dtPrepairData.Rows(i)("TotalItem")
                    ' Share of the grand total. For example, 30 items out of 120 gives 25.00. A zero
                    ' grand total, when nothing matched, gives 0.00.
                    dr1("PercentItem") = Format(If(TotalItemAll = 0, 0, (dtPrepairData.Rows(i)("TotalItem") / TotalItemAll) * 100), "#,##0.00")
                    dr1("TotalBill") = dtPrepairData.Rows(i)("TotalBill")
                    ' Same share rule for bills, for example 3 bills out of 12 gives 25.00.
                    dr1("PercentBill") = Format(If(TotalBillAll = 0, 0, (dtPrepairData.Rows(i)("TotalBill") / TotalBillAll) * 100), "#,##0.00")
                    dr1("TotalPrice") = dtPrepairData.Rows(i)("TotalPrice")
                    dr1("PercentPrice") = Format(If(TotalPriceAll = 0, 0, (dtPrepairData.Rows(i)("TotalPrice") / TotalPriceAll) * 100), "#,##0.00")
                    dr1("AvgPerHead") = dtPrepairData.Rows(i)("AvgPerHead")
                    dr1("ItemPerBill") = dtPrepairData.Rows(i)("ItemPerBill")
                    ' gResult_RowDataBound styles only LineType 0 and 2, so detail rows keep the
                    ' grid's default look.
                    dr1("LineType") = 1
                    'Cal summation column 'AvgPerHead’ and ‘ItemPerBill
                    TotalAvgPerHead = TotalAvgPerHead + dtPrepairData.Rows(i)("AvgPerHead")
                    TotalItemPerBill = TotalItemPerBill + dtPrepairData.Rows(i)("ItemPerBill")
                    dtResult.Rows.Add(dr1)
                End If
            Next
            'Line Summary
            dr = dtResult.NewRow()

            ' The summary's label sits in NO, and RowDataBound stretches it over the QuestionName
            ' cell. Its percent cells are the fixed text 100%.
            dr("NO") = "รวมทั้งสิ้น"
            dr("QuestionName") = ""
            dr("TotalItem") = Format((TotalItemAll), "#,##0")
            dr("PercentItem") = "100%"
            dr("TotalBill") = Format((TotalBillAll), "#,##0")
            dr("PercentBill") = "100%"
            dr("TotalPrice") = Format((TotalPriceAll), "#,##0.00")
            dr("PercentPrice") = "100%"
            ' Summary averages are recomputed from the grand totals rather than averaged over
            ' rows: 3000 in price over 6 bills gives 500.00 however the rows split. With no bills
            ' they show 0.00 instead of dividing by zero.
            If TotalBillAll > 0 Then
                dr("AvgPerHead") = Format((TotalPriceAll / TotalBillAll), "#,##0.00")
                dr("ItemPerBill") = Format((TotalItemAll / TotalBillAll), "#,##0.00")
            Else
                dr("AvgPerHead") = Format((0), "#,##0.00")
                dr("ItemPerBill") = Format((0), "#,##0.00")
            End If
            ' LineType 2 selects the summary styling in gResult_RowDataBound.
            dr("LineType") = 2
            dtResult.Rows.Add(dr)
        End If
        'Data Question
        dtQuestionSelect = QuestionOption(strOptionIDList)
        Dim strQuestionShow As String = ""
        If dtQuestion.Rows.Count > 0 Then
            For j = 0 To dtQuestion.Rows.Count - 1

                strfillterData = "QDDID=" & dtQuestion.Rows(j)("QDDID")
                drOption = dtQuestionSelect.Select(strfillterData)
                strOptionList = ""
                If drOption.GetUpperBound(0) >= 0 Then
                    For k As Integer = 0 To drOption.Length - 1
                        If strOptionList = "" Then
                            strOptionList = drOption(k)("OptionName")
                        Else
                            strOptionList = strOptionList & "," & drOption(k)("OptionName")
                        End If
                    Next
                    If strQuestionShow = "" Then
                        strQuestionShow = "(" + strOptionList + ")"
                    Else
                        strQuestionShow = strQuestionShow + "," + "(" + strOptionList + ")"
                    End If
                End If
            Next
        End If
        ' dtResult is empty only when no case ran, that is, when more than five questions were
        ' ticked; ShowNoResultFound then shows a blank row instead. PrintReport is made visible
        ' only on this branch.
        If dtResult.Rows.Count > 0 Then
            gResult.DataSource = dtResult
            gResult.DataBind()
            PrintReport.Visible = True
        Else
            ShowNoResultFound(dtResult, gResult)
        End If
        ' Header text made of a fixed title, the shop's display text, and both dates written with
        ' full month names by the current culture.
        ResultHeaderText.InnerHtml = "รายงานวิเคราะห์ลูกค้า(ตามคำถาม-คำตอบ) " + ddlProductLevel.SelectedItem.Text + " <br/>(" + Format((StartDate), "d MMMM yyyy") + "-" + Format((EndDate), "d MMMM yyyy") + ")"
    End Sub
    ''' <summary>
    ''' Returns sales totals for one shop and date range, grouped by the answers given to each
    ''' question in QDDID. First, every sale is summed into one row per transaction with TotalBill
    ''' fixed at 1. Second, that table is left-joined once per question to QuestionDefineDetail,
    ''' giving a column OptionID&lt;QDDID&gt;. Third, the rows are summed by all those columns.
    ''' QDDID must hold at least one ID, since OptionID.Substring(1) needs the leading comma that
    ''' the loop adds.
    ''' </summary>
    Public Function QuestionReportData(ByVal ShopID As Integer, ByVal StartDate As String, ByVal EndDate As String, ByVal QDDID() As Integer, ByVal ProductGroupCode As String) As DataTable
        Dim strSqlWhere As String
        Dim i As Integer
        Dim strSqlFinal As String
        Dim strSqlDynamic As String
        Dim strSqlDynamicData As String = ""
        Dim strGroupBy As String = ""
        Dim strSqlResult As String
        Dim dt As DataTable
        Dim strFinal As String
        Dim OptionID As String = ""
        ' ShopID 0 or less, such as the -1 placeholder, adds no shop condition. strSqlWhere starts
        ' as Nothing, which VB string concatenation treats as empty text.
        If ShopID > 0 And IsNumeric(ShopID) Then
            strSqlWhere = strSqlWhere + " AND a.ShopID=" + ShopID.ToString()
        End If
        If StartDate <> "" And EndDate <> "" Then
            ' Both ends are inclusive, and both dates must be given for any date condition to
            ' apply.
            strSqlWhere = strSqlWhere + " AND (a.SaleDate >= " + StartDate + " AND a.SaleDate <=" + EndDate + ") "
        End If
        If ProductGroupCode <> "" Then
            ' ProductGroupCode goes inside NOT IN(...) as it is, so it must already be a valid SQL
            ' list, for example quoted codes separated by commas.
            strSqlWhere = strSqlWhere + " AND f.ProductGroupCode NOT IN(" + ProductGroupCode + ")"
        End If
        ' One row per TransactionID and ComputerID pair. TotalBill is the constant 1, so summing
        ' it later counts transactions, while TotalItem and TotalPrice sum Amount and SalePrice
        ' over the order lines that pass the fixed filters.
        strSqlDynamic = "select a.TransactionID,a.ComputerID,1 As TotalBill,SUM(b.Amount) As TotalItem,SUM(c.SalePrice) As TotalPrice from OrderTransaction a, OrderDetail b, OrderDiscountDetail c, ProductGroup f, ProductDept g, Products h  where a.TransactionID=b.TransactionID AND a.ComputerID=b.ComputerID AND b.OrderDetailID=c.OrderDetailID AND b.TransactionID=c.TransactionID AND b.ComputerID=c.ComputerID AND a.ReceiptID > 0 AND b.ProductSetType NOT IN (-1,-3) AND a.TransactionStatusID=2  AND f.ProductGroupID=g.ProductGroupID AND g.ProductDeptID=h.ProductDeptID AND h.ProductID=b.ProductID " + strSqlWhere + " group by a.TransactionID,a.ComputerID"
        strSqlResult = "a.TransactionID,a.ComputerID,a.TotalBill,a.TotalItem,a.TotalPrice"
        For i = 0 To QDDID.Length - 1
            ' For QDDID 7 this adds a7.OptionID As OptionID7 to the select, and a left join of
            ' QuestionDefineDetail as a7 limited to QDDID 7, so each question gets its own alias
            ' and output column. A transaction with two answers to one question joins twice, and
            ' its totals then count under each answer.
            strSqlResult = strSqlResult + ",a" & QDDID(i).ToString() & ".OptionID As OptionID" & QDDID(i).ToString()
            strSqlDynamicData = strSqlDynamicData + " left outer join QuestionDefineDetail a" & QDDID(i).ToString() & " ON a.TransactionID=a" & QDDID(i).ToString() & ".TransactionID AND a.ComputerID=a" & QDDID(i).ToString() & ".ComputerID AND a" & QDDID(i).ToString() & ".QDDID=" & QDDID(i).ToString()
            ' The same columns, comma-separated, form the ORDER BY of the insert's select.
            If strGroupBy = "" Then
                strGroupBy = strGroupBy + " a" & QDDID(i).ToString() & ".OptionID"

            Else
                strGroupBy = strGroupBy + " ,a" & QDDID(i).ToString() & ".OptionID"
            End If

        Next
        ' The work tables are temporary, so each request's connection has its own. They are
        ' dropped, created and filled in this order on the same connection.
        ' The final select reads TempQuestionData, so it must come after the insert.
        strFinal = "Drop temporary table If exists TempQuestionOrderData"
        objDB.sqlExecute(strFinal, objCnn)
        strFinal = "create temporary table TempQuestionOrderData " + strSqlDynamic
        ' CREATE TEMPORARY TABLE ... SELECT takes its columns from the per-transaction query, so
        ' TempQuestionOrderData holds TransactionID, ComputerID and the three measures.
        objDB.sqlExecute(strFinal, objCnn)

        objDB.sqlExecute("Drop temporary table If exists TempQuestionData", objCnn)
        ' TempQuestionData gets fixed measure columns plus one int column per question, declared
        ' to line up with the joined select.
        strFinal = "Create Temporary Table TempQuestionData(TransactionID int,ComputerID int,TotalBill int,TotalItem int,TotalPrice decimal(11,4)"
        For i = 0 To QDDID.Length - 1
            strFinal = strFinal + ",OptionID" + QDDID(i).ToString() + " int"
            ' For two questions, OptionID collects ",OptionID7,OptionID9". The leading comma fits
            ' after TotalPrice in the insert column list, and Substring(1) drops it wherever the
            ' list stands first.
            OptionID = OptionID + ",OptionID" + QDDID(i).ToString()
        Next
        strFinal = strFinal + "); "
        objDB.sqlExecute(strFinal, objCnn)
        strSqlFinal = "select " + strSqlResult + " from TempQuestionOrderData a " + strSqlDynamicData + " Order by " + strGroupBy
        Dim strSqlInsert As String
        strSqlInsert = "insert into TempQuestionData(TransactionID,ComputerID,TotalBill,TotalItem,TotalPrice" + OptionID + ")" + strSqlFinal
        ' List runs the INSERT ... SELECT here, and its returned table is not needed.
        objDB.List(strSqlInsert, objCnn)
        Dim strSqlSelectView As String
        ' Groups the per-transaction rows by every answer column, for example select
        ' OptionID7,OptionID9,sum(TotalBill)... group by OptionID7,OptionID9. The lower-case
        ' aliases totalitem and totalprice are still found as TotalItem and TotalPrice, because
        ' DataTable column lookup ignores case when the names are unique.
        strSqlSelectView = "select " + OptionID.Substring(1) + ",sum(TotalBill)as TotalBill,sum(totalitem)as totalitem,sum(totalprice)as totalprice from TempQuestionData group by " + OptionID.Substring(1)
        dt = objDB.List(strSqlSelectView, objCnn)
        Return dt
    End Function
    ''' <summary>
    ''' All undeleted questions, in the order the database returns them. That row order decides the
    ''' QDDj names in QuestionView and how btnViewReport_Click reads them back.
    ''' </summary>
    Public Function QuestionData() As DataTable
        Dim dt As DataTable
        dt = objDB.List("SELECT * FROM QuestionDefineData WHERE Deleted=0", objCnn)
        Return dt
    End Function
    ''' <summary>
    ''' Question and option rows joined, with QDDID, QDDName and OptionName on each row. "" loads
    ''' every option of the undeleted questions. Otherwise OptionID must be a comma list of
    ''' integers, as QuestionValueList1 produces, which is placed in an IN clause.
    ''' </summary>
    Public Function QuestionOption(ByVal OptionID As String) As DataTable
        Dim dt As DataTable
        Dim strSqlWhere As String = "SELECT qdd.QDDID,qdd.QDDName,qdd.QDDDisplayNameInFront,qdo.OptionID,qdo.OptionName FROM QuestionDefineData qdd INNER JOIN QuestionDefineOption qdo ON qdd.QDDID=qdo.QDDID WHERE qdd.Deleted=0"
        If OptionID <> "" Then
            strSqlWhere = strSqlWhere + " AND qdo.OptionID IN(" + OptionID + ")"
        End If
        dt = objDB.List(strSqlWhere, objCnn)
        Return dt
    End Function
    ''' <summary>
    ''' Reads the text value stored for the given shop under fixed property keys. Only the first row
    ''' counts, and no row or a null value returns "".
    ''' </summary>
    Public Function ListFilterProductGroup(ByVal ShopID As Integer) As String
        Dim PropertyValue As String = ""
        Dim dt As DataTable
        Dim strSqlWhere As String
        strSqlWhere = "select PropertyTextValue from Programpropertyvalue WHERE ProgramTypeID=2 And PropertyID=10 And KeyID=" & ShopID & " And PropertyValue=1"
        dt = objDB.List(strSqlWhere, objCnn)
        If dt.Rows.Count > 0 Then
            If IsDBNull(dt.Rows(0)("PropertyTextValue")) = False Then
                PropertyValue = dt.Rows(0)("PropertyTextValue")
            End If
        End If
        Return PropertyValue
    End Function
    ''' <summary>
    ''' Lists the product levels open to the staff member's role, each labelled Code:Name and
    ''' ordered by ProductLevelOrder. The inner join on ProductLevel means a staff member without
    ''' role access rows gets no rows, which makes ShowProductLevel add its placeholder.
    ''' </summary>
    Public Function ListShop(ByVal StaffID As String, ByVal NotProLevelID As String) As DataTable
        Dim strSqlWhere As String = ""
        Dim dt As DataTable
        strSqlWhere = "select p.ProductLevelID,concat(p.ProductLevelCode,':',p.ProductLevelName)as ShopName From Staffs s left outer join StaffRoleAccessInventory st on st.StaffRoleID=s.StaffRoleid inner  join ProductLevel p on st.ProductLevelID=p.ProductLevelId where StaffID =" + StaffID
        ' This is a string comparison. Under the default binary compare, "1,2" ranks above "-1"
        ' because '1' sorts after '-', so the exclusion is added; passing "" or "-1" leaves it
        ' out.
        If NotProLevelID > "-1" Then
            strSqlWhere = strSqlWhere + " and p.ProductLevelID not In(" + NotProLevelID + ")"
        End If
        strSqlWhere = strSqlWhere + " Order By ProductLevelOrder "
        dt = objDB.List(strSqlWhere, objCnn)
        Return dt
    End Function
    ''' <summary>
    ''' Builds the two empty work tables. Columns added by name alone are String typed, so every
    ''' number stored in them is text, including the "-1" marker and the LineType codes.
    ''' </summary>
    Public Function PrepairColumn() As DataSet
        Dim dt As New DataTable
        Dim dtPrepair As New DataTable
        Dim ds As New DataSet
        dt.TableName = "dtResult"
        dtPrepair.TableName = "dtPrepairData"

        dt.Columns.Clear()
        dt.Columns.Add("NO")
        dt.Columns.Add("QuestionName")
        dt.Columns.Add("TotalItem")
        dt.Columns.Add("PercentItem")
        dt.Columns.Add("TotalBill")
        dt.Columns.Add("PercentBill")
        dt.Columns.Add("TotalPrice")
        dt.Columns.Add("PercentPrice")
        dt.Columns.Add("AvgPerHead")
        dt.Columns.Add("ItemPerBill")
        dt.Columns.Add("LineType")

        dtPrepair.Columns.Clear()
        dtPrepair.Columns.Add("NO")
        dtPrepair.Columns.Add("QuestionName")
        dtPrepair.Columns.Add("TotalItem")
        dtPrepair.Columns.Add("TotalBill")
        dtPrepair.Columns.Add("TotalPrice")
        dtPrepair.Columns.Add("AvgPerHead")
        dtPrepair.Columns.Add("ItemPerBill")
        ds.Tables.Add(dt)
        ds.Tables.Add(dtPrepair)
        Return ds
    End Function
    'Show no data in table
    Private Sub ShowNoResultFound(ByVal source As DataTable, ByVal gv As GridView)
        ' Binding one blank row makes the grid render a row, and its cells are then cleared so it
        ' shows empty. The blank row's LineType is DBNull, which gResult_RowDataBound skips.
        source.Rows.Add(source.NewRow())
        gv.DataSource = source
        gv.DataBind()
        gv.Rows(0).Cells.Clear()
    End Sub
    ''' <summary>
    ''' Styles data rows by the LineType text set in btnViewReport_Click. 0 is an option header and
    ''' 2 the summary; other values keep the default styling.
    ''' </summary>
    Protected Sub gResult_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles gResult.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            If IsDBNull(DataBinder.Eval(e.Row.DataItem, "LineType")) = False Then
                ' LineType is stored as text, so CInt turns "0", "1" or "2" into the case value.
                Dim LineType As Integer = CInt(DataBinder.Eval(e.Row.DataItem, "LineType"))
                Select Case LineType
                    Case 0
                        'Line Option
                        e.Row.BackColor = Drawing.Color.White
                        e.Row.ForeColor = Drawing.Color.Black
                        e.Row.Font.Bold = True
                        e.Row.Cells(0).HorizontalAlign = HorizontalAlign.Left
                        ' The header label in cell 0 spans ten columns and cells 1 to 9 are
                        ' hidden, which assumes at least ten cells per row. The later #F0F0F0
                        ' background overrides the White set first.
                        e.Row.Cells(0).ColumnSpan = 10
                        For i As Integer = 1 To 9
                            e.Row.Cells(i).Visible = False
                        Next
                        e.Row.BackColor = Drawing.Color.FromName("#F0F0F0")
                    Case 2
                        'Line Summary
                        e.Row.BackColor = Drawing.Color.FromName("#EBEBEB")
                        e.Row.Font.Bold = True
                        ' The summary label spans the NO and QuestionName cells, and hiding cell 1
                        ' makes room for it.
                        e.Row.Cells(0).ColumnSpan = 2
                        For i As Integer = 1 To 1
                            e.Row.Cells(i).Visible = False
                        Next

                End Select
            End If

        End If
    End Sub
    ''' <summary>
    ''' Binds the day, month and year lists for both dates from the DropDownListDate helpers, using
    ''' each item's Text and Value properties. The start and end lists each get their own list
    ''' object. Page_Load must call this before selecting today's values.
    ''' </summary>
    Public Sub DateDropdonwlist()
        Dim listDay As List(Of DropDownListDate_Data) = DropDownListDate.Day()
        ddlSDay.DataTextField = "Text"
        ddlSDay.DataValueField = "Value"
        ddlSDay.DataSource = listDay
        ddlSDay.DataBind()
        Dim listDayEnd As List(Of DropDownListDate_Data) = DropDownListDate.Day()
        ddlEDay.DataTextField = "Text"
        ddlEDay.DataValueField = "Value"
        ddlEDay.DataSource = listDayEnd
        ddlEDay.DataBind()


        Dim listMonth As List(Of DropDownListDate_Data) = DropDownListDate.Month(2)
        ddlSMonth.DataTextField = "Text"
        ddlSMonth.DataValueField = "Value"
        ddlSMonth.DataSource = listMonth
        ddlSMonth.DataBind()
        Dim listMonthEnd As List(Of DropDownListDate_Data) = DropDownListDate.Month(2)
        ddlEMonth.DataTextField = "Text"
        ddlEMonth.DataValueField = "Value"
        ddlEMonth.DataSource = listMonthEnd
        ddlEMonth.DataBind()


        Dim listYear As List(Of DropDownListDate_Data) = DropDownListDate.Year(2, 5)
        ddlSYear.DataTextField = "Text"
        ddlSYear.DataValueField = "Value"
        ddlSYear.DataSource = listYear
        ddlSYear.DataBind()
        Dim listYearEnd As List(Of DropDownListDate_Data) = DropDownListDate.Year(2, 5)
        ddlEYear.DataTextField = "Text"
        ddlEYear.DataValueField = "Value"
        ddlEYear.DataSource = listYearEnd
        ddlEYear.DataBind()

    End Sub

End Class
