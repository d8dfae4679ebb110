<%@ Page Language="vb" %>
<!DOCTYPE html>
<html>
<head>
</head>
<body>
  <p><%= Server.HtmlEncode(Session("Message")) %></p>
</body>
</html>
