<%@ Page Language="vb" %>
<script runat="server">
    ' Sends the photo PNG for ID_FOTO=C<client> or D<comanda>, from the folders servcomanda writes
    ' (PathFoto, or the site's _foto folder, then _foto\CLI\ or _foto\COMANDA\ and three two-digit
    ' levels of the eight-digit code); the blank image when there is none.
    Sub Page_Load()
        Dim vId As String = Request.QueryString("ID_FOTO") & ""
        Dim vCod As String = Trim(Mid(vId, 2))
        Dim vPath As String = System.Configuration.ConfigurationManager.AppSettings("PathFoto")
        Dim vFile As String = ""
        If vPath = "" Then vPath = Request.PhysicalApplicationPath & "\_foto\"
        If (Left(vId, 1) = "C" Or Left(vId, 1) = "D") And vCod <> "" And IsNumeric(vCod) Then
            Dim tCod As String = Format(CLng(vCod), "00000000")
            vFile = vPath & "_foto\" & IIf(Left(vId, 1) = "C", "CLI", "COMANDA") & "\" & Mid(tCod, 1, 2) & "\" & Mid(tCod, 3, 2) & "\" & Mid(tCod, 5, 2) & "\" & vCod & ".PNG"
        End If
        If vFile = "" OrElse Not IO.File.Exists(vFile) Then vFile = Server.MapPath("~/img/FotoBranco.png")
        Response.Clear()
        Response.ContentType = "image/png"
        Response.BinaryWrite(IO.File.ReadAllBytes(vFile))
        Response.End()
    End Sub
</script>
