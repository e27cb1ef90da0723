<%@ Page Language="C#" AutoEventWireup="false" Inherits="endsession" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Session ended</title>
</head>
<body>
    <form id="form1" runat="server">
    </form>
</body>
</html>
