<%@ Page AutoEventWireup="false" CodeBehind="Logout.aspx.vb" Inherits="Logout" %>
<html>
<head><title>Signed out</title></head>
<body>You are signed out.</body>
</html>
