<%-- Stand-in for the password list view; its code is in ViewPasswords.vb. --%>
<%@ Page AutoEventWireup="false" Inherits="stub_viewpasswords" %>
