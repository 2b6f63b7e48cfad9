<%@ Page AutoEventWireup="false" CodeBehind="ApplyPromoToShop.aspx.vb" Inherits="Promotions_ApplyPromoToShop" %>
<html>
<head><title>Apply promotion to shops</title></head>
<body>
    <form id="SetBarnch" runat="server">
        <asp:ListBox ID="ColList" runat="server" SelectionMode="Multiple" Rows="10" />
        <asp:Button ID="MoveRight" runat="server" Text="&gt;&gt;" />
        <asp:Button ID="MoveLeft" runat="server" Text="&lt;&lt;" />
        <asp:ListBox ID="SelColList" runat="server" SelectionMode="Multiple" Rows="10" />
        <p>
            <asp:Button ID="ApplyToShop" runat="server" Text="Save" />
            <asp:Button ID="Cancel" runat="server" Text="Cancel" />
        </p>
        <div id="mgsResult" runat="server"></div>
    </form>
</body>
</html>
