<%@ Page AutoEventWireup="false" CodeBehind="Question_Report.aspx.vb" Inherits="Questions_Question_Report" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>Question Report</title>
    <script type="text/javascript">
        // field is the question's checkbox, or the list of them when it has several options.
        function SetAll(field, checked) {
            if (field.length === undefined) { field = [field]; }
            for (var i = 0; i < field.length; i++) { field[i].checked = checked; }
        }
        function CheckAll(field) { SetAll(field, true); }
        function UnCheckAll(field) { SetAll(field, false); }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:Label ID="lbQuestionHeader" runat="server" Text="รายงานวิเคราะห์ลูกค้า(ตามคำถาม-คำตอบ)" Font-Bold="true" />
        <p>
            Shop: <asp:DropDownList ID="ddlProductLevel" runat="server" />
        </p>
        <p>
            From: <asp:DropDownList ID="ddlSDay" runat="server" />
            <asp:DropDownList ID="ddlSMonth" runat="server" />
            <asp:DropDownList ID="ddlSYear" runat="server" />
            To: <asp:DropDownList ID="ddlEDay" runat="server" />
            <asp:DropDownList ID="ddlEMonth" runat="server" />
            <asp:DropDownList ID="ddlEYear" runat="server" />
        </p>
        <div id="QDDCondition" runat="server"></div>
        <asp:UpdatePanel ID="UpdatePanel6" runat="server">
            <ContentTemplate>
                <p style="clear:both;">
                    <asp:Button ID="btnViewReport" runat="server" Text="View Report" />
                </p>
            </ContentTemplate>
        </asp:UpdatePanel>
        <asp:UpdateProgress ID="UpdateProgress1" runat="server">
            <ProgressTemplate><img id="img2" runat="server" alt="Loading..." /></ProgressTemplate>
        </asp:UpdateProgress>
        <asp:UpdatePanel ID="UpdatePanel7" runat="server">
            <ContentTemplate>
                <asp:Panel ID="P2" runat="server">
                    <div id="PrintReport" runat="server" visible="false">
                        <a href="javascript:window.print();">Print</a>
                    </div>
                    <div id="ResultHeaderText" runat="server"></div>
                    <asp:GridView ID="gResult" runat="server" AutoGenerateColumns="false">
                        <Columns>
                            <asp:BoundField DataField="NO" HeaderText="No." />
                            <asp:BoundField DataField="QuestionName" HeaderText="Answer" />
                            <asp:BoundField DataField="TotalItem" HeaderText="Items" />
                            <asp:BoundField DataField="PercentItem" HeaderText="% Items" />
                            <asp:BoundField DataField="TotalBill" HeaderText="Bills" />
                            <asp:BoundField DataField="PercentBill" HeaderText="% Bills" />
                            <asp:BoundField DataField="TotalPrice" HeaderText="Sales" />
                            <asp:BoundField DataField="PercentPrice" HeaderText="% Sales" />
                            <asp:BoundField DataField="AvgPerHead" HeaderText="Avg per Bill" />
                            <asp:BoundField DataField="ItemPerBill" HeaderText="Items per Bill" />
                        </Columns>
                    </asp:GridView>
                </asp:Panel>
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
