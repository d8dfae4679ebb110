Imports System.DBNull
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web.HttpUtility
Imports garroTo.modDB
Imports garroTo.modSalao

Partial Public Class servtabela
    Inherits System.Web.UI.Page

#Region " Tab Cartao Credito "

    ''' <summary>
    ''' Answers the card screen with the bank-account dropdown plus one card record, where NomTab
    ''' chooses between the TabCartao table and TabCartEle.
    ''' </summary>
    Sub TAB_MostraCartao()

        Dim db As New SqlClient.SqlConnection
        Dim sOut As String = ""

        'Abre o Banco de Dados
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then

            Dim db_Reader As SqlDataReader = Nothing
            Dim sSQL As String

            'Recupera variaveis
            Dim sSeqReg As Integer = Request.QueryString("SeqReg")
            ' sSeqReg is an Integer, so the query string is converted on assignment and a missing
            ' SeqReg becomes 0, which selects the new-record template below.
            Dim sNomTab As String = Request.QueryString("NomTab")

            '-------------------------------------------------------------------------------------

            'Carrega Conta
            sOut = sOut & "<FinCtaBanco>"

            '--------------------------------------------------------------------------------

            'Carrega Conta
            sSQL = ""
            sSQL = sSQL & "select "
            sSQL = sSQL & "   * "
            sSQL = sSQL & "from "
            sSQL = sSQL & "   FinCtaBanco "

            ' A fixed "nenhum" item with id 0 is written first, so the list offers a no-account
            ' choice even when the account query returns nothing.
            sOut = sOut & "<item_ctabanco id=""" & Trim(0) & """>"
            sOut = sOut & HtmlEncode("nenhum")
            sOut = sOut & "</item_ctabanco>"

            ' When gSubOpenDynaset reports failure, the loop is skipped and the list holds only
            ' the zero item.
            If gSubOpenDynaset(db, sSQL, db_Reader) Then

                Do While db_Reader.Read

                    ' Each FinCtaBanco row becomes one item whose id is its SeqReg and whose text
                    ' is its HTML-encoded DesCta.
                    sOut = sOut & "<item_ctabanco id=""" & Trim(gFunMostra(db_Reader, "SeqReg", "")) & """>"
                    sOut = sOut & HtmlEncode(gFunMostra(db_Reader, "DesCta", ""))
                    sOut = sOut & "</item_ctabanco>"

                Loop

                ' The reader must be closed here because the same connection and variable are
                ' reused for the card query.
                db_Reader.Close()

            End If

            sOut = sOut & "</FinCtaBanco>"

            '------------------------------------------------------------------------------------------

            'Carrega Grid
            sOut = sOut & "<CartaoCred>"

            'Carrega
            If sSeqReg = 0 Then

                ' SeqReg 0 means a new card, so a blank template is sent: rates 0.00, one
                ' installment and deposit account 0, which matches the "nenhum" item.
                sOut = sOut & "<SeqReg>0</SeqReg>"
                sOut = sOut & "<DesCart></DesCart>"
                sOut = sOut & "<TaxaAdm>0.00</TaxaAdm>"
                sOut = sOut & "<TxAdmPre>0.00</TxAdmPre>"
                sOut = sOut & "<QtdParc>1</QtdParc>"
                sOut = sOut & "<CodCtaDep>0</CodCtaDep>"

            Else

                'Carrega
                If sNomTab = "TabCartao" Then

                    ' For TabCartao, TxAdmPre comes from SysOpCartao, QtdParc is the highest Qtde
                    ' in TabParcela of type 'C' for this card, and CodCtaDep comes from
                    ' SysOpCartDep for gCtaCtbEstoque; the LEFT JOINs keep the card row when those
                    ' entries are missing.
                    sSQL = ""
                    sSQL = sSQL & "select "
                    sSQL = sSQL & "   A.CodCart, "
                    sSQL = sSQL & "   A.DesCart, "
                    sSQL = sSQL & "   A.TaxaAdm, "
                    sSQL = sSQL & "   B.TxAdmPre, "
                    sSQL = sSQL & "   (SELECT MAX(Y.Qtde) FROM TabParcela Y WHERE Y.Tipo = 'C' and Y.CODIGO = A.CodCart) AS QtdParc, "
                    sSQL = sSQL & "   C.CodCtaDep "
                    sSQL = sSQL & "from "
                    sSQL = sSQL & "   TabCartao A "
                    sSQL = sSQL & "   LEFT JOIN SysOpCartao B ON B.SeqReg = A.CodCart "
                    sSQL = sSQL & "   LEFT JOIN SysOpCartDep C ON C.SeqCar = A.CodCart AND C.SeqCta = " & Trim(gCtaCtbEstoque) & " "
                    sSQL = sSQL & "where "
                    sSQL = sSQL & "   A.CodCart = " & Trim(sSeqReg) & " "

                Else

                    ' Any other NomTab reads TabCartEle, which has no prepaid rate or installment
                    ' table, so those columns are fixed at NULL and 1; its deposit link is offset
                    ' by 100, so electronic card 3 matches SysOpCartDep.SeqCar 103.
                    sSQL = ""
                    sSQL = sSQL & "select "
                    sSQL = sSQL & "   A.CodCart, "
                    sSQL = sSQL & "   A.DesCart, "
                    sSQL = sSQL & "   A.TaxaAdm, "
                    sSQL = sSQL & "   NULL AS TxAdmPre, "
                    sSQL = sSQL & "   1 AS QtdParc, "
                    sSQL = sSQL & "   C.CodCtaDep "
                    sSQL = sSQL & "from "
                    sSQL = sSQL & "   TabCartEle A "
                    sSQL = sSQL & "   LEFT JOIN SysOpCartDep C ON C.SeqCar = A.CodCart+100 AND C.SeqCta = " & Trim(gCtaCtbEstoque) & " "
                    sSQL = sSQL & "where "
                    sSQL = sSQL & "   A.CodCart = " & Trim(sSeqReg) & " "

                End If

                If gSubOpenDynaset(db, sSQL, db_Reader) Then

                    ' Only the first row is used; if the code matches nothing, CartaoCred is sent
                    ' with no child elements.
                    If db_Reader.Read Then

                        sOut = sOut & "<SeqReg>" & Trim(gFunMostra(db_Reader, "CodCart", 0)) & "</SeqReg>"
                        sOut = sOut & "<DesCart>" & HtmlEncode(gFunMostra(db_Reader, "DesCart", "")) & "</DesCart>"
                        ' Rates are formatted with two decimals so the client gets the same shape
                        ' as the template's 0.00.
                        sOut = sOut & "<TaxaAdm>" & Format(gFunMostra(db_Reader, "TaxaAdm", 0), "0.00") & "</TaxaAdm>"
                        sOut = sOut & "<TxAdmPre>" & Format(gFunMostra(db_Reader, "TxAdmPre", 0), "0.00") & "</TxAdmPre>"
                        ' A zero installment count is replaced by 1, matching the template, so the
                        ' client never receives zero installments.
                        If gFunMostra(db_Reader, "QtdParc", 0) = 0 Then
                            sOut = sOut & "<QtdParc>1</QtdParc>"
                        Else
                            sOut = sOut & "<QtdParc>" & Format(gFunMostra(db_Reader, "QtdParc", 0), "0") & "</QtdParc>"
                        End If
                        sOut = sOut & "<CodCtaDep>" & Trim(gFunMostra(db_Reader, "CodCtaDep", 0)) & "</CodCtaDep>"

                    End If

                    db_Reader.Close()

                End If

            End If

            sOut = sOut & "</CartaoCred>"

            '------------------------------------------------------------------------------------------

            'Post XML
            POST_XML(sOut)

            'Fecha Banco
            db.Close()

        Else

            ' The error text includes gsErro and sends the user back to the default page.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()

        End If

    End Sub

#End Region


#Region " Tab Grupo Dependente "

    ''' <summary>
    ''' Answers the dependent-group screen with the SysHistorico dropdown, and then either the
    ''' stored group or a proposed next group code and sequence.
    ''' </summary>
    Sub TAB_MostraGrupo()

        Dim db As New SqlClient.SqlConnection
        Dim sOut As String = ""

        'Abre o Banco de Dados
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then

            Dim db_Reader As SqlDataReader = Nothing
            Dim sSQL As String

            'Recupera Data
            Dim sSeqReg As String = Request.QueryString("SeqReg")
            ' SeqReg stays a string because CodGrp is text, and only the exact text "0" asks for a
            ' new group.
            Dim sNomTab As String = Request.QueryString("NomTab")

            '----------------------------------------------------------------------------------------

            'Carrega Drop
            sOut = sOut & "<SysHistorico>"

            'Carrega grade SYSHISTORICO
            sSQL = ""
            ' COALESCE turns null descriptions into empty text, and sorting by DesHis gives the
            ' dropdown in alphabetical order.
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   SeqReg, "
            sSQL = sSQL & "   COALESCE(DesHis,'') AS DesHis, "
            sSQL = sSQL & "   CodHis "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   SysHistorico "
            sSQL = sSQL & "ORDER BY "
            sSQL = sSQL & "   DesHis"

            ' A "nenhum" item with id 0 is written first, so a group can be left without a history
            ' entry.
            sOut = sOut & "<item_SysHistorico id=""" & Trim(0) & """>"
            sOut = sOut & HtmlEncode("nenhum")
            sOut = sOut & "</item_SysHistorico>"

            If gSubOpenDynaset(db, sSQL, db_Reader) Then

                Do While db_Reader.Read

                    sOut = sOut & "<item_SysHistorico id=""" & Trim(gFunMostra(db_Reader, "SeqReg", "")) & """>"
                    sOut = sOut & HtmlEncode(gFunMostra(db_Reader, "DesHis", ""))
                    sOut = sOut & "</item_SysHistorico>"

                Loop

                db_Reader.Close()

            End If

            sOut = sOut & "</SysHistorico>"

            '------------------------------------------------------------------------------------------

            'Carrega Grid
            sOut = sOut & "<TabGrpElradex>"

            'Carrega 
            If sSeqReg <> "0" Then

                sSQL = ""
                sSQL = sSQL & "SELECT "
                sSQL = sSQL & "   TabGrpElradex.CodGrp, "
                sSQL = sSQL & "   TabGrpElradex.DESGRP, "
                sSQL = sSQL & "   TabGrpElradex.CODSEQ, "
                sSQL = sSQL & "   TabGrpElradex.SeqHis, "
                sSQL = sSQL & "   TabGrpElradex.CodSerNFE, "
                sSQL = sSQL & "   TabGrpElradex.AliISS "
                sSQL = sSQL & "FROM "
                sSQL = sSQL & "   TabGrpElradex "
                sSQL = sSQL & "WHERE "
                ' The code is compared as text, and single quotes are doubled so the value stays
                ' inside the SQL string literal.
                sSQL = sSQL & "   CodGrp = '" & Replace(sSeqReg, "'", "''") & "' "

                If gSubOpenDynaset(db, sSQL, db_Reader) Then

                    If db_Reader.Read Then

                        sOut = sOut & "<CodGrp>" & Trim(gFunMostra(db_Reader, "CodGrp", "")) & "</CodGrp>"
                        sOut = sOut & "<DESGRP>" & HtmlEncode(gFunMostra(db_Reader, "DESGRP", "")) & "</DESGRP>"
                        ' CODSEQ and SeqHis are whole numbers, and AliISS is sent with two
                        ' decimals.
                        sOut = sOut & "<CODSEQ>" & Format(gFunMostra(db_Reader, "CODSEQ", 0), "0") & "</CODSEQ>"
                        sOut = sOut & "<SeqHis>" & Format(gFunMostra(db_Reader, "SeqHis", 0), "0") & "</SeqHis>"
                        sOut = sOut & "<CodSerNFE>" & HtmlEncode(gFunMostra(db_Reader, "CodSerNFE", "")) & "</CodSerNFE>"
                        sOut = sOut & "<AliISS>" & Format(gFunMostra(db_Reader, "AliISS", 0), "0.00") & "</AliISS>"

                    End If

                    db_Reader.Close()

                End If

            Else

                Dim sCodGrpAnt As String = ""
                Dim lCODSEQ As Long = 0
                Dim sCodGrp As String
                Dim sCodSeq As String

                ' For a new group, the highest CODGRP and the highest CODSEQ are taken separately
                ' across all rows; the code is advanced below and the sequence is the maximum plus
                ' one.
                sSQL = ""
                sSQL = sSQL & "SELECT "
                sSQL = sSQL & "   MAX(CODGRP) AS CODGRP, "
                sSQL = sSQL & "   MAX(CODSEQ) AS CODSEQ "
                sSQL = sSQL & "FROM "
                sSQL = sSQL & "   TabGrpElradex "

                If gSubOpenDynaset(db, sSQL, db_Reader) Then

                    If db_Reader.Read Then

                        sCodGrpAnt = gFunMostra(db_Reader, "CODGRP", "00")
                        ' Val reads the sequence text as a number, so a missing value gives 0 and
                        ' a first sequence of 1.
                        lCODSEQ = Val(gFunMostra(db_Reader, "CODSEQ", "0")) + 1

                    Else

                        ' This is the fallback when the aggregate returns no row: the code starts
                        ' from "01" and the sequence from 1.
                        sCodGrpAnt = "01"
                        lCODSEQ = 1

                    End If

                    db_Reader.Close()

                End If

                ' The code is treated as two characters, a leading group character and a trailing
                ' digit counter.
                sCodGrp = Mid(sCodGrpAnt, 1, 1)
                sCodSeq = Mid(sCodGrpAnt, 2, 1)

                ' A blank leading character counts as "0", so an empty or "00" previous code
                ' becomes "01".
                If Trim(sCodGrp) = "" Then sCodGrp = "0"
                ' Below 9 the digit is incremented, so "13" becomes "14". At 9 it wraps to 0 and
                ' the leading character advances, so "19" becomes "20", "99" becomes "A0" and "A9"
                ' becomes "B0" through the Asc+1 step.
                If Val(sCodSeq) < 9 Then
                    sCodSeq = Format(Val(sCodSeq) + 1, "0")
                Else
                    sCodSeq = "0"
                    If sCodGrp = "9" Then
                        sCodGrp = "A"
                    Else
                        sCodGrp = Chr(Asc(sCodGrp) + 1)
                    End If
                End If
                sCodGrpAnt = sCodGrp & sCodSeq

                ' Only the proposed CodGrp and CODSEQ are sent for a new group; the client gets no
                ' other fields.
                sOut = sOut & "<CodGrp>" & Trim(sCodGrpAnt) & "</CodGrp>"
                sOut = sOut & "<CODSEQ>" & Format(lCODSEQ, "0") & "</CODSEQ>"

            End If

            sOut = sOut & "</TabGrpElradex>"

            '------------------------------------------------------------------------------------------

            'Post XML
            POST_XML(sOut)

            'Fecha Banco
            db.Close()

        Else

            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()

        End If

    End Sub

#End Region


#Region " Tab Servico "

    ''' <summary>
    ''' Answers the service screen with every TabGrpElradex group as a dropdown, plus the HICADSRV
    ''' service whose CODIGO equals SeqReg.
    ''' </summary>
    Sub SER_MostraTela()

        Dim db As New SqlClient.SqlConnection
        Dim sOut As String = ""

        'Abre o Banco de Dados
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then

            Dim db_Reader As SqlDataReader = Nothing
            Dim sSQL As String

            'Recupera Data
            Dim sSeqReg As String = Request.QueryString("SeqReg")

            '----------------------------------------------------------------------------------

            'Carrega Drop
            sOut = sOut & "<TabGrpElradex>"

            'Carrega Tipo de grupo dependente
            sSQL = "SELECT * FROM TabGrpElradex ORDER BY CODGRP "
            ' Unlike the other lists, no "nenhum" item is added, so the dropdown holds only
            ' existing groups ordered by code.
            If gSubOpenDynaset(db, sSQL, db_Reader) Then

                Do While db_Reader.Read

                    sOut = sOut & "<item_TabGrpElradex id=""" & Trim(gFunMostra(db_Reader, "CODGRP", "")) & """>"
                    sOut = sOut & HtmlEncode(gFunMostra(db_Reader, "DESGRP", ""))
                    sOut = sOut & "</item_TabGrpElradex>"

                Loop

                db_Reader.Close()

            End If

            sOut = sOut & "</TabGrpElradex>"

            '----------------------------------------------------------------------------------

            'Carrega Grid
            sOut = sOut & "<HICADSRV>"

            'Carrega 
            If Val(sSeqReg) <> 0 Then

                ' Val decides whether to load: empty, zero or non-numeric text skips the query.
                ' The raw text, with its quotes doubled, is what gets matched against CODIGO, so
                ' "12abc" passes the test and is searched as '12abc'.
                sSQL = ""
                sSQL = sSQL & "SELECT "
                sSQL = sSQL & "     * "
                sSQL = sSQL & "FROM "
                sSQL = sSQL & "     HICADSRV "
                sSQL = sSQL & "WHERE "
                sSQL = sSQL & "     CODIGO = '" & Replace(sSeqReg, "'", "''") & "' "

                If gSubOpenDynaset(db, sSQL, db_Reader) Then

                    If db_Reader.Read Then

                        sOut = sOut & "<CODGRP>" & Trim(gFunMostra(db_Reader, "CODGRP", "")) & "</CODGRP>"
                        sOut = sOut & "<CODIGO>" & Trim(gFunMostra(db_Reader, "CODIGO", "")) & "</CODIGO>"
                        sOut = sOut & "<RESUMIDO>" & HtmlEncode(gFunMostra(db_Reader, "RESUMIDO", "")) & "</RESUMIDO>"
                        sOut = sOut & "<ESPECIFICA>" & HtmlEncode(gFunMostra(db_Reader, "ESPECIFICA", "")) & "</ESPECIFICA>"
                        ' Price and the minimum, maximum and VlrEstac values are all sent with two
                        ' decimals.
                        sOut = sOut & "<PRECO>" & Format(gFunMostra(db_Reader, "PRECO", 0), "0.00") & "</PRECO>"
                        sOut = sOut & "<VlrMin>" & Format(gFunMostra(db_Reader, "VlrMin", 0), "0.00") & "</VlrMin>"
                        sOut = sOut & "<VlrMax>" & Format(gFunMostra(db_Reader, "VlrMax", 0), "0.00") & "</VlrMax>"
                        sOut = sOut & "<VlrEstac>" & Format(gFunMostra(db_Reader, "VlrEstac", 0), "0.00") & "</VlrEstac>"

                    End If

                    db_Reader.Close()

                End If

            End If

            ' When SeqReg is zero or no service matches, HICADSRV is sent with no children, which
            ' gives the client a blank form.
            sOut = sOut & "</HICADSRV>"

            '----------------------------------------------------------------------------------

            'Post XML
            POST_XML(sOut)

            'Fecha Banco
            db.Close()

        Else

            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()

        End If

    End Sub

#End Region


#Region " FOR_MostraTela "

    ''' <summary>
    ''' Answers the supplier screen with one StFornec record, and it has no dropdown section.
    ''' </summary>
    Sub FOR_MostraTela()

        Dim db As New SqlClient.SqlConnection
        Dim sOut As String = ""

        'Abre o Banco de Dados
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then

            Dim db_Reader As SqlDataReader = Nothing
            Dim sSQL As String

            'Recupera Data
            Dim sSeqReg As Integer = Val(Request.QueryString("SeqReg"))

            '--------------------------------------------------------------------------------------------

            'Carrega Grid
            sOut = sOut & "<StFornec>"

            'Carrega 
            If sSeqReg <> 0 Then

                ' Val in the declaration turns any non-numeric SeqReg into 0, which leaves the
                ' block empty. Str puts a leading space before positive numbers, for example " 5",
                ' and the space does no harm inside the WHERE clause.
                sSQL = ""
                sSQL = sSQL & "SELECT "
                sSQL = sSQL & "   StFornec.*, "
                sSQL = sSQL & "   SysHistorico.CodHis,  "
                sSQL = sSQL & "   SysHistorico.DesHis "
                sSQL = sSQL & "FROM "
                sSQL = sSQL & "   StFornec "
                ' The LEFT JOIN keeps the supplier row when its SeqHis has no matching
                ' SysHistorico entry.
                sSQL = sSQL & "   LEFT JOIN SysHistorico "
                sSQL = sSQL & "     ON SysHistorico.SeqReg = StFornec.SeqHis "
                sSQL = sSQL & "WHERE "
                sSQL = sSQL & "   StFornec.SeqReg = " & Str(sSeqReg) & " "

                If gSubOpenDynaset(db, sSQL, db_Reader) Then

                    If db_Reader.Read Then

                        ' Every text field is HTML-encoded, and a missing value becomes an empty
                        ' element.
                        sOut = sOut & "<txtCodCgcCpf>" & HtmlEncode(gFunMostra(db_Reader, "CodCgcCpf", "")) & "</txtCodCgcCpf>"
                        sOut = sOut & "<txtNomFor>" & HtmlEncode(gFunMostra(db_Reader, "NomFor", "")) & "</txtNomFor>"
                        sOut = sOut & "<txtRazSoc>" & HtmlEncode(gFunMostra(db_Reader, "RazSoc", "")) & "</txtRazSoc>"
                        sOut = sOut & "<txtNUMFAX>" & HtmlEncode(gFunMostra(db_Reader, "NumFax", "")) & "</txtNUMFAX>"
                        sOut = sOut & "<txtEndNom>" & HtmlEncode(gFunMostra(db_Reader, "EndNom", "")) & "</txtEndNom>"
                        sOut = sOut & "<txtEndBai>" & HtmlEncode(gFunMostra(db_Reader, "EndBai", "")) & "</txtEndBai>"
                        sOut = sOut & "<txtEndCid>" & HtmlEncode(gFunMostra(db_Reader, "EndCid", "")) & "</txtEndCid>"
                        sOut = sOut & "<txtEndUF>" & HtmlEncode(gFunMostra(db_Reader, "EndUF", "")) & "</txtEndUF>"
                        sOut = sOut & "<txtEndCEP>" & HtmlEncode(gFunMostra(db_Reader, "EndCEP", "")) & "</txtEndCEP>"
                        sOut = sOut & "<txtNumTel>" & HtmlEncode(gFunMostra(db_Reader, "NumTel", "")) & "</txtNumTel>"
                        sOut = sOut & "<txtCodInscEst>" & HtmlEncode(gFunMostra(db_Reader, "CodInscEst", "")) & "</txtCodInscEst>"
                        sOut = sOut & "<txtContato>" & HtmlEncode(gFunMostra(db_Reader, "Contato", "")) & "</txtContato>"
                        sOut = sOut & "<txtEmail>" & HtmlEncode(gFunMostra(db_Reader, "EMail", "")) & "</txtEmail>"

                        ' A DBNull timestamp is sent as an empty label. Otherwise it is formatted
                        ' as day/month/year with hours and minutes.
                        If VarType(db_Reader.Item("DtaEdt")) = vbNull Then
                            sOut = sOut & "<lblDtaEdt></lblDtaEdt>"
                        Else
                            sOut = sOut & "<lblDtaEdt>" & HtmlEncode(Format(gFunMostra(db_Reader, "DtaEdt", ""), "dd/MM/yyyy HH:mm")) & "</lblDtaEdt>"
                        End If

                        ' The DtaAdt timestamp follows the same null check and format as DtaEdt.
                        If VarType(db_Reader.Item("DtaAdt")) = vbNull Then
                            sOut = sOut & "<lblDtaAdt></lblDtaAdt>"
                        Else
                            sOut = sOut & "<lblDtaAdt>" & HtmlEncode(Format(gFunMostra(db_Reader, "DtaAdt", ""), "dd/MM/yyyy HH:mm")) & "</lblDtaAdt>"
                        End If

                    End If

                    db_Reader.Close()

                End If

            End If

            ' The closing tag is written even when no supplier was loaded, so the XML stays well
            ' formed.
            sOut = sOut & "</StFornec>"

            '------------------------------------------------------------------------------------------

            'Post XML
            POST_XML(sOut)

            'Fecha Banco
            db.Close()

        Else

            ' On connection failure, the error message and return URL go into Session and no
            ' supplier XML is posted.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()

        End If

    End Sub

#End Region

End Class
