' Builds small XML replies to a web request. Each routine builds an xmldata document by string
' concatenation, with an erro code of 2, 9 or 0, and writes it as UTF-8 XML that browsers and
' proxies are told not to cache.
Imports System.Xml.Linq
Imports System.Data.SqlClient
Imports System.Web.HttpContext

Partial Public Class servtabela
    Inherits System.Web.UI.Page

#Region "Funções que POSTAM XML Personalizados"

    Public Sub POST_SubMostraLogin(ByVal vMsg As String)
        Response.ContentType = "text/xml"
        Response.ContentEncoding = System.Text.Encoding.UTF8
        Dim sText As String = "<?xml version=""1.0"" ?>"
        sText = sText & "<xmldata>"
        sText = sText & "<erro>2</erro>"
        ' The message passes through gFunRetHTML before it goes in, so the element holds whatever
        ' that helper returns.
        sText = sText & "<msgerr>" & gFunRetHTML(vMsg) & "</msgerr>"
        sText = sText & "</xmldata>"
        Response.Expires = -1
        Response.AddHeader("Pragma", "no-cache")
        Response.AddHeader("cache-control", "no-store")
        Response.Write(sText)
    End Sub
    Public Sub POST_SubMostraErro()
        Response.ContentType = "text/xml"
        Response.ContentEncoding = System.Text.Encoding.UTF8
        Dim sText As String = "<?xml version=""1.0"" ?>"
        sText = sText & "<xmldata>"
        sText = sText & "<erro>9</erro>"
        ' The link is built from the value gCurrentURL has at call time.
        sText = sText & "<href>" & gFunRetHTML(gCurrentURL & "/_erro/frmErro.aspx") & "</href>"
        sText = sText & "</xmldata>"
        Response.Expires = -1
        Response.AddHeader("Pragma", "no-cache")
        Response.AddHeader("cache-control", "no-store")
        Response.Write(sText)
    End Sub
    Public Sub POST_XML(ByVal vTexto As String)
        Dim sText As String = ""
        sText = "<?xml version=""1.0"" encoding=""UTF-8""?>"
        sText = sText & "<xmldata>"
        sText = sText & "<erro>0</erro>"
        ' vTexto goes in raw, so callers must pass well-formed XML fragments that do their own
        ' escaping.
        sText = sText & vTexto
        sText = sText & "</xmldata>"
        ' Parsing only checks the text, and the parsed document is never used. Malformed text
        ' makes Parse throw before any header or body is written.
        Dim docXML As XDocument = XDocument.Parse(sText)
        Response.ContentType = "text/xml"
        Response.ContentEncoding = System.Text.Encoding.UTF8
        Response.Expires = -1
        Response.AddHeader("Pragma", "no-cache")
        Response.AddHeader("cache-control", "no-store")
        Response.Write(sText)
    End Sub
#End Region
End Class
