Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' Page that answers with XML instead of HTML and picks its work from the tipo query value:
''' MAGCOMBO returns matching rows as item elements, ABREV returns rewritten address text, and any
''' other value returns an empty success reply. Every reply carries an erro element: 0 for success,
''' 1 for a database or query failure with msgerr, 2 for no logged-in user with href.
''' </summary>
Public Class MagComboService
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each path that completes writes one XML reply and stops. A missing session ends the request
    ''' before any query-string value is used.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' --- Verifica se usuário esta logado
        If Session("UserDB") = "" Then
            ' The message and return URL are kept in the session alongside the erro 2 reply, whose
            ' href points to frmErro.aspx.
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"

            Response.ContentType = "text/xml"
            Response.ContentEncoding = System.Text.Encoding.UTF8

            ' --- Começo da Resposta
            Dim strResp = ""

            ' This reply's XML header declares no encoding, unlike the success replies, although
            ' the response itself is sent as UTF-8.
            strResp = "<?xml version=""1.0"" ?>"
            strResp += "<xmldata>"
            strResp += "<erro>" & "2" & "</erro>"
            ' The URL goes through gFunRetHTML, so accented letters, pipes and control characters
            ' are replaced before it is placed in the XML.
            strResp += "<href>" & gFunRetHTML(gCurrentURL & "/_erro/frmErro.aspx") & "</href>"
            strResp += "</xmldata>"

            Response.Expires = -1
            Response.AddHeader("Pragma", "no-cache")
            Response.AddHeader("cache-control", "no-store")
            Response.Write(strResp)

            Exit Sub
        End If

        Dim Tipo As String

        ' tipo selects the branch; a missing or unrecognised value falls through to the empty erro
        ' 0 reply at the end.
        Tipo = Request.QueryString("tipo")

        If Tipo = "MAGCOMBO" Then
            Dim dbsSalao As SqlConnection
            Dim rsSrv As SqlDataReader
            Dim strConnect As String
            Dim strSQL As String
            Dim strResp As String

            Dim QtdReg As String
            Dim Texto As String
            Dim UltTexto As String
            Dim Condicao As String
            Dim SQL As String
            Dim SQLAlt As String
            Dim KEY As String

            Dim CampoCodigo As String
            Dim CampoCodigo1 As String
            Dim CampoCodigo2 As String
            Dim CampoCodigo3 As String
            Dim CampoCodigo4 As String
            Dim CampoCodigo5 As String

            Dim CampoTexto As String
            Dim CampoTexto1 As String
            Dim CampoTexto2 As String
            Dim CampoTexto3 As String
            Dim CampoTexto4 As String
            Dim CampoTexto5 As String

            Dim Format1 As String
            Dim Format2 As String
            Dim Format3 As String
            Dim Format4 As String
            Dim Format5 As String

            'Cria objeto acesso banco de dados Salao
            dbsSalao = New SqlConnection

            ' QtdReg must always be text that CDbl can convert, because the ROWCOUNT reset below
            ' converts it whatever KEY holds. Texto, UltTexto, KEY and the Format values arrive as
            ' plain text, while everything that names columns, SQL or the connection arrives
            ' encrypted and is decrypted with gWordCrypt.
            QtdReg = Request.QueryString("QtdReg")
            Texto = Request.QueryString("Texto")
            UltTexto = Request.QueryString("UltTexto")
            ' Condicao is inserted into the WHERE clause as raw SQL. SQL and SQLAlt must supply
            ' only the statement up to its filter, because WHERE and ORDER BY are appended here.
            Condicao = Decrypt(Request.QueryString("Condicao"), gWordCrypt)
            strConnect = Decrypt(Request.QueryString("Connection"), gWordCrypt)
            SQL = Decrypt(Request.QueryString("SQL"), gWordCrypt)
            SQLAlt = Decrypt(Request.QueryString("SQLAlt"), gWordCrypt)

            ' CampoTexto is the column used for filtering, for ordering and for the texto element;
            ' CampoCodigo fills codigo.
            CampoTexto = Decrypt(Request.QueryString("CampoTexto"), gWordCrypt)
            CampoCodigo = Decrypt(Request.QueryString("CampoCodigo"), gWordCrypt)

            ' The numbered text and code columns are optional; an empty value leaves the matching
            ' element out of every item.
            CampoTexto1 = Decrypt(Request.QueryString("CampoTexto1"), gWordCrypt)
            CampoTexto2 = Decrypt(Request.QueryString("CampoTexto2"), gWordCrypt)
            CampoTexto3 = Decrypt(Request.QueryString("CampoTexto3"), gWordCrypt)
            CampoTexto4 = Decrypt(Request.QueryString("CampoTexto4"), gWordCrypt)
            CampoTexto5 = Decrypt(Request.QueryString("CampoTexto5"), gWordCrypt)

            CampoCodigo1 = Decrypt(Request.QueryString("CampoCodigo1"), gWordCrypt)
            CampoCodigo2 = Decrypt(Request.QueryString("CampoCodigo2"), gWordCrypt)
            CampoCodigo3 = Decrypt(Request.QueryString("CampoCodigo3"), gWordCrypt)
            CampoCodigo4 = Decrypt(Request.QueryString("CampoCodigo4"), gWordCrypt)
            CampoCodigo5 = Decrypt(Request.QueryString("CampoCodigo5"), gWordCrypt)

            ' Each FormatN applies only to CampoTextoN and is ignored when that column is empty.
            Format1 = Request.QueryString("Format1")
            Format2 = Request.QueryString("Format2")
            Format3 = Request.QueryString("Format3")
            Format4 = Request.QueryString("Format4")
            Format5 = Request.QueryString("Format5")

            ' KEY set to UP or DOWN asks for the single neighbour of Texto; any other non-empty
            ' value still limits the result to one row but uses the default filter.
            KEY = Request.QueryString("KEY")

            'Abre o banco de dados Gestor
            If mSubAbreDatabase(strConnect, dbsSalao) Then
                rsSrv = Nothing

                Dim Cod As String
                Dim Key_sql As String

                strResp = ""
                Key_sql = ""

                ' ROWCOUNT is prefixed in the same batch as the query. KEY forces one row;
                ' otherwise QtdReg 10 gives "SET ROWCOUNT 11 ", one row more than the number
                ' requested. QtdReg 0 or less leaves the count unlimited.
                If KEY <> "" Then
                    Key_sql += "SET ROWCOUNT 1 "
                ElseIf CDbl(QtdReg) > 0 Then
                    Key_sql += "SET ROWCOUNT " & Trim(CStr(CDbl(QtdReg) + 1)) & " "
                End If

                ' When SQLAlt is given it replaces SQL entirely.
                If SQLAlt <> "" Then
                    Key_sql += SQLAlt
                Else
                    Key_sql += SQL
                End If

                ' WHERE is added only when at least one filter or KEY is present. Each filter
                ' below ends with "and " so that the last one can be cut afterwards.
                If Trim(Texto) <> "" Or Trim(UltTexto) <> "" Or Trim(Condicao) <> "" Or KEY <> "" Then
                    Key_sql += " WHERE "

                    If Trim(Texto) <> "" Then
                        ' With KEY UP the filter takes values strictly below Texto and the
                        ' ordering is DESC, so with ROWCOUNT 1 the row just before Texto comes
                        ' back. DOWN takes strictly greater values in ASC order, which gives the
                        ' row just after.
                        If KEY = "UP" Then
                            Key_sql += "   " & CampoTexto & " < '" & gFunTrataAspa(Trim(Texto)) & "' and "
                        ElseIf KEY = "DOWN" Then
                            Key_sql += "   " & CampoTexto & " > '" & gFunTrataAspa(Trim(Texto)) & "' and "
                        ElseIf Mid(Texto, 1, 1) = "*" Then
                            Key_sql = Key_sql + "   " + gFunLike(CampoTexto, UCase(Trim(Mid(Texto, 2)))) + " and "
                        Else
                            ' Default search: rows whose text sorts at or after Texto, so "Mar"
                            ' starts the list at the first value not below "Mar".
                            Key_sql += "   " & CampoTexto & " >= '" & gFunTrataAspa(Trim(Texto)) & "' and "
                        End If
                    End If

                    If Trim(UltTexto) <> "" Then
                        ' UltTexto adds its own lower bound, in upper case, independent of the KEY
                        ' handling.
                        Key_sql += "   " & CampoTexto & " >= '" & gFunTrataAspa(UCase(Trim(UltTexto))) & "' and "
                    End If

                    If Trim(Condicao) <> "" Then
                        ' Condicao is joined to the other filters with "and" and no added
                        ' parentheses, so a condition containing OR must bring its own.
                        Key_sql += "   " & Condicao & " and "
                    End If

                    ' Drops the last four characters, the "and " left by the final filter, so the
                    ' clause ends in a space.
                    Key_sql = Mid(Key_sql, 1, Len(Key_sql) - 4)
                End If

                Key_sql += " order by "

                ' UP must sort DESC to pair with its < filter; every other case sorts ASC on
                ' CampoTexto.
                If KEY = "UP" Then
                    Key_sql += "   " & CampoTexto & " DESC "
                Else
                    Key_sql += "   " & CampoTexto & " ASC "
                End If

                ' Resets the row limit at the end of the batch so it does not carry over to later
                ' statements on the connection; this runs only when QtdReg is positive.
                If CDbl(QtdReg) > 0 Then
                    Key_sql += "SET ROWCOUNT 0 "
                End If

                ' Rows are read in query order and each one produces one item element. Every value
                ' is HTML-encoded, so markup characters in the data cannot break the XML.
                If gSubOpenDynaset(dbsSalao, Key_sql, rsSrv) Then
                    Do While rsSrv.Read
                        Dim Flag_Ignora_Registro As Boolean

                        Flag_Ignora_Registro = False

                        Cod = gFunMostra(rsSrv, CampoCodigo, "")

                        strResp += "<item>"
                        ' codigo and texto are always written, even when the column value is
                        ' empty.
                        strResp += "<codigo>" & HttpUtility.HtmlEncode(gFunMostra(rsSrv, CampoCodigo, "")) & "</codigo>"
                        strResp += "<texto>" & HttpUtility.HtmlEncode(gFunMostra(rsSrv, CampoTexto, "")) & "</texto>"
                        If CampoCodigo1 <> "" Then strResp += "<codigo1>" & HttpUtility.HtmlEncode(gFunMostra(rsSrv, CampoCodigo1, "")) & "</codigo1>"
                        If CampoCodigo2 <> "" Then strResp += "<codigo2>" & HttpUtility.HtmlEncode(gFunMostra(rsSrv, CampoCodigo2, "")) & "</codigo2>"
                        If CampoCodigo3 <> "" Then strResp += "<codigo3>" & HttpUtility.HtmlEncode(gFunMostra(rsSrv, CampoCodigo3, "")) & "</codigo3>"
                        If CampoCodigo4 <> "" Then strResp += "<codigo4>" & HttpUtility.HtmlEncode(gFunMostra(rsSrv, CampoCodigo4, "")) & "</codigo4>"
                        If CampoCodigo5 <> "" Then strResp += "<codigo5>" & HttpUtility.HtmlEncode(gFunMostra(rsSrv, CampoCodigo5, "")) & "</codigo5>"
                        If CampoTexto1 <> "" Then
                            If Format1 <> "" Then
                                ' Format$ is applied to the value gFunMostra returns, using the
                                ' pattern text from Format1, before encoding.
                                strResp += "<texto1>" & HttpUtility.HtmlEncode(Format$(gFunMostra(rsSrv, CampoTexto1, ""), Format1)) & "</texto1>"
                            Else
                                strResp += "<texto1>" & HttpUtility.HtmlEncode(gFunMostra(rsSrv, CampoTexto1, "")) & "</texto1>"
                            End If
                        End If
                        If CampoTexto2 <> "" Then
                            If Format2 <> "" Then
                                strResp += "<texto2>" & HttpUtility.HtmlEncode(Format$(gFunMostra(rsSrv, CampoTexto2, ""), Format2)) & "</texto2>"
                            Else
                                strResp += "<texto2>" & HttpUtility.HtmlEncode(gFunMostra(rsSrv, CampoTexto2, "")) & "</texto2>"
                            End If
                        End If
                        If CampoTexto3 <> "" Then
                            If Format3 <> "" Then
                                strResp += "<texto3>" & HttpUtility.HtmlEncode(Format$(gFunMostra(rsSrv, CampoTexto3, ""), Format3)) & "</texto3>"
                            Else
                                strResp += "<texto3>" & HttpUtility.HtmlEncode(gFunMostra(rsSrv, CampoTexto3, "")) & "</texto3>"
                            End If
                        End If
                        If CampoTexto4 <> "" Then
                            If Format4 <> "" Then
                                strResp += "<texto4>" & HttpUtility.HtmlEncode(Format$(gFunMostra(rsSrv, CampoTexto4, ""), Format4)) & "</texto4>"
                            Else
                                strResp += "<texto4>" & HttpUtility.HtmlEncode(gFunMostra(rsSrv, CampoTexto4, "")) & "</texto4>"
                            End If
                        End If
                        If CampoTexto5 <> "" Then
                            If Format5 <> "" Then
                                strResp += "<texto5>" & HttpUtility.HtmlEncode(Format$(gFunMostra(rsSrv, CampoTexto5, ""), Format5)) & "</texto5>"
                            Else
                                strResp += "<texto5>" & HttpUtility.HtmlEncode(gFunMostra(rsSrv, CampoTexto5, "")) & "</texto5>"
                            End If
                        End If
                        strResp += "</item>"
                    Loop
                    ' The reader is closed before the connection. An empty result set still gives
                    ' a success reply with an empty itens element.
                    rsSrv.Close()
                Else
                    Response.ContentType = "text/xml"
                    Response.ContentEncoding = System.Text.Encoding.UTF8

                    ' --- Começo da Resposta
                    Dim strResp_erro As String

                    ' The query failure message in gsErro is passed through gFunRetHTML, then
                    ' HTML-encoded into msgerr with erro 1.
                    strResp_erro = "<?xml version=""1.0"" ?><xmldata><erro>1</erro><msgerr>" & HttpUtility.HtmlEncode(gFunRetHTML(gsErro)) & "</msgerr></xmldata>"

                    Response.Expires = -1
                    Response.AddHeader("Pragma", "no-cache")
                    Response.AddHeader("cache-control", "no-store")
                    Response.Write(strResp_erro)

                    'fecha o banco antes de sair
                    dbsSalao.Close()
                    ' Leaving here, after the connection is closed, keeps the success reply below
                    ' from being written as well.
                    Exit Sub
                End If
                'fecha o banco
                dbsSalao.Close()

                ' --- Começo da Resposta
                Dim strOutput As String
                ' Success envelope: erro 0, with the collected items wrapped in itens.
                strOutput = "<?xml version=""1.0"" encoding=""UTF-8""?>"
                strOutput += "<xmldata>"
                strOutput += "<erro>" & "0" & "</erro>"
                strOutput += "<itens>" & strResp & "</itens>"
                strOutput += "</xmldata>"

                ' --- Começo da Resposta
                Response.ContentType = "text/xml"
                Response.ContentEncoding = System.Text.Encoding.UTF8
                Response.Expires = -1
                Response.AddHeader("Pragma", "no-cache")
                Response.AddHeader("cache-control", "no-store")
                Response.Write(strOutput)
            Else
                Response.ContentType = "text/xml"
                Response.ContentEncoding = System.Text.Encoding.UTF8
                Response.Expires = -1
                Response.AddHeader("Pragma", "no-cache")
                Response.AddHeader("cache-control", "no-store")
                ' Reply used when the connection could not be opened, carrying the message
                ' mSubAbreDatabase stored in gsErro.
                Response.Write("<?xml version=""1.0"" ?><xmldata><erro>1</erro><msgerr>" & HttpUtility.HtmlEncode(gFunRetHTML(gsErro)) & "</msgerr></xmldata>")
            End If
            Exit Sub

        ElseIf Tipo = "ABREV" Then
            Dim strConnect As String
            Dim strResp As String
            Dim strTexto As String
            Dim strTextAux As String
            Dim intModo As Integer
            Dim vetPal() As String
            Dim Posicao As Integer

            Dim dbsGestor As SqlConnection

            'Cria objeto acesso banco de dados Salao
            dbsGestor = New SqlConnection

            Dim rsSrv As SqlDataReader
            Dim strSQL As String
            Dim strTemp As String

            Dim strAbrev As String
            Dim strAbrevAux As String

            ' Texto is the phrase to rewrite word by word. Modo 0, missing or non-numeric (Val
            ' gives 0) looks each word up in the database; any other number only adjusts
            ' capitalisation.
            strTexto = Request.QueryString("Texto")
            intModo = Val(Request.QueryString("Modo"))
            strConnect = Decrypt(Request.QueryString("Connection"), gWordCrypt)

            'Abre o banco de dados Gestor
            If mSubAbreDatabase(strConnect, dbsGestor) Then
                rsSrv = Nothing

                strAbrev = ""
                ' strTextAux holds the remaining text. The loop ends only when it becomes empty,
                ' which depends on gFunPegaPalDelimitado shortening it, since nothing else here
                ' changes it.
                strTextAux = strTexto
                strAbrevAux = ""

                Do While strTextAux <> ""
                    strTemp = gFunPegaPalDelimitado(strTextAux, " ")

                    ' intModo is compared with False, which converts to 0, so this branch runs
                    ' only for Modo 0.
                    If intModo = False Then
                        ' CEP..CEP_TIT is searched for the word in NOME_TIPO, and ABREV_TIPO of a
                        ' matching row replaces it.
                        strSQL = "SELECT ABREV_TIPO FROM CEP..CEP_TIT WHERE NOME_TIPO = '" & gFunTrataAspa(strTemp) & "'"
                        ' The capitalised word is kept as the fallback if the lookup query cannot
                        ' run; in that case the short-word lowercasing below is not applied.
                        strAbrev = UCase(Mid(strTemp, 1, 1)) & LCase(Mid(strTemp, 2))

                        If gSubOpenDynaset(dbsGestor, strSQL, rsSrv) Then
                            If rsSrv.Read Then
                                ' A found abbreviation is capitalised the same way; for example, a
                                ' stored "AV" becomes "Av".
                                strAbrev = UCase(Mid(gFunMostra(rsSrv, "ABREV_TIPO", ""), 1, 1)) & LCase(Mid(gFunMostra(rsSrv, "ABREV_TIPO", ""), 2))
                            Else
                                strAbrev = UCase(Mid(strTemp, 1, 1)) & LCase(Mid(strTemp, 2))
                                ' Unmatched words of one or two letters, and three-letter forms
                                ' such as "Dos" or "Das", are lowercased, so "RUA DAS FLORES"
                                ' becomes "Rua das Flores".
                                If Len(strAbrev) <= 2 Then
                                    strAbrev = LCase(strAbrev)
                                ElseIf Len(strAbrev) = 3 And InStr("DosDas", strAbrev) > 0 Then
                                    strAbrev = LCase(strAbrev)
                                End If
                            End If
                            rsSrv.Close()
                        End If
                    Else
                        ' Without the lookup, the same capitalisation rules apply to every word.
                        strAbrev = UCase(Mid(strTemp, 1, 1)) & LCase(Mid(strTemp, 2))
                        If Len(strAbrev) <= 2 Then
                            strAbrev = LCase(strAbrev)
                        ElseIf Len(strAbrev) = 3 And InStr("DosDas", strAbrev) > 0 Then
                            strAbrev = LCase(strAbrev)
                        End If
                    End If

                    ' Each word is prefixed with a space, so the result starts with one; Trim
                    ' removes it when the reply is built.
                    strAbrevAux = strAbrevAux & " " & strAbrev
                Loop
                dbsGestor.Close()

            Else
                ' If the database cannot be opened, the text is returned as received apart from
                ' trimming, and the reply still reports erro 0.
                strAbrevAux = strTexto
            End If

            ' --- Começo da Resposta
            Dim strOutput = ""
            strOutput = "<?xml version=""1.0"" encoding=""UTF-8""?>"
            strOutput += "<xmldata>"
            strOutput += "<erro>" & "0" & "</erro>"
            strOutput += "<abrev>" & Trim(HttpUtility.HtmlEncode(strAbrevAux)) & "</abrev>"
            strOutput += "</xmldata>"

            ' --- Começo da Resposta
            Response.ContentType = "text/xml"
            Response.ContentEncoding = System.Text.Encoding.UTF8
            Response.Expires = -1
            Response.AddHeader("Pragma", "no-cache")
            Response.AddHeader("cache-control", "no-store")
            Response.Write(strOutput)
        Else
            ' --- Começo da Resposta
            Dim strOutput = ""
            ' Unknown or missing tipo: an erro 0 envelope with no payload.
            strOutput = "<?xml version=""1.0"" encoding=""UTF-8""?>"
            strOutput += "<xmldata>"
            strOutput += "<erro>" & "0" & "</erro>"
            strOutput += "</xmldata>"

            ' --- Começo da Resposta
            Response.ContentType = "text/xml"
            Response.ContentEncoding = System.Text.Encoding.UTF8
            Response.Expires = -1
            Response.AddHeader("Pragma", "no-cache")
            Response.AddHeader("cache-control", "no-store")
            Response.Write(strOutput)
        End If

    End Sub


    ''' <summary>
    ''' Returns a copy of the text in which the accented vowels listed below and the cedilla become
    ''' plain letters. Pipe, CR, LF, ESC and tilde become spaces, ETX, EOT and other codes below 13
    ''' are dropped, and the result is trimmed; for example, "São|Paulo" followed by a CR becomes
    ''' "Sao Paulo". An empty or Nothing input gives an empty string.
    ''' </summary>
    Function gFunRetHTML(ByVal rsTexto) As String
        Dim strRet As String
        Dim i As Long

        Dim strSaida As String

        strSaida = ""

        For i = 1 To Len(rsTexto)
            If InStr("ÃÂÁÀ", Mid(rsTexto, i, 1)) > 0 Then
                strSaida = strSaida & "A"
            ElseIf InStr("ãáàâ", Mid(rsTexto, i, 1)) > 0 Then
                strSaida = strSaida & "a"
            ElseIf InStr("ÉÈÊ", Mid(rsTexto, i, 1)) > 0 Then
                strSaida = strSaida & "E"
            ElseIf InStr("éèê", Mid(rsTexto, i, 1)) > 0 Then
                strSaida = strSaida & "e"
            ElseIf InStr("ÍÌÎ", Mid(rsTexto, i, 1)) > 0 Then
                strSaida = strSaida & "I"
            ElseIf InStr("íìî", Mid(rsTexto, i, 1)) > 0 Then
                strSaida = strSaida & "i"
            ElseIf InStr("ÓÒÔÕ", Mid(rsTexto, i, 1)) > 0 Then
                strSaida = strSaida & "O"
            ElseIf InStr("óòõô", Mid(rsTexto, i, 1)) > 0 Then
                strSaida = strSaida & "o"
            ElseIf InStr("ÚÙÛÜ", Mid(rsTexto, i, 1)) > 0 Then
                strSaida = strSaida & "U"
            ElseIf InStr("úùûü", Mid(rsTexto, i, 1)) > 0 Then
                strSaida = strSaida & "u"
            ElseIf Mid(rsTexto, i, 1) = "Ç" Then
                strSaida = strSaida & "C"
            ElseIf Mid(rsTexto, i, 1) = "ç" Then
                strSaida = strSaida & "c"
            ElseIf Asc(Mid(rsTexto, i, 1)) = 124 Then ' Caracter | (pipe), utilizado como separador
                strSaida = strSaida & " "
            ElseIf Asc(Mid(rsTexto, i, 1)) = 13 Then ' Caracter de CR (carriage return), pode gerar problemas no XML
                strSaida = strSaida & " "
            ElseIf Asc(Mid(rsTexto, i, 1)) = 10 Then ' Caracter de LF (line feed), pode gerar problemas no XML
                strSaida = strSaida & " "
            ElseIf Asc(Mid(rsTexto, i, 1)) = 27 Then ' Caracter de ESC (Escape (character)), pode gerar problemas no XML
                strSaida = strSaida & " "
            ElseIf Asc(Mid(rsTexto, i, 1)) = 3 Then ' Caracter de ETX (End of text character), utilizado para marcar o final do texto nas copias no Gateway
                strSaida = strSaida
            ElseIf Asc(Mid(rsTexto, i, 1)) = 4 Then ' Caracter de EOT (EOT marks the end of a transmission), utilizado para marcar o final do texto nas copias no Gateway
                strSaida = strSaida
            ElseIf Asc(Mid(rsTexto, i, 1)) = 126 Then ' Caracter ~ (Tilde), pode gerar problemas no XML
                strSaida = strSaida & " "
            ElseIf Asc(Mid(rsTexto, i, 1)) < 13 Then
                strSaida = strSaida
            Else
                strSaida = strSaida & Mid(rsTexto, i, 1)
            End If
        Next

        For i = 1 To Len(strSaida)
            If ((Asc(Mid(strSaida, i, 1)) < 48 Or Asc(Mid(strSaida, i, 1)) > 122) And Asc(Mid(strSaida, i, 1)) <> 32 And Asc(Mid(strSaida, i, 1)) <> 45 And Asc(Mid(strSaida, i, 1)) <> 46 And Asc(Mid(strSaida, i, 1)) <> 44 And Asc(Mid(strSaida, i, 1)) <> 47 And Asc(Mid(strSaida, i, 1)) <> 42) Then
                strSaida = strSaida ' Apenas para gravar qualquer coisa na variavel
            End If
        Next

        ' Trim removes spaces produced at either end, such as those from a trailing CR or pipe.
        strRet = Trim(strSaida)

        gFunRetHTML = strRet

    End Function


    ''' <summary>
    ''' Builds and opens a new connection from the connection string and hands it back through
    ''' vDbSys, replacing whatever object the caller passed in. It returns True, or False with the
    ''' exception message in gsErro when building or opening throws.
    ''' </summary>
    Function mSubAbreDatabase(ByVal vConnection As String, ByRef vDbSys As SqlConnection) As Boolean

        mSubAbreDatabase = True
        Try
            vDbSys = New SqlConnection(vConnection)
            vDbSys.Open()
        Catch exp As SqlException
            gsErro = exp.Message
            mSubAbreDatabase = False
        Catch exp As Exception
            gsErro = exp.Message
            mSubAbreDatabase = False
        End Try

    End Function

End Class
