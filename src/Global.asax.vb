' Sets up per-session state for a web application and records when a session ends.
' Application_Start calls mSubAtualizaDBSalao once, when the application starts. Session_Start
' stores the database user and the decrypted password in the session. It then reads the assembly
' version, many named parameters from gFunPegaParametro, the photo folder and the request's base
' URL into g-prefixed variables. Session_End reopens the database with the credentials stored in
' the session and stamps an exit time on the SesControle row whose number is held in
' gnSeqReg_SESSION.
Imports System.Web.SessionState
Imports System.Data.SqlClient

Public Class Global_asax
    Inherits System.Web.HttpApplication

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
        Call mSubAtualizaDBSalao()
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Dim vSenha As String = Crypt("CHANGE_ME", gWordCrypt)

        gVer_maior = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major
        gVer_menor = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor
        gVer_buid = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Build
        gVer_revision = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Revision
        ' Session_End reads UserDB and Password back to open the database, so both keys must be
        ' set here. The Password setting passes through Decrypt with gWordCrypt before it is
        ' stored.
        Session.Item("UserDB") = System.Configuration.ConfigurationManager.AppSettings("UserID").Trim
        Session.Item("Password") = Decrypt(System.Configuration.ConfigurationManager.AppSettings("Password").Trim, gWordCrypt)

        ' Both dates start as today, as an eight-digit year-month-day string.
        Session.Item("gDataAtual") = Format(Now, "yyyyMMdd")
        Session.Item("gDataSel") = Format(Now, "yyyyMMdd")

        ' Each parameter is read by name, with the second argument as its default. Val turns empty
        ' or non-numeric text into 0.
        gSalaoCorr = gFunPegaParametro("gSalaoCorr", "")
        ' The stock account is derived from the current salon number: a gSalaoCorr of "5" gives
        ' 105, and an empty one gives 100.
        gCtaCtbEstoque = Val(gSalaoCorr) + 100

        gParShowValor = Val(gFunPegaParametro("gParShowValor", ""))
        gnParDescValor = Val(gFunPegaParametro("gnParDescValor", ""))
        gMaxDesCxa = Val(gFunPegaParametro("gMaxDesCxa", ""))
        gStandAlone = Val(gFunPegaParametro("gTipInstal", "1"))
        gnParFechaPend = Val(gFunPegaParametro("gnParFechaPend", "0"))
        gCxaAjud = Val(gFunPegaParametro("gCxaAjud", "0"))
        gParCodMatInt = Val(gFunPegaParametro("gParCodMatInt", "0"))
        gParArred = gFunPegaParametro("gParArred", "")
        gImprCart = Val(gFunPegaParametro("gImprCart", "1"))
        gNomeSalaoAbrev = gFunPegaParametro("gNomeSalaoAbrev", "")
        gnParEstServ = gFunPegaParametro("gnParEstServ", "0")
        gParCodigoMaterialFormato = gFunPegaParametro("gParCodigoMaterialFormato", "999999")
        gParCodigoSubMatFormato = gFunPegaParametro("gParCodigoSubMatFormato", "999")
        gParCodigoGruServico = gFunPegaParametro("gParCodigoGruServico", "99")
        gParCodigoMaterialAuto = Val(gFunPegaParametro("gParCodigoMaterialAuto", "0"))
        gParCodMatCodFam = Val(gFunPegaParametro("gParCodMatCodFam", "0"))
        gParDigVerCodMaterial = Val(gFunPegaParametro("gParDigVerCodMaterial", "0"))
        gParCodigoFamilia = gFunPegaParametro("gParCodigoFamilia", "99")

        ' Only a returned text of exactly "0" leaves gFechaCaixa False. Any other text makes it
        ' True.
        If gFunPegaParametro("gFechaCaixa", "0") = "0" Then
            gFechaCaixa = False
        Else
            gFechaCaixa = True
        End If

        ' In VB, comparing with vbNullString matches both a missing setting and an empty one.
        ' Either way the photos go under _foto in the application's physical folder.
        If System.Configuration.ConfigurationManager.AppSettings("PathFoto") = vbNullString Then
            gPathFoto = Request.PhysicalApplicationPath & "\_foto\"
        Else
            gPathFoto = System.Configuration.ConfigurationManager.AppSettings("PathFoto")
        End If

        Dim vUrlPublic As String

        If Request.Url.Port <> 0 Then
            vUrlPublic = Request.Url.Scheme & "://" & Request.Url.Host & ":" & Trim(Request.Url.Port)
        Else
            vUrlPublic = Request.Url.Scheme & "://" & Request.Url.Host
        End If
        gCurrentURL = vUrlPublic
    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires at the beginning of each request

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires upon attempting to authenticate the user
    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' No request is available here, so everything needed comes from the session values that
        ' Session_Start stored.
        Dim vConn As New SqlConnection

        ' If the database cannot be opened, or no sequence number was stored, the sub returns
        ' without writing anything.
        If gSubAbreDatabase(Session.Item("UserDB"), _
                            Session.Item("Password"), _
                            vConn) Then
            ' passou para o proximo passo

            If Val(Session.Item("gnSeqReg_SESSION")) <> 0 Then
                Dim vSQL_Aux As String

                ' The sequence number passes through Val and CLng first, so only a whole number
                ' reaches the SQL. For example, "42" becomes WHERE SeqReg = 42.
                vSQL_Aux = "UPDATE SesControle SET " & _
                           "DtaSai = GETDATE() " & _
                           "WHERE SeqReg = " & Trim(CStr(CLng(Val(Session.Item("gnSeqReg_SESSION"))))) & " "

                gSubExecutaSQL(vConn, vSQL_Aux)

                vConn.Close()
            Else
                vConn.Close()
                Exit Sub
            End If
        Else
            Exit Sub
        End If

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application ends

    End Sub

End Class
