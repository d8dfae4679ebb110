' Handles three requests for items of a product issue (saída de produto) to a requester:
' SAI_AdicionaItem adds an item, SAI_Altera changes an item's quantity and SAI_Delete removes an
' item, each answering with XML through POST_XML or with an alert. All three open the database
' with the session's UserDB and Password and read their inputs from the query string. Adding first
' finds or creates a stMovSaida header for the requester, the session's selected date (gDataSel)
' and the movement type, then inserts a StMovItemSol line that points at that header through
' CodMov. Both inserts are read back by joining SysControle on the current @@SPID.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports garroTo.ModDB
Imports garroTo.modSalao
Imports garroTo.ModGL

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AjaxControlToolkit
Imports System.Web.HttpUtility


Partial Public Class servcomanda
    Inherits System.Web.UI.Page

    '---------------------------------------------------------------------------------------------------
    Sub SAI_AdicionaItem()
        Dim oDb, oDb1 As SqlConnection
        Dim oRs, oRs1 As SqlDataReader
        Dim Sql As String
        Dim sSqlMaster As String
        Dim Codigo, vCodequ, Tabela As String
        Dim sXML As String
        Dim sSeqEmp, sSeqLoj, sCodMov, sCodDoc, sCodMat, sCodMatAux, sCodVar, sSeqReg As String
        Dim sTipMov As String
        Dim CodSol As String
        Dim vValor As Decimal
        Dim vDesbloqueiaMat As Boolean
        Dim vObs As String
        Dim vSeqLancamento As Integer
        Dim sCodPrd, TipoInt As String

        Dim vDoc As Integer

        oDb = New SqlConnection
        sXML = "" ' Monta XML De Retorno
        ' Codigo may be either a product code (CodPrd) or an internal code (CodInt), CodSol is the
        ' requester's sub-account SeqReg, and TipMov is the movement type stored on the header.
        Codigo = Request.QueryString("Codigo")
        CodSol = Request.QueryString("CodSol")
        sTipMov = Request.QueryString("TipMov")

        If Codigo = "" Then
            POST_SubMostraAlerta(gFunRetHTML("Código inválido"), "")
            Exit Sub
        End If

        ' An empty CodSol or a literal "0" is rejected here. Other non-numeric text passes this
        ' check and becomes "0" on the next line.
        If CodSol = "" Or CodSol = "0" Then
            POST_SubMostraAlerta(gFunRetHTML("Solicitante inválido"), "")
            Exit Sub
        End If
        ' Val keeps the leading number and Str adds a leading space for positive values, hence the
        ' Trim, so " 12abc" becomes "12". Only digits reach the SQL text built from CodSol.
        CodSol = Trim(Str(Val(CodSol)))

        ' If the database cannot be opened, the Else branch at the end stores the message and
        ' return URL in the session and shows the error page instead of XML.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), oDb) Then
            ' Looks for an existing header for the same requester, date and type. Only the first
            ' matching row's CodDoc is used.
            Sql = "SELECT * FROM StmovSaida WHERE SeqSubConta = " & CodSol & " AND DtaEnt = '" & Session("gDataSel") & "' AND TipMov = '" & Replace(sTipMov, "'", "''") & "' "
            vDoc = 0

            If gSubOpenDynaset(oDb, Sql, oRs) Then
                If oRs.Read Then
                    vDoc = gFunMostra(oRs, "CodDoc", 0)
                End If
                oRs.Close()
            End If

            ' No header exists yet, so one is created in a single batch. vDoc then comes from the
            ' read-back that follows.
            If vDoc = 0 Then
                sSqlMaster = ""
                ' Each entry is a "Column = value ;" pair ending in Chr(0), and the list goes to
                ' gFunInsertUpdate at the INSERT below. @Solic, @CodDoc and @CodMov name variables
                ' declared inside that batch, so this text only works when it is placed in the
                ' same batch.
                sSqlMaster = sSqlMaster & "DtaEdt         = getdate() ;" & Chr(0)
                sSqlMaster = sSqlMaster & "Dtaent         = '" & Session("gDataSel") & "' ;" & Chr(0)
                sSqlMaster = sSqlMaster & "Obs            = 'Saida de Produto - Profissional' ;" & Chr(0)
                sSqlMaster = sSqlMaster & "SeqSubConta    = " & CodSol & " ;" & Chr(0)
                sSqlMaster = sSqlMaster & "Solic          = @Solic ;" & Chr(0)
                sSqlMaster = sSqlMaster & "FlaExporta     = 0 ;" & Chr(0)
                sSqlMaster = sSqlMaster & "TipMov         = '" & Replace(sTipMov, "'", "''") & "' ;" & Chr(0)
                sSqlMaster = sSqlMaster & "CodDoc         = @CodDoc ;" & Chr(0)
                sSqlMaster = sSqlMaster & "SeqEmp         = 1 ;" & Chr(0)
                ' The header's CodLoj and SeqLojOrig both come from gCtaCtbEstoque, which also
                ' scopes the CodMov numbering below.
                sSqlMaster = sSqlMaster & "CodLoj         = " & Trim(gCtaCtbEstoque) & " ;" & Chr(0)
                sSqlMaster = sSqlMaster & "SeqLojOrig     = " & Trim(gCtaCtbEstoque) & " ;" & Chr(0)
                sSqlMaster = sSqlMaster & "CodMov         = @CodMov ;" & Chr(0)
                sSqlMaster = sSqlMaster & "SeqAlt         = 0 ;" & Chr(0)
                sSqlMaster = sSqlMaster & "DtaAdi         = getdate() ;" & Chr(0)

                Sql = ""
                ' With XACT_ABORT ON, a runtime error rolls back the whole transaction, so a
                ' header number cannot be taken without its row being written.
                Sql = Sql & "SET XACT_ABORT ON "
                Sql = Sql & "BEGIN TRAN "
                Sql = Sql & "DECLARE "
                Sql = Sql & "   @CodMov       Integer, "
                Sql = Sql & "   @CodDoc       char(10), "
                Sql = Sql & "   @SeqAlt       Integer, "
                Sql = Sql & "   @SeqReg       Integer, "
                Sql = Sql & "   @SeqFor       Integer, "
                Sql = Sql & "   @CodMat       char(10), "
                Sql = Sql & "   @QtdeAte      Integer, "
                Sql = Sql & "   @Qtde         Integer, "
                Sql = Sql & "   @Solic        varchar(40) "
                Sql = Sql & "SELECT "
                Sql = Sql & "   @SeqAlt = 0 "
                Sql = Sql & ""
                Sql = Sql & "SELECT "
                Sql = Sql & "   @CodMov = max(CodMov) "
                Sql = Sql & "FROM "
                ' UPDLOCK with HOLDLOCK keeps the read range locked until COMMIT, so two
                ' concurrent requests for the same store cannot both compute the same max+1.
                Sql = Sql & "   stMovSaida WITH (UPDLOCK, HOLDLOCK) "
                Sql = Sql & "WHERE "
                Sql = Sql & "   SeqEmp = 1 AND "
                Sql = Sql & "   CodLoj = " & Trim(gCtaCtbEstoque) & " "
                Sql = Sql & ""
                ' If no sub-account row matches, @Solic stays NULL and is inserted as such.
                Sql = Sql & "SELECT @Solic = NomSubCta FROM SysSubContaContabil WHERE SeqReg = " & CodSol & " "
                Sql = Sql & ""
                ' Numbering for a store starts at 1, since a NULL max becomes 0 and then 1. An
                ' existing max of 41 gives 42.
                Sql = Sql & "IF @CodMov IS Null "
                Sql = Sql & "   SELECT @CodMov = 0 "
                Sql = Sql & ""
                Sql = Sql & "SELECT @CodMov = @CodMov + 1 "
                Sql = Sql & ""
                ' CodDoc is produced by PreencheZero from the new @CodMov with @Digitos = 8. The
                ' item insert later stores vDoc, read from CodDoc, as its CodMov.
                Sql = Sql & "EXEC PreencheZero "
                Sql = Sql & "    @Codigo = @CodMov, "
                Sql = Sql & "    @Digitos = 8, "
                Sql = Sql & "    @Retorno = @CodDoc OUTPUT "
                Sql = Sql & ""
                Sql = Sql & "INSERT INTO stMovSaida " & gFunInsertUpdate(sSqlMaster, 0) & " "
                ' The read-back at 129 expects SysControle to hold a row for this session (SPID)
                ' whose Identidade equals the new stMovSaida.SeqReg.
                Sql = Sql & "EXEC GravaControle @Identidade = @@IDENTITY "
                Sql = Sql & "COMMIT TRAN "


                ' vDoc is taken from the read-back below, so if nothing is found there it stays 0.
                If Not gSubExecutaSQL(oDb, Sql) Then
                    ' On failure the alert shows gsErro and the method ends before any item is
                    ' written.
                    POST_SubMostraAlerta(gFunRetHTML(gsErro), "")
                    oDb.Close()
                    Exit Sub
                End If
                Sql = ""
                Sql = Sql & "SELECT "
                Sql = Sql & "   SeqReg, "
                Sql = Sql & "   CodDoc, "
                Sql = Sql & "   Identidade "
                Sql = Sql & "FROM "
                Sql = Sql & "   stMovSaida, "
                Sql = Sql & "   SysControle "
                Sql = Sql & "WHERE "
                Sql = Sql & "   stMovSaida.SeqReg = SysControle.Identidade AND "
                Sql = Sql & "   SPID = @@SPID "
                If gSubOpenDynaset(oDb, Sql, oRs) Then
                    If oRs.Read Then
                        vDoc = gFunMostra(oRs, "CodDoc", 0)
                    End If
                    oRs.Close()
                End If
            End If

            ' Resolves Codigo into a product code in sCodPrd. vDesbloqueiaMat set to True means
            ' the code is still unresolved.
            sCodPrd = "" : TipoInt = "" : vValor = 0
            ' A code whose trimmed length equals the length of gParCodigoMaterialFormato is tried
            ' as a product code. For example, with a 6-character format, "123456" goes to CodPrd
            ' and "12345" goes straight to the internal-code path.
            If Len(Trim(Codigo)) = Len(gParCodigoMaterialFormato) Then
                sCodPrd = Codigo
            Else
                vDesbloqueiaMat = True
            End If

            ' Confirms that the product code exists and notes its CodInt. If no row is found, the
            ' original Codigo is retried as an internal code.
            If vDesbloqueiaMat = False Then
                Sql = ""
                Sql = Sql & "SELECT "
                Sql = Sql & "   CodInt "
                Sql = Sql & "FROM "
                Sql = Sql & "   StCadPro "
                Sql = Sql & "WHERE "
                Sql = Sql & "   CodPrd = '" & Replace(sCodPrd, "'", "''") & "'"

                ' If the query itself cannot be opened, the flag stays False and sCodPrd is kept
                ' without confirmation.
                If gSubOpenDynaset(oDb, Sql, oRs) Then
                    If oRs.Read Then
                        TipoInt = gFunMostra(oRs, "CodInt", "")
                    Else
                        sCodPrd = Codigo
                        vDesbloqueiaMat = True
                    End If
                    oRs.Close()
                End If
            End If

            If vDesbloqueiaMat = True Then
                ' When gParCodMatInt is 0, internal codes are not looked up, so the flag stays
                ' True and the code is rejected below.
                If gParCodMatInt = 0 Then

                Else
                    ' Looks up Codigo as an internal code and takes the first product with that
                    ' CodInt.
                    Sql = "SELECT CodPrd , CodFam FROM StCadPro WHERE CodInt = '" & Replace(Trim(Codigo), "'", "''") & "'"
                    If gSubOpenDynaset(oDb, Sql, oRs) Then
                        If oRs.Read Then
                            TipoInt = Codigo
                            sCodPrd = gFunMostra(oRs, "CodPrd", "")
                            vDesbloqueiaMat = False
                        Else
                            vDesbloqueiaMat = True
                        End If
                        oRs.Close()
                    End If
                End If
            End If

            ' Neither lookup resolved the code, so the alert is shown and no item is inserted.
            If vDesbloqueiaMat = True Then
                POST_SubMostraAlerta(gFunRetHTML("Código inválido"), "")
                oDb.Close()
                Exit Sub
            End If

            ' The item price is the product's Preco_Func rounded to 2 places. If the product row
            ' is not found, the price stays 0.
            Sql = ""
            Sql = Sql & "SELECT "
            Sql = Sql & "   Preco_Func "
            Sql = Sql & "FROM "
            Sql = Sql & "   StCadPro "
            Sql = Sql & "WHERE "
            Sql = Sql & "   CodPrd = '" & Replace(Trim(sCodPrd), "'", "''") & "' "
            If gSubOpenDynaset(oDb, Sql, oRs) Then
                If oRs.Read Then
                    vValor = gFunArredonda(gFunMostra(oRs, "Preco_Func", 0), 2)
                End If
                oRs.Close()
            End If

            ' The variant code is zeros as long as gParCodigoSubMatFormato, capped at 8 by the
            ' source string. A 3-character format gives "000".
            sCodVar = Mid("00000000", 1, Len(gParCodigoSubMatFormato))

            ' The new line links to the header through CodMov = vDoc, starts with quantity 1 and
            ' has a total equal to the unit price.
            sSqlMaster = ""
            sSqlMaster = sSqlMaster & "SeqEmp     = 1 ;" & Chr(0)
            sSqlMaster = sSqlMaster & "CodLoj     = " & Trim(gCtaCtbEstoque) & " ;" & Chr(0)
            sSqlMaster = sSqlMaster & "CodMov     = " & Trim(vDoc) & " ;" & Chr(0)
            sSqlMaster = sSqlMaster & "CodMovSeq  = 0 ;" & Chr(0)
            sSqlMaster = sSqlMaster & "CodMat     = '" & Replace(sCodPrd, "'", "''") & "' ;" & Chr(0)
            sSqlMaster = sSqlMaster & "CodMatSeq  = @CodMatSeq ;" & Chr(0)
            sSqlMaster = sSqlMaster & "CodVar     = '" & sCodVar & "' ;" & Chr(0)
            ' Str always writes a period as the decimal separator, so 12.5 becomes " 12.5"
            ' whatever the server culture, which keeps the SQL numeric literal valid.
            sSqlMaster = sSqlMaster & "VlrUnit    = " & Str(vValor) & " ;" & Chr(0)
            sSqlMaster = sSqlMaster & "Qtde       = 1 ;" & Chr(0)
            sSqlMaster = sSqlMaster & "VlrTotal   = " & Str(vValor) & " ;" & Chr(0)
            sSqlMaster = sSqlMaster & "UserID     = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
            sSqlMaster = sSqlMaster & "DtaAdi     = getdate() ;" & Chr(0)
            sSqlMaster = sSqlMaster & "SeqAlt     = 0 ;" & Chr(0)

            ' CodMatSeq numbers repeated lines of the same product and variant within one header.
            ' Existing lines with max 2 give 3, and none give 1.
            Sql = ""
            Sql = Sql & "DECLARE @CodMatSeq INT "
            Sql = Sql & "SELECT "
            Sql = Sql & "   @CodMatSeq = MAX(Y.CodMatSeq) "
            Sql = Sql & "FROM "
            Sql = Sql & "   StMovItemSol Y "
            Sql = Sql & "WHERE "
            Sql = Sql & "   Y.SeqEmp     = 1 AND "
            Sql = Sql & "   Y.CodLoj     = " & Trim(gCtaCtbEstoque) & " AND "
            Sql = Sql & "   Y.CodMov     = " & Trim(vDoc) & " AND "
            Sql = Sql & "   Y.CodMat     = '" & Replace(sCodPrd, "'", "''") & "' AND "
            Sql = Sql & "   Y.CodVar     = '" & sCodVar & "' "
            Sql = Sql & "SELECT @CodMatSeq = COALESCE(@CodMatSeq,0) +  1  "
            Sql = Sql & "INSERT INTO StMovItemSol  " & gFunInsertUpdate(sSqlMaster, 0) & " "
            ' Registers the new item's identity for this SPID so the reply query below can find
            ' it.
            Sql = Sql & "EXEC GravaControle @Identidade = @@IDENTITY "


            If Not gSubExecutaSQL(oDb, Sql) Then
                POST_SubMostraAlerta(gFunRetHTML(gsErro), "")
                oDb.Close()
                Exit Sub
            End If

            ' *** Monta Resposta XML
            Sql = ""
            ' Starts from this session's SysControle row and LEFT JOINs the item, header, product,
            ' variant and requester name. Missing related rows yield empty fields rather than no
            ' row, and only the first row is used.
            Sql = Sql & "SELECT "
            Sql = Sql & "   B.SeqReg , "
            ' The CodLoj returned to the client is the header's SeqLojDest, not the item's CodLoj.
            Sql = Sql & "   A.SeqLojDest as CodLoj, "
            Sql = Sql & "   A.SeqSubConta as CodProf, "
            Sql = Sql & "   S.NomSubCta as NomProf, "
            Sql = Sql & "   B.CodMat , "
            Sql = Sql & "   B.CodVar , "
            Sql = Sql & "   Q.DesVar , "
            Sql = Sql & "   P.Descricao, "
            Sql = Sql & "   P.CodInt, "
            Sql = Sql & "   P.CodRef, "
            Sql = Sql & "   P.UN, "
            Sql = Sql & "   B.VlrUnit, "
            Sql = Sql & "   B.VlrTotal,  "
            Sql = Sql & "   B.Qtde, "
            Sql = Sql & "   A.TipMov "
            Sql = Sql & "FROM "
            Sql = Sql & "   SysControle X "
            Sql = Sql & "   LEFT JOIN StMovItemSol B "
            Sql = Sql & "      ON B.SeqReg = X.Identidade "
            Sql = Sql & "   LEFT JOIN stMovSaida A "
            Sql = Sql & "      ON B.SeqEmp = A.SeqEmp AND "
            Sql = Sql & "         B.CodLoj = A.CodLoj AND "
            Sql = Sql & "         B.CodMov = A.CodMov "
            Sql = Sql & "   LEFT JOIN stCadPro P "
            Sql = Sql & "     ON P.CodPrd = B.CodMat "
            Sql = Sql & "   LEFT JOIN stTabQtde Q "
            Sql = Sql & "     ON Q.SeqEmp =  B.SeqEmp AND "
            Sql = Sql & "        Q.SeqLoj =  B.CodLoj AND "
            Sql = Sql & "        Q.CodPrd =  B.CodMat AND "
            Sql = Sql & "        Q.CodVar =  B.CodVar "
            Sql = Sql & "   LEFT JOIN SysSubContaContabil S "
            Sql = Sql & "      ON S.SeqReg = A.SeqSubConta "
            Sql = Sql & "WHERE "
            Sql = Sql & "   X.SPID = @@SPID "

            If gSubOpenDynaset(oDb, Sql, oRs) Then
                If oRs.Read() Then

                    sXML = sXML & "<item_saiprod>"
                    sXML = sXML & "<SeqReg>" & Trim(gFunMostra(oRs, "SeqReg", 0)) & "</SeqReg>"
                    sXML = sXML & "<CodLoj>" & Trim(gFunMostra(oRs, "CodLoj", 0)) & "</CodLoj>"
                    ' Text fields are HtmlEncoded so names and descriptions cannot break the XML.
                    ' Numeric ids are only trimmed.
                    sXML = sXML & "<NomProf>" & HtmlEncode(gFunMostra(oRs, "NomProf", "")) & "</NomProf>"
                    sXML = sXML & "<CodProf>" & Trim(gFunMostra(oRs, "CodProf", 0)) & "</CodProf>"
                    sXML = sXML & "<TipMov>" & Trim(gFunMostra(oRs, "TipMov", "")) & "</TipMov>"

                    sXML = sXML & "<CodMat>" & HtmlEncode(gFunMostra(oRs, "CodMat", "")) & "</CodMat>"
                    sXML = sXML & "<CodVar>" & HtmlEncode(gFunMostra(oRs, "CodVar", "")) & "</CodVar>"
                    sXML = sXML & "<DesVar>" & HtmlEncode(gFunMostra(oRs, "DesVar", "")) & "</DesVar>"
                    sXML = sXML & "<Descricao>" & HtmlEncode(gFunMostra(oRs, "Descricao", "")) & "</Descricao>"
                    ' The CodInt element carries the internal code when internal codes are enabled
                    ' and the product code otherwise, so the client always finds a code there.
                    If gParCodMatInt <> 0 Then
                        sXML = sXML & "<CodInt>" & HtmlEncode(gFunMostra(oRs, "CodInt", "")) & "</CodInt>"
                    Else
                        sXML = sXML & "<CodInt>" & HtmlEncode(gFunMostra(oRs, "CodMat", "")) & "</CodInt>"
                    End If
                    sXML = sXML & "<CodRef>" & HtmlEncode(gFunMostra(oRs, "CodRef", "")) & "</CodRef>"
                    sXML = sXML & "<UN>" & HtmlEncode(gFunMostra(oRs, "UN", "")) & "</UN>"
                    ' Amounts and quantity are formatted with two decimals, so 12.5 becomes 12.50.
                    sXML = sXML & "<VlrUnit>" & Format(gFunMostra(oRs, "VlrUnit", 0), "0.00") & "</VlrUnit>"
                    sXML = sXML & "<VlrTotal>" & Format(gFunMostra(oRs, "VlrTotal", 0), "0.00") & "</VlrTotal>"
                    sXML = sXML & "<Qtde>" & Format(gFunMostra(oRs, "Qtde", 0), "0.00") & "</Qtde>"
                    sXML = sXML & "</item_saiprod>"

                End If
                oRs.Close()
            End If
            ' The XML is posted even when the read-back found no row, in which case it is empty.
            POST_XML(sXML)
            oDb.Close()
        Else
            ' This path runs only when the database could not be opened. Errors after that point
            ' are reported through alerts.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

    '---------------------------------------------------------------------------------------------------
    Sub SAI_Altera()
        ' Sets a new quantity on one item line identified by SeqReg and recomputes its total from
        ' the unit price already stored. Answers with the unit price, quantity and total.
        Dim oDb As SqlConnection
        Dim oRs As SqlDataReader
        Dim Sql As String
        Dim vQtde, vVlrUnit, vVlrTotal As Decimal
        Dim sSeqReg As String
        Dim sXML As String


        oDb = New SqlConnection
        sXML = "" ' Monta XML De Retorno
        sSeqReg = Request.QueryString("SeqReg")
        ' The quantity is taken as sent, converted with gFunVal.
        vQtde = gFunVal(Request.QueryString("Qtde"))

        ' A SeqReg that is empty or non-numeric gives Val = 0 and is rejected. Otherwise it is
        ' normalised to digits as in SAI_AdicionaItem.
        If Val(sSeqReg) = 0 Then
            POST_SubMostraAlerta(gFunRetHTML("Código inválido"), "")
            Exit Sub
        End If
        sSeqReg = Trim(Str(Val(sSeqReg)))

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), oDb) Then

            ' *** AtualizaValorTotal
            Sql = ""
            Sql = Sql & "SELECT  "
            Sql = Sql & "   VlrUnit "
            Sql = Sql & "FROM "
            Sql = Sql & "   StMovItemSol "
            Sql = Sql & "WHERE "
            Sql = Sql & "   SeqReg = " & sSeqReg & " "
            ' The unit price is read back rather than taken from the request, so only the quantity
            ' can change. If no row is found, it stays 0.
            If gSubOpenDynaset(oDb, Sql, oRs) Then
                If oRs.Read Then
                    vVlrUnit = gFunMostra(oRs, "VlrUnit", 0)
                End If
                oRs.Close()
            End If
            ' For example, a unit price of 12.50 with a quantity of 3 gives 37.50.
            vVlrTotal = vVlrUnit * vQtde

            Sql = ""
            Sql = Sql & "UPDATE "
            Sql = Sql & "   StMovItemSol "
            Sql = Sql & "SET "
            ' Str keeps a period decimal separator in the SQL text.
            Sql = Sql & "   QTDE          = " & Str(vQtde) & ","
            Sql = Sql & "   VlrTotal      = " & Str(vVlrTotal) & ", "
            Sql = Sql & "   UserIDEdt  = '" & gFunTrataAspa(Session("gsUserID")) & "',"
            Sql = Sql & "   DtaEdt     = getdate() "
            Sql = Sql & "WHERE "
            Sql = Sql & "   SeqReg = " & sSeqReg & " "

            ' On failure the error text is prefixed with "Erro BD" and no XML is posted.
            If Not gSubExecutaSQL(oDb, Sql) Then
                POST_SubMostraAlerta(gFunRetHTML("Erro BD" & gsErro), "")
                oDb.Close()
                Exit Sub
            End If

            ' *** Monta Resposta XML
            sXML = sXML & "<item_saiprod>"
            ' The reply echoes the values computed here rather than re-reading the row.
            sXML = sXML & "<VlrUnit>" & HtmlEncode(Format(vVlrUnit, "0.00")) & "</VlrUnit>"
            sXML = sXML & "<Qtde>" & HtmlEncode(Format(vQtde, "0.00")) & "</Qtde>"
            sXML = sXML & "<VlrTotal>" & HtmlEncode(Format(vVlrTotal, "0.00")) & "</VlrTotal>"
            sXML = sXML & "</item_saiprod>"

            POST_XML(sXML)
            oDb.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub

    '---------------------------------------------------------------------------------------------------
    Sub SAI_Delete()
        ' Deletes one item line by SeqReg and answers with an empty XML body.
        Dim oDb As SqlConnection
        Dim oRs As SqlDataReader
        Dim Sql As String
        Dim sSeqReg As String
        Dim sXML As String

        oDb = New SqlConnection
        sXML = "" ' Monta XML De Retorno
        sSeqReg = Request.QueryString("SeqReg")

        ' Same SeqReg validation and normalisation as in SAI_Altera.
        If Val(sSeqReg) = 0 Then
            POST_SubMostraAlerta(gFunRetHTML("Código inválido"), "")
            Exit Sub
        End If
        sSeqReg = Trim(Str(Val(sSeqReg)))

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), oDb) Then
            Sql = ""
            ' Only the item row is removed. Its stMovSaida header stays, so a later add for the
            ' same requester, date and type reuses it through the lookup in SAI_AdicionaItem.
            Sql = Sql & "DELETE "
            Sql = Sql & "   StMovItemSol "
            Sql = Sql & "WHERE "
            Sql = Sql & "   SeqReg = " & sSeqReg & " "

            ' Whether or not the delete succeeds, the connection is closed and an empty XML reply
            ' is posted afterwards.
            If Not gSubExecutaSQL(oDb, Sql) Then
                POST_SubMostraAlerta(gFunRetHTML("Erro BD" & gsErro), "")
            End If

            oDb.Close()
            POST_XML("")
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub

End Class
