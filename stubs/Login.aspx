<%@ Page Language="VB" %>
<%-- Stand-in for the hospital system's sign-in, which is not part of this code: it takes a user
     code and a hospital code into the session and returns to the page that sent the user here. --%>
<script runat="server">
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Request.HttpMethod = "POST" Then
            Session("UserCode") = Request.Form("UserCode")
            Session("HoCode") = Request.Form("HoCode")
            Response.Redirect(If(Request.QueryString("ReturnUrl"), "~/LabResult/ActionOnRetesting.aspx"))
        End If
    End Sub
</script>
<html>
<body>
    <form method="post">
        User code: <input name="UserCode" /> Hospital code: <input name="HoCode" />
        <input type="submit" value="Sign in" />
    </form>
</body>
</html>
