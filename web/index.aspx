<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="index.aspx.vb" Inherits="index" %>
<!DOCTYPE html>
<html>
<head><title>Autoprovisioning</title></head>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
