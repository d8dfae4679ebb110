' Answers page requests with small XML fragments and stores client and ticket photos as PNG files.
' Each database handler opens a connection with the session credentials, builds SQL from
' query-string values, appends XML to a string while reading rows, sends it through POST_XML and
' then closes the connection. If the connection cannot be opened, it puts a message and a return
' URL in Session and calls POST_SubMostraErro instead. The photo handlers build paths under
' gPathFoto & "_foto", in a CLI folder keyed by txtCod and a COMANDA folder keyed by CodElradex.
' Both codes must pass a numeric check and FunNomeArquivoValido before a path is built.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Math
Imports System.Data.SqlClient


Partial Public Class servcomanda
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Returns &lt;servicos&gt; with at most one &lt;item_serv&gt; for service vCodSer. The item
    ''' holds its price, the min and max limits and a default and maximum discount. These are priced
    ''' for client txtCod and price table vCodPreco.
    ''' </summary>
    Sub DPI_obj_CBoxTipo_click()

        'abre serviços do convenio
        Dim objcn As New SqlConnection
        Dim sRetorno As String = ""
        Dim sql As String
        Dim rs As SqlDataReader
        Dim CodCli As String
        Dim Codigo As String
        Dim CodPreco As String

        CodCli = Request.QueryString("txtCod")
        Codigo = Request.QueryString("vCodSer")
        CodPreco = Request.QueryString("vCodPreco")

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), objcn) Then

            rs = Nothing

            sql = ""
            sql = sql & "SELECT "
            sql = sql & "   HICadSrv.Codigo, "
            sql = sql & "   HICadSrv.CodGrp, "
            sql = sql & "   HICadSrv.Resumido, "
            ' When the client has a matching HIMVITEMPRE row, its VALOR_TOT replaces price,
            ' minimum and maximum alike; otherwise the service's own values are used. FlaPac is 1
            ' exactly when that row was found.
            sql = sql & "   COALESCE(HIMVITEMPRE.VALOR_TOT, HiCadSrv.PRECO) AS PRECO, "
            sql = sql & "   COALESCE(HIMVITEMPRE.VALOR_TOT, HiCadSrv.VlrMin) AS VlrMin, "
            sql = sql & "   COALESCE(HIMVITEMPRE.VALOR_TOT, HiCadSrv.VlrMax) AS VlrMax, "
            sql = sql & "   StPreco.FatorMult, "
            sql = sql & "   CASE  "
            sql = sql & "      WHEN HIMVITEMPRE.SEQ IS NOT NULL THEN 1 "
            sql = sql & "      ELSE 0 "
            sql = sql & "   END AS FlaPac "
            sql = sql & "FROM "
            sql = sql & "   HICadSrv  "
            ' StPreco is matched only by SeqPre with null product and family, so it supplies a
            ' table-wide factor. Val turns a non-numeric vCodPreco into 0, so the SQL stays
            ' numeric.
            sql = sql & "   LEFT JOIN StPreco "
            sql = sql & "       ON StPreco.CodPrd is null AND "
            sql = sql & "          StPreco.CodFam is null AND "
            sql = sql & "          StPreco.SeqPre = " & Str(Val(CodPreco)) & " "
            sql = sql & "   LEFT JOIN HIMVITEMPRE "
            sql = sql & "     ON HIMVITEMPRE.COD_CLI = '" & Replace(CodCli, "'", "''") & "' AND "
            sql = sql & "        HIMVITEMPRE.SERV    = HiCadSrv.CODIGO AND "

            sql = sql & "        ( "
            sql = sql & "           HIMVITEMPRE.CODBAI IS NULL AND "
            ' The subquery takes the lowest SEQ among the client's rows for this service with a
            ' null CODBAI. This lets at most one HIMVITEMPRE row join, even when the client has
            ' several.
            sql = sql & "           HIMVITEMPRE.SEQ =  "
            sql = sql & "           ( "
            sql = sql & "             SELECT "
            sql = sql & "                MIN(SEQ) AS Seq "
            sql = sql & "             FROM "
            sql = sql & "                HIMVITEMPRE A "
            sql = sql & "             WHERE "
            sql = sql & "                A.COD_CLI = '" & Replace(CodCli, "'", "''") & "' AND "
            sql = sql & "                A.SERV    = HiCadSrv.CODIGO AND "
            sql = sql & "                A.CODBAI  IS NULL "
            sql = sql & "           ) "
            sql = sql & "        ) "
            sql = sql & "WHERE "
            sql = sql & "   HICadSrv.Codigo = '" & Replace(Codigo, "'", "''") & "' "


            ' The root tag is written before the query runs, so a failed query or a missing
            ' service still returns an empty <servicos></servicos>.
            sRetorno = "<servicos>"
            If gSubOpenDynaset(objcn, sql, rs) Then
                If rs.Read Then
                    Dim Codigo1 As String

                    Codigo1 = gFunMostra(rs, "Codigo", "")

                    sRetorno = sRetorno & "<item_serv>"
                    ' Format follows the current culture's decimal separator. Str, used for the
                    ' other numeric tags, always writes a period and a leading space for
                    ' non-negative values.
                    sRetorno = sRetorno & "<VlrServ>" & HttpUtility.HtmlEncode(Format(gFunMostra(rs, "PRECO", 0), "0.00")) & "</VlrServ>"
                    sRetorno = sRetorno & "<Fator>" & Str(gFunMostra(rs, "FatorMult", 0)) & "</Fator>"

                    ' Limits are sent only when the price is zero or a maximum is set. With PRECO
                    ' 50 and VlrMax 0, both limits are 0. With PRECO 50 and VlrMax 40, Vlrmax is
                    ' 50, the greater of the two, and Vlrmin is sent as stored.
                    If gFunMostra(rs, "PRECO", 0) = 0 Or gFunMostra(rs, "VlrMax", 0) <> 0 Then

                        '10.07.2013
                        'vlr max desconto
                        If gFunMostra(rs, "VlrMax", 0) > gFunMostra(rs, "PRECO", 0) Then
                            sRetorno = sRetorno & "<Vlrmax>" & Str(gFunMostra(rs, "VlrMax", 0)) & "</Vlrmax>"
                        Else
                            sRetorno = sRetorno & "<Vlrmax>" & Str(gFunMostra(rs, "PRECO", 0)) & "</Vlrmax>"
                        End If
                        sRetorno = sRetorno & "<Vlrmin>" & Str(gFunMostra(rs, "VlrMin", 0)) & "</Vlrmin>"
                    Else
                        sRetorno = sRetorno & "<Vlrmax>" & Str(0) & "</Vlrmax>"
                        sRetorno = sRetorno & "<Vlrmin>" & Str(0) & "</Vlrmin>"
                    End If

                    ' A zero gnParDescValor sends the discount as a percentage; any other value
                    ' sends it as an amount.
                    If gnParDescValor = 0 Then


                        Dim nDesc As Single
                        Dim nDescMax As Single
                        ' With FatorMult 0.9, both the discount and its maximum are (1 - 0.9) *
                        ' 100 = 10.00. With no factor, the default discount is 0 and the maximum
                        ' comes from gMaxDesCxa.
                        If gFunMostra(rs, "FatorMult", 0) <> 0 Then
                            nDescMax = (1 - gFunMostra(rs, "FatorMult", 0)) * 100
                            nDesc = (1 - gFunMostra(rs, "FatorMult", 0)) * 100
                        Else
                            nDescMax = gMaxDesCxa 'pega do parametro
                            nDesc = 0
                        End If

                        sRetorno = sRetorno & "<VlrDesc>" & Format(nDesc, "0.00") & "</VlrDesc>"
                        sRetorno = sRetorno & "<DescMax>" & Format(nDescMax, "0.00") & "</DescMax>"
                    Else

                        Dim DescVlr As Single

                        If gFunMostra(rs, "FatorMult", 0) <> 0 Then
                            ' In amount mode, PRECO 50 with FatorMult 0.9 gives 50 - 45 = 5.00,
                            ' rounded to two places. The same value is sent as both the default
                            ' and the maximum.
                            DescVlr = Math.Round(gFunMostra(rs, "PRECO", 0) - (gFunMostra(rs, "PRECO", 0) * gFunMostra(rs, "FatorMult", 0)), 2)
                        Else
                            DescVlr = 0
                        End If

                        sRetorno = sRetorno & "<VlrDesc>" & Format(DescVlr, "0.00") & "</VlrDesc>"
                        sRetorno = sRetorno & "<DescMax>" & Format(DescVlr, "0.00") & "</DescMax>"
                    End If

                    sRetorno = sRetorno & "</item_serv>"
                End If

                ' The reader is closed only on the branch where it was opened. The connection is
                ' closed after the reply has been posted.
                rs.Close()
            End If

            sRetorno = sRetorno & "</servicos>"

            POST_XML(sRetorno)

            objcn.Close()


        Else
            ' gsErro is appended so the error page shows why the database could not be opened; the
            ' same pattern ends each database handler.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub


    ''' <summary>
    ''' Returns the VALOR of the HIEstac row whose HORA equals the cboESTAC text, formatted with two
    ''' decimals. When no row matches, the &lt;estacionamento&gt; element is left empty.
    ''' </summary>
    Sub DPI_obj_cboESTAC_click()

        Dim objcn As New SqlConnection
        Dim sRetorno As String = ""
        Dim sql As String
        Dim rs As SqlDataReader
        Dim Horario As String

        Horario = Request.QueryString("cboESTAC")


        If gSubAbreDatabase(Session("UserDB"), Session("Password"), objcn) Then

            rs = Nothing


            sql = "SELECT * FROM HIEstac WHERE HORA = '" & Replace(Horario, "'", "''") & "' "

            sRetorno = "<estacionamento>"
            If gSubOpenDynaset(objcn, sql, rs) Then
                If rs.Read Then
                    sRetorno = sRetorno & "<txtTotalEstac>" & Format(gFunMostra(rs, "VALOR", 0), "0.00") & "</txtTotalEstac>"
                End If
                rs.Close()

            End If
            sRetorno = sRetorno & "</estacionamento>"

            POST_XML(sRetorno)

            objcn.Close()

        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub

    ''' <summary>
    ''' Lists the assistants available for professional vCodPro in the current salon. The
    ''' professional is excluded from the list, which is ordered by team abbreviation and then by
    ''' name.
    ''' </summary>
    Sub DPI_obj_CBoxProf_click()


        'abre profissionais que possuem a qualificação
        Dim objcn As New SqlConnection
        Dim sRetorno As String = ""
        Dim sql As String
        Dim rs As SqlDataReader
        Dim CodProfissional As String

        CodProfissional = Request.QueryString("vCodPro")
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), objcn) Then
            rs = Nothing

            sql = ""
            sql = sql & "SELECT "
            sql = sql & "   HICDFUNC.CODIGO, "
            sql = sql & "   HICDFUNC.ABREV, "
            sql = sql & "   HIEQUIPE.CODIGO AS CodEquipe, "
            sql = sql & "   HIEQUIPE.ABREV  AS NomEquipe  "
            sql = sql & "FROM "
            sql = sql & "   HICDFUNC "
            ' Each employee is joined to the HICDFUNC row named by its CodEquipe in the same
            ' salon. Because the WHERE clause tests that joined row's CodEquipe, employees without
            ' a match drop out even though the join is a LEFT JOIN.
            sql = sql & "   LEFT JOIN HICDFUNC AS HIEQUIPE "
            sql = sql & "     ON HIEQUIPE.CODIGO = HICDFUNC.CodEquipe AND "
            sql = sql & "        HIEQUIPE.SALAO  = HICDFUNC.SALAO "
            sql = sql & "WHERE "
            sql = sql & "   HICDFUNC.SALAO = '" & gSalaoCorr & "' AND "
            sql = sql & "   HIEQUIPE.CodEquipe = '" & Replace(CodProfissional, "'", "''") & "' AND "
            sql = sql & "   HICDFUNC.CODIGO <> '" & Replace(CodProfissional, "'", "''") & "' "
            sql = sql & "ORDER BY "
            sql = sql & "   HIEQUIPE.ABREV, "
            sql = sql & "   HICDFUNC.ABREV "

            sRetorno = "<assistente>"
            ' The "(nenhum)" option with id 0 is always first, so the list is never empty and the
            ' client can pick no assistant.
            sRetorno = sRetorno & "<item_assist id=""0"">(nenhum)</item_assist>"
            If gSubOpenDynaset(objcn, sql, rs) Then
                Do While rs.Read
                    sRetorno = sRetorno + "<item_assist id=""" + gFunMostra(rs, "Codigo", "") + """>"
                    ' The code goes into the id attribute as read, while the abbreviation passes
                    ' through gFunRetHTML before it is placed as element text.
                    sRetorno = sRetorno & gFunRetHTML(gFunMostra(rs, "Abrev", ""))
                    sRetorno = sRetorno & "</item_assist>"
                Loop
                rs.Close()
            End If
            sRetorno = sRetorno & "</assistente>"

            POST_XML(sRetorno)

            objcn.Close()


        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub

    ''' <summary>
    ''' Lists the installment counts allowed for operator Codigo from TabParcela rows of type 'C'.
    ''' Each row gives one option, whose id and text are both the trimmed Qtde.
    ''' </summary>
    Sub DPI_obj_cboOperadora_Click()
        Dim objcn As New SqlConnection
        Dim sRetorno As String = ""
        Dim sql As String
        Dim rs As SqlDataReader
        Dim Codigo As String
        Dim bFlaParcela As Boolean

        bFlaParcela = False
        Codigo = Request.QueryString("Codigo")

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), objcn) Then

            rs = Nothing

            sql = ""
            sql = sql & "SELECT "
            sql = sql & "   Qtde "
            sql = sql & "FROM "
            sql = sql & "   TabParcela "
            sql = sql & "WHERE "
            sql = sql & "   Tipo      = 'C' AND "
            sql = sql & "   Codigo    = " & Str(Val(Codigo)) & " "


            sRetorno = "<cboParcela>"
            If gSubOpenDynaset(objcn, sql, rs) Then
                Do While rs.Read
                    sRetorno = sRetorno & "<item_Parcela id=""" & Trim(gFunMostra(rs, "Qtde", "")) & """>"
                    sRetorno = sRetorno & Trim(gFunMostra(rs, "Qtde", ""))
                    sRetorno = sRetorno & "</item_Parcela>"
                    bFlaParcela = True
                Loop
                rs.Close()
            End If

            ' When no row was read, or the query failed, a single option of 1 is sent, so the
            ' combo always has a choice.
            If bFlaParcela = False Then
                sRetorno = sRetorno & "<item_Parcela id=""" & "1" & """>"
                sRetorno = sRetorno & "1"
                sRetorno = sRetorno & "</item_Parcela>"
            End If
            sRetorno = sRetorno & "</cboParcela>"

            POST_XML(sRetorno)

            objcn.Close()


        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

    ''' <summary>
    ''' Saves a photo sent in the request body, which is read as ASCII text of the form
    ''' "prefix,base64". The PNG bytes go to the ticket file and, when none exists yet, to the
    ''' client file. No reply body is written.
    ''' </summary>
    Sub FOT_SalvaFoto()

        Dim byteFileCont As Byte()
        Dim strStringContents As String
        Dim Cliente As String
        Dim CodElradex As String
        Dim PathFilePessoa As String
        Dim PathFilePessoaComanda As String

        byteFileCont = Request.BinaryRead(System.Web.HttpContext.Current.Request.ContentLength)
        strStringContents = System.Text.Encoding.ASCII.GetString(byteFileCont)

        Cliente = Request.QueryString("txtCod")
        CodElradex = Request.QueryString("CodElradex")


        ' Creating the base folder first lets gFunSubDirExt build its subfolders beneath it.
        If Not IO.Directory.Exists(gPathFoto & "_foto") Then
            IO.Directory.CreateDirectory(gPathFoto & "_foto")
        End If


        ' Val only reads leading digits, so "12A" passes as 12. The file-name check then rejects
        ' codes holding separators or other invalid characters.
        If Val(Cliente) <> 0 AndAlso FunNomeArquivoValido(Cliente) Then
            PathFilePessoa = gFunSubDirExt(gPathFoto & "_foto\CLI\", Cliente, True) & "\" & Trim(Cliente) & ".PNG"
        Else
            PathFilePessoa = ""
        End If

        If Val(CodElradex) <> 0 AndAlso FunNomeArquivoValido(CodElradex) Then
            PathFilePessoaComanda = gFunSubDirExt(gPathFoto & "_foto\COMANDA\", CodElradex, True) & "\" & Trim(CodElradex) & ".PNG"
        Else
            PathFilePessoaComanda = ""
        End If


        ' Nothing is written unless the body has a comma and at least one of the two paths was
        ' built.
        If InStr(strStringContents, ",") > 0 And (PathFilePessoaComanda <> "" Or PathFilePessoa <> "") Then
            Dim sImageData As String
            Dim bImageData As Byte()
            Dim stream1 As IO.FileStream

            sImageData = Mid(strStringContents, InStr(strStringContents, ",") + 1)

            ' Everything after the first comma is decoded. Text that is not valid base64 makes
            ' Convert.FromBase64String throw, and nothing here catches it.
            bImageData = Convert.FromBase64String(sImageData)


            ' The client photo is written only when no file exists yet, so it keeps the first
            ' image it received. FileMode.Create truncates, so the ticket photo is replaced on
            ' every save.
            If PathFilePessoa <> "" And Dir(PathFilePessoa) = "" Then
                stream1 = New IO.FileStream(PathFilePessoa, IO.FileMode.Create)
                stream1.Write(bImageData, 0, bImageData.Length)
                stream1.Close()
            End If

            If PathFilePessoaComanda <> "" Then
                stream1 = New IO.FileStream(PathFilePessoaComanda, IO.FileMode.Create)
                stream1.Write(bImageData, 0, bImageData.Length)
                stream1.Close()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Deletes the ticket photo and replies with one &lt;FileFoto&gt; element, not wrapped in a
    ''' root. It holds the client photo's viewer URL when a client PNG exists, or the blank image
    ''' otherwise, so the page can show it again.
    ''' </summary>
    Sub FOT_DeleteFoto()

        Dim byteFileCont As Byte()
        Dim strStringContents As String
        Dim Cliente As String
        Dim CodElradex As String
        Dim PathFilePessoaComanda As String
        Dim PathFilePessoa As String

        byteFileCont = Request.BinaryRead(System.Web.HttpContext.Current.Request.ContentLength)
        strStringContents = System.Text.Encoding.ASCII.GetString(byteFileCont)
        'txtCod
        CodElradex = Request.QueryString("CodElradex")


        If Val(CodElradex) <> 0 AndAlso FunNomeArquivoValido(CodElradex) Then
            PathFilePessoaComanda = gFunSubDirExt(gPathFoto & "_foto\COMANDA\", CodElradex, True) & "\" & Trim(CodElradex) & ".PNG"
        Else
            PathFilePessoaComanda = ""
        End If

        ' Dir returns an empty string for a missing file, so the delete runs only when the PNG
        ' exists.
        If PathFilePessoaComanda <> "" AndAlso Dir(PathFilePessoaComanda) <> "" Then
            IO.File.Delete(PathFilePessoaComanda)
        End If

        'atualiza o cliente caso exista foto...
        Dim FileFoto As String = ""
        Cliente = Request.QueryString("txtCod")

        If Val(Cliente) <> 0 AndAlso FunNomeArquivoValido(Cliente) Then
            PathFilePessoa = gFunSubDirExt(gPathFoto & "_foto\CLI\", Cliente, True) & "\" & Trim(Cliente) & ".PNG"
            If Dir(PathFilePessoa) <> "" Then
                ' The URL carries "C" plus the client code as ID_FOTO. HtmlEncode escapes it for
                ' use inside the XML text.
                PathFilePessoa = "../_imgfoto/frmGrap.aspx?ID_FOTO=C" & Cliente & ""
                FileFoto = FileFoto & "<FileFoto>" & HttpUtility.HtmlEncode(PathFilePessoa) & "</FileFoto>"
            Else
                PathFilePessoa = ""
                FileFoto = FileFoto & "<FileFoto>" & HttpUtility.HtmlEncode("../img/FotoBranco.png") & "</FileFoto>"
            End If
        Else
            PathFilePessoa = ""
            FileFoto = FileFoto & "<FileFoto>" & HttpUtility.HtmlEncode("../img/FotoBranco.png") & "</FileFoto>"
        End If

        POST_XML(FileFoto)

    End Sub

    ''' <summary>
    ''' Makes the ticket photo the client's photo. It stops with an alert when the ticket has no
    ''' photo or no valid client is given.
    ''' </summary>
    Sub FOT_PadraoFoto()

        Dim byteFileCont As Byte()
        Dim strStringContents As String
        Dim Cliente As String
        Dim CodElradex As String
        Dim PathFilePessoaComanda As String
        Dim PathFilePessoa As String

        byteFileCont = Request.BinaryRead(System.Web.HttpContext.Current.Request.ContentLength)
        strStringContents = System.Text.Encoding.ASCII.GetString(byteFileCont)
        'txtCod
        CodElradex = Request.QueryString("CodElradex")

        'atualiza o cliente caso exista foto...
        Dim FileFoto As String = ""
        If Val(CodElradex) <> 0 AndAlso FunNomeArquivoValido(CodElradex) Then
            PathFilePessoaComanda = gFunSubDirExt(gPathFoto & "_foto\COMANDA\", CodElradex, True) & "\" & Trim(CodElradex) & ".PNG"
        Else
            PathFilePessoaComanda = ""
        End If

        If PathFilePessoaComanda = "" OrElse Dir(PathFilePessoaComanda) = "" Then
            POST_SubMostraAlerta("Não existe uma foto vinculada a esta comanda", "")
            Exit Sub
        End If

        Cliente = Request.QueryString("txtCod")


        If Val(Cliente) <> 0 AndAlso FunNomeArquivoValido(Cliente) Then
            PathFilePessoa = gFunSubDirExt(gPathFoto & "_foto\CLI\", Cliente, True) & "\" & Trim(Cliente) & ".PNG"
        Else
            POST_SubMostraAlerta("Cliente não selecionado", "")
            Exit Sub
        End If

        ' The copy runs only when a client photo already exists; otherwise nothing changes. The
        ' old file is deleted first because File.Copy without overwrite throws when the target
        ' exists.
        If Dir(PathFilePessoa) <> "" And PathFilePessoaComanda <> "" Then
            IO.File.Delete(PathFilePessoa)
            IO.File.Copy(PathFilePessoaComanda, PathFilePessoa)
        End If


        ' FileFoto is never filled here, so the reply is always an empty fragment that only
        ' signals completion.
        POST_XML(FileFoto)

    End Sub

    ''' <summary>
    ''' Returns a ticket summary as sibling elements with no root, or an empty string when the
    ''' ticket is not found in the current salon.
    ''' </summary>
    Sub DPI_PreencheFicha()

        Dim objcn As New SqlConnection
        Dim sRetorno As String = ""
        Dim sql As String
        Dim rs As SqlDataReader
        Dim Codigo As String
        'Pega os dados da comanda..
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), objcn) Then

            rs = Nothing

            Codigo = Request.QueryString("CodElradex")


            sql = ""
            sql = sql & "SELECT "
            sql = sql & "   B.HOR_ENT, "
            sql = sql & "   B.CODIGO, "
            sql = sql & "   C.ABREV AS ABREV,  "
            sql = sql & "   B.NOME_CLIEN AS NOMCLI,  "
            sql = sql & "   B.VLTOTAL AS VLTOTAL, "
            sql = sql & "   CASE "
            ' The status is checked in order. It is 99 when a payment code or a paid amount is
            ' present. It is 2 when a linked AgeCliente row has FlaAberto below 2, with null
            ' counted as 0. Otherwise it is 3.
            sql = sql & "      WHEN COALESCE(B.COD_PAG,'') <> '' OR COALESCE(B.VLPAGO,0) <> 0 THEN 99"
            sql = sql & "      WHEN EXISTS (SELECT * FROM AgeCliente Y WHERE Y.Salao = B.Salao AND Y.CodElradex = B.CODIGO AND COALESCE(FlaAberto,0) < 2) THEN 2 "
            sql = sql & "      ELSE 3"
            sql = sql & "   END AS CodStatus   "

            sql = sql & "FROM "
            sql = sql & "   HIMVCORP B "
            ' A ticket with several AgeCliente rows yields several rows. Only the first row read
            ' is used, so ABREV comes from whichever professional the database returns first.
            sql = sql & "   LEFT JOIN AgeCliente A "
            sql = sql & "      ON A.Salao = B.Salao AND A.CodElradex = B.CODIGO"
            sql = sql & "   LEFT JOIN HiCdFunc C"
            sql = sql & "     ON C.SALAO  = A.SALAO AND "
            sql = sql & "        C.CODIGO = A.CodProf "


            sql = sql & "WHERE "

            sql = sql & "   B.SALAO = '" & gSalaoCorr & "' AND  "
            sql = sql & "   B.CODIGO = '" & Replace(Codigo, "'", "''") & "'  "

            If gSubOpenDynaset(objcn, sql, rs) Then

                If rs.Read Then
                    ' ID is the ticket code prefixed with "B".
                    sRetorno = sRetorno & "<ID>" & HttpUtility.HtmlEncode("B" + gFunMostra(rs, "CODIGO", "")) & "</ID>"
                    sRetorno = sRetorno & "<CodStatus>" & HttpUtility.HtmlEncode(Trim(gFunMostra(rs, "CodStatus", 0))) & "</CodStatus>"
                    ' A "&nbsp" fallback is itself HtmlEncoded, so it reaches the client as
                    ' "&amp;nbsp" text.
                    sRetorno = sRetorno & "<CODIGO>" & HttpUtility.HtmlEncode(gFunMostra(rs, "CODIGO", "&nbsp")) & "</CODIGO>"

                    sRetorno = sRetorno & "<HOR_ENT>" & HttpUtility.HtmlEncode(gFunMostra(rs, "HOR_ENT", "&nbsp")) & "</HOR_ENT>"
                    If gFunMostra(rs, "ABREV", "") = "" Then
                        sRetorno = sRetorno & "<ABREV>" & HttpUtility.HtmlEncode("&nbsp") & "</ABREV>"
                    Else
                        sRetorno = sRetorno & "<ABREV>" & HttpUtility.HtmlEncode(gFunAbrevNome(gFunMostra(rs, "ABREV", ""))) & "</ABREV>"

                    End If
                    sRetorno = sRetorno & "<VLTOTAL>" & HttpUtility.HtmlEncode(Format(gFunMostra(rs, "VLTOTAL", 0), "0.00")) & "</VLTOTAL>"
                    sRetorno = sRetorno & "<NOMCLI>" & HttpUtility.HtmlEncode(gFunAbrevNome(gFunMostra(rs, "NOMCLI", ""))) & "</NOMCLI>"
                End If
                rs.Close()

            End If

            ' POST_XML is called even when no row was read, so the caller receives an empty
            ' string.
            POST_XML(sRetorno)

            objcn.Close()


        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the name is not Nothing and contains none of the platform's invalid
    ''' file-name characters. Those include the path separators, so a code cannot point into another
    ''' folder.
    ''' </summary>
    Private Function FunNomeArquivoValido(ByVal sNome As String) As Boolean
        Return sNome IsNot Nothing AndAlso sNome.IndexOfAny(IO.Path.GetInvalidFileNameChars()) < 0
    End Function

End Class
