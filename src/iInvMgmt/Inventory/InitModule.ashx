<%@ WebHandler Language="C#" Class="iInvMgmt.InitModule" %>
