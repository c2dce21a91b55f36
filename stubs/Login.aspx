<%@ Page Language="VB" %>
<%-- Stand-in for the hospital system's sign-in: puts UserCode, UserName and HoCode from the form or
     the query string into the session and sends the browser back to ReturnUrl. No password is checked.
     run.sh copies it into the site so that it shares the pages' session. --%>
<script runat="server">
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        If Request("UserCode") <> "" Then
            Session("UserCode") = Request("UserCode")
            Session("UserName") = Request("UserName")
            Session("HoCode") = Request("HoCode")
            If Request("ReturnUrl") <> "" Then Response.Redirect(Request("ReturnUrl"))
        End If
    End Sub
</script>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
    <form method="post">
        User code <input name="UserCode" />
        User name <input name="UserName" />
        Hospital <input name="HoCode" value="H1" />
        <input type="hidden" name="ReturnUrl" value="<%: Request("ReturnUrl") %>" />
        <input type="submit" value="Sign in" />
    </form>
</body>
</html>
