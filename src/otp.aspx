<%@ Page AutoEventWireup="false" CodeBehind="otp.aspx.vb" Inherits="passwords_auth_otp" %>
<%@ Register TagPrefix="telerik" Namespace="Telerik.Web.UI" Assembly="Stubs" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>One-Time Password</title>
    <telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
        <asp:Literal ID="litHead" runat="server" />
    </telerik:RadCodeBlock>
</head>
<body>
    <form id="form1" runat="server">
        <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
        <asp:Timer ID="Timer1" runat="server" Interval="1000" Enabled="false" />
        <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
        <img id="Logo" runat="server" alt="" />
        <h1><asp:Image ID="TitleImage" runat="server" /> <asp:Label ID="TitleLabel" runat="server" /></h1>
        <telerik:RadCodeBlock ID="RadCodeBlock3" runat="server">
            <script type="text/javascript">
                function clickLogonButton2() {
                    __doPostBack('LogonButton2', '');
                }
            </script>
        </telerik:RadCodeBlock>
        <p><asp:Label ID="DescriptionLabel" runat="server" /></p>
        <asp:TextBox ID="OneTimePassword" runat="server" autocomplete="off" />
        <asp:LinkButton ID="LogonButton" runat="server" Text="Logon" />
        <p><asp:Label ID="StatusLabel" runat="server" Text="Status: Awaiting Login" /></p>
        <div id="ScreenOptions" runat="server">
            <asp:LinkButton ID="LogonButton2" runat="server" Style="display: none" />
        </div>
    </form>
</body>
</html>
