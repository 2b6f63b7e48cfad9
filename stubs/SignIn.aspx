<%@ Page AutoEventWireup="false" CodeBehind="SignIn.aspx.vb" Inherits="SignInStandIn" %>
<%-- Stand-in for the back office's sign-in, which is not part of this project: see SignIn.aspx.vb. --%>
<html>
<head><title>Sign in (stand-in)</title></head>
<body>
    <form id="SignInForm" runat="server">
        Staff ID: <asp:TextBox ID="StaffID" runat="server" />
        <asp:Button ID="SignIn" runat="server" Text="Sign in" />
    </form>
</body>
</html>
