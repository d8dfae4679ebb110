''' <summary>
''' Sets up the page when it loads. A session without a user ID is redirected to the login page,
''' with this page as the return target. Otherwise session user and team data fill hidden fields and
''' labels, and then dates, discount mode, maximum discount, exit visibility and photo capture are
''' set from parameters, the session and the browser type.
''' </summary>
Public Class frmTermProf
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("gsUserID") = "" Then
            Response.Redirect("../default.aspx?urldest=" & Server.UrlEncode("_comanda\frmTermProf.aspx"))
        Else
            ' The user ID is passed through Crypt before being placed in the hidden field.
            gsCodUsuCxa.Value = Crypt(CStr(Session("gsUserID")), gWordCrypt)
            gsCodEquipe.Value = CStr(Session("gsCodEquipe"))
            lblEquipe.InnerHtml = "Equipe: " + Session("gsNomEquipe")
            UserID.InnerHtml = CStr(Session("gsUserName"))

        End If
        vStandAlone.Value = CStr(gStandAlone)

        DataFat.Text = Format(Now, "dd/MM/yyyy")
        txtDataDe.Text = Format(Now, "dd/MM/yyyy")
        txtDataAte.Text = Format(Now, "dd/MM/yyyy")


        ' Val of a missing parameter is 0, which selects percent mode below.
        gnParDescValor.Value = Trim(Val(gFunPegaParametro("gnParDescValor", "")))
        gParArred.Value = Str(Val(gFunPegaParametro("gParArred", "")))

        If Val(gnParDescValor.Value) <> 0 Then
            ' Valor (R$)
            LblDesconto.InnerText = "Desc(R$)"
        Else
            ' percentual (%)
            LblDesconto.InnerText = "Desc(%)"
        End If

        ' Pega o valor maximo de todas configurações
        ' Geral das Unidades
        If Val(gFunPegaParametro("gMaxDesCxa", "")) > Val(Session("PerDesMaxSer")) Then
            ' The larger value wins: parameter 10 and session 15 give 15; equal values take the
            ' session branch with the same result.
            gMaxDesCxa.Value = Val(gFunPegaParametro("gMaxDesCxa", ""))
        Else
            gMaxDesCxa.Value = Val(Session("PerDesMaxSer"))
        End If

        ' Only the value 1 shows the exit block.
        If Session("gsFlaTerProf_OutroAcesso") = 1 Then
            DivSair.Style.Add("display", "")
        Else
            DivSair.Style.Add("display", "none")
        End If

        ' Se for dispositivo móvel, então deve abrir camera para tirar foto
        If Request.Browser.IsMobileDevice = True Then
            uploadimage.Accept = "image/*;capture=camera"
        Else
            ' abre camera no navegador não funciona, então ocultar botão para navegadores desktop
            cmdFotoArq.Style.Add("visibility", "hidden")
        End If

    End Sub

End Class
