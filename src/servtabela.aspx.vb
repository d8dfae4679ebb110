Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class servtabela
    Inherits System.Web.UI.Page

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Every request is routed by the "tipo" query value. Two session checks run first: an empty
    ''' UserDB stops every action, and an empty gsUserID stops every action except SEG_Login. Each
    ''' failure path stores a message and a return URL in the session, calls POST_SubMostraErro and
    ''' leaves, so no handler runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("UserDB") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            ' Exit Sub is required here because POST_SubMostraErro returns to this method. Without
            ' it, execution would go on to the dispatch below.
            POST_SubMostraErro() : Exit Sub
        End If
        Dim ParAcao As String = Request.QueryString("tipo")
        ' SEG_Login is exempt because the user has no gsUserID before logging in. Since `And` is
        ' not short-circuiting, both sides are always evaluated.
        If Session("gsUserID") = "" And Not (ParAcao = "SEG_Login") Then

            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            ' When a referrer exists, its path is URL-encoded and appended as urldest. For
            ' example, a referrer path "/src/x.aspx" becomes
            ' "../default.aspx?urldest=%2fsrc%2fx.aspx". Encoding keeps the slashes and other
            ' characters from breaking the outer query string.
            Session("MessageAltURL") = "../default.aspx" & If(Request.UrlReferrer Is Nothing, "", "?urldest=" & Server.UrlEncode(Request.UrlReferrer.AbsolutePath))
            POST_SubMostraErro() : Exit Sub
        End If

        ' Each case calls exactly one handler, and that handler writes the whole response. A tipo
        ' value that matches no case returns without any output.
        Select Case ParAcao
            Case "EMP_MostraTela" : EMP_MostraTela()
            Case "EMP_Grava" : EMP_Grava()

            Case "USU_Lista" : USU_Lista()
            Case "USU_MostraTela" : USU_MostraTela()
            Case "USU_Grava" : USU_Grava()
            Case "USU_Exclui" : USU_Exclui()

            Case "TAB_MostraTela" : TAB_MostraTela()
            Case "TAB_Grava" : TAB_Grava()
            Case "TAB_GravaCartao" : TAB_GravaCartao()
            Case "TAB_GravaGrupo" : TAB_GravaGrupo()
            Case "TAB_Exclui" : TAB_Exclui()
            Case "TAB_MostraCartao" : TAB_MostraCartao()
            Case "TAB_MostraGrupo" : TAB_MostraGrupo()

            Case "SER_Lista" : SER_Lista()
            Case "SER_MostraTela" : SER_MostraTela()
            Case "SER_Grava" : SER_Grava()

            Case "PRO_Lista" : PRO_Lista()
            Case "PRO_MostraTela" : PRO_MostraTela()
            Case "PRO_Grava" : PRO_Grava()

            Case "FOR_Lista" : FOR_Lista()
            Case "FOR_MostraTela" : FOR_MostraTela()
            Case "FOR_Grava" : FOR_Grava()

            Case "CLI_Lista" : CLI_Lista()
            Case "CLI_MostraTela" : CLI_MostraTela()
            Case "CLI_Grava" : CLI_Grava()

            ' SEG_Logoff and SEG_PegaHabSalao are matched but run nothing in this page, so they
            ' also produce no output.
            Case "SEG_Logoff"
            Case "SEG_PegaHabSalao"
        End Select

    End Sub


#Region "Empresa"

    ''' <summary>
    ''' Builds a single &lt;sysempresa&gt; XML document and sends it with POST_XML. Its child tags
    ''' are named after the form's txt/cbo controls. The data comes from four places: SysEmpresa row
    ''' 1, the HISALAO row for the current salon, stored settings, and the AgeHoras hours rows.
    ''' EMP_Grava writes these same tag names back from the query string.
    ''' </summary>
    Sub EMP_MostraTela()
        Dim db As New SqlClient.SqlConnection
        Dim oReader As SqlClient.SqlDataReader = Nothing
        Dim strSQL As String, sXML As String = ""

        ' If the database cannot be opened, the method leaves before any XML is written, so the
        ' client receives the error instead of a partial document.
        If Not gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then
            Session("Message") = "Erro ao abrir BD: " + gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro() : Exit Sub
        End If

        ' The company data lives only in the row with SeqReg = 1. EMP_Grava updates that same row.
        strSQL = "SELECT * FROM SysEmpresa WHERE SeqReg = 1  "
        sXML = sXML & "<sysempresa>"
        ' If the query fails or returns no row, the company tags are simply left out. The rest of
        ' the document is still built and sent.
        If gSubOpenDynaset(db, strSQL, oReader) Then
            If oReader.Read() Then
                ' HtmlEncode escapes characters such as &, < and >, so free-text values cannot
                ' break the XML structure.
                sXML = sXML & "<txtDocCGC>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "DocCGC", "")) & "</txtDocCGC>"
                sXML = sXML & "<txtRazSoc>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "RazSoc", "")) & "</txtRazSoc>"
                sXML = sXML & "<txtEndLog>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "EndLog", "")) & "</txtEndLog>"
                sXML = sXML & "<txtEndNom>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "EndNom", "")) & "</txtEndNom>"
                sXML = sXML & "<txtEndNum>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "EndNum", "")) & "</txtEndNum>"
                sXML = sXML & "<txtEndCpl>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "EndCpl", "")) & "</txtEndCpl>"
                sXML = sXML & "<txtEndBai>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "EndBai", "")) & "</txtEndBai>"
                sXML = sXML & "<txtEndCid>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "EndCid", "")) & "</txtEndCid>"
                sXML = sXML & "<txtEndUFE>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "EndUFE", "")) & "</txtEndUFE>"
                sXML = sXML & "<txtEndCEP>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "EndCEP", "")) & "</txtEndCEP>"
                sXML = sXML & "<txtInsMun>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "InsMun", "")) & "</txtInsMun>"
                sXML = sXML & "<txtSerRPS>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "SerRPS", "")) & "</txtSerRPS>"
                sXML = sXML & "<txtCodSerNFE>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "CodSerNFE", "")) & "</txtCodSerNFE>"
                sXML = sXML & "<txtEmail>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "Email", "")) & "</txtEmail>"
                ' AliISS is numeric, so it is formatted rather than encoded. For example, a stored
                ' 5 becomes "5.00", and a null becomes "0.00" through the 0 default.
                sXML = sXML & "<txtAliISS>" & Format(gFunMostra(oReader, "AliISS", 0), "0.00") & "</txtAliISS>"
                sXML = sXML & "<cboISSRetido>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "ISSRetido", "")) & "</cboISSRetido>"
            End If
            ' The reader is closed before oReader is reused for the next query. A SqlConnection
            ' allows only one open data reader at a time by default.
            oReader.Close()
        End If


        ' The salon code comes from the gSalaoCorr setting. The salon name is returned as
        ' txtNomEmp, which is the same field EMP_Grava writes into HISALAO.SALAO.
        strSQL = "SELECT * FROM HISALAO WHERE CODIGO = '" & gFunPegaParametroSQL(db, "gSalaoCorr", "") & "'"
        If gSubOpenDynaset(db, strSQL, oReader) Then
            If oReader.Read() Then
                sXML = sXML & "<txtNomEmp>" & HttpUtility.HtmlEncode(gFunMostra(oReader, "SALAO", "")) & "</txtNomEmp>"
            End If
            oReader.Close()
        End If

        ' Val turns the stored text into a number and Trim turns it back into text. For example,
        ' "1" gives "1", while a missing or empty setting gives "0". The client therefore always
        ' receives a numeric value for these combos.
        sXML = sXML & "<cbogStandAlone>" & Trim(Val(gFunPegaParametroSQL(db, "gTipInstal", ""))) & "</cbogStandAlone>"

        sXML = sXML & "<cbognFlaPendura>" & Trim(Val(gFunPegaParametroSQL(db, "gnFlaPendura", ""))) & "</cbognFlaPendura>"
        sXML = sXML & "<cbognParFechaPend>" & Trim(Val(gFunPegaParametroSQL(db, "gnParFechaPend", ""))) & "</cbognParFechaPend>"
        ' This setting is passed through as stored text, without Val. An empty setting therefore
        ' yields an empty tag, not "0".
        sXML = sXML & "<cbognParDescValor>" & Trim(gFunPegaParametroSQL(db, "gnParDescValor", "")) & "</cbognParDescValor>"

        ' For example, a stored " 10" (written by Str in EMP_Grava) becomes Val 10 and is shown as
        ' "10.00". An empty value becomes "0.00".
        sXML = sXML & "<txtgMaxDesCxa>" & HttpUtility.HtmlEncode(Format(Val(gFunPegaParametroSQL(db, "gMaxDesCxa", "")), "0.00")) & "</txtgMaxDesCxa>"
        sXML = sXML & "<txtgMaxDesAju>" & HttpUtility.HtmlEncode(Format(Val(gFunPegaParametroSQL(db, "gMaxDesAju", "")), "0.00")) & "</txtgMaxDesAju>"

        sXML = sXML & "<cbogParArred>" & Trim(gFunPegaParametroSQL(db, "gParArred", "")) & "</cbogParArred>"

        sXML = sXML & "<cbogCxaAjud>" & Trim(gFunPegaParametroSQL(db, "gCxaAjud", "")) & "</cbogCxaAjud>"

        sXML = sXML & "<cbogParShowValor>" & Trim(gFunPegaParametroSQL(db, "gParShowValor", "")) & "</cbogParShowValor>"

        sXML = sXML & "<cbogImprCart>" & Trim(gFunPegaParametroSQL(db, "gImprCart", "")) & "</cbogImprCart>"

        ' The "0" format rounds to a whole number. For example, a stored "2" is shown as "2".
        sXML = sXML & "<txtgParMatCasaDecVend>" & HttpUtility.HtmlEncode(Format(Val(gFunPegaParametroSQL(db, "gParMatCasaDecVend", "")), "0")) & "</txtgParMatCasaDecVend>"


        ' Only rows whose CodProf is '000' are read. There is at most one row per Weekday, because
        ' EMP_Grava inserts a row only when none exists for that salon, CodProf and weekday.
        strSQL = "SELECT * FROM AgeHoras WHERE Salao = '" & gFunPegaParametroSQL(db, "gSalaoCorr", "") & "' AND CodProf = '000' "
        If gSubOpenDynaset(db, strSQL, oReader) Then
            Do While oReader.Read()
                ' The weekday is appended to the tag name. HorIni is stored as an HHMM number that
                ' is padded to four digits and split. For example, Weekday 2 with HorIni 830 gives
                ' "0830" and produces <txtHorIni2>08:30</txtHorIni2>.
                sXML = sXML & "<txtHorIni" & Trim(gFunMostra(oReader, "Weekday", 0)) & ">" & Mid(Format(gFunMostra(oReader, "HorIni", 0), "0000"), 1, 2) & ":" & Mid(Format(gFunMostra(oReader, "HorIni", 0), "0000"), 3, 2) & "</txtHorIni" & Trim(gFunMostra(oReader, "Weekday", 0)) & ">"
                sXML = sXML & "<txtHorFim" & Trim(gFunMostra(oReader, "Weekday", 0)) & ">" & Mid(Format(gFunMostra(oReader, "HorFim", 0), "0000"), 1, 2) & ":" & Mid(Format(gFunMostra(oReader, "HorFim", 0), "0000"), 3, 2) & "</txtHorFim" & Trim(gFunMostra(oReader, "Weekday", 0)) & ">"
            Loop
            oReader.Close()
        End If

        ' The connection is closed only after the response is posted. The early-exit path above
        ' never opened it.
        sXML = sXML & "</sysempresa>"
        POST_XML(sXML)
        db.Close()


    End Sub

    ''' <summary>
    ''' Saves the fields that EMP_MostraTela sends, all read from the query string. The steps run in
    ''' order: the SysEmpresa row 1 update, the HISALAO name, a batch of SysParametro updates, a
    ''' refresh of the in-memory globals, and then an upsert or delete per weekday in AgeHoras.
    ''' Finally it posts an empty XML string.
    ''' </summary>
    Sub EMP_Grava()
        Dim strSQL As String, sXML As String = ""
        Dim db As New SqlClient.SqlConnection
        Dim oReader As SqlClient.SqlDataReader = Nothing

        If Not gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then
            Session("Message") = "Erro ao abrir BD: " + gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro() : Exit Sub
        End If

        ' Dados da Empresa
        strSQL = ""
        ' Each "column = value ;" entry ends with vbNullChar. The accumulated text is handed to
        ' gFunInsertUpdate, and its result becomes the SET clause of the SysEmpresa update.
        strSQL = strSQL & "NomEmp = '" & gFunTrataAspa(Request.QueryString("txtNomEmp")) & "' ;" & vbNullChar
        strSQL = strSQL & "DocCGC = '" & gFunTrataAspa(Request.QueryString("txtDocCGC")) & "' ;" & vbNullChar
        strSQL = strSQL & "RazSoc = '" & gFunTrataAspa(Request.QueryString("txtRazSoc")) & "' ;" & vbNullChar
        strSQL = strSQL & "EndLog = '" & gFunTrataAspa(Request.QueryString("txtEndLog")) & "' ;" & vbNullChar
        strSQL = strSQL & "EndNom = '" & gFunTrataAspa(Request.QueryString("txtEndNom")) & "' ;" & vbNullChar
        strSQL = strSQL & "EndNum = '" & gFunTrataAspa(Request.QueryString("txtEndNum")) & "' ;" & vbNullChar
        strSQL = strSQL & "EndCpl = '" & gFunTrataAspa(Request.QueryString("txtEndCpl")) & "' ;" & vbNullChar
        strSQL = strSQL & "EndBai = '" & gFunTrataAspa(Request.QueryString("txtEndBai")) & "' ;" & vbNullChar
        strSQL = strSQL & "EndCid = '" & gFunTrataAspa(Request.QueryString("txtEndCid")) & "' ;" & vbNullChar
        strSQL = strSQL & "EndUFE = '" & gFunTrataAspa(Request.QueryString("txtEndUFE")) & "' ;" & vbNullChar
        strSQL = strSQL & "EndCEP = '" & gFunTrataAspa(Request.QueryString("txtEndCEP")) & "' ;" & vbNullChar
        strSQL = strSQL & "InsMun = '" & gFunTrataAspa(Request.QueryString("txtInsMun")) & "' ;" & vbNullChar
        strSQL = strSQL & "SerRPS = '" & gFunTrataAspa(Request.QueryString("txtSerRPS")) & "' ;" & vbNullChar
        strSQL = strSQL & "CodSerNFE = '" & gFunTrataAspa(Request.QueryString("txtCodSerNFE")) & "' ;" & vbNullChar
        strSQL = strSQL & "Email = '" & gFunTrataAspa(Request.QueryString("txtEmail")) & "' ;" & vbNullChar
        ' AliISS goes in unquoted as a number. Str always writes a period as the decimal
        ' separator, so the SQL literal stays valid whatever the server culture.
        strSQL = strSQL & "AliISS = " & Str(gFunVal(Request.QueryString("txtAliISS"))) & " ;" & vbNullChar
        strSQL = strSQL & "ISSRetido = '" & gFunTrataAspa(Trim(Request.QueryString("cboISSRetido"))) & "' ;" & vbNullChar

        strSQL = "UPDATE SysEmpresa SET " & gFunInsertUpdate(strSQL, 1) & " WHERE SeqReg = 1 "
        gSubExecutaSQL(db, strSQL)

        ' The salon name is also copied into HISALAO, because EMP_MostraTela reads txtNomEmp back
        ' from HISALAO rather than from SysEmpresa.
        strSQL = "UPDATE HISALAO SET SALAO = '" & gFunTrataAspa(Request.QueryString("txtNomEmp")) & "' WHERE CODIGO = '" & gFunPegaParametroSQL(db, "gSalaoCorr", "") & "'"
        gSubExecutaSQL(db, strSQL)

        ' Parâmetros do Sistema

        strSQL = ""
        ' The UPDATE statements are concatenated, separated by spaces, and sent as one batch in
        ' the single call below. Each one only changes an existing Parametro row; a setting with
        ' no row is not created.
        strSQL = strSQL & "UPDATE SysParametro SET Valor = '" & gFunTrataAspa(Request.QueryString("txtNomEmp")) & "' WHERE Parametro = 'gNomeSalaoAbrev' "
        strSQL = strSQL & "UPDATE SysParametro SET Valor = '" & gFunTrataAspa(Trim(Request.QueryString("cbogStandAlone"))) & "' WHERE Parametro = 'gTipInstal' "

        strSQL = strSQL & "UPDATE SysParametro SET Valor = '" & gFunTrataAspa(Trim(Request.QueryString("cbognFlaPendura"))) & "' WHERE Parametro = 'gnFlaPendura' "
        strSQL = strSQL & "UPDATE SysParametro SET Valor = '" & gFunTrataAspa(Trim(Request.QueryString("cbognParFechaPend"))) & "' WHERE Parametro = 'gnParFechaPend' "
        strSQL = strSQL & "UPDATE SysParametro SET Valor = '" & gFunTrataAspa(Trim(Request.QueryString("cbognParDescValor"))) & "' WHERE Parametro = 'gnParDescValor' "

        ' Str puts a leading space before positive numbers. For example, 10 is stored as " 10",
        ' which Val in EMP_MostraTela reads back as 10.
        strSQL = strSQL & "UPDATE SysParametro SET Valor = '" & Str(gFunVal(Request.QueryString("txtgMaxDesCxa"))) & "' WHERE Parametro = 'gMaxDesCxa' "
        strSQL = strSQL & "UPDATE SysParametro SET Valor = '" & Str(gFunVal(Request.QueryString("txtgMaxDesAju"))) & "' WHERE Parametro = 'gMaxDesAju' "

        strSQL = strSQL & "UPDATE SysParametro SET Valor = '" & gFunTrataAspa(Trim(Request.QueryString("cbogParArred"))) & "' WHERE Parametro = 'gParArred' "

        strSQL = strSQL & "UPDATE SysParametro SET Valor = '" & gFunTrataAspa(Trim(Request.QueryString("cbogCxaAjud"))) & "' WHERE Parametro = 'gCxaAjud' "

        strSQL = strSQL & "UPDATE SysParametro SET Valor = '" & gFunTrataAspa(Trim(Request.QueryString("cbogParShowValor"))) & "' WHERE Parametro = 'gParShowValor' "

        strSQL = strSQL & "UPDATE SysParametro SET Valor = '" & gFunTrataAspa(Trim(Request.QueryString("cbogImprCart"))) & "' WHERE Parametro = 'gImprCart' "

        gSubExecutaSQL(db, strSQL)
        ' empties the settings cache, so the next session reads what was saved
        ReDim gParametro(0)
        ' renova gN
        gStandAlone = Val(Request.QueryString("cbogStandAlone"))
        ' When gLic_TerProf is False, gStandAlone is forced to 1 in memory whatever was submitted.
        ' The gTipInstal row above still keeps the submitted value.
        If Not gLic_TerProf Then gStandAlone = 1

        ' These globals are reassigned from the submitted values so that code using them sees the
        ' new settings. gnFlaPendura and gMaxDesAju are saved to SysParametro but are not
        ' reassigned here.
        gNomeSalaoAbrev = Request.QueryString("txtNomEmp")
        gnParFechaPend = Val(Request.QueryString("cbognParFechaPend"))
        gnParDescValor = Val(Request.QueryString("cbognParDescValor"))
        gMaxDesCxa = Val(gFunVal(Request.QueryString("txtgMaxDesCxa")))
        gParArred = Request.QueryString("cbogParArred")
        gCxaAjud = Val(Request.QueryString("cbogCxaAjud"))
        gParShowValor = Val(Request.QueryString("cbogParShowValor"))
        gImprCart = Val(Request.QueryString("cbogImprCart"))


        Dim I As Integer, varHor As String

        ' Only keys starting with "txtHorIni" followed by exactly one character are processed. For
        ' example, "txtHorIni3" gives weekday "3", while "txtHorIni12" is skipped. Weekdays with
        ' no such key leave their AgeHoras rows untouched.
        For I = 0 To Request.QueryString.Count - 1
            If Mid(Request.QueryString.Keys(I), 1, 9) = "txtHorIni" Then
                varHor = Mid(Request.QueryString.Keys(I), 10)
                If Len(Trim(varHor)) = 1 Then
                    ' The weekday is saved only when both its start and end are filled and neither
                    ' is the empty mask "__:__". Clearing either field deletes that weekday's
                    ' '000' row instead.
                    If Request.QueryString(Request.QueryString.Keys(I)) <> "" And Request.QueryString(Request.QueryString.Keys(I)) <> "__:__" And Request.QueryString("txtHorFim" & varHor) <> "" And Request.QueryString("txtHorFim" & varHor) <> "__:__" Then
                        strSQL = ""
                        ' The IF EXISTS / UPDATE / ELSE INSERT batch keeps a single row per salon,
                        ' CodProf '000' and weekday, which EMP_MostraTela relies on for unique tag
                        ' names.
                        strSQL = strSQL & "IF EXISTS ( SELECT * FROM AgeHoras "
                        strSQL = strSQL & "   WHERE "
                        strSQL = strSQL & "      Salao   = '" & gFunPegaParametroSQL(db, "gSalaoCorr", "") & "' AND "
                        strSQL = strSQL & "      CodProf = '000' AND "
                        strSQL = strSQL & "      WeekDay = '" & gFunTrataAspa(varHor) & "') "
                        strSQL = strSQL & "   UPDATE AgeHoras "
                        strSQL = strSQL & "   SET "
                        ' Characters 1–2 and 4–5 of "HH:MM" are joined and the colon is dropped.
                        ' For example, "08:30" becomes "0830", which reverses the formatting done
                        ' in EMP_MostraTela.
                        strSQL = strSQL & "      HorIni = '" & gFunTrataAspa(Mid(Request.QueryString("txtHorIni" & varHor), 1, 2)) & gFunTrataAspa(Mid(Request.QueryString("txtHorIni" & varHor), 4, 2)) & "', "
                        strSQL = strSQL & "      HorFim = '" & gFunTrataAspa(Mid(Request.QueryString("txtHorFim" & varHor), 1, 2)) & gFunTrataAspa(Mid(Request.QueryString("txtHorFim" & varHor), 4, 2)) & "'  "
                        strSQL = strSQL & "   WHERE "
                        strSQL = strSQL & "      Salao   = '" & gFunPegaParametroSQL(db, "gSalaoCorr", "") & "' AND "
                        strSQL = strSQL & "      CodProf = '000' AND "
                        strSQL = strSQL & "      WeekDay = '" & gFunTrataAspa(varHor) & "' "
                        strSQL = strSQL & "ELSE "
                        strSQL = strSQL & "   INSERT INTO AgeHoras (Salao, CodProf, WeekDay, HorIni, HorFim) "
                        strSQL = strSQL & "   VALUES ( "
                        strSQL = strSQL & "     '" & gFunPegaParametroSQL(db, "gSalaoCorr", "") & "', "
                        strSQL = strSQL & "     '000', "
                        strSQL = strSQL & "     '" & gFunTrataAspa(varHor) & "', "
                        strSQL = strSQL & "     '" & gFunTrataAspa(Mid(Request.QueryString("txtHorIni" & varHor), 1, 2)) & gFunTrataAspa(Mid(Request.QueryString("txtHorIni" & varHor), 4, 2)) & "', "
                        strSQL = strSQL & "     '" & gFunTrataAspa(Mid(Request.QueryString("txtHorFim" & varHor), 1, 2)) & gFunTrataAspa(Mid(Request.QueryString("txtHorFim" & varHor), 4, 2)) & "' "
                        strSQL = strSQL & "  ) "
                        gSubExecutaSQL(db, strSQL)
                    Else
                        strSQL = "DELETE AgeHoras WHERE Salao = '" & gFunPegaParametroSQL(db, "gSalaoCorr", "") & "' AND CodProf = '000' AND WeekDay = '" & gFunTrataAspa(varHor) & "' "
                        gSubExecutaSQL(db, strSQL)
                    End If
                End If
            End If
        Next I

        ' sXML is never filled in this method, so an empty string is posted as the reply once all
        ' writes have been issued.
        POST_XML(sXML)
        db.Close()

    End Sub




#End Region


End Class
