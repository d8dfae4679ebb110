' Two page methods of servcomanda each open a database connection with the session credentials,
' build SQL by string concatenation, and pass one XML string to POST_XML before closing the
' connection. TER_MostraTelaElradex reads a header row for a ticket or a client, picks photo URLs
' by checking for PNG files on disk, then lists service items per group for one professional,
' emitting an Elradex element followed by a Servicos element. SAI_MostraTela lists stock exits for
' the session's selected date as SaiProd, followed by a requester list as cboSolic. If the
' database cannot be opened, both store a message and return URL in Session and call
' POST_SubMostraErro; when the ticket header query fails or returns no row, the ticket method
' raises an alert and returns without posting any XML.
Imports System.Data.SqlClient
Imports System.Web.HttpUtility
Partial Public Class servcomanda
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Builds the ticket XML. The Elradex header holds client data and photos, and Servicos holds
    ''' each group's items for professional CodEquipe. CodElradex selects the ticket, and CodCli is
    ''' used only when CodElradex is empty.
    ''' </summary>
    Sub TER_MostraTelaElradex()
        Dim ConnSalao As New SqlConnection
        Dim strXMLpacote As String = ""

        Dim sComanda As String
        Dim sCodCli As String
        Dim CodPro As String

        ' The three query-string values drive both queries. A missing CodElradex compares equal to
        ' "" in VB, so it takes the client-only branch below.
        CodPro = Request.QueryString("CodEquipe")
        sCodCli = Request.QueryString("CodCli")
        sComanda = Request.QueryString("CodElradex")

        ' The connection is opened with the user database and password held in Session; every
        ' later query reuses this one connection, and each success path closes it itself.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), ConnSalao) Then

            Dim rsSalao As SqlDataReader = Nothing
            Dim Ok As Boolean
            Dim Cont As Integer

            ' Cont is only used as a row counter in the services loop further down, where it is
            ' reset again.
            Cont = 0
            Ok = False
            strXMLpacote = strXMLpacote & "<Elradex>"

            Dim SQL As String
            ' In the client-only branch FlaAberto is the constant 9 and OBS is empty, so both
            ' branches return the same columns and the XML below can be built without knowing
            ' which branch ran.
            If sComanda = "" Then
                SQL = ""
                SQL = SQL & "SELECT "
                SQL = SQL & "   StCliente.CodCli, "
                SQL = SQL & "   StCliente.NomCli, "
                SQL = SQL & "   StCliente.DtaNasc, "
                SQL = SQL & "   StCliente.Profissao, "
                SQL = SQL & "   StCliente.Dt_Corte, "
                SQL = SQL & "   StCliente.Profission, "
                SQL = SQL & "   StCliente.SeqPre, "
                SQL = SQL & "   TabTipo1.Descricao AS DesTipo1, "
                SQL = SQL & "   TabTipo2.Descricao AS DesTipo2, "
                SQL = SQL & "   StCliente.NumTel, "
                SQL = SQL & "   StCliente.TEL_COM, "
                SQL = SQL & "   StCliente.TEL_CEL, "
                SQL = SQL & "   9 AS FlaAberto, "
                SQL = SQL & "   '' AS OBS "
                SQL = SQL & "FROM "
                SQL = SQL & "   StCliente "
                SQL = SQL & "   LEFT JOIN TabExtend TabTipo1 "
                SQL = SQL & "      ON TabTipo1.SeqReg = StCliente.FlaTipo1 "
                SQL = SQL & "   LEFT JOIN TabExtend TabTipo2 "
                SQL = SQL & "      ON TabTipo2.SeqReg = StCliente.FlaTipo2 "
                SQL = SQL & "WHERE "
                ' Single quotes in the query-string value are doubled so that it stays inside the
                ' SQL string literal.
                SQL = SQL & "   StCliente.CodCli = '" & Replace(sCodCli, "'", "''") & "' "

            Else
                SQL = ""
                SQL = SQL & "SELECT "
                SQL = SQL & "   StCliente.CodCli, "
                SQL = SQL & "   StCliente.NomCli, "
                SQL = SQL & "   StCliente.DtaNasc, "
                SQL = SQL & "   StCliente.Profissao, "
                SQL = SQL & "   StCliente.Dt_Corte, "
                SQL = SQL & "   StCliente.Profission, "
                SQL = SQL & "   StCliente.SeqPre, "
                SQL = SQL & "   TabTipo1.Descricao AS DesTipo1, "
                SQL = SQL & "   TabTipo2.Descricao AS DesTipo2, "
                SQL = SQL & "   StCliente.NumTel, "
                SQL = SQL & "   StCliente.TEL_COM, "
                SQL = SQL & "   StCliente.TEL_CEL, "
                ' 9 is substituted when there is no AgeCliente row for this salon, ticket and
                ' professional, which matches the constant used in the client-only branch.
                SQL = SQL & "   COALESCE(Age.FlaAberto,9) AS FlaAberto, "
                SQL = SQL & "   HIMVCORP.OBS "
                SQL = SQL & "FROM "
                ' HIMVCORP drives this query and StCliente is left joined, so a ticket whose
                ' client row is missing still returns a row, with null client fields.
                SQL = SQL & "   HIMVCORP "
                SQL = SQL & "   LEFT JOIN StCliente "
                SQL = SQL & "      ON StCliente.CodCli = HIMVCORP.COD_CLI "
                SQL = SQL & "   LEFT JOIN TabExtend TabTipo1 "
                SQL = SQL & "      ON TabTipo1.SeqReg = StCliente.FlaTipo1 "
                SQL = SQL & "   LEFT JOIN TabExtend TabTipo2 "
                SQL = SQL & "      ON TabTipo2.SeqReg = StCliente.FlaTipo2 "
                SQL = SQL & "   LEFT JOIN AgeCliente Age "
                SQL = SQL & "      ON Age.Salao     = '" & gSalaoCorr & "' AND  "
                SQL = SQL & "         Age.CodElradex = HIMVCORP.CODIGO AND "
                SQL = SQL & "         Age.CodProf   = '" & Replace(CodPro, "'", "''") & "' "
                SQL = SQL & "WHERE "
                SQL = SQL & "   HIMVCORP.SALAO = '" & gSalaoCorr & "' AND "
                SQL = SQL & "   HIMVCORP.CODIGO = '" & Replace(sComanda, "'", "''") & "' "

            End If

            ' gSubOpenDynaset fills rsSalao; on a False result the reader is not used and only the
            ' connection is closed in the Else branch.
            If gSubOpenDynaset(ConnSalao, SQL, rsSalao) Then
                If rsSalao.Read() Then

                    ' sCodCli is overwritten with the code read from the row, so in the ticket
                    ' branch the photo lookup below uses the ticket's client and not the CodCli
                    ' query-string value.
                    sCodCli = gFunMostra(rsSalao, "CodCli", "")

                    strXMLpacote = strXMLpacote & "<CodCli>" & HtmlEncode(gFunMostra(rsSalao, "CodCli", "")) & "</CodCli>"

                    strXMLpacote = strXMLpacote & "<NomCli>" & HtmlEncode(gFunLowCaseNome(gFunMostra(rsSalao, "NomCli", ""))) & "</NomCli>"

                    ' VarType of a database null is vbNull, so the DtaNasc element is left out
                    ' entirely for a null birth date and not sent empty; Dt_Corte below follows
                    ' the same rule.
                    If VarType(rsSalao("DtaNasc")) <> vbNull Then
                        strXMLpacote = strXMLpacote & "<DtaNasc>" & HtmlEncode(Format(gFunMostra(rsSalao, "DtaNasc", ""), "dd/MM/yyyy")) & "</DtaNasc>"
                    End If

                    If VarType(rsSalao("Dt_Corte")) <> vbNull Then
                        strXMLpacote = strXMLpacote & "<Dt_Corte>" & HtmlEncode(Format(gFunMostra(rsSalao, "Dt_Corte", ""), "dd/MM/yyyy")) & "</Dt_Corte>"
                    End If

                    strXMLpacote = strXMLpacote & "<Profissao>" & HtmlEncode(gFunMostra(rsSalao, "Profissao", "")) & "</Profissao>"
                    strXMLpacote = strXMLpacote & "<Profission>" & HtmlEncode(gFunMostra(rsSalao, "Profission", "")) & "</Profission>"
                    ' SeqPre falls back to 0 and is trimmed before encoding.
                    strXMLpacote = strXMLpacote & "<vSeqPre>" & HtmlEncode(Trim(gFunMostra(rsSalao, "SeqPre", 0))) & "</vSeqPre>"

                    strXMLpacote = strXMLpacote & "<DesTipo1>" & HtmlEncode(gFunMostra(rsSalao, "DesTipo1", "")) & "</DesTipo1>"
                    strXMLpacote = strXMLpacote & "<DesTipo2>" & HtmlEncode(gFunMostra(rsSalao, "DesTipo2", "")) & "</DesTipo2>"

                    strXMLpacote = strXMLpacote & "<NumTel>" & HtmlEncode(gFunMostra(rsSalao, "NumTel", "")) & "</NumTel>"

                    strXMLpacote = strXMLpacote & "<TEL_COM>" & HtmlEncode(gFunMostra(rsSalao, "TEL_COM", "")) & "</TEL_COM>"
                    strXMLpacote = strXMLpacote & "<TEL_CEL>" & HtmlEncode(gFunMostra(rsSalao, "TEL_CEL", "")) & "</TEL_CEL>"
                    strXMLpacote = strXMLpacote & "<OBS>" & HtmlEncode(gFunMostra(rsSalao, "OBS", "")) & "</OBS>"

                    ' FlaAberto is written without HtmlEncode; it comes from the COALESCE above or
                    ' the constant 9.
                    strXMLpacote = strXMLpacote & "<FlaAberto>" & Trim(gFunMostra(rsSalao, "FlaAberto", 0)) & "</FlaAberto>"

                    'foto
                    Dim carFoto As String
                    ' Val reads only the leading digits, so "" or "A12" gives 0 and the blank
                    ' image, while "12A" gives 12 and goes on to the file lookup.
                    If Val(sCodCli) = 0 Then
                        carFoto = ""
                        strXMLpacote = strXMLpacote & "<FileFoto_cli>" & HtmlEncode("../img/FotoBranco.png") & "</FileFoto_cli>"
                    Else
                        ' The path is the subfolder returned by gFunSubDirExt under gPathFoto's
                        ' _foto\CLI\ folder, plus the trimmed code with a .PNG extension. Dir
                        ' returns "" when no such file exists. When it does exist, carFoto is
                        ' replaced by a frmGrap.aspx URL with a C prefix on the code.
                        carFoto = gFunSubDirExt(gPathFoto & "_foto\CLI\", sCodCli, False) & "\" & Trim(sCodCli) & ".PNG"
                        If Dir(carFoto) <> "" Then
                            carFoto = "../_imgfoto/frmGrap.aspx?ID_FOTO=C" & sCodCli & ""
                            strXMLpacote = strXMLpacote & "<FileFoto_cli>" & HtmlEncode(carFoto) & "</FileFoto_cli>"
                        Else
                            carFoto = ""
                            strXMLpacote = strXMLpacote & "<FileFoto_cli>" & HtmlEncode("../img/FotoBranco.png") & "</FileFoto_cli>"
                        End If
                    End If

                    'pega a foto da comanda de itens
                    Dim carFotoComanda As String
                    ' The ticket's own photo, served with a D prefix, wins when its PNG exists.
                    ' Otherwise the client photo URL from above is used, and failing that the
                    ' blank image, so FileFoto and FileFoto_cli are both emitted in every path
                    ' that reaches here.
                    If sComanda <> "" Then
                        carFotoComanda = gFunSubDirExt(gPathFoto & "_foto\COMANDA\", sComanda, False) & "\" & Trim(sComanda) & ".PNG"
                        If Dir(carFotoComanda) <> "" Then
                            carFotoComanda = "../_imgfoto/frmGrap.aspx?ID_FOTO=D" & sComanda & ""
                            strXMLpacote = strXMLpacote & "<FileFoto>" & HtmlEncode(carFotoComanda) & "</FileFoto>"
                        Else
                            If carFoto <> "" Then
                                strXMLpacote = strXMLpacote & "<FileFoto>" & HtmlEncode(carFoto) & "</FileFoto>"
                            Else
                                strXMLpacote = strXMLpacote & "<FileFoto>" & HtmlEncode("../img/FotoBranco.png") & "</FileFoto>"
                            End If
                        End If
                    Else
                        If carFoto <> "" Then
                            strXMLpacote = strXMLpacote & "<FileFoto>" & HtmlEncode(carFoto) & "</FileFoto>"
                        Else
                            strXMLpacote = strXMLpacote & "<FileFoto>" & HtmlEncode("../img/FotoBranco.png") & "</FileFoto>"
                        End If
                    End If
                Else
                    ' No matching row, whether for an unknown ticket or an unknown client: reader
                    ' and connection are closed, an alert is shown, and the method exits without
                    ' calling POST_XML.
                    rsSalao.Close()
                    ConnSalao.Close()
                    POST_SubMostraAlerta("Comanda invalida", "")
                    Exit Sub
                End If
                rsSalao.Close()
            Else
                ' The header query could not be opened. The reader was never filled, so only the
                ' connection is closed before the same alert and exit.
                ConnSalao.Close()
                POST_SubMostraAlerta("Comanda invalida", "")
                Exit Sub
            End If
            ' The header element is only closed on the success path, because both failure paths
            ' above exit the method.
            strXMLpacote = strXMLpacote & "</Elradex>"


            'servicos
            SQL = ""
            ' Every TabGrpElradex group is left joined to this ticket's items by the first two
            ' characters of the service code. A group with no item yields one row with null item
            ' columns, and SeqReg is coalesced to 0 for it.
            SQL = SQL & "SELECT    "
            SQL = SQL & "   COALESCE(HIMVITEM.SeqReg,0) AS SeqReg, "
            SQL = SQL & "   TabGrpElradex.DesGrp, "
            SQL = SQL & "   HIMVITEM.SERV, "
            SQL = SQL & "   HIMVITEM.VALOR, "
            SQL = SQL & "   HIMVITEM.[DESC], "
            SQL = SQL & "   HIMVITEM.VALOR_TOT, "
            SQL = SQL & "   HIMVITEM.CodAju, "
            SQL = SQL & "   TabGrpElradex.CodGrp, "
            SQL = SQL & "   HICADSRV.RESUMIDO, "
            SQL = SQL & "   dbo.gFunGetNomeAssist(HIMVITEM.SALAO, HIMVITEM.CODIGO, HIMVITEM.SERV) AS ABREV, "

            ' FlaLock is 1 when an HIMVITEMPRE row for this ticket and service has a CODBAI that
            ' is set and differs from this ticket; otherwise it is 0.
            SQL = SQL & "   CASE "
            SQL = SQL & "     WHEN EXISTS ( "
            SQL = SQL & "          SELECT "
            SQL = SQL & "             * "
            SQL = SQL & "          FROM "
            SQL = SQL & "             HIMVITEMPRE A "
            SQL = SQL & "          WHERE "
            SQL = SQL & "             A.SALAO = HIMvItem.Salao AND "
            SQL = SQL & "             A.CODIGO = HIMvItem.Codigo AND "
            SQL = SQL & "             A.COD_PAC = HIMVITEM.Serv AND "
            SQL = SQL & "             A.CODBAI IS NOT NULL  AND "
            SQL = SQL & "             A.CODBAI <> HIMvItem.Codigo "
            SQL = SQL & "                ) THEN 1 "
            SQL = SQL & "     ELSE 0 "
            SQL = SQL & "  END AS FlaLock, "

            ' Flapacote is 1 when any service in the row's group has Flapacote 1, else 2 when an
            ' HIMVITEMPRE row has this item's ticket as CODBAI and the same service, else 0.
            SQL = SQL & "  CASE "
            SQL = SQL & "     WHEN EXISTS (SELECT * FROM HICADSRV Y WHERE Y.CODGRP = TabGrpElradex.CodGrp AND COALESCE(Y.Flapacote,0) = 1) THEN 1 "
            SQL = SQL & "     WHEN HIMVITEMPRE.CODIGO IS NOT NULL THEN 2 "
            SQL = SQL & "     ELSE 0 "
            SQL = SQL & "  END AS Flapacote "

            SQL = SQL & "FROM      "
            SQL = SQL & "   TabGrpElradex "
            SQL = SQL & "   LEFT JOIN HIMVITEM  "
            SQL = SQL & "      ON SUBSTRING(HIMVITEM.Serv,1,2) = TabGrpElradex.CodGrp AND "
            SQL = SQL & "         HIMvItem.Salao = '" & gSalaoCorr & "' AND      "
            SQL = SQL & "         HIMvItem.Codigo = '" & Replace(sComanda, "'", "''") & "'  "
            SQL = SQL & "   LEFT JOIN HICADSRV "
            SQL = SQL & "      ON HICADSRV.CODIGO = HIMVITEM.SERV "
            SQL = SQL & "   LEFT JOIN HIMVITEMPRE         "
            SQL = SQL & "      ON HIMVITEMPRE.SALAO  = HIMVITEM.SALAO AND            "
            SQL = SQL & "         HIMVITEMPRE.CODBAI = HIMVITEM.CODIGO AND            "
            SQL = SQL & "         HIMVITEMPRE.SERV   = HIMVITEM.SERV      "
            SQL = SQL & "   LEFT JOIN HICDFUNC "
            SQL = SQL & "      ON HICDFUNC.CODIGO = HIMVITEM.CodAju AND "
            SQL = SQL & "         HICDFUNC.SALAO  = HIMVITEM.SALAO "
            SQL = SQL & "WHERE "
            ' The filter keeps items assigned to this professional, plus itemless group rows
            ' (CODFUNC null) where HIFUNSER links the professional to that group for the current
            ' salon. Items belonging to other professionals are dropped.
            SQL = SQL & "   HIMVITEM.CODFUNC = '" & Replace(CodPro, "'", "''") & "' OR "
            SQL = SQL & "   (HIMVITEM.CODFUNC IS NULL AND EXISTS (SELECT * FROM HIFUNSER Y WHERE Y.CODIGO = '" & Replace(CodPro, "'", "''") & "' AND Y.SALAO = '" & gSalaoCorr & "' AND TabGrpElradex.CodGrp = Y.CodPrd)) "
            SQL = SQL & "ORDER BY "
            ' Rows with an item sort by service code. Itemless groups get '999999' and so follow
            ' any code that sorts below it. Ties are ordered by the group's CodSeq.
            SQL = SQL & "   COALESCE(HIMVITEM.Serv, '999999'), "
            SQL = SQL & "   TabGrpElradex.CodSeq"

            Dim linha As Integer
            strXMLpacote = strXMLpacote & "<Servicos>"
            ' If this query fails, an empty Servicos element is still emitted and the XML is still
            ' posted.
            If gSubOpenDynaset(ConnSalao, SQL, rsSalao) Then
                linha = 0
                Cont = 0
                Do Until rsSalao.Read = False
                    If Cont = 5 Then
                        Cont = 0
                        linha = linha + 1
                    End If

                    strXMLpacote = strXMLpacote & "<item_serv>"

                    strXMLpacote = strXMLpacote & "<SeqReg>" & Trim(gFunMostra(rsSalao, "SeqReg", 0)) & "</SeqReg>"
                    strXMLpacote = strXMLpacote & "<SERV>" & HtmlEncode(gFunMostra(rsSalao, "SERV", "")) & "</SERV>"
                    strXMLpacote = strXMLpacote & "<CODGRP>" & HtmlEncode(gFunMostra(rsSalao, "CODGRP", "")) & "</CODGRP>"
                    ' The group description is shortened by gFunAbrevNome and then cut to its
                    ' first 15 characters by Mid.
                    strXMLpacote = strXMLpacote & "<DesGrp>" & HtmlEncode(Mid(gFunAbrevNome(gFunMostra(rsSalao, "DesGrp", "")), 1, 15)) & "</DesGrp>"
                    strXMLpacote = strXMLpacote & "<ABREV>" & HtmlEncode(gFunMostra(rsSalao, "ABREV", "")) & "</ABREV>"
                    strXMLpacote = strXMLpacote & "<CodAju>" & HtmlEncode(gFunMostra(rsSalao, "CodAju", "")) & "</CodAju>"

                    ' CodAju is sent twice: in plain form above and passed through Crypt with
                    ' gWordCrypt here.
                    strXMLpacote = strXMLpacote & "<CodAju_crypt>" & HtmlEncode(Crypt(gFunMostra(rsSalao, "CodAju", ""), gWordCrypt)) & "</CodAju_crypt>"

                    strXMLpacote = strXMLpacote & "<RESUMIDO>" & HtmlEncode(gFunMostra(rsSalao, "RESUMIDO", "")) & "</RESUMIDO>"

                    ' Amounts use the "0.00" pattern, so 12.5 becomes "12.50", with the decimal
                    ' separator taken from the current culture.
                    strXMLpacote = strXMLpacote & "<VALOR>" & HtmlEncode(Format(gFunMostra(rsSalao, "VALOR", 0), "0.00")) & "</VALOR>"
                    ' A null or zero discount defaults to 0 and leaves the DESC element out of
                    ' that item.
                    If gFunMostra(rsSalao, "DESC", 0) <> 0 Then
                        strXMLpacote = strXMLpacote & "<DESC>" & HtmlEncode(Format(gFunMostra(rsSalao, "DESC", 0), "0.00")) & "</DESC>"
                    End If
                    strXMLpacote = strXMLpacote & "<VALOR_TOT>" & HtmlEncode(Format(gFunMostra(rsSalao, "VALOR_TOT", 0), "0.00")) & "</VALOR_TOT>"
                    strXMLpacote = strXMLpacote & "<FlaLock>" & Trim(gFunMostra(rsSalao, "FlaLock", 0)) & "</FlaLock>"

                    strXMLpacote = strXMLpacote & "</item_serv>"
                    Cont = Cont + 1
                Loop
                rsSalao.Close()
            End If
            strXMLpacote = strXMLpacote & "</Servicos>"

            ' The whole XML is posted in one call, and the connection is closed after it.
            POST_XML(strXMLpacote)
            ConnSalao.Close()
        Else
            ' gsErro is appended to the message, and the alternate URL sends the user back to
            ' default.aspx.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub
    '-------------------------------------------------------------------------------

    Public Sub SAI_MostraTela()

        Dim ConnSalao As New SqlConnection
        Dim strXMLpacote As String = ""
        Dim SQL As String

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), ConnSalao) Then

            Dim rsSalao As SqlDataReader = Nothing

            strXMLpacote = strXMLpacote & "<SaiProd>"

            ' Exit headers from stMovSaida are left joined to their item lines, the product, the
            ' product variation and the subaccount that supplies the professional's name. A header
            ' with no items therefore still produces a row, with null item fields. Rows are
            ' ordered by the item's SeqReg.
            SQL = ""
            SQL = SQL & "SELECT "
            SQL = SQL & "   B.SeqReg , "
            SQL = SQL & "   A.SeqLojDest as CodLoj, "
            SQL = SQL & "   A.SeqSubConta as CodProf, "
            SQL = SQL & "   S.NomSubCta as NomProf, "
            SQL = SQL & "   B.CodMat , "
            SQL = SQL & "   B.CodVar , "
            SQL = SQL & "   Q.DesVar , "
            SQL = SQL & "   P.Descricao, "
            SQL = SQL & "   P.CodInt, "
            SQL = SQL & "   P.CodRef, "
            SQL = SQL & "   P.UN, "
            SQL = SQL & "   B.VlrUnit, "
            SQL = SQL & "   B.VlrTotal,  "
            SQL = SQL & "   B.Qtde, "
            SQL = SQL & "   A.TipMov "
            SQL = SQL & "FROM "
            SQL = SQL & "   stMovSaida A "
            SQL = SQL & "   LEFT JOIN StMovItemSol B "
            SQL = SQL & "    ON B.SeqEmp = A.SeqEmp AND "
            SQL = SQL & "       B.CodLoj = A.CodLoj AND "
            SQL = SQL & "       B.CodMov = A.CodMov "
            SQL = SQL & "   LEFT JOIN stCadPro P "
            SQL = SQL & "     ON P.CodPrd = B.CodMat "
            SQL = SQL & "   LEFT JOIN stTabQtde Q "
            SQL = SQL & "     ON Q.SeqEmp =  B.SeqEmp AND "
            SQL = SQL & "        Q.SeqLoj =  B.CodLoj AND "
            SQL = SQL & "        Q.CodPrd =  B.CodMat AND "
            SQL = SQL & "        Q.CodVar =  B.CodVar "
            SQL = SQL & "   LEFT JOIN SysSubContaContabil S "
            SQL = SQL & "      ON S.SeqReg = A.SeqSubConta "
            SQL = SQL & "WHERE  "
            ' The session's gDataSel value is turned into a string and quote-doubled, then
            ' compared with DtaEnt as a SQL string literal, so SQL Server must be able to convert
            ' that text to DtaEnt's type.
            SQL = SQL & "   A.DtaEnt = '" & Replace(CStr(Session.Item("gDataSel")), "'", "''") & "'  "
            SQL = SQL & "ORDER BY "
            SQL = SQL & "   B.SeqReg "

            If gSubOpenDynaset(ConnSalao, SQL, rsSalao) Then
                Do Until rsSalao.Read = False
                    strXMLpacote = strXMLpacote & "<item_saiprod>"

                    strXMLpacote = strXMLpacote & "<SeqReg>" & Trim(gFunMostra(rsSalao, "SeqReg", 0)) & "</SeqReg>"
                    strXMLpacote = strXMLpacote & "<CodLoj>" & Trim(gFunMostra(rsSalao, "CodLoj", 0)) & "</CodLoj>"
                    ' The professional's name comes from SysSubContaContabil through SeqSubConta
                    ' and is encoded; the numeric codes around it are only trimmed.
                    strXMLpacote = strXMLpacote & "<NomProf>" & HtmlEncode(gFunMostra(rsSalao, "NomProf", "")) & "</NomProf>"
                    strXMLpacote = strXMLpacote & "<CodProf>" & Trim(gFunMostra(rsSalao, "CodProf", 0)) & "</CodProf>"
                    strXMLpacote = strXMLpacote & "<TipMov>" & Trim(gFunMostra(rsSalao, "TipMov", "")) & "</TipMov>"
                    strXMLpacote = strXMLpacote & "<CodMat>" & HtmlEncode(gFunMostra(rsSalao, "CodMat", "")) & "</CodMat>"
                    strXMLpacote = strXMLpacote & "<CodVar>" & HtmlEncode(gFunMostra(rsSalao, "CodVar", "")) & "</CodVar>"
                    strXMLpacote = strXMLpacote & "<DesVar>" & HtmlEncode(gFunMostra(rsSalao, "DesVar", "")) & "</DesVar>"
                    strXMLpacote = strXMLpacote & "<Descricao>" & HtmlEncode(gFunMostra(rsSalao, "Descricao", "")) & "</Descricao>"

                    ' When gParCodMatInt is nonzero the product's internal code is sent; otherwise
                    ' the material code is repeated, so the CodInt element is always present.
                    If gParCodMatInt <> 0 Then
                        strXMLpacote = strXMLpacote & "<CodInt>" & HtmlEncode(gFunMostra(rsSalao, "CodInt", "")) & "</CodInt>"
                    Else
                        strXMLpacote = strXMLpacote & "<CodInt>" & HtmlEncode(gFunMostra(rsSalao, "CodMat", "")) & "</CodInt>"
                    End If

                    strXMLpacote = strXMLpacote & "<CodRef>" & HtmlEncode(gFunMostra(rsSalao, "CodRef", "")) & "</CodRef>"
                    strXMLpacote = strXMLpacote & "<UN>" & HtmlEncode(gFunMostra(rsSalao, "UN", "")) & "</UN>"
                    ' Unit price, total and quantity are formatted to two decimals without
                    ' HtmlEncode; a quantity of 3 becomes "3.00".
                    strXMLpacote = strXMLpacote & "<VlrUnit>" & Format(gFunMostra(rsSalao, "VlrUnit", 0), "0.00") & "</VlrUnit>"
                    strXMLpacote = strXMLpacote & "<VlrTotal>" & Format(gFunMostra(rsSalao, "VlrTotal", 0), "0.00") & "</VlrTotal>"
                    strXMLpacote = strXMLpacote & "<Qtde>" & Format(gFunMostra(rsSalao, "Qtde", 0), "0.00") & "</Qtde>"

                    strXMLpacote = strXMLpacote & "</item_saiprod>"
                Loop

                rsSalao.Close()
            End If
            strXMLpacote = strXMLpacote & "</SaiProd>"

            ' The requester list holds the subaccounts of account gCtaCtbEstoque, which is
            ' inserted unquoted, whose CodSubCta equals some HICDFUNC row's SALAO, then '0', then
            ' CODIGO. For example, salon '01' and employee '123' match '010123'.
            SQL = ""
            SQL = SQL & "SELECT "
            SQL = SQL & "   SeqReg, "
            SQL = SQL & "   NomSubCta "
            SQL = SQL & "FROM "
            SQL = SQL & "   SysSubContaContabil A "
            SQL = SQL & "WHERE "
            SQL = SQL & "   SeqCta = " & Trim(gCtaCtbEstoque) & " and "
            SQL = SQL & "   exists (select * from HICDFUNC Y where A.CodSubCta = Y.SALAO+'0'+Y.CODIGO) "
            SQL = SQL & "ORDER BY "
            SQL = SQL & "   SeqReg "

            strXMLpacote = strXMLpacote & "<cboSolic>"
            ' A fixed first option with id 0 labelled "(nenhum)" is always emitted, even when the
            ' query fails or returns no rows.
            strXMLpacote = strXMLpacote & "<item_cboSolic id=""0"">(nenhum)</item_cboSolic>"

            If gSubOpenDynaset(ConnSalao, SQL, rsSalao) Then
                Do Until rsSalao.Read = False
                    strXMLpacote = strXMLpacote & "<item_cboSolic id=""" & Trim(gFunMostra(rsSalao, "SeqReg", 0)) & """>"
                    ' Names go through gFunRetHTML rather than HtmlEncode, unlike the other text
                    ' fields in this file.
                    strXMLpacote = strXMLpacote & gFunRetHTML(gFunMostra(rsSalao, "NomSubCta", ""))
                    strXMLpacote = strXMLpacote & "</item_cboSolic>"
                Loop
                rsSalao.Close()
            End If
            strXMLpacote = strXMLpacote & "</cboSolic>"

            ' Both SaiProd and cboSolic go out in a single POST_XML call, and only then is the
            ' connection closed.
            POST_XML(strXMLpacote)
            ConnSalao.Close()

        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub

End Class
