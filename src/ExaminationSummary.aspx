<%@ Page Language="C#" AutoEventWireup="false" Inherits="EMR_ExaminationSummary" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Examination Summary</title>
    <link rel="stylesheet" href="node_modules/jquery-ui/dist/themes/base/jquery-ui.min.css" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/jquery-ui/dist/jquery-ui.min.js"></script>
    <script>
        var subDivs = [];
        function InitializeDatePicker() {
            $('#txtFrmDate, #txtToDate').datepicker({ dateFormat: 'dd/mm/yy' });
        }
        function ShowError(title, message) {
            $('<div></div>').text(message).dialog({ title: title, modal: true });
        }
        // A visit's heading and the div its details load into when the heading is clicked.
        function CreateSubDiv(date, index, doctor, url) {
            var body = $('<div></div>');
            var head = $('<h3></h3>').text(date + ' - ' + doctor).css('cursor', 'pointer').click(function () { body.load(url); });
            subDivs.push({ index: index, parts: [head, body] });
        }
        // Puts each visit made by CreateSubDiv into its row of the repeater.
        function CreateDynamicDiv() {
            $.each(subDivs, function (i, div) { $('#divExm' + div.index).empty().append(div.parts); });
            subDivs = [];
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <div id="divTreatmentPacs" runat="server"></div>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                From <input type="text" id="txtFrmDate" runat="server" />
                To <input type="text" id="txtToDate" runat="server" />
                <input type="button" id="btnShow" runat="server" value="Show" />
                <div id="divTools">
                    <div id="divPeriod" runat="server">Period: <span id="lblFrom" runat="server"></span> to <span id="lblTo" runat="server"></span></div>
                    <input type="hidden" id="hdnPrintRights" runat="server" />
                </div>
                <div id="divContent">
                    <asp:Repeater ID="rptrExm" runat="server">
                        <ItemTemplate><div id="divExm<%# Container.ItemIndex %>"></div></ItemTemplate>
                    </asp:Repeater>
                </div>
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
