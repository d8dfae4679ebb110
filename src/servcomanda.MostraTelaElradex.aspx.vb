' Builds the data for one ticket's screen as one XML string and posts it with POST_XML. The ticket
' code from the query string selects a HIMVCORP row in the current salon. That row fills the
' header, and tickets linked to it or still open for the same client are listed after it. The
' client, attendance, payment, service and product blocks are then appended to the same string.
' All queries run one after another on the single connection mDBSalao and reuse one reader
' variable, so each reader is closed before the next query opens it. Any failure before the header
' is read shows a message and posts nothing.
Imports System.Web.Services
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports ajaxToolkit = AjaxControlToolkit
Imports System.Xml.XPath


Partial Public Class servcomanda
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the XML for one ticket (CodElradex from the query string) and posts it. The order is
    ''' ticket header, linked tickets, client, attendance, card, cheque and tip payments, then
    ''' services and products.
    ''' </summary>
    Public Sub DPI_MostraTelaElradex()
        ' The helper gSubAbreDatabase opens this connection with the session credentials, and
        ' every later query uses it. It is closed only after POST_XML or on the early-exit paths.
        Dim mDBSalao As New SqlConnection
        Dim mSQL As String
        Dim myXMLString As String = ""
        Dim mCodElradex As String
        Dim mCodElradexSQL As String

        Dim mReader As SqlDataReader
        Dim mFileFoto As String
        Dim mFileFoto_cli As String
        Dim mFileFoto_cliDir As String
        Dim mFileFotoDir As String
        Dim vCodCli As String
        ' Price table sequence from the header's SeqPre. It is written out twice, as vSeqPre and
        ' as cboTabPreco.
        Dim vSeqPreApl As Integer
        ' Set to True when the ticket is already settled (COD_PAG filled or a nonzero paid total).
        ' The linked-ticket query then lists only tickets whose COD_PAG is this ticket.
        Dim mFlaFunc As Boolean

        mCodElradex = Request.QueryString("CodElradex")
        ' mCodElradexSQL, with quotes doubled, is used only inside SQL literals. The raw mCodElradex
        ' goes into the XML and the photo paths.
        mCodElradexSQL = Replace(mCodElradex, "'", "''")

        ' If the database cannot be opened, the error goes into the session and the error screen
        ' is shown. The method then returns without building or posting any XML.
        If Not gSubAbreDatabase(Session("UserDB"), Session("Password"), mDBSalao) Then
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
            Exit Sub
        Else
            ' These defaults only matter until the header row is read, because a missing header
            ' ends the method.
            vCodCli = ""
            vSeqPreApl = 0
            mFlaFunc = False
            myXMLString &= "<Elradex>"
            mSQL = ""
            mSQL &= "SELECT "
            mSQL &= "   HIMVCORP.CodNF, "
            mSQL &= "   HIMVCORP.DATA, "
            mSQL &= "   HIMVCORP.COD_CLI, "
            mSQL &= "   HIMVCORP.COD_CLI_PEN, "
            mSQL &= "   StCliente.NomCli AS txtNomePend, "
            mSQL &= "   HIMVCORP.COD_PAG, "
            mSQL &= "   HIMVCORP.SeqPre, "
            mSQL &= "   HIMVCORP.Estac, "
            mSQL &= "   HIMVCORP.OBS, "
            mSQL &= "   HIMVCORP.DESCITEM, "
            mSQL &= "   HIMVCORP.VlrPendente, "
            mSQL &= "   HIMVCORP.VlProduto, "
            mSQL &= "   HIMVCORP.VLEstac, "
            mSQL &= "   HIMVCORP.VLTOTAL, "
            mSQL &= "   HIMVCORP.VLGORJETA ,"
            mSQL &= "   HIMVCORP.VlrPreVenda ,"
            mSQL &= "   HIMVCORP.VlrPagPreVenda, "
            mSQL &= "   HIMVCORP.CodFunVen, "
            ' Each COALESCE takes the Mult* column when it is not NULL, then the base column, then
            ' 0. For example, MultVlrPagTotal NULL and VLPAGO 50 gives VLPAGO 50.
            mSQL &= "   COALESCE( MultVlrPagTotal   , HIMVCORP.VLPAGO , 0 )   AS VLPAGO, "
            mSQL &= "   COALESCE( MultVlrPagPend    , HIMVCORP.VlrPagPend, 0 ) AS VlrPagPend, "
            mSQL &= "   COALESCE( MultVlrPagCash    , HIMVCORP.VlrPagCash, 0 ) AS VlrPagCash, "
            mSQL &= "   COALESCE( MultVlrPagDeposito, HIMVCORP.VlrPagDeposito, 0 ) AS VlrPagDeposito, "
            mSQL &= "   COALESCE( MultVlrPagCheq    , HIMVCORP.VlrPagCheq, 0 ) AS VlrPagCheq, "
            mSQL &= "   COALESCE( MultVlrPagCheqTEF    , HIMVCORP.VlrPagCheqTEF, 0 ) AS VlrPagCheqTEF, "
            mSQL &= "   COALESCE( MultVlrPagDolr    , HIMVCORP.VlrPagDolr, 0 ) AS VlrPagDolr, "
            mSQL &= "   COALESCE( MultVlrPagCard    , HIMVCORP.VlrPagCard, 0 ) AS VlrPagCard, "
            mSQL &= "   COALESCE( MultVlrPagCardDeb , HIMVCORP.VlrPagCardDeb, 0 ) AS VlrPagCardDeb, "
            mSQL &= "   HIMVCORP.VLTROCO, "
            mSQL &= "   HIMVCORP.DT_CHEQUE, "
            mSQL &= "   HIMVCORP.Ch_Obs, "
            mSQL &= "   HIMVCORP.Ch_Nome, "
            mSQL &= "   HIMVCORP.FlaChqEle, "
            mSQL &= "   HIMVCORP.CodCtaDep, "
            mSQL &= "   HIMVCORP.CodOpeChqEle, "
            mSQL &= "   HIMVCORP.CodOpeCard, "
            mSQL &= "   HIMVCORP.QtdPrest, "
            mSQL &= "   HIMVCORP.DOLAR, "
            mSQL &= "   HIMVCORP.MultVlPend, "
            mSQL &= "   HIMVCORP.MultVlEstac, "
            mSQL &= "   HIMVCORP.MultVlServ, "
            mSQL &= "   HIMVCORP.MultVlProduto, "
            mSQL &= "   HIMVCORP.MultVlTotal, "
            ' VlrServico is the ticket's item total minus the pre-sale item totals matched on
            ' salon, ticket code and service. For example, items 100 and 40 with one pre-sale
            ' match of 30 gives 110.
            mSQL &= "   ( "
            mSQL &= "   SELECT "
            mSQL &= "      COALESCE(SUM(HIMvItem.VALOR_TOT),0) - COALESCE(SUM(HIMVITEMPRE.VALOR_TOT),0) "
            mSQL &= "   FROM "
            mSQL &= "      HIMvItem "
            mSQL &= "      LEFT JOIN HIMVITEMPRE "
            mSQL &= "        ON HIMVITEMPRE.SALAO  = HIMVITEM.SALAO AND "
            mSQL &= "           HIMVITEMPRE.CODBAI = HIMVITEM.CODIGO AND "
            mSQL &= "           HIMVITEMPRE.SERV   = HIMVITEM.SERV "
            mSQL &= "   WHERE "
            mSQL &= "      HIMvItem.Salao  = HIMVCORP.SALAO AND "
            mSQL &= "      HIMvItem.Codigo = HIMVCORP.CODIGO  "
            mSQL &= "   ) AS VlrServico, "
            ' FlaTemAge is 1 when at least one AgeCliente row points to this ticket, otherwise 0.
            mSQL &= "   CASE "
            mSQL &= "      WHEN EXISTS(SELECT * FROM AgeCliente Y WHERE Y.SALAO = HIMVCORP.SALAO AND Y.CodElradex = HIMVCORP.CODIGO ) THEN 1 "
            mSQL &= "      ELSE 0 "
            mSQL &= "   END AS FlaTemAge "
            mSQL &= "FROM "
            mSQL &= "   HIMVCORP "
            ' The LEFT JOIN keeps the ticket row when it has no pending client, and txtNomePend is
            ' then NULL.
            mSQL &= "   LEFT JOIN StCliente ON StCliente.CodCli = HIMVCORP.COD_CLI_PEN "
            mSQL &= "WHERE "
            mSQL &= "   HIMVCORP.SALAO   = '" & gSalaoCorr & "' AND "
            mSQL &= "   HIMVCORP.CODIGO  = '" & mCodElradexSQL & "' "
            Dim VlrPagTotal As Decimal
            ' Only the first row is read. If the query fails or returns no row, the user sees the
            ' "Comanda invalida" alert and nothing is posted.
            If gSubOpenDynaset(mDBSalao, mSQL, mReader) Then
                If mReader.Read Then
                    vCodCli = gFunMostra(mReader, "COD_CLI", "")
                    vSeqPreApl = gFunMostra(mReader, "SeqPre", 0)
                    myXMLString &= "<sayCodElradex>" & HttpUtility.HtmlEncode(mCodElradex) & "</sayCodElradex>"
                    myXMLString &= "<mDtaElradex>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "DATA", ""), "yyyyMMdd")) & "</mDtaElradex>"
                    myXMLString &= "<sayCodNF>" & HttpUtility.HtmlEncode(gFunMostra(mReader, "CodNF", "")) & "</sayCodNF>"
                    myXMLString &= "<vSeqPre>" & HttpUtility.HtmlEncode(Trim(gFunMostra(mReader, "SeqPre", 0))) & "</vSeqPre>"
                    ' There are three states. COD_PAG filled means another ticket settled this
                    ' one: closed, paid elsewhere. A nonzero VLPAGO means the ticket was paid
                    ' itself: closed, not elsewhere. Otherwise the ticket is open. VLPAGO here is
                    ' the coalesced value, so a payment recorded only in MultVlrPagTotal also
                    ' closes the ticket.
                    If gFunMostra(mReader, "COD_PAG", "") <> "" Then
                        myXMLString &= "<mFlaFecha>" & "1" & "</mFlaFecha>"
                        myXMLString &= "<mFlaPagOutDem>1</mFlaPagOutDem>"
                        myXMLString = myXMLString + "<COD_PAG>" + gFunMostra(mReader, "COD_PAG", "") + "</COD_PAG>"
                        mFlaFunc = True
                    Else
                        If gFunMostra(mReader, "VLPAGO", 0) <> 0 Then
                            myXMLString &= "<mFlaFecha>" & "1" & "</mFlaFecha>"
                            myXMLString &= "<mFlaPagOutDem>0</mFlaPagOutDem>"
                            myXMLString &= "<COD_PAG></COD_PAG>"
                            mFlaFunc = True
                        Else
                            myXMLString &= "<mFlaFecha>" & "0" & "</mFlaFecha>"
                            myXMLString &= "<mFlaPagOutDem>0</mFlaPagOutDem>"
                            myXMLString &= "<COD_PAG></COD_PAG>"
                        End If
                    End If
                    ' FlaTemAge is numeric 0 or 1, so it is trimmed but not encoded.
                    myXMLString &= "<FlaTemAge>" & Trim(gFunMostra(mReader, "FlaTemAge", 0)) & "</FlaTemAge>"
                    myXMLString &= "<cboESTAC>" & HttpUtility.HtmlEncode(gFunMostra(mReader, "Estac", "")) & "</cboESTAC>"
                    myXMLString &= "<txtCod_cliPend>" & HttpUtility.HtmlEncode(gFunMostra(mReader, "COD_CLI_PEN", "")) & "</txtCod_cliPend>"
                    myXMLString &= "<txtNomePend>" & HttpUtility.HtmlEncode(gFunMostra(mReader, "txtNomePend", "")) & "</txtNomePend>"
                    myXMLString &= "<txtTotalPreVda>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlrPreVenda", 0), "0.00")) & "</txtTotalPreVda>"
                    myXMLString &= "<TxtDescTotal>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "DESCITEM", 0), "0.00")) & "</TxtDescTotal>"
                    myXMLString &= "<txtObs>" & HttpUtility.HtmlEncode(gFunMostra(mReader, "OBS", "")) & "</txtObs>"
                    myXMLString = myXMLString + "<cboProf>" + gFunMostra(mReader, "CodFunVen", "") + "</cboProf>"
                    myXMLString &= "<cboTabPreco>" & Trim(vSeqPreApl) & "</cboTabPreco>"
                    myXMLString &= "<txtTotalPend>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlrPendente", 0), "0.00")) & "</txtTotalPend>"
                    myXMLString &= "<txtTotalProd>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlProduto", 0), "0.00")) & "</txtTotalProd>"
                    myXMLString &= "<txtTotalEstac>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VLEstac", 0), "0.00")) & "</txtTotalEstac>"
                    myXMLString &= "<txtTotalServ>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlrServico", 0), "0.00")) & "</txtTotalServ>"
                    ' The displayed grand price is product + service + VLEstac, with pending value
                    ' and tip left out. For example, 20 + 110 + 5 gives 135.00.
                    myXMLString &= "<txtPrecoTotal>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlProduto", 0) + gFunMostra(mReader, "VlrServico", 0) + gFunMostra(mReader, "VLEstac", 0), "0.00")) & "</txtPrecoTotal>"
                    myXMLString &= "<txtVlrDinCheque>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlrPagCash", 0), "0.00")) & "</txtVlrDinCheque>"
                    myXMLString &= "<txtVlrDeposito>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlrPagDeposito", 0), "0.00")) & "</txtVlrDeposito>"
                    myXMLString &= "<txtVlrPendura>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlrPagPend", 0), "0.00")) & "</txtVlrPendura>"
                    myXMLString &= "<txtVlrPrePago>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlrPagPreVenda", 0), "0.00")) & "</txtVlrPrePago>"
                    myXMLString &= "<txtVlrCheque>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlrPagCheq", 0), "0.00")) & "</txtVlrCheque>"
                    myXMLString &= "<txtVlrChequeTEF>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlrPagCheqTEF", 0), "0.00")) & "</txtVlrChequeTEF>"
                    myXMLString &= "<txtVlrDolar>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlrPagDolr", 0), "0.00")) & "</txtVlrDolar>"
                    myXMLString &= "<txtVlrCartao>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlrPagCard", 0), "0.00")) & "</txtVlrCartao>"
                    myXMLString &= "<txtVlrCartaoDeb>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlrPagCardDeb", 0), "0.00")) & "</txtVlrCartaoDeb>"
                    myXMLString &= "<txtVlrPago>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VLPAGO", 0), "0.00")) & "</txtVlrPago>"
                    myXMLString &= "<txtVlrTroco>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VLTROCO", 0), "0.00")) & "</txtVlrTroco>"
                    myXMLString &= "<txtCaixinha>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VLGORJETA", 0), "0.00")) & "</txtCaixinha>"
                    myXMLString &= "<cboCtaDep>" & HttpUtility.HtmlEncode(Trim(gFunMostra(mReader, "CodCtaDep", 0))) & "</cboCtaDep>"
                    myXMLString &= "<GetCh_Obs>" & HttpUtility.HtmlEncode(gFunMostra(mReader, "Ch_Obs", "")) & "</GetCh_Obs>"
                    myXMLString &= "<GetCh_NOME>" & HttpUtility.HtmlEncode(gFunMostra(mReader, "Ch_Nome", "")) & "</GetCh_NOME>"
                    ' When DOLAR has no value, the fallback passed to gFunMostra is the global
                    ' gVlrDolar. Unlike the amounts above, it is not passed through the "0.00"
                    ' format.
                    myXMLString &= "<txtCotacao>" & HttpUtility.HtmlEncode(gFunMostra(mReader, "DOLAR", gVlrDolar)) & "</txtCotacao>"

                    ' Val returns 0 for an empty or non-numeric code and for "0", so all of these
                    ' get the blank photo.
                    If Val(vCodCli) = 0 Then
                        mFileFoto_cli = ""
                        myXMLString &= "<FileFoto_cli>" & HttpUtility.HtmlEncode("../img/FotoBranco.png") & "</FileFoto_cli>"
                    Else
                        ' The client photo is a PNG named after the client code, in the folder
                        ' that gFunSubDirExt resolves under gPathFoto's client photo directory.
                        ' Dir returns "" when the file does not exist.
                        mFileFoto_cliDir = gFunSubDirExt(gPathFoto & "_foto\CLI\", vCodCli, False) & "\" & Trim(vCodCli) & ".PNG"
                        If Dir(mFileFoto_cliDir) <> "" Then
                            ' The C prefix in ID_FOTO marks a client photo. The ticket photo below
                            ' uses D.
                            mFileFoto_cli = "../_imgfoto/frmGrap.aspx?ID_FOTO=C" & vCodCli & ""
                            myXMLString &= "<FileFoto_cli>" & HttpUtility.HtmlEncode(mFileFoto_cli) & "</FileFoto_cli>"
                        Else
                            mFileFoto_cli = ""
                            myXMLString &= "<FileFoto_cli>" & HttpUtility.HtmlEncode("../img/FotoBranco.png") & "</FileFoto_cli>"
                        End If
                    End If

                    ' The ticket's own photo takes precedence. Without it, the client photo URL is
                    ' reused, and without that the blank image is used.
                    mFileFotoDir = gFunSubDirExt(gPathFoto & "_foto\COMANDA\", mCodElradex, False) & "\" & Trim(mCodElradex) & ".PNG"
                    If Dir(mFileFotoDir) <> "" Then
                        mFileFoto = "../_imgfoto/frmGrap.aspx?ID_FOTO=D" & mCodElradex & ""
                        myXMLString &= "<FileFoto>" & HttpUtility.HtmlEncode(mFileFoto) & "</FileFoto>"
                    Else
                        ' mFileFoto_cli is "" in both blank cases above, so this test decides
                        ' between the client photo and the blank image.
                        If mFileFoto_cli <> "" Then
                            myXMLString &= "<FileFoto>" & HttpUtility.HtmlEncode(mFileFoto_cli) & "</FileFoto>"
                        Else
                            myXMLString &= "<FileFoto>" & HttpUtility.HtmlEncode("../img/FotoBranco.png") & "</FileFoto>"
                        End If
                    End If

                Else
                    ' The reader and connection are both closed here because the method exits
                    ' before reaching its normal close at the end.
                    mReader.Close()
                    mDBSalao.Close()
                    POST_SubMostraAlerta("Comanda invalida", "")
                    Exit Sub
                End If

                mReader.Close()
            Else
                mDBSalao.Close()
                POST_SubMostraAlerta("Comanda invalida", "")
                Exit Sub
            End If

            '//Servicos adicionais
            myXMLString &= "<sprDemAdicional>"
            ' Accumulates the totals of the listed tickets for txtTotalAdi.
            VlrPagTotal = 0
            mSQL = ""
            mSQL &= "SELECT "
            mSQL &= "   A.CODIGO, "
            mSQL &= "   B.NomCli, "
            mSQL &= "   A.VLEstac, "
            mSQL &= "   A.VlProduto, "
            ' This per-ticket service value is the plain sum of HIMVITEM totals, with no pre-sale
            ' deduction as in the header's VlrServico.
            mSQL &= "   (SELECT SUM(Y.VALOR_TOT) FROM HIMVITEM Y WHERE Y.SALAO = A.SALAO AND Y.CODIGO = A.CODIGO) AS VALOR_TOT "
            mSQL &= "FROM "
            mSQL &= "   HIMVCORP A "
            ' The client name comes from COD_CLI, not from the pending client used in the header.
            mSQL &= "   LEFT JOIN StCliente B ON B.CodCli = A.COD_CLI "
            mSQL &= "WHERE "
            mSQL &= "   A.SALAO    = '" & gSalaoCorr & "' AND "
            ' For a settled ticket, only tickets it paid are listed. For an open ticket, the list
            ' also takes other tickets in the same salon that are unpaid (no COD_PAG and zero
            ' VLPAGO) and that have this client as main or pending client on the session date
            ' gDataSel.
            If mFlaFunc Then
                mSQL &= " A.COD_PAG  = '" & mCodElradexSQL & "' "
            Else
                mSQL &= "( "
                mSQL &= "  ( "
                mSQL &= "     A.COD_PAG  = '" & mCodElradexSQL & "' "
                mSQL &= "  ) OR ( "
                mSQL &= "   COALESCE(A.COD_PAG,'')  = '' AND "
                mSQL &= "   COALESCE(A.VLPAGO,0)  = 0 AND "
                mSQL &= "   ( "
                ' vCodCli is quote-doubled like the ticket code. When the header had no client it
                ' is "", and the match is then against an empty code.
                mSQL &= "      A.COD_CLI = '" & Replace(vCodCli, "'", "''") & "' OR "
                mSQL &= "      A.COD_CLI_PEN = '" & Replace(vCodCli, "'", "''") & "' "
                mSQL &= "   ) AND "
                mSQL &= "   A.CODIGO <> '" & mCodElradexSQL & "' AND "
                mSQL &= "   A.SALAO = '" & gSalaoCorr & "' AND  "
                ' The session date is compared as a string literal, so its text format must match
                ' what the database accepts for A.Data.
                mSQL &= "   A.Data = '" & Replace(Session("gDataSel"), "'", "''") & "' "
                mSQL &= "  ) "
                mSQL &= ") "
            End If

            ' If the query fails, the block is still written with no items and a total of 0.00.
            If gSubOpenDynaset(mDBSalao, mSQL, mReader) Then
                Do While mReader.Read
                    myXMLString &= "<sprDemAdicional_item>"
                    myXMLString &= "<sprDemAdicional_codigo>" & HttpUtility.HtmlEncode(gFunMostra(mReader, "CODIGO", "")) & "</sprDemAdicional_codigo>"
                    myXMLString &= "<sprDemAdicional_nomcli>" & HttpUtility.HtmlEncode(gFunAbrevNome(gFunMostra(mReader, "NomCli", ""))) & "</sprDemAdicional_nomcli>"
                    myXMLString &= "<sprDemAdicional_VLEstac>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VLEstac", 0), "0.00")) & "</sprDemAdicional_VLEstac>"
                    myXMLString &= "<sprDemAdicional_VlProduto>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlProduto", 0), "0.00")) & "</sprDemAdicional_VlProduto>"
                    myXMLString &= "<sprDemAdicional_VlServico>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VALOR_TOT", 0), "0.00")) & "</sprDemAdicional_VlServico>"
                    ' The row total is product + VLEstac + services, and the same sum is added to
                    ' VlrPagTotal. For example, two tickets of 50.00 and 30.00 give txtTotalAdi
                    ' 80.00.
                    myXMLString &= "<sprDemAdicional_VlTotal>" & HttpUtility.HtmlEncode(Format(gFunMostra(mReader, "VlProduto", 0) + gFunMostra(mReader, "VLEstac", 0) + gFunMostra(mReader, "VALOR_TOT", 0), "0.00")) & "</sprDemAdicional_VlTotal>"
                    myXMLString &= "</sprDemAdicional_item>"
                    VlrPagTotal = VlrPagTotal + gFunMostra(mReader, "VlProduto", 0) + gFunMostra(mReader, "VLEstac", 0) + gFunMostra(mReader, "VALOR_TOT", 0)
                Loop
                mReader.Close()
            End If
            myXMLString &= "<txtTotalAdi>" & HttpUtility.HtmlEncode(Format(VlrPagTotal, "0.00")) & "</txtTotalAdi>"
            myXMLString &= "</sprDemAdicional>"
            ' Elradex is closed here, so the client, attendance, payment, service and product
            ' blocks follow it as siblings in the posted string.
            myXMLString &= "</Elradex>"

            ' The client block is added only when the header had a client code. CLI_MostraTela
            ' fills mVLRLINHA, which is read back after the call and appended only if not empty.
            If vCodCli <> "" Then
                Dim mVLRLINHA As String = ""
                'Cadastro solicitante
                Call CLI_MostraTela(True, vCodCli, mVLRLINHA)
                If mVLRLINHA <> "" Then myXMLString &= mVLRLINHA
            End If

            ' The attendance XML is appended whether or not there is a client.
            myXMLString &= DPI_MostraTelaElradex_atend(mCodElradex, vCodCli, False)
            '/////Pagamento
            myXMLString &= "<Pagamento>"
            '////////Cartao de Debito
            myXMLString &= "<CartaoDebito>"
            mSQL = ""
            mSQL &= "SELECT "
            mSQL &= "   * "
            mSQL &= "FROM "
            mSQL &= "   HIMVCART  "
            mSQL &= "WHERE "
            mSQL &= "   SALAO   = '" & gSalaoCorr & "' AND "
            mSQL &= "   CODIGO  = '" & mCodElradexSQL & "' AND "
            mSQL &= "   FlaTipo = 1 "
            ' FlaTipo 1 selects the debit card rows. The slots are numbered from 0 in read order.
            If gSubOpenDynaset(mDBSalao, mSQL, mReader) Then
                Dim mSeq As Integer = 0
                Do While mReader.Read
                    myXMLString &= "<cboOperVista" & Trim(mSeq) & ">" & Trim(gFunMostra(mReader, "CodOpeCard", 0)) & "</cboOperVista" & Trim(mSeq) & ">"
                    myXMLString &= "<VlrPagCartaoDeb" & Trim(mSeq) & ">" & Format(gFunMostra(mReader, "VlrPagCard", 0), "0.00") & "</VlrPagCartaoDeb" & Trim(mSeq) & ">"
                    mSeq = mSeq + 1
                Loop
                ' The counter continues from the read loop and pads with empty slots up to index
                ' 3, so at least four slots are written. One row gives slot 0 filled and slots 1
                ' to 3 set to operator 0 with an empty value. With four or more rows the padding
                ' loop does not run.
                For mSeq = mSeq To 3
                    myXMLString &= "<cboOperVista" & Trim(mSeq) & ">0</cboOperVista" & Trim(mSeq) & ">"
                    myXMLString &= "<VlrPagCartaoDeb" & Trim(mSeq) & "></VlrPagCartaoDeb" & Trim(mSeq) & ">"
                Next
                mReader.Close()
            End If
            myXMLString &= "</CartaoDebito>"
            '////////Cartao de Credito
            myXMLString &= "<CartaoCredito>"
            mSQL = ""
            mSQL &= "SELECT "
            mSQL &= "   * "
            mSQL &= "FROM "
            mSQL &= "   HIMVCART  "
            mSQL &= "WHERE "
            mSQL &= "   SALAO   = '" & gSalaoCorr & "' AND "
            mSQL &= "   CODIGO  = '" & mCodElradexSQL & "' AND "
            mSQL &= "   FlaTipo = 0 "
            ' FlaTipo 0 selects the credit card rows. They add an instalment count, read with -1
            ' as the fallback when QtdPrest has no value, and are padded to index 3 the same way.
            If gSubOpenDynaset(mDBSalao, mSQL, mReader) Then
                Dim mSeq As Integer = 0
                Do While mReader.Read
                    myXMLString &= "<cboOperadora" & Trim(mSeq) & ">" & Trim(gFunMostra(mReader, "CodOpeCard", 0)) & "</cboOperadora" & Trim(mSeq) & ">"
                    myXMLString &= "<cboParcela" & Trim(mSeq) & ">" & Trim(gFunMostra(mReader, "QtdPrest", -1)) & "</cboParcela" & Trim(mSeq) & ">"
                    myXMLString &= "<VlrPagCartao" & Trim(mSeq) & ">" & Format(gFunMostra(mReader, "VlrPagCard", 0), "0.00") & "</VlrPagCartao" & Trim(mSeq) & ">"
                    mSeq = mSeq + 1
                Loop
                For mSeq = mSeq To 3
                    myXMLString &= "<cboOperadora" & Trim(mSeq) & ">0</cboOperadora" & Trim(mSeq) & ">"
                    myXMLString &= "<cboParcela" & Trim(mSeq) & "></cboParcela" & Trim(mSeq) & ">"
                    myXMLString &= "<VlrPagCartao" & Trim(mSeq) & "></VlrPagCartao" & Trim(mSeq) & ">"
                Next
                mReader.Close()
            End If
            myXMLString &= "</CartaoCredito>"
            '////////Cheque
            myXMLString &= "<Cheque>"
            ' The cheques are counted first, and the count is written as cboParChq. Details and
            ' padding are written only when the count is above zero, so a ticket without cheques
            ' has no GetBanco or similar elements.
            Dim mVlrQtdParChq As Integer = 0
            mSQL = ""
            mSQL &= "SELECT "
            mSQL &= "   COUNT(*) AS CONTA "
            mSQL &= "FROM "
            mSQL &= "   HIMVPAGT "
            mSQL &= "WHERE "
            mSQL &= "   HIMVPAGT.SALAO  = '" & gSalaoCorr & "' AND "
            mSQL &= "   HIMVPAGT.CODIGO = '" & mCodElradexSQL & "' AND "
            mSQL &= "   HIMVPAGT.TIPO   = 'CHEQ' "
            If gSubOpenDynaset(mDBSalao, mSQL, mReader) Then
                If mReader.Read Then
                    mVlrQtdParChq = gFunMostra(mReader, "Conta", 0)
                End If
                mReader.Close()
            End If
            myXMLString &= "<cboParChq>" & Trim(mVlrQtdParChq) & "</cboParChq>"
            If mVlrQtdParChq > 0 Then
                Dim mSeq As Integer = 0
                mSQL = ""
                mSQL &= "SELECT "
                mSQL &= "   CHEQUE,  "
                mSQL &= "   BANCO,  "
                mSQL &= "   DATAREC, "
                ' The cheque value prefers ValorMult, then VALOR, then 0.
                mSQL &= "   COALESCE(ValorMult, VALOR, 0) AS VALOR "
                mSQL &= "FROM "
                mSQL &= "   HIMVPAGT "
                mSQL &= "WHERE "
                mSQL &= "   HIMVPAGT.SALAO  = '" & gSalaoCorr & "' AND "
                mSQL &= "   HIMVPAGT.CODIGO = '" & mCodElradexSQL & "' AND "
                mSQL &= "   HIMVPAGT.TIPO   = 'CHEQ' "
                If gSubOpenDynaset(mDBSalao, mSQL, mReader) Then
                    Do While mReader.Read
                        myXMLString &= "<GetBanco" & Trim(mSeq) & ">" & HttpUtility.HtmlEncode(gFunMostra(mReader, "BANCO", "")) & "</GetBanco" & Trim(mSeq) & ">"
                        myXMLString &= "<GetNO_CHEQUE" & Trim(mSeq) & ">" & HttpUtility.HtmlEncode(gFunMostra(mReader, "CHEQUE", "")) & "</GetNO_CHEQUE" & Trim(mSeq) & ">"
                        ' A missing receive date falls back to the current time, and dates are
                        ' written as dd/MM/yyyy.
                        myXMLString &= "<txtData" & Trim(mSeq) & ">" & Format(gFunMostra(mReader, "DATAREC", Now), "dd/MM/yyyy") & "</txtData" & Trim(mSeq) & ">"
                        myXMLString &= "<txtVlrParChq" & Trim(mSeq) & ">" & Format(gFunMostra(mReader, "VALOR", 0), "0.00") & "</txtVlrParChq" & Trim(mSeq) & ">"
                        mSeq = mSeq + 1
                    Loop
                    mReader.Close()
                End If
                ' Cheque slots are padded up to index 4, one more slot than for the cards.
                For mSeq = mSeq To 4
                    myXMLString &= "<GetBanco" & Trim(mSeq) & "></GetBanco" & Trim(mSeq) & ">"
                    myXMLString &= "<GetNO_CHEQUE" & Trim(mSeq) & "></GetNO_CHEQUE" & Trim(mSeq) & ">"
                    myXMLString &= "<txtData" & Trim(mSeq) & "></txtData" & Trim(mSeq) & ">"
                    myXMLString &= "<txtVlrParChq" & Trim(mSeq) & "></txtVlrParChq" & Trim(mSeq) & ">"
                Next
            End If
            myXMLString &= "</Cheque>"
            myXMLString &= "<Caixinha>"
            mSQL = ""
            mSQL &= "SELECT "
            mSQL &= "   A.CODFUNC, "
            ' The second HICDFUNC join reads the record of the employee's team, and '999' stands
            ' in when there is no team. The team code is prefixed to CODFUNC in cai_CODFUNC. For
            ' example, team "01" and employee "123" give "01123", and no team gives "999123".
            mSQL &= "   COALESCE(E.CODIGO, '999') AS CODEQUIPE, "
            mSQL &= "   A.VALOR "
            mSQL &= "FROM "
            mSQL &= "   HICAIXINHA A "
            mSQL &= "   LEFT JOIN HICDFUNC B ON B.SALAO = A.SALAO AND B.CODIGO = A.CODFUNC "
            mSQL &= "   LEFT JOIN HICDFUNC E ON E.SALAO = B.SALAO AND E.CODIGO = B.CodEquipe "
            mSQL &= "WHERE "
            mSQL &= "   A.CODIGO  = '" & mCodElradexSQL & "' AND "
            mSQL &= "   A.SALAO   = '" & gSalaoCorr & "' AND "
            ' Tip rows with a NULL or zero value are left out.
            mSQL &= "   COALESCE(A.VALOR,0) <> 0  "
            If gSubOpenDynaset(mDBSalao, mSQL, mReader) Then
                Do While mReader.Read
                    myXMLString &= "<item_caixinha>"
                    myXMLString &= "<cai_CODFUNC>" & gFunRetHTML(Trim(gFunMostra(mReader, "CODEQUIPE", "")) & Trim(gFunMostra(mReader, "CODFUNC", ""))) & "</cai_CODFUNC>"
                    myXMLString &= "<cai_VALOR>" & gFunRetHTML(Format(gFunMostra(mReader, "VALOR", 0), "0.00")) & "</cai_VALOR>"
                    myXMLString &= "</item_caixinha>"
                Loop
                mReader.Close()
            End If
            myXMLString &= "</Caixinha>"
            myXMLString &= "</Pagamento>"
        End If

        '////////////// SERVICOS
        myXMLString += DPI_MostraTelaElradex_servico(mCodElradex)

        '////////////////////////////////Venda
        myXMLString += DPI_MostraTelaElradex_produto(mCodElradex)


        ' The services and products are appended between the payment block and this call, and they
        ' receive only the ticket code. The full string is posted first, and the connection is
        ' closed afterwards.
        POST_XML(myXMLString)
        mDBSalao.Close()

    End Sub

End Class
