<%-- Stand-in for the sign-in service; its code is in Logon.vb. --%>
<%@ Page AutoEventWireup="false" Inherits="stub_logon" %>
