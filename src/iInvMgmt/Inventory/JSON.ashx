<%@ WebHandler Language="C#" Class="iInvMgmt.JSON" %>
