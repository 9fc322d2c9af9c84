<%@ Application Language="C#" Inherits="iInvMgmt.GlobalApplication" %>
