<%@ Page Language="C#" AutoEventWireup="false" Inherits="iInvMgmt.DownloadImage" %>
