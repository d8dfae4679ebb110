<%@ Page Language="vb" %>
<!DOCTYPE html>
<html>
<head>
</head>
<body>
  <p><%= Server.HtmlEncode(Session("Message")) %></p>
  <a href="<%= Server.HtmlEncode(Session("MessageAltURL")) %>">Voltar</a>
</body>
</html>
