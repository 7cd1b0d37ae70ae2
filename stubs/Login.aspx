<%@ Page Language="vb" %>
<%-- Stand-in for the hospital's sign-in: no password is asked. It sets the session's hospital,
     outlet, user code and user name, then returns to ReturnUrl. --%>
<script runat="server">
    Protected Sub SignIn(ByVal sender As Object, ByVal e As EventArgs)
        Session("HoCode") = HoCode.Text.Trim()
        Session("OutletCode") = OutletCode.Text.Trim()
        Session("UserCode") = UserCode.Text.Trim()
        Session("UserName") = UserName.Text.Trim()
        Dim returnUrl As String = Request.QueryString("ReturnUrl")
        Response.Redirect(If(String.IsNullOrEmpty(returnUrl) OrElse Not returnUrl.StartsWith("/"), "~/src/NS_IssuetoPatientDup.aspx?MenuFrom=MM", returnUrl))
    End Sub
</script>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
<form id="form1" runat="server">
    <h3>Sign in (stand-in)</h3>
    <p>Hospital <asp:TextBox ID="HoCode" runat="server" Text="H01" /></p>
    <p>Outlet <asp:TextBox ID="OutletCode" runat="server" Text="OU1" /></p>
    <p>User code <asp:TextBox ID="UserCode" runat="server" Text="NURSE1" /></p>
    <p>User name <asp:TextBox ID="UserName" runat="server" Text="Anita Nair" /></p>
    <asp:Button ID="SignInButton" runat="server" Text="Sign in" OnClick="SignIn" />
</form>
</body>
</html>
