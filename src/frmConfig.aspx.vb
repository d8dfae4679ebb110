' Requires a logged-in session and then sets each menu entry's look and click behaviour from the
' user's rights. With no gsUserID in session it redirects to ../default.aspx before anything else.
' Otherwise it writes the encrypted user ID into gsCodUsuCxa and the user name into UserID. It
' opens one connection with the session's UserDB and Password and asks SEG_PegaHabSalao about six
' codes: TABSAL, TAB, TABFUN, TABSER, TABPRO and TABCLI. For a granted code, the matching element
' gets class mnuNiv1 and an onclick that calls FunSelTab. For a denied code, the element gets
' mnuNiv1_disabled and no click handler. Finally closes the connection even if a check throws, and
' if the connection does not open, no menu attributes are set.
Partial Public Class frmConfig
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim cn As SqlClient.SqlConnection

        If Session("gsUserID") = "" Then
            Response.Redirect("../default.aspx")
            Exit Sub
        End If
        ' Inicializa as variaveis Hidden
        gsCodUsuCxa.Value = Crypt(Session("gsUserID"), gWordCrypt)

        UserID.InnerHtml = Session("gsUserName")


        cn = New SqlClient.SqlConnection()
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cn) Then
          Try
            If SEG_PegaHabSalao(cn, Session("gsUserID"), "TABSAL") Then
                mnuConSal.Attributes.Add("class", "mnuNiv1")
                mnuConSal.Attributes.Add("onclick", "FunSelTab(this);")
            Else
                mnuConSal.Attributes.Add("class", "mnuNiv1_disabled")
            End If
            If SEG_PegaHabSalao(cn, Session("gsUserID"), "TAB") Then
                mnuConTab.Attributes.Add("class", "mnuNiv1")
                mnuConTab.Attributes.Add("onclick", "FunSelTab(this);")
            Else
                mnuConTab.Attributes.Add("class", "mnuNiv1_disabled")
            End If
            If SEG_PegaHabSalao(cn, Session("gsUserID"), "TABFUN") Then
                mnuConUsu.Attributes.Add("class", "mnuNiv1")
                mnuConUsu.Attributes.Add("onclick", "FunSelTab(this);")
            Else
                mnuConUsu.Attributes.Add("class", "mnuNiv1_disabled")
            End If
            If SEG_PegaHabSalao(cn, Session("gsUserID"), "TABSER") Then
                mnuConSer.Attributes.Add("class", "mnuNiv1")
                mnuConSer.Attributes.Add("onclick", "FunSelTab(this);")
            Else
                mnuConSer.Attributes.Add("class", "mnuNiv1_disabled")
            End If
            If SEG_PegaHabSalao(cn, Session("gsUserID"), "TABPRO") Then
                mnuConPro.Attributes.Add("class", "mnuNiv1")
                mnuConPro.Attributes.Add("onclick", "FunSelTab(this);")
            Else
                mnuConPro.Attributes.Add("class", "mnuNiv1_disabled")
            End If
            If SEG_PegaHabSalao(cn, Session("gsUserID"), "TABCLI") Then
                mnuCadCli.Attributes.Add("class", "mnuNiv1")
                mnuCadCli.Attributes.Add("onclick", "FunSelTab(this);")
            Else
                mnuCadCli.Attributes.Add("class", "mnuNiv1_disabled")
            End If

          Finally
            cn.Close()
          End Try
        End If

    End Sub

End Class
