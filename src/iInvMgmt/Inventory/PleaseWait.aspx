<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.PleaseWait" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Please wait</title></head>
<body><p style="margin:40px;font:bold 14px sans-serif;color:#666">Searching, please wait&hellip;</p></body>
</html>
