Imports System.Data.SqlClient
Imports System.Web

Partial Public Class servcomanda
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Authenticates one employee of the current salon and records the result in session. The user
    ''' is found by code or abbreviation, and the posted password is compared with the decrypted
    ''' stored one. Modo then decides the outcome: modes 3 and 4 only authorize a discount, other
    ''' modes set the authorized user and team, and modes 0 and 2 also set the main user. Each path
    ''' ends by writing one response: an alert, the success XML, or the error document when the
    ''' database does not open.
    ''' </summary>
    Sub SEG_Login()
        Dim cnEsp As New SqlConnection
        Dim vXML As String = ""
        ' The connection opens with the database credentials kept in session. If it fails, control
        ' goes to the branch that stores the error message and answers with POST_SubMostraErro.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cnEsp) Then
            Dim rdADM_FUNCIONARIO As SqlDataReader = Nothing
            Dim gUsuarioCorr As String = ""
            Dim gEquipeCorr As String = ""
            Dim iModo As Integer
            Dim gMaxDesProCxa As Decimal = 0
            Dim gMaxDesCxa As Decimal = 0
            Dim vGetUsuario As String
            Dim vGetSenha As String

            Dim nomEquipeCorr As String = ""
            Dim abrevUsuario As String = ""
            Dim vComando As String

            ' Val of a missing or non-numeric Modo gives 0, so such a request is handled as mode 0
            ' and also replaces the main session user further down.
            iModo = Val(Request.QueryString("Modo"))
            vGetUsuario = Request.QueryString("GetUsuario")


            vComando = ""
            vComando = vComando & "SELECT "
            vComando = vComando & "   A.SENHA_CRYPT, "
            vComando = vComando & "   A.CODIGO, "
            vComando = vComando & "   B.CODIGO AS CodEquipe, "
            vComando = vComando & "   A.PerDesPro, "
            vComando = vComando & "   A.PerDesSer, "
            vComando = vComando & "   A.Abrev, "
            vComando = vComando & "   B.ABREV AS NomEquipe "
            vComando = vComando & "FROM "
            vComando = vComando & "   HICDFUNC A "
            ' For a professional (FLAGPROF 'P') the joined team row is the employee's own row; for
            ' anyone else it is the row whose CODIGO equals the employee's CodEquipe. The LEFT
            ' JOIN keeps the employee when no team row matches, and CodEquipe and NomEquipe are
            ' then null.
            vComando = vComando & "   LEFT JOIN HICDFUNC B "
            vComando = vComando & "      ON "
            vComando = vComando & "         (COALESCE(A.FLAGPROF,'') <> 'P' AND "
            vComando = vComando & "         B.CODIGO = A.CodEquipe) OR  "
            vComando = vComando & "         (COALESCE(A.FLAGPROF,'') = 'P' AND "
            vComando = vComando & "         B.CODIGO = A.CODIGO) "
            vComando = vComando & "WHERE "
            vComando = vComando & "   A.SALAO   = '" & gSalaoCorr & "' AND "

            ' Numeric input of at most three characters is taken as an employee code and
            ' zero-padded, so "7" becomes "007" and "42" becomes "042". Anything else, including
            ' "1234", is matched against the abbreviation with single quotes doubled.
            If gFunIsNumeric(vGetUsuario) And Len(vGetUsuario) <= 3 Then
                vComando = vComando & "   A.CODIGO = '" & Format(Val(vGetUsuario), "000") & "' "
            Else
                vComando = vComando & "   A.ABREV  = '" & Replace(vGetUsuario, "'", "''") & "' "
            End If

            If gSubOpenDynaset(cnEsp, vComando, rdADM_FUNCIONARIO) Then
                If rdADM_FUNCIONARIO.Read Then
                    ' An empty stored password refuses the login before any comparison, so an
                    ' empty posted password can never match it.
                    If gFunMostra(rdADM_FUNCIONARIO, "SENHA_CRYPT", "") = "" Then
                        POST_SubMostraAlerta(gFunRetHTML("Usuário não tem Senha cadastrada"))
                        ' Early exits close the reader and connection themselves, because Exit Sub
                        ' skips the closing steps further down.
                        rdADM_FUNCIONARIO.Close()
                        cnEsp.Close()
                        Exit Sub
                    End If

                    ' The password comes in the request body (POST), never in the URL, which gets logged.
                    vGetSenha = Request.Form("GetSenha")
                    ' Both sides are uppercased, so the comparison ignores case: a stored "Abc1"
                    ' accepts both "ABC1" and "abc1".
                    If UCase(vGetSenha) <> UCase(Decrypt(gFunMostra(rdADM_FUNCIONARIO, "SENHA_CRYPT", ""), gWordCrypt)) Then
                        POST_SubMostraAlerta(gFunRetHTML("Senha Inválida"))
                        rdADM_FUNCIONARIO.Close()
                        cnEsp.Close()
                        Exit Sub
                    End If

                    abrevUsuario = gFunAbrevNome(gFunMostra(rdADM_FUNCIONARIO, "Abrev", ""))
                    ' An abbreviation of "MASTER" in any case maps to the fixed code "MAS" instead
                    ' of the row's CODIGO. This code is what reaches the session and the encrypted
                    ' XML.
                    If UCase(abrevUsuario) = "MASTER" Then
                        gUsuarioCorr = "MAS"
                    Else
                        gUsuarioCorr = gFunMostra(rdADM_FUNCIONARIO, "CODIGO", "")
                    End If

                    nomEquipeCorr = gFunAbrevNome(gFunMostra(rdADM_FUNCIONARIO, "NomEquipe", ""))
                    gEquipeCorr = gFunMostra(rdADM_FUNCIONARIO, "CodEquipe", "")
                    ' The defaults passed differ: 0 for the product limit, and the salon-wide
                    ' modSalao.gMaxDesCxa for the service limit.
                    gMaxDesProCxa = gFunMostra(rdADM_FUNCIONARIO, "PerDesPro", 0)
                    gMaxDesCxa = gFunMostra(rdADM_FUNCIONARIO, "PerDesSer", modSalao.gMaxDesCxa)

                    rdADM_FUNCIONARIO.Close()

                    ' Mode 3 checks PerDesc against the service limit and mode 4 against the
                    ' product limit. The test is strictly greater, so with a limit of 10 a request
                    ' of 10 passes, while 10.5 is refused with a message showing "10.00%".
                    If iModo = 3 And gFunVal(Request.QueryString("PerDesc")) > gMaxDesCxa Then
                        POST_SubMostraAlerta(gFunRetHTML("Desconto acima do permitido para este usuário [" & Format(gMaxDesCxa, "0.00") & "%]"))
                        cnEsp.Close()
                        Exit Sub
                    End If
                    If iModo = 4 And gFunVal(Request.QueryString("PerDesc")) > gMaxDesProCxa Then
                        POST_SubMostraAlerta(gFunRetHTML("Desconto acima do permitido para este usuário [" & Format(gMaxDesProCxa, "0.00") & "%]"))
                        cnEsp.Close()
                        Exit Sub
                    End If
                Else
                    ' An unmatched login leaves the code empty, which the checks below turn into
                    ' "Usuário não cadastrado".
                    gUsuarioCorr = ""
                    abrevUsuario = ""
                End If
                rdADM_FUNCIONARIO.Close()
            End If

            ' Modes 3 and 4 are authorizations by another user. They set only the _AUT session
            ' keys and return just the encrypted code, leaving the main user and team as they
            ' were.
            If iModo = 3 Or iModo = 4 Then
                If gUsuarioCorr = "" Then
                    POST_SubMostraAlerta(gFunRetHTML("Usuário não cadastrado"))
                    cnEsp.Close()
                    Exit Sub
                End If
                Session("gsUserID_AUT") = gUsuarioCorr
                Session("gsUserName_AUT") = abrevUsuario
                ' gWordCrypt is the same key gFunPegaHabSalao_POST uses to decrypt its UserID
                ' parameter, so the value sent here can be checked there.
                vXML = vXML & "<gCodFunVal>" & Crypt(Session("gsUserID_AUT"), gWordCrypt) & "</gCodFunVal>"

                POST_XML(vXML)
                cnEsp.Close()
                Exit Sub
            End If

            ' These are set before the empty-code check, so in these modes an unknown user leaves
            ' the authorized user and team blank in session and also gets the alert.
            Session("gsUserID_AUT") = gUsuarioCorr
            Session("gsUserName_AUT") = abrevUsuario

            Session("gsCodEquipe") = gEquipeCorr
            Session("gsNomEquipe") = nomEquipeCorr

            ' Only modes 0 and 2 replace the main user; in mode 1 the main user stays the one from
            ' an earlier login.
            If iModo = 0 Or iModo = 2 Then
                Session("gsUserID") = gUsuarioCorr
                Session("gsUserName") = abrevUsuario
            End If

            If gUsuarioCorr = "" Then
                POST_SubMostraAlerta(gFunRetHTML("Usuário não cadastrado"))
                cnEsp.Close()
                Exit Sub
            End If

            Dim passouNaVerificacao As Boolean

            ' The permission in CodHab is checked only when one is given and the mode is 1 or
            ' higher. Mode 0, or a request without CodHab, passes without a check.
            If Request.QueryString("CodHab") <> "" And iModo >= 1 Then
                passouNaVerificacao = SEG_PegaHabSalao(cnEsp, gUsuarioCorr, Request.QueryString("CodHab"))
            Else
                passouNaVerificacao = True
            End If


            ' The document is built before the permission result is used. It is sent only if the
            ' check passed; otherwise the "Usuário sem permissão" alert replaces it.
            vXML = vXML & "<gCodFunVal>" & Crypt(Session("gsUserID_AUT"), gWordCrypt) & "</gCodFunVal>"
            ' gsCodUsuCxa carries the main session user, which in mode 1 may differ from the user
            ' just authenticated.
            vXML = vXML & "<gsCodUsuCxa>" & Crypt(Session("gsUserID"), gWordCrypt) & "</gsCodUsuCxa>"
            ' Str always uses a period as decimal point and puts a leading space before
            ' non-negative numbers, so 12.5 is sent as " 12.5".
            vXML = vXML & "<gMaxDesCxa>" & Str(gMaxDesCxa) & "</gMaxDesCxa>"
            vXML = vXML & "<gMaxDesProCxa>" & Str(gMaxDesProCxa) & "</gMaxDesProCxa>"
            vXML = vXML & "<gsCodEquipe>" & Trim(gEquipeCorr) & "</gsCodEquipe>"
            ' Names are HTML-encoded so that characters such as & or < do not make XDocument.Parse
            ' in POST_XML fail.
            vXML = vXML & "<gsNomEquipe>" & HttpUtility.HtmlEncode(nomEquipeCorr) & "</gsNomEquipe>"
            vXML = vXML & "<gsNomUsuCxa>" & HttpUtility.HtmlEncode(abrevUsuario) & "</gsNomUsuCxa>"

            If passouNaVerificacao Then
                POST_XML(vXML)
            Else
                POST_SubMostraAlerta("Usuário sem permissão")
            End If

            cnEsp.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"

            POST_SubMostraErro()
        End If
    End Sub

    ''' <summary>
    ''' Clears the main and authorized identities and the team from session, then answers with an
    ''' erro-0 document carrying no data. The database credentials in session are kept, so later
    ''' requests can still open the database.
    ''' </summary>
    Sub SEG_Logoff()
        Session("gsUserID_AUT") = ""
        Session("gsUserName_AUT") = ""
        Session("gsUserID") = ""
        Session("gsUserName") = ""
        Session("gsCodEquipe") = ""
        Session("gsNomEquipe") = ""

        POST_XML("")
    End Sub

    ''' <summary>
    ''' Confirms that the user named by the encrypted UserID may give a discount. The decrypted code
    ''' must equal the session's main or authorized user, and SEG_PegaHabSalao must grant "CMDDSP"
    ''' to it. Success answers with an empty erro-0 document; anything else answers with an alert.
    ''' </summary>
    Sub gFunPegaHabSalao_POST()
        Dim cnEsp As New SqlConnection
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cnEsp) Then
            Dim vUserID As String = Decrypt(Request.QueryString("UserID"), gWordCrypt)

            ' The user named must be this session's user or the one SEG_Login last authorized in it.
            If (vUserID <> Session("gsUserID") And vUserID <> Session("gsUserID_AUT")) OrElse SEG_PegaHabSalao(cnEsp, vUserID, "CMDDSP") = False Then
                POST_SubMostraAlerta("Usuario sem permissão para dar desconto")

                cnEsp.Close()

                Exit Sub
            End If

            POST_XML("")

            cnEsp.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"

            POST_SubMostraErro()
        End If
    End Sub


    ''' <summary>
    ''' Looks up a professional (FlagProf 'P') of the current salon by code and returns the
    ''' abbreviation and full name through gFunRetHTML. When nothing matches or the query fails, the
    ''' answer is still an erro-0 document, only without the name elements, so callers must treat
    ''' their absence as not found.
    ''' </summary>
    Sub AGE_PegaNomeProf()
        Dim cnEsp As New SqlConnection
        Dim vXML As String = ""
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cnEsp) Then
            Dim vCodProf As String

            vCodProf = Request.QueryString("CodProf")

            Dim rdADM_FUNCIONARIO As SqlDataReader = Nothing
            Dim vComando As String

            vComando = ""
            vComando = vComando & "SELECT "
            vComando = vComando & "   B.NomCar, "
            vComando = vComando & "   A.ABREV,  "
            vComando = vComando & "   A.NOME  "
            vComando = vComando & "FROM  "
            vComando = vComando & "   HiCdFunc A "
            vComando = vComando & "   LEFT JOIN HICDCARGO B "
            vComando = vComando & "      ON B.SeqReg = A.SeqRegCar  "
            vComando = vComando & "WHERE  "
            vComando = vComando & "   A.FlagProf = 'P' AND "
            vComando = vComando & "   A.CODIGO = '" & Replace(vCodProf, "'", "''") & "' AND "
            vComando = vComando & "   A.SALAO = '" & gSalaoCorr & "' "

            If gSubOpenDynaset(cnEsp, vComando, rdADM_FUNCIONARIO) Then

                If rdADM_FUNCIONARIO.Read Then
                    vXML = vXML & "<NomFuncAbr>" & gFunRetHTML(gFunMostra(rdADM_FUNCIONARIO, "ABREV", "")) & "</NomFuncAbr>"
                    vXML = vXML & "<NomFunc>" & gFunRetHTML(gFunMostra(rdADM_FUNCIONARIO, "NOME", "")) & "</NomFunc>"
                End If
                rdADM_FUNCIONARIO.Close()
            End If

            POST_XML(vXML)

            cnEsp.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"

            POST_SubMostraErro()
        End If
    End Sub

    ''' <summary>
    ''' Flattens text to plain characters. Accented Portuguese vowels and cedillas become their base
    ''' letter; '|', CR, LF, ESC and '~' become spaces; control codes below 13 are dropped; and the
    ''' result is trimmed. For example, "Usuário não" followed by CR LF becomes "Usuario nao". Other
    ''' characters, including &lt; and &amp;, pass through unchanged, and an argument of Nothing
    ''' yields an empty string.
    ''' </summary>
    Function gFunRetHTML(ByVal rsTexto) As String
        Dim vTexto As String = ""
        For i As Long = 1 To Len(rsTexto)
            If InStr("ÃÂÁÀ", Mid(rsTexto, i, 1)) > 0 Then
                vTexto = vTexto + "A"
            ElseIf InStr("ãáàâ", Mid(rsTexto, i, 1)) > 0 Then
                vTexto = vTexto + "a"
            ElseIf InStr("ÉÈÊ", Mid(rsTexto, i, 1)) > 0 Then
                vTexto = vTexto + "E"
            ElseIf InStr("éèê", Mid(rsTexto, i, 1)) > 0 Then
                vTexto = vTexto + "e"
            ElseIf InStr("ÍÌÎ", Mid(rsTexto, i, 1)) > 0 Then
                vTexto = vTexto + "I"
            ElseIf InStr("íìî", Mid(rsTexto, i, 1)) > 0 Then
                vTexto = vTexto + "i"
            ElseIf InStr("ÓÒÔÕ", Mid(rsTexto, i, 1)) > 0 Then
                vTexto = vTexto + "O"
            ElseIf InStr("óòõô", Mid(rsTexto, i, 1)) > 0 Then
                vTexto = vTexto + "o"
            ElseIf InStr("ÚÙÛÜ", Mid(rsTexto, i, 1)) > 0 Then
                vTexto = vTexto + "U"
            ElseIf InStr("úùûü", Mid(rsTexto, i, 1)) > 0 Then
                vTexto = vTexto + "u"
            ElseIf Mid(rsTexto, i, 1) = "Ç" Then
                vTexto = vTexto + "C"
            ElseIf Mid(rsTexto, i, 1) = "ç" Then
                vTexto = vTexto + "c"
            ElseIf Asc(Mid(rsTexto, i, 1)) = 124 Then   '|
                vTexto = vTexto + " "
            ElseIf Asc(Mid(rsTexto, i, 1)) = 13 Then    'CR
                vTexto = vTexto + " "
            ElseIf Asc(Mid(rsTexto, i, 1)) = 10 Then    'LF
                vTexto = vTexto + " "
            ElseIf Asc(Mid(rsTexto, i, 1)) = 27 Then    'ESC
                vTexto = vTexto + " "
            ElseIf Asc(Mid(rsTexto, i, 1)) = 3 Then
                vTexto = vTexto + ""
            ElseIf Asc(Mid(rsTexto, i, 1)) = 4 Then
                vTexto = vTexto + ""
            ElseIf Asc(Mid(rsTexto, i, 1)) = 126 Then   '~
                vTexto = vTexto + " "
            ElseIf Asc(Mid(rsTexto, i, 1)) < 13 Then
                vTexto = vTexto + ""
            Else
                vTexto = vTexto + Mid(rsTexto, i, 1)
            End If
        Next

        For i As Long = 1 To Len(vTexto)
            If (Asc(Mid(vTexto, i, 1)) < 48 Or Asc(Mid(vTexto, i, 1)) > 122) _
                    And (Asc(Mid(vTexto, i, 1)) <> 32) _
                    And (Asc(Mid(vTexto, i, 1)) <> 45) _
                    And (Asc(Mid(vTexto, i, 1)) <> 46) _
                    And (Asc(Mid(vTexto, i, 1)) <> 44) _
                    And (Asc(Mid(vTexto, i, 1)) <> 47) _
                    And (Asc(Mid(vTexto, i, 1)) <> 42) Then

                vTexto = vTexto

            End If
        Next

        gFunRetHTML = Trim(vTexto)
    End Function

    ''' <summary>
    ''' Writes an erro-1 document with the message flattened by gFunRetHTML and then HTML-encoded.
    ''' The optional objfocus names a control for the client to focus and is written as given.
    ''' Response.Write does not end the response, so callers exit on their own right after calling
    ''' it.
    ''' </summary>
    Sub POST_SubMostraAlerta(ByVal vMsg As String, Optional ByVal vCtrlFocus As String = "")
        Dim vTextoXML As String

        Response.ContentType = "text/xml"
        Response.ContentEncoding = System.Text.Encoding.UTF8

        vTextoXML = "<?xml version=""1.0"" ?>"
        vTextoXML = vTextoXML & "<xmldata>"
        vTextoXML = vTextoXML & "<erro>1</erro>"
        vTextoXML = vTextoXML & "<msgerr>" & HttpUtility.HtmlEncode(gFunRetHTML(vMsg)) & "</msgerr>"

        If vCtrlFocus <> "" Then
            vTextoXML = vTextoXML & "<objfocus>" & vCtrlFocus & "</objfocus>"
        End If

        vTextoXML = vTextoXML & "</xmldata>"

        Response.Expires = -1

        Response.AddHeader("Pragma", "no-cache")
        Response.AddHeader("cache-control", "no-store")

        Response.Write(vTextoXML)
    End Sub

    ''' <summary>
    ''' Same shape as the alert, but with erro code 2 and the message passed through gFunRetHTML
    ''' only.
    ''' </summary>
    Sub POST_SubMostraLogin(ByVal vMsg As String)
        Dim vTextoXML As String

        Response.ContentType = "text/xml"
        Response.ContentEncoding = System.Text.Encoding.UTF8

        vTextoXML = "<?xml version=""1.0"" ?>"
        vTextoXML = vTextoXML & "<xmldata>"
        vTextoXML = vTextoXML & "<erro>2</erro>"
        vTextoXML = vTextoXML & "<msgerr>" & gFunRetHTML(vMsg) & "</msgerr>"
        vTextoXML = vTextoXML & "</xmldata>"

        Response.Expires = -1

        Response.AddHeader("Pragma", "no-cache")
        Response.AddHeader("cache-control", "no-store")

        Response.Write(vTextoXML)
    End Sub

    ''' <summary>
    ''' Writes an erro-9 document whose href points to the error page under gCurrentURL. The message
    ''' itself is not in the document: callers put it in Session("Message") and the return address
    ''' in Session("MessageAltURL") before calling.
    ''' </summary>
    Sub POST_SubMostraErro()
        Dim vTextoXML As String
        Dim nPath As String

        nPath = Request.Url.AbsolutePath

        Response.ContentType = "text/xml"
        Response.ContentEncoding = System.Text.Encoding.UTF8

        vTextoXML = "<?xml version=""1.0"" ?>"
        vTextoXML = vTextoXML & "<xmldata>"
        vTextoXML = vTextoXML & "<erro>9</erro>"
        vTextoXML = vTextoXML & "<href>" & gFunRetHTML(gCurrentURL & "/_erro/frmErro.aspx") & "</href>"
        vTextoXML = vTextoXML & "</xmldata>"

        Response.Expires = -1

        Response.AddHeader("Pragma", "no-cache")
        Response.AddHeader("cache-control", "no-store")

        Response.Write(vTextoXML)
    End Sub

    ''' <summary>
    ''' Wraps the caller's fragment in the success envelope with erro 0. The document is parsed only
    ''' as a check: a fragment that is not well-formed makes XDocument.Parse throw before anything
    ''' is written, so broken XML is never sent.
    ''' </summary>
    Sub POST_XML(ByVal vTexto As String)
        Dim vTextoXML As String = ""

        vTextoXML = "<?xml version=""1.0"" encoding=""UTF-8""?>"
        vTextoXML = vTextoXML & "<xmldata>"
        vTextoXML = vTextoXML & "<erro>0</erro>"
        vTextoXML = vTextoXML & vTexto
        vTextoXML = vTextoXML & "</xmldata>"

        Dim docXML As XDocument = XDocument.Parse(vTextoXML)

        Response.ContentType = "text/xml"
        Response.ContentEncoding = System.Text.Encoding.UTF8

        Response.Expires = -1

        Response.AddHeader("Pragma", "no-cache")
        Response.AddHeader("cache-control", "no-store")

        Response.Write(vTextoXML)
    End Sub

    ''' <summary>
    ''' Returns the service total of one record as a txtTotalServ element. The total is the sum of
    ''' HIMVITEM.VALOR_TOT minus the sum of the matching HIMVITEMPRE.VALOR_TOT, formatted with two
    ''' decimals, so 150 and 50 give "100.00". If the database does not open, an empty string is
    ''' returned.
    ''' </summary>
    Function gSubRecalcServ(ByVal vCodElradex) As String
        Dim cnEsp As New SqlConnection
        Dim vXML As String = ""
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cnEsp) Then
            Dim rdADM_FUNCIONARIO As SqlDataReader = Nothing
            Dim vComando As String

            vComando = ""
            vComando = vComando & "SELECT "
            vComando = vComando & "   SUM(HIMVITEM.VALOR_TOT) AS Valor, "
            vComando = vComando & "   SUM(HIMVITEMPRE.VALOR_TOT) AS VALOR_PEND "
            vComando = vComando & "FROM "
            vComando = vComando & "   HIMVITEM "
            vComando = vComando & "   LEFT JOIN HIMVITEMPRE "
            vComando = vComando & "     ON HIMVITEMPRE.SALAO  = HIMVITEM.SALAO AND "
            vComando = vComando & "        HIMVITEMPRE.CODBAI = HIMVITEM.CODIGO AND "
            vComando = vComando & "        HIMVITEMPRE.SERV   = HIMVITEM.SERV "
            vComando = vComando & "WHERE "
            vComando = vComando & "   HIMVITEM.SALAO     = '" & gSalaoCorr & "' AND "
            vComando = vComando + "   HIMVITEM.CODIGO    = '" + Replace(CStr(vCodElradex), "'", "''") + "' "

            If gSubOpenDynaset(cnEsp, vComando, rdADM_FUNCIONARIO) Then
                If rdADM_FUNCIONARIO.Read Then
                    vXML = vXML & "<txtTotalServ>" & Format(gFunMostra(rdADM_FUNCIONARIO, "Valor", 0) - gFunMostra(rdADM_FUNCIONARIO, "VALOR_PEND", 0), "0.00") & "</txtTotalServ>"
                End If
                rdADM_FUNCIONARIO.Close()
            End If

            cnEsp.Close()
        End If

        gSubRecalcServ = vXML
    End Function

    ''' <summary>
    ''' Sums VlrTotal of the 'VEND' lines with SeqEmp 1, the store in gCtaCtbEstoque and a CodMov
    ''' equal to the numeric value of the argument. It then stores that sum in HIMVCORP.VLProduto
    ''' and returns it as a txtTotalProd element. The select runs first so the stored and returned
    ''' totals are the same number.
    ''' </summary>
    Function gSubRecalcProd(ByVal vCodElradex) As String
        Dim cnEsp As New SqlConnection
        Dim vXML As String = ""
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cnEsp) Then
            Dim rdADM_FUNCIONARIO As SqlDataReader = Nothing
            Dim vComando As String
            Dim vtotalProd As Decimal = 0
            vComando = ""
            vComando = vComando & "SELECT "
            vComando = vComando & "   SUM(VlrTotal) AS Valor "
            vComando = vComando & "FROM "
            vComando = vComando & "   StMovItemDpi "
            vComando = vComando & "WHERE "
            vComando = vComando & "   TipMov  = 'VEND'  AND "
            vComando = vComando & "   SeqEmp  = 1  AND "
            vComando = vComando & "   CodLoj  = " & Trim(gCtaCtbEstoque) & " AND "
            ' Val keeps only the leading number and Str adds a leading space, so "125" becomes "
            ' 125" and "12A" becomes " 12".
            vComando = vComando & "   CodMov  = " & Str(Val(vCodElradex)) & " "

            If gSubOpenDynaset(cnEsp, vComando, rdADM_FUNCIONARIO) Then
                If rdADM_FUNCIONARIO.Read Then
                    vtotalProd = gFunMostra(rdADM_FUNCIONARIO, "Valor", 0)
                    vXML = vXML & "<txtTotalProd>" & Format(vtotalProd, "0.00") & "</txtTotalProd>"
                End If
                rdADM_FUNCIONARIO.Close()
            End If

            ' The update runs even when the select found nothing, in which case it stores 0.
            vComando = ""
            vComando = vComando & "UPDATE "
            vComando = vComando & "   HIMVCORP "
            vComando = vComando & "SET "
            vComando = vComando & "   VLProduto = " & Str(vtotalProd) & " "
            vComando = vComando & "WHERE "
            vComando = vComando & "   SALAO     = '" & gSalaoCorr & "' AND "
            vComando = vComando + "   CODIGO    = '" + Replace(CStr(vCodElradex), "'", "''") + "' "
            vComando = vComando & " "
            vComando = vComando & "FIM: "
            gSubExecutaSQL(cnEsp, vComando)

            cnEsp.Close()
        End If

        gSubRecalcProd = vXML
    End Function

    ''' <summary>
    ''' Lists the non-zero tip rows of one record, each with the salon name, record code, value and
    ''' employee abbreviation, and marks those rows FLAIMP '1'. With no rows, the answer holds an
    ''' empty Caixinha element and nothing is updated.
    ''' </summary>
    Sub DPI_ImpCaixinha()
        Dim vXML As String = ""
        Dim cnEsp As New SqlConnection
        Dim vCodElradex As String

        vCodElradex = Request.QueryString("CodElradex")

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cnEsp) Then
            Dim vComandoUpdate As String = ""
            Dim rdADM_FUNCIONARIO As SqlDataReader = Nothing
            Dim vComando As String

            vComando = ""
            vComando = vComando & "SELECT "
            vComando = vComando & "   A.CODFUNC, "
            vComando = vComando & "   COALESCE(E.CODIGO, '999') AS CODEQUIPE, "
            vComando = vComando & "   A.VALOR, "
            vComando = vComando & "   B.ABREV "
            vComando = vComando & "FROM "
            vComando = vComando & "   HICAIXINHA A "
            vComando = vComando & "   LEFT JOIN HICDFUNC B ON B.SALAO = A.SALAO AND B.CODIGO = A.CODFUNC "
            vComando = vComando & "   LEFT JOIN HICDFUNC E ON E.SALAO = B.SALAO AND E.CODIGO = B.CodEquipe "
            vComando = vComando & "WHERE "
            vComando = vComando & "   A.CODIGO  = '" & Replace(vCodElradex, "'", "''") & "' AND "
            vComando = vComando & "   A.SALAO   = '" & gSalaoCorr & "' AND "
            vComando = vComando & "   COALESCE(A.VALOR,0) <> 0  "

            vXML = vXML & "<Caixinha>"

            If gSubOpenDynaset(cnEsp, vComando, rdADM_FUNCIONARIO) Then
                vComandoUpdate = ""
                ' Each row appends its own UPDATE to one batch. The batch runs only after the
                ' reader is closed, because the open reader keeps the connection busy.
                Do While rdADM_FUNCIONARIO.Read()
                    vComandoUpdate = vComandoUpdate & ""
                    vComandoUpdate = vComandoUpdate & "UPDATE HICAIXINHA SET FLAIMP = '1' "
                    vComandoUpdate = vComandoUpdate & "WHERE "
                    vComandoUpdate = vComandoUpdate & "   CODIGO  = '" & Replace(vCodElradex, "'", "''") & "' AND  "
                    vComandoUpdate = vComandoUpdate & "   SALAO   = '" & gSalaoCorr & "' AND "
                    vComandoUpdate = vComandoUpdate + "   CODFUNC = '" + gFunMostra(rdADM_FUNCIONARIO, "CODFUNC", "") + "' "

                    vXML = vXML & "<item_caixinha>"
                    vXML = vXML & "<vNomeSalao>" & gFunRetHTML(gNomeSalaoAbrev) & "</vNomeSalao>"
                    vXML = vXML & "<vCodElradex>" & vCodElradex & "</vCodElradex>"
                    vXML = vXML & "<vValor>" & Str(gFunMostra(rdADM_FUNCIONARIO, "VALOR", 0)) & "</vValor>"
                    vXML = vXML & "<vProf>" & gFunRetHTML(gFunMostra(rdADM_FUNCIONARIO, "ABREV", "")) & "</vProf>"
                    vXML = vXML & "</item_caixinha>"


                Loop
                rdADM_FUNCIONARIO.Close()
            End If

            vXML = vXML & "</Caixinha>"

            If vComandoUpdate <> "" Then
                gSubExecutaSQL(cnEsp, vComandoUpdate)
            End If

            POST_XML(vXML)

            cnEsp.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"

            POST_SubMostraErro()
        End If
    End Sub


End Class
