<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="salesposition.aspx.vb" Inherits="PharmacyStore_SalesPosition" %>

<!DOCTYPE html>
<html>
<head>
    <title>Sales Position</title>
    <style type="text/css">
        body { font-family: Arial, sans-serif; font-size: 13px; }
        .list { border-collapse: collapse; table-layout: fixed; width: 760px; }
        .list td, .list th { border: 1px solid #999; padding: 2px 4px; width: 80px; }
        .list td:first-child, .list th:first-child { width: 200px; }
    </style>
    <script type="text/javascript">
        function ShowError(title, message) { alert(title + ' : ' + message); }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="scripmanager1" runat="server" />
        <h3>Sales Position</h3>
        <asp:UpdatePanel ID="UpdParameter" runat="server">
            <ContentTemplate>
                <table>
                    <tr>
                        <td>Category</td>
                        <td><asp:TextBox ID="txtCategory" runat="server" oninput="document.getElementById('hidCategoryCode').value = this.value;" />
                            <input type="hidden" id="hidCategoryCode" runat="server" /></td>
                        <td>Sales Position</td>
                        <td><select id="cmbSalesPosition" runat="server">
                                <option value="1">Pharmacy Sales</option>
                                <option value="2">Pharmacy Issue</option>
                            </select></td>
                    </tr>
                    <tr>
                        <td>Date (dd/MM/yyyy)</td>
                        <td><input type="text" id="txtDate" runat="server" /></td>
                        <td>Reorder level</td>
                        <td><input type="radio" id="radMinimum" name="ReorderLevel" runat="server" /><label for="radMinimum">Minimum</label>
                            <input type="radio" id="radMedium" name="ReorderLevel" runat="server" /><label for="radMedium">Medium</label>
                            <input type="radio" id="radMaximum" name="ReorderLevel" runat="server" /><label for="radMaximum">Maximum</label></td>
                    </tr>
                    <tr>
                        <td>Minimum (days)</td>
                        <td><input type="text" id="txtMinimum" runat="server" /></td>
                        <td>Medium (days)</td>
                        <td><input type="text" id="txtMedium" runat="server" /></td>
                    </tr>
                    <tr>
                        <td>Maximum (days)</td>
                        <td><input type="text" id="txtMaximum" runat="server" /></td>
                        <td></td>
                        <td><asp:Button ID="btnShow" runat="server" Text="Show" /></td>
                    </tr>
                </table>
                <div id="div_medIssueList" runat="server">
                    <table id="Table1" runat="server" class="list">
                        <tr>
                            <th>Medicine Name</th><th>QOH</th><th>Pharmacy</th><th>Minimum</th><th>Medium</th><th>Maximum</th><th>ReOrder</th>
                        </tr>
                    </table>
                    <asp:Repeater ID="rptSalesList" runat="server">
                        <HeaderTemplate><table class="list"></HeaderTemplate>
                        <ItemTemplate>
                            <tr class="item"><td><%# TrimString(Eval("Medicine Name")) %></td><td><%# Eval("QOH") %></td><td><%# Eval("Pharmacy") %></td><td><%# Eval("Minimum") %></td><td><%# Eval("Medium") %></td><td><%# Eval("Maximum") %></td><td><%# Eval("ReOrder") %></td></tr>
                        </ItemTemplate>
                        <FooterTemplate></table></FooterTemplate>
                    </asp:Repeater>
                </div>
            </ContentTemplate>
        </asp:UpdatePanel>
        <asp:Button ID="btnPrint" runat="server" Text="Print" OnClientClick="window.print(); return false;" />
        <asp:Button ID="btnClose" runat="server" Text="Close" OnClientClick="window.close(); return false;" />
    </form>
</body>
</html>
