Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System
Imports System.Web.UI

Partial Public Class servtabela
    Inherits System.Web.UI.Page

    '----------- Public Sub TAB_GravaCartao() ------------
    Public Sub TAB_GravaCartao()
        ' Saves a card row into TabCartao or TabCartEle, as chosen by the Tabela query value, and
        ' answers with an XML SeqReg element. A nonzero SeqReg edits that code; zero or absent
        ' creates a new code. Each branch builds one SQL batch as a single string and runs it with
        ' gSubExecutaSQL, so the statements run in the order they are appended.
        Dim lConAux As New SqlClient.SqlConnection
        Dim sXML As String
        Dim lRst As SqlDataReader = Nothing
        Dim sSql As String
        ' Holds the installment counter; Trim(iLoop) turns each whole-number value into text such
        ' as "3".
        Dim iLoop As Double
        Dim lSeqReg As String

        sXML = ""

        ' Everything below needs the connection that this call fills; when it does not return
        ' True, the Else branch reports gsErro instead.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), lConAux) = True Then

            ' Kept as text; Val turns it into a number, so "" or a non-numeric value gives 0 and
            ' leads to the insert path.
            lSeqReg = Request.QueryString("SeqReg")

            ' A Tabela value other than these two appends nothing to sXML, so POST_XML is sent an
            ' empty string.
            If Request.QueryString("Tabela") = "TabCartao" Then
                If Val(lSeqReg) <> 0 Then
                    '------------- Altera o cartão ----------
                    sSql = ""
                    ' Str gives the rate with a period decimal separator and a leading space for
                    ' positive values. Trim(Val(...)) strips leading zeros, so "007" becomes 7.
                    sSql = sSql & "UPDATE TabCartao SET DesCart = '" & gFunTrataAspa(Request.QueryString("txtDesCartao")) & "' " & _
                                                  ",TaxaAdm = " & Str(gFunVal(Request.QueryString("txtTxAdm"))) & " " & _
                                            "WHERE CodCart = " & Trim(Val(lSeqReg)) & " "

                    ' Only changes an existing SysOpCartao row with the same SeqReg; with no such
                    ' row nothing is written.
                    sSql = sSql & "UPDATE SysOpCartao SET TxAdmPre = " & Str(gFunVal(Request.QueryString("txtTxAdmPre"))) & " " & _
                                  "WHERE SeqReg = " & Trim(Val(lSeqReg)) & " "


                    ' A zero or missing account clears the link for this card and gCtaCtbEstoque.
                    ' Any other value updates the link when it exists and inserts it otherwise.
                    If Val(Request.QueryString("cboCodCtaDep")) = 0 Then
                        sSql = sSql & "DELETE SysOpCartDep " & _
                                      "WHERE SeqCar = " & Trim(Val(lSeqReg)) & " AND SeqCta = " & Trim(gCtaCtbEstoque) & "  "
                    Else
                        sSql = sSql & "IF EXISTS (SELECT * FROM SysOpCartDep WHERE SeqCar = " & Trim(Val(lSeqReg)) & " AND SeqCta = " & Trim(gCtaCtbEstoque) & ")  " & _
                                          "   UPDATE SysOpCartDep SET CodCtaDep = " & Trim(Val(Request.QueryString("cboCodCtaDep"))) & " " & _
                                        "WHERE SeqCar = " & Trim(Val(lSeqReg)) & " And SeqCta = " & Trim(gCtaCtbEstoque) & " "

                        sSql = sSql & "ELSE " & _
                                          "   INSERT INTO SysOpCartDep (SeqCar, SeqCta, CodCtaDep) VALUES ( " & Trim(Val(lSeqReg)) & ", " & Trim(gCtaCtbEstoque) & ", " & Trim(Val(Request.QueryString("cboCodCtaDep"))) & " ) "
                    End If

                    '----- Cria as parcelas -------
                    sSql = sSql & "DELETE TabParcela WHERE Tipo = 'C' AND Codigo = " & Trim(Val(lSeqReg)) & "  "
                    ' Installments are rebuilt only for more than one: cboQtdPar 3 inserts Qtde 1,
                    ' 2 and 3. A value of 0 or 1 leaves none, because the DELETE above has already
                    ' removed the old rows.
                    If Val(Request.QueryString("cboQtdPar")) > 1 Then
                        For iLoop = 1 To Val(Request.QueryString("cboQtdPar"))
                            sSql = sSql & "INSERT INTO Tabparcela (Tipo, Codigo, Qtde) VALUES ( 'C', " & Trim(Val(lSeqReg)) & ", " & Trim(iLoop) & " ) "
                        Next
                    End If

                    ' On failure the alert is shown and the method ends without sending XML.
                    If gSubExecutaSQL(lConAux, sSql) = False Then
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        lConAux.Close()
                        Exit Sub
                    End If
                    ' Returns the numeric form of the code that was sent in.
                    sXML = sXML & "<SeqReg>" & Trim(Val(lSeqReg)) & "</SeqReg>"

                Else
                    '------------- Grava o cartão ----------
                    sSql = ""

                    ' The new code is the highest CodCart plus one. An empty table gives NULL, set
                    ' to 1 and then raised to 2, so the first card gets 2; a table whose maximum
                    ' is 5 gives 6.
                    sSql = sSql & "DECLARE @SeqReg INT "
                    sSql = sSql & "SELECT @SeqReg = MAX(CodCart) FROM TabCartao "
                    sSql = sSql & "IF @SeqReg IS NULL SELECT @SeqReg = 1 "
                    sSql = sSql & "SELECT @SeqReg = @SeqReg + 1 "
                    sSql = sSql & "INSERT INTO TabCartao (CodCart, DesCart, TaxaAdm) VALUES (@SeqReg, '" & gFunTrataAspa(Request.QueryString("txtDesCartao")) & "', " & Str(gFunVal(Request.QueryString("txtTxAdm"))) & " )  "
                    ' Uses the newly computed code, so it has an effect only if SysOpCartao
                    ' already holds a row with that SeqReg.
                    sSql = sSql & "UPDATE SysOpCartao SET TxAdmPre = " & Str(gFunVal(Request.QueryString("txtTxAdmPre"))) & " WHERE SeqReg = @SeqReg  "
                    If Val(Request.QueryString("cboCodCtaDep")) <> 0 Then
                        sSql = sSql & "IF EXISTS (SELECT * FROM SysOpCartDep WHERE SeqCar = @SeqReg AND SeqCta = " & Trim(gCtaCtbEstoque) & ")  " & _
                                          "   UPDATE SysOpCartDep SET CodCtaDep = " & Trim(Val(Request.QueryString("cboCodCtaDep"))) & " " & _
                                        "WHERE SeqCar = @SeqReg  And SeqCta = " & Trim(gCtaCtbEstoque) & " "

                        sSql = sSql & "ELSE " & _
                                          "   INSERT INTO SysOpCartDep (SeqCar, SeqCta, CodCtaDep) VALUES ( @SeqReg , " & Trim(gCtaCtbEstoque) & ", " & Trim(Val(Request.QueryString("cboCodCtaDep"))) & " ) "
                    End If

                    '----- Cria as parcelas -------
                    If Val(Request.QueryString("cboQtdPar")) > 1 Then
                        For iLoop = 1 To Val(Request.QueryString("cboQtdPar"))
                            sSql = sSql & "INSERT INTO Tabparcela (Tipo, Codigo, Qtde) VALUES ( 'C', @SeqReg, " & Trim(iLoop) & " ) "
                        Next
                    End If

                    ' Must stay the last statement, because the query after the batch reads back
                    ' the Identidade value tied to this session.
                    sSql = sSql & "EXEC GravaControle @Identidade = @SeqReg "

                    If gSubExecutaSQL(lConAux, sSql) = False Then
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        lConAux.Close()
                        Exit Sub
                    End If

                    ' @@SPID is the session id of lConAux, which is the same connection that ran
                    ' the batch, so the lookup matches the row for this request.
                    sSql = "Select Identidade from SysControle Where SPID = @@SPID "
                    If gSubOpenDynaset(lConAux, sSql, lRst) = True Then

                        ' With no matching row, no SeqReg element is added and the reply is empty.
                        If lRst.Read() = True Then
                            '------- Retorna o seqêncial-------
                            sXML = sXML & "<SeqReg>" & Trim(gFunMostra(lRst, "Identidade", 0)) & "</SeqReg>"
                        End If

                        lRst.Close()
                    End If
                End If

            ElseIf Request.QueryString("Tabela") = "TabCartEle" Then
                ' The electron edit rewrites only the description and rate. Unlike TabCartao, it
                ' leaves SysOpCartao and TabParcela unchanged.
                If Val(lSeqReg) <> 0 Then
                    '------------- Altera o cartão de electron ----------
                    sSql = ""

                    sSql = sSql & "UPDATE TabCartEle SET DesCart = '" & gFunTrataAspa(Request.QueryString("txtDesCartao")) & "' " & _
                                                  ",TaxaAdm = " & Str(gFunVal(Request.QueryString("txtTxAdm"))) & " " & _
                                            "WHERE CodCart = " & Trim(Val(lSeqReg)) & " "


                    If Val(Request.QueryString("cboCodCtaDep")) = 0 Then
                        ' Electron cards use their code plus 100 as SeqCar in SysOpCartDep, so
                        ' code 3 is stored as 103.
                        sSql = sSql & "DELETE SysOpCartDep " & _
                                      "WHERE SeqCar = " & Trim(Val(lSeqReg) + 100) & " AND SeqCta = " & Trim(gCtaCtbEstoque) & "  "
                    Else
                        sSql = sSql & "IF EXISTS (SELECT * FROM SysOpCartDep WHERE SeqCar = " & Trim(Val(lSeqReg) + 100) & " AND SeqCta = " & Trim(gCtaCtbEstoque) & ")  " & _
                                          "   UPDATE SysOpCartDep SET CodCtaDep = " & Trim(Val(Request.QueryString("cboCodCtaDep"))) & " " & _
                                        "WHERE SeqCar = " & Trim(Val(lSeqReg) + 100) & " And SeqCta = " & Trim(gCtaCtbEstoque) & " "

                        sSql = sSql & "ELSE " & _
                                          "   INSERT INTO SysOpCartDep (SeqCar, SeqCta, CodCtaDep) VALUES ( " & Trim(Val(lSeqReg) + 100) & ", " & Trim(gCtaCtbEstoque) & ", " & Trim(Val(Request.QueryString("cboCodCtaDep"))) & " ) "
                    End If

                    If gSubExecutaSQL(lConAux, sSql) = False Then
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        lConAux.Close()
                        Exit Sub
                    End If
                    sXML = sXML & "<SeqReg>" & Trim(Val(lSeqReg)) & "</SeqReg>"

                Else
                    '------------- Grava o cartão de electron ----------
                    sSql = ""

                    ' Numbering follows the same MAX+1 rule as TabCartao, applied to TabCartEle
                    ' codes.
                    sSql = sSql & "DECLARE @SeqReg INT "
                    sSql = sSql & "SELECT @SeqReg = MAX(CodCart) FROM TabCartEle "
                    sSql = sSql & "IF @SeqReg IS NULL SELECT @SeqReg = 1 "
                    sSql = sSql & "SELECT @SeqReg = @SeqReg + 1 "
                    sSql = sSql & "INSERT INTO TabCartEle (CodCart, DesCart, TaxaAdm) VALUES (@SeqReg, '" & gFunTrataAspa(Request.QueryString("txtDesCartao")) & "', " & Str(gFunVal(Request.QueryString("txtTxAdm"))) & " ) "
                    If Val(Request.QueryString("cboCodCtaDep")) <> 0 Then
                        ' The +100 offset is also added inside SQL here, so @SeqReg 4 links SeqCar
                        ' 104.
                        sSql = sSql & "IF EXISTS (SELECT * FROM SysOpCartDep WHERE SeqCar = @SeqReg + 100 AND SeqCta = " & Trim(gCtaCtbEstoque) & ")  " & _
                                          "   UPDATE SysOpCartDep SET CodCtaDep = " & Trim(Val(Request.QueryString("cboCodCtaDep"))) & " " & _
                                        "WHERE SeqCar = @SeqReg + 100 And SeqCta = " & Trim(gCtaCtbEstoque) & " "

                        sSql = sSql & "ELSE " & _
                                          "   INSERT INTO SysOpCartDep (SeqCar, SeqCta, CodCtaDep) VALUES ( @SeqReg + 100, " & Trim(gCtaCtbEstoque) & ", " & Trim(Val(Request.QueryString("cboCodCtaDep"))) & " ) "

                    End If
                    sSql = sSql & "EXEC GravaControle @Identidade = @SeqReg "

                    If gSubExecutaSQL(lConAux, sSql) = False Then
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        lConAux.Close()
                        Exit Sub
                    End If

                    ' Reads back the code the same way as the TabCartao insert path.
                    sSql = "Select Identidade from SysControle Where SPID = @@SPID "
                    If gSubOpenDynaset(lConAux, sSql, lRst) = True Then

                        If lRst.Read() = True Then
                            '------- Retorna o seqêncial-------
                            sXML = sXML & "<SeqReg>" & Trim(gFunMostra(lRst, "Identidade", 0)) & "</SeqReg>"
                        End If

                        lRst.Close()
                    End If
                End If

            End If

            ' Reached only when no batch failed; the connection is closed after the reply is sent.
            POST_XML(sXML)
            lConAux.Close()
        Else
            ' Sets the message and return URL in the session before showing the error page.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub

    '----------- Public Sub TAB_GravaGrupo() ------------
    Public Sub TAB_GravaGrupo()
        ' Saves a group in TabGrpElradex, keyed by the text code CodGrp. It opens a slot in the
        ' CODSEQ order and then updates or inserts the group, returning its code as XML.
        Dim lConAux As New SqlClient.SqlConnection
        Dim sXML As String
        Dim lRst As SqlDataReader = Nothing
        Dim sSql As String
        Dim sCampos As String
        Dim lSeqReg As String
        Dim iOrdGrupo As Integer

        sXML = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), lConAux) = True Then


            '------ Recebe os campos ---------
            lSeqReg = Request.QueryString("SeqReg")
            ' The requested position in the order list; the shift step below uses it.
            iOrdGrupo = gFunVal(Request.QueryString("txtOrdGrupo"))

            '------------- Abre espaço na ordem do grupo ----------
            sSql = ""
            ' If another group already holds this position, every CODSEQ at or above it moves up
            ' by one. For example, asking for 4 when another group has 4 turns 4 into 5 and 5 into
            ' 6. The group being edited is excluded from that check.
            sSql = sSql & "IF EXISTS (SELECT * FROM TabGrpElradex WHERE CODSEQ = " & Str(iOrdGrupo) & " AND CodGrp <> '" & gFunTrataAspa(lSeqReg) & "') " & _
                                "   UPDATE TabGrpElradex SET CODSEQ = CODSEQ + 1 WHERE CODSEQ >=  " & Str(iOrdGrupo) & " "

            ' Runs on its own before the save, and its result is not checked.
            gSubExecutaSQL(lConAux, sSql)

            '------------- Monta os campos do grupo ----------
            sCampos = ""
            ' Each "NAME = value ;" item ends with a null character. gFunInsertUpdate receives the
            ' list with mode 1 for UPDATE and mode 0 for INSERT.
            sCampos = sCampos & "DESGRP = '" & gFunTrataAspa(Request.QueryString("txtDescGrupo")) & "' ;" & vbNullChar
            sCampos = sCampos & "CODSEQ =  " & Str(gFunVal(Request.QueryString("txtOrdGrupo"))) & " ;" & vbNullChar
            ' A history column of zero or less is stored as null rather than 0.
            If Val(Request.QueryString("CboColHisDesc")) > 0 Then
                sCampos = sCampos & "   SeqHis = " & Trim(Val(Request.QueryString("CboColHisDesc"))) & " ;" & vbNullChar
            Else
                sCampos = sCampos & "   SeqHis = null ;" & vbNullChar
            End If
            ' An empty text box stores NULL; any other text is converted by gFunVal and written
            ' with Str.
            If Request.QueryString("txtAliISS") = "" Then
                sCampos = sCampos & "   AliISS = null ;" & vbNullChar
            Else
                sCampos = sCampos & "   AliISS = " & Str(gFunVal(Request.QueryString("txtAliISS"))) & " ;" & vbNullChar
            End If
            If Request.QueryString("txtCodSerNFE") = "" Then
                sCampos = sCampos & "   CodSerNFE = NULL ;" & vbNullChar
            Else
                sCampos = sCampos & "   CodSerNFE = '" & gFunTrataAspa(Request.QueryString("txtCodSerNFE")) & "' ;" & vbNullChar
            End If

            ' Edit mode is chosen by Val of the key. "12" updates CodGrp '12', while "" gives 0
            ' and leads to an insert.
            If Val(lSeqReg) <> 0 Then

                sSql = ""
                sSql = sSql & "UPDATE "
                sSql = sSql & "   TabGrpElradex "
                sSql = sSql & "SET "
                sSql = sSql & "   " & gFunInsertUpdate(sCampos, 1) & " "
                sSql = sSql & "WHERE "
                sSql = sSql & "   CodGrp = '" & gFunTrataAspa(lSeqReg) & "' "
            Else
                ' Key fields are added only when inserting. Both CODGRP and CODPRD take the typed
                ' group code.
                sCampos = sCampos & "CODGRP = '" & gFunTrataAspa(Request.QueryString("txtCodGrupo")) & "' ;" & vbNullChar
                sCampos = sCampos & "CODPRD = '" & gFunTrataAspa(Request.QueryString("txtCodGrupo")) & "' ;" & vbNullChar
                sSql = ""
                sSql = sSql & "INSERT INTO TabGrpElradex "
                sSql = sSql & "   " & gFunInsertUpdate(sCampos, 0) & " "
                ' Replaces the key so the reply carries the newly typed code.
                lSeqReg = Request.QueryString("txtCodGrupo")
            End If


            ' On failure an alert is shown and no XML is sent.
            If gSubExecutaSQL(lConAux, sSql) = False Then
                POST_SubMostraAlerta("Erro:" & gsErro, "")
                lConAux.Close()
                Exit Sub
            End If
            ' The code is written exactly as received, without Val or Trim.
            sXML = sXML & "<SeqReg>" & lSeqReg & "</SeqReg>"


            POST_XML(sXML)
            lConAux.Close()
        Else
            ' Same error path as the card save when the database cannot be opened.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub

End Class
