<%@ Page Language="VB" %>
<%-- Stand-in for the hospital system's sign-in: no password and no key. It sets the session's
     user, hospital and outlet codes, then opens the page it was sent from inside the portal stand-in. --%>
<script runat="server">
    Protected Sub Page_Load(sender As Object, e As EventArgs)
        If Request.HttpMethod = "POST" Then
            Session("UserCode") = Request.Form("UserCode")
            Session("HoCode") = Request.Form("HoCode")
            Session("OutletCode") = Request.Form("OutletCode")
            Response.Redirect("Portal.html?page=" & HttpUtility.UrlEncode(Request.QueryString("ReturnUrl")))
        End If
    End Sub
</script>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
    <form method="post" target="_top">
        User code <input name="UserCode" /> Hospital code <input name="HoCode" /> Outlet code <input name="OutletCode" />
        <input type="submit" value="Sign in" />
    </form>
</body>
</html>
