<%@ Page Language="C#" %>
<html><body>
<p>Product page: <%= Server.HtmlEncode(Request.Path) %></p>
<p>id=<%= Server.HtmlEncode(Request.QueryString["id"]) %> kind=<%= Server.HtmlEncode(Request.QueryString["kind"]) %> query=<%= Server.HtmlEncode(Request.QueryString.ToString()) %></p>
</body></html>
