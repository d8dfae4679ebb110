Imports System.Data.SqlClient
Imports System.Drawing

Public Class _default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Handles the login button. The order is: check that both boxes are filled, open the database
    ''' with the credentials held in Session, look up the user, record the session in SesControle,
    ''' fill the session keys, then redirect. Each failed check marks a validator invalid and exits
    ''' before any session key is written.
    ''' </summary>
    Protected Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdOK.Click

        Dim ConADM As SqlConnection = New SqlConnection

        If GetUsuario.Text = "" Then
            ValGetUsuario.IsValid = False
            ValGetUsuario.ErrorMessage = "O usuário não foi preenchido"
            GetUsuario.Focus()
            Exit Sub
        End If
        If GetSenha.Text = "" Then
            ValGetSenha.IsValid = False
            ValGetSenha.ErrorMessage = "A senha não foi preenchida"
            GetSenha.Focus()
            Exit Sub
        End If
        ' gSubAbreDatabase opens ConADM when it returns True. When it returns False, the Else
        ' branch at the end shows gsErro under the user box.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), ConADM) Then
            Dim rdoAdm As SqlDataReader = Nothing
            Dim strSql As String
            Dim lngNumUsuId_Aut As String = ""
            Dim lngCodEquipe As String = ""
            Dim strNomUsuario As String = ""
            Dim strNomEquipe As String = ""
            Dim PerDesMaxPro As Decimal = 0
            Dim PerDesMaxSer As Decimal = 0
            Dim FlaTerProf As Boolean = False

            ' The query joins HICDFUNC to itself. When FlagProf is 'P', B is the user's own row;
            ' otherwise B is the row whose CODIGO equals A.CodEquipe. COALESCE makes a NULL
            ' FlagProf count as not 'P'. FlaTerProf is 1 when B matched or FlagProf is 'P', so a
            ' non-'P' user with no matching team row gets 0.
            strSql = ""
            strSql = strSql & "SELECT "
            strSql = strSql & "   A.SENHA_CRYPT, "
            strSql = strSql & "   A.CODIGO, "
            strSql = strSql & "   B.CODIGO AS CodEquipe, "
            strSql = strSql & "   A.PerDesPro, "
            strSql = strSql & "   A.PerDesSer, "
            strSql = strSql & "   A.Abrev, "
            strSql = strSql & "   A.HabWeb, "
            strSql = strSql & "   B.ABREV AS NomEquipe, "
            strSql = strSql & "   CASE "
            strSql = strSql & "      WHEN B.CODIGO IS NOT NULL THEN 1 "
            strSql = strSql & "      WHEN A.FlagProf = 'P' THEN 1 "
            strSql = strSql & "      ELSE 0 "
            strSql = strSql & "   END AS FlaTerProf "
            strSql = strSql & "FROM "
            strSql = strSql & "   HICDFUNC A "
            strSql = strSql & "   LEFT JOIN HICDFUNC B "
            strSql = strSql & "      ON "
            strSql = strSql & "         (COALESCE(A.FLAGPROF,'') <> 'P' AND "
            strSql = strSql & "         B.CODIGO = A.CodEquipe) OR  "
            strSql = strSql & "         (COALESCE(A.FLAGPROF,'') = 'P' AND "
            strSql = strSql & "         B.CODIGO = A.CODIGO) "
            strSql = strSql & "WHERE "
            strSql = strSql & "   A.SALAO   = '" & gSalaoCorr & "' AND "
            ' Input of at most three numeric characters is matched against CODIGO padded to three
            ' digits, so "7" becomes '007'. Any other input, such as "1234" or "abc", is matched
            ' against ABREV after gFunTrataAspa.
            If gFunIsNumeric(GetUsuario.Text) And Len(GetUsuario.Text) <= 3 Then
                strSql = strSql & "   A.CODIGO = '" & Format(Val(GetUsuario.Text), "000") & "' "
            Else
                strSql = strSql & "   A.ABREV  = '" & gFunTrataAspa(GetUsuario.Text) & "' "
            End If
            If gSubOpenDynaset(ConADM, strSql, rdoAdm) Then
                If rdoAdm.Read Then
                    ' The checks run in this order: no stored password, then a wrong password,
                    ' then HabWeb = 0. Each one closes the reader and the connection before
                    ' leaving.
                    If gFunMostra(rdoAdm, "SENHA_CRYPT", "") = "" Then
                        rdoAdm.Close()
                        ConADM.Close()
                        ValGetUsuario.IsValid = False
                        ValGetUsuario.ErrorMessage = "Usuário não tem Senha cadastrada"
                        GetUsuario.Focus()
                        Exit Sub
                    End If
                    ' The stored value is decrypted with gWordCrypt, and both sides are
                    ' upper-cased before the comparison, so letter case in the typed password
                    ' makes no difference.
                    If UCase(GetSenha.Text) <> UCase(Decrypt(gFunMostra(rdoAdm, "SENHA_CRYPT", ""), gWordCrypt)) Then
                        rdoAdm.Close()
                        ConADM.Close()
                        ValGetSenha.IsValid = False
                        ValGetSenha.ErrorMessage = "Senha Inválida"
                        GetSenha.Focus()
                        Exit Sub
                    End If
                    If gFunMostra(rdoAdm, "HabWeb", 0) = 0 Then
                        rdoAdm.Close()
                        ConADM.Close()
                        ValGetSenha.IsValid = False
                        ValGetSenha.ErrorMessage = "Acesso negado"
                        GetSenha.Focus()
                        Exit Sub
                    End If
                    strNomUsuario = gFunAbrevNome(gFunMostra(rdoAdm, "Abrev", ""))
                    ' An abbreviated name equal to MASTER, in any case, gets the fixed ID "MAS"
                    ' instead of its CODIGO. That ID is what SesControle and SEG_PegaHabSalao
                    ' receive below.
                    If UCase(strNomUsuario) = "MASTER" Then
                        lngNumUsuId_Aut = "MAS"
                    Else
                        lngNumUsuId_Aut = gFunMostra(rdoAdm, "CODIGO", "")
                    End If
                    PerDesMaxPro = gFunMostra(rdoAdm, "PerDesPro", 0)
                    PerDesMaxSer = gFunMostra(rdoAdm, "PerDesSer", 0)

                    strNomEquipe = gFunAbrevNome(gFunMostra(rdoAdm, "NomEquipe", ""))
                    lngCodEquipe = gFunMostra(rdoAdm, "CodEquipe", "")
                    ' The CASE column yields 1 or 0, and only 1 sets FlaTerProf.
                    FlaTerProf = IIf(gFunMostra(rdoAdm, "FlaTerProf", 0) = 1, True, False)

                    rdoAdm.Close()
                Else
                    ' With no matching row, the ID and name stay empty and the code still goes on
                    ' to log and redirect. frmMenu.aspx sends an empty gsUserID back to
                    ' default.aspx.
                    lngNumUsuId_Aut = ""
                    strNomUsuario = ""
                End If
                rdoAdm.Close()
            End If

            ' One batch inserts the SesControle row with the session ID, user ID, browser data,
            ' client address and server time. It then reads the new identity through IDENT_CURRENT
            ' and passes it to GravaControle. Every string value goes through gFunTrataAspa first.
            strSql = ""
            strSql = strSql & "DECLARE @SeqReg INT "
            strSql = strSql & "INSERT INTO SesControle (" & vbCr
            strSql = strSql & "   SessionID, " & vbCr
            strSql = strSql & "   UserID," & vbCr
            strSql = strSql & "   Browser," & vbCr
            strSql = strSql & "   Version," & vbCr
            strSql = strSql & "   Plataform," & vbCr
            strSql = strSql & "   Address," & vbCr
            strSql = strSql & "   DtaEnt" & vbCr
            strSql = strSql & ") " & vbCr
            strSql = strSql & "VALUES (" & vbCr
            strSql = strSql & " '" & gFunTrataAspa(Session.SessionID) & "', " & vbCr
            strSql = strSql & " '" & gFunTrataAspa(lngNumUsuId_Aut) & "', " & vbCr
            strSql = strSql & " '" & gFunTrataAspa(Request.Browser.Browser) & "', " & vbCr
            strSql = strSql & " '" & gFunTrataAspa(Request.Browser.Version) & "', " & vbCr
            strSql = strSql & " '" & gFunTrataAspa(Request.Browser.Platform) & "', " & vbCr
            strSql = strSql & " '" & gFunTrataAspa(Request.UserHostAddress) & "', " & vbCr
            strSql = strSql & " GETDATE() " & vbCr
            strSql = strSql & ") "
            strSql = strSql & "SELECT @SeqReg = IDENT_CURRENT('SesControle') "
            strSql = strSql & "EXEC GravaControle @Identidade = @SeqReg "

            gSubExecutaSQL(ConADM, strSql)

            ' @@SPID is the server process of this same ConADM connection, so this reads the
            ' SysControle row tied to the connection that just ran the batch. If no row is found,
            ' gnSeqReg_SESSION is left untouched.
            strSql = ""
            strSql = strSql & "SELECT "
            strSql = strSql & "   Identidade "
            strSql = strSql & "FROM "
            strSql = strSql & "   SysControle "
            strSql = strSql & "WHERE "
            strSql = strSql & "   SysControle.SPID = @@SPID "
            If gSubOpenDynaset(ConADM, strSql, rdoAdm) Then
                If rdoAdm.Read Then
                    Session("gnSeqReg_SESSION") = gFunMostra(rdoAdm, "Identidade", 0)
                End If
                rdoAdm.Close()
            End If


            ' The _AUT keys and the plain keys receive the same ID and name. The PerDesMax values
            ' are the row's PerDesPro and PerDesSer, or 0 when no row was read.
            Session("gsUserID_AUT") = lngNumUsuId_Aut
            Session("gsUserName_AUT") = strNomUsuario
            Session("gsCodEquipe") = lngCodEquipe
            Session("gsNomEquipe") = strNomEquipe
            Session("gsUserID") = lngNumUsuId_Aut
            Session("gsUserName") = strNomUsuario
            Session("PerDesMaxPro") = PerDesMaxPro
            Session("PerDesMaxSer") = PerDesMaxSer
            Session("gsFlaTerProf") = IIf(FlaTerProf = True, 1, 0)

            ' Holding CMD or CONFIG sets gsFlaTerProf_OutroAcesso to 1. That sends the user down
            ' the menu path below even when FlaTerProf is True.
            If SEG_PegaHabSalao(ConADM, lngNumUsuId_Aut, "CMD") Or SEG_PegaHabSalao(ConADM, lngNumUsuId_Aut, "CONFIG") Then
                Session("gsFlaTerProf_OutroAcesso") = 1
            Else
                Session("gsFlaTerProf_OutroAcesso") = 0
            End If
            ' Closed here: every way on from this point ends in a Response.Redirect, which ends the request.
            ConADM.Close()

            'SE A LICENÇA DO SERVIDOR IMPEDE ACESSO DE TERMINAL DE PROFISSIONAL, SETA STAND ALONE
            If Not gLic_TerProf Then
                gStandAlone = 1
            End If

            'JÁ PASSOU PELA AUTENTICAÇÃO DO BD E ESTÁ AQUI. SE O FUNCO FOR APENAS PROFISSIONAL E A LICENÇA AINDA AUTORIZAR, DEVE REDIRECIONAR O CLIENTE P TER TER-PROF
            If FlaTerProf And (Session("gsFlaTerProf_OutroAcesso") = 0) Then
                ' This branch runs only when FlaTerProf is True and neither CMD nor CONFIG was
                ' granted. Mobile browsers get a 180-minute session timeout; all others get 2
                ' minutes.
                If Request.Browser.IsMobileDevice Then
                    Session.Timeout = 180
                Else
                    Session.Timeout = 2
                End If
                Response.Redirect("~/_comanda/frmTermProf.aspx")
            Else
                'FUNCO ADMINISTRATIVO
                Session.Timeout = 180 'EXPIRAÇÃO DA SESSÃO EM 3 HORAS PARA TERMINAIS ADMINISTRATIVOS

                ' urldest is followed only if it passes two tests. A target containing
                ' frmTermProf.aspx is refused when FlaTerProf is False, and UrlDestinoLocal must
                ' accept the target. Either refusal falls back to frmMenu.aspx, as does an empty
                ' urldest.
                Dim strUrlDest As String = Request.QueryString("urldest")
                If strUrlDest <> "" Then
                    If InStr(strUrlDest, "frmTermProf.aspx") > 0 And FlaTerProf = False Then
                        Response.Redirect("frmMenu.aspx")
                    ElseIf Not UrlDestinoLocal(strUrlDest) Then
                        Response.Redirect("frmMenu.aspx")
                    Else
                        Response.Redirect(strUrlDest)
                    End If
                Else
                    Response.Redirect("frmMenu.aspx")
                End If
            End If

            ConADM.Close()
        Else
            ValGetUsuario.IsValid = False
            ValGetUsuario.ErrorMessage = "Erro ao abrir BD: " & gsErro
            GetUsuario.Focus()
            Exit Sub

        End If
    End Sub

    ''' <summary>
    ''' Page Load runs before postback click events, so on the postback that triggers cmdOK_Click
    ''' these six keys are blanked first and then refilled by the handler.
    ''' </summary>
    Private Sub _default_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' LIMPA A SESSÃO DO USUÁRIO
        Session("gsUserID_AUT") = ""
        Session("gsUserName_AUT") = ""
        Session("gsCodEquipe") = ""
        Session("gsNomEquipe") = ""
        Session("gsUserID") = ""
        Session("gsUserName") = ""
    End Sub

    ''' <summary>
    ''' The form's Load fires after the page's own Load and before the click handler. It shows the
    ''' version and the license banner, checks the serial number, and resets the session on a first
    ''' visit.
    ''' </summary>
    Private Sub frmLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles frmLogin.Load
        Dim strPassword As String
        Dim strNewSerial As String
        Dim lngNumDiaRest As Integer

        strPassword = Crypt("senha", gWordCrypt)
        strNewSerial = ""

        ' The version label is built from three numbers; for example 2, 5 and 31 give
        ' "(2.05.0031)".
        lblVersao.Text = "(" & Format(gVer_maior, "0") & "." & Format(gVer_menor, "00") & "." & Format(gVer_buid, "0000") & ")"

        ' When the serial check fails, whatever gSubVerificaNumSerie leaves in strNewSerial is
        ' passed to the error page through Session("Message").
        If gSubVerificaNumSerie(Session("UserDB"), Session("Password"), strNewSerial, lngNumDiaRest) = False Then
            Session("Message") = strNewSerial
            Response.Redirect("~/_erro/frmSerialNumber.aspx")
            Exit Sub
        End If

        ' If the license end date is less than 5 days away, the banner is red and bold, and a date
        ' already past also lands here. If it is less than 30 days away, the banner is plain.
        ' Otherwise it is hidden. For example, an end date 10 days away takes the second branch.
        If gLic_DataUso < DateAdd(DateInterval.Day, 5, Now) Then
            lblLicenca.Text = "Versão Demo até " & Format(gLic_DataUso, "dd/MM/yyyy")
            lblLicenca.ForeColor = Color.Red
            lblLicenca.Font.Bold = True
            PnlLicenca.Visible = True
        ElseIf gLic_DataUso < DateAdd(DateInterval.Day, 30, Now) Then
            lblLicenca.Text = "Versão Demo até " & Format(gLic_DataUso, "dd/MM/yyyy")
            PnlLicenca.Visible = True
        Else
            PnlLicenca.Visible = False
        End If

        ' The setup button appears only when gCurrentURL contains "localhost" in any letter case.
        If InStr(UCase(gCurrentURL), UCase("localhost")) > 0 Then
            cmdTool.Visible = True
        End If

        ' On a first, non-postback request the whole session is abandoned, so values from an
        ' earlier login do not carry over. On postback the session is kept for cmdOK_Click.
        If Not IsPostBack Then
            Session.Abandon()
        End If
    End Sub

    Private Function UrlDestinoLocal(ByVal strUrl As String) As Boolean
        Dim objUri As Uri = Nothing
        If strUrl.StartsWith("~/") Then strUrl = strUrl.Substring(1)
        If strUrl.StartsWith("//") OrElse strUrl.StartsWith("/\") OrElse strUrl.StartsWith("\") Then Return False
        For Each chrUrl As Char In strUrl
            If Char.IsControl(chrUrl) Then Return False
        Next
        Return Uri.TryCreate(strUrl, UriKind.Relative, objUri)
    End Function

    Protected Sub cmdTool_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTool.Click
        Response.Redirect("_admin/frm_setup.aspx")
    End Sub

End Class
