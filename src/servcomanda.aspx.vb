Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class servcomanda
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Handles a product code typed into the comanda item grid. It first checks that the comanda is
    ''' still unpaid, then resolves the typed code to a product and refuses a product already on the
    ''' comanda. It inserts one unit at list price into StMovItemDpi and replies with an XML row
    ''' plus the output of gSubRecalcProd. Each failure path shows an alert, closes the connection
    ''' and exits before the INSERT is executed.
    ''' </summary>
    Public Sub DPI_obj_txtColCodigo_change()

        Dim conn As New SqlConnection
        Dim bOK As Boolean
        Dim sSQL As String
        Dim objrow As SqlDataReader
        Dim sXML As String
        Dim sCodPrd As String
        Dim sCodInt As String
        Dim sCodElradex As String
        Dim sCodigo As String

        sXML = ""
        ' txtColCodigo is the code as typed. CodElradex identifies the comanda: it is used quoted
        ' as HIMVCORP.CODIGO and, through Val, as the numeric CodMov of the item rows.
        sCodigo = Request.QueryString("txtColCodigo")
        sCodElradex = Request.QueryString("CodElradex")
        ' usada para verificar se exsiste algum outro item com este cod
        ' esta funcionalidade foi acrecentadaem 10/01/2013

        If sCodigo = "" Then
            ' Codigo do produdo nao foi definido '
            POST_SubMostraAlerta(gFunRetHTML("Código inválido"), "")
            ' Returns before any connection is opened, so there is nothing to close on this path.
            Exit Sub
        End If


        ' Opens a connection with the credentials kept in session. When that fails, the Else
        ' branch stores the message and a return URL in session and shows the error page instead
        ' of an alert.
        If gSubAbreDatabase(Session("UserDB"), _
                            Session("Password"), _
                            conn) Then
            '--------------------

            ' monta select 
            objrow = Nothing
            ' Paid-state guard, repeated in all three handlers of this class. A comanda with a
            ' COD_PAG value was settled through another comanda, and one with a non-zero VLPAGO
            ' was paid directly; either one blocks any change. When no HIMVCORP row matches,
            ' nothing blocks and the method carries on.
            sSQL = ""
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   COD_PAG, "
            sSQL = sSQL & "   VLPAGO "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   HIMVCORP "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   SALAO    = '" & gSalaoCorr & "' AND "
            sSQL = sSQL & "   CODIGO  = '" & Replace(sCodElradex, "'", "''") & "' "

            If gSubOpenDynaset(conn, sSQL, objrow) Then
                If objrow.Read Then
                    If gFunMostra(objrow, "COD_PAG", "") <> "" Then
                        Dim sMsg As String
                        sMsg = ""
                        sMsg = sMsg & "Erro na rotina de gravação" & Chr(13) & Chr(10)
                        sMsg = sMsg & "Esta comanda já foi paga pela comanda Num.:[" & gFunMostra(objrow, "COD_PAG", "") & "]" & Chr(13) & Chr(10)
                        sMsg = sMsg & "Favor cancelar a operação para que possa atualizar as informações"

                        ' The reader is closed before the alert and the connection close; every
                        ' early exit below follows the same order.
                        objrow.Close()
                        POST_SubMostraAlerta(sMsg, "")
                        conn.Close()
                        Exit Sub
                    End If

                    If gFunMostra(objrow, "VLPAGO", 0) <> 0 Then
                        Dim sMsg As String
                        sMsg = ""
                        sMsg = sMsg & "Erro na rotina de gravação" & Chr(13) & Chr(10)
                        sMsg = sMsg & "Esta comanda já foi paga" & Chr(13) & Chr(10)
                        sMsg = sMsg & "Favur cancelar a operação para que possa atualizar as informações"

                        objrow.Close()
                        POST_SubMostraAlerta(sMsg, "")
                        conn.Close()
                        Exit Sub
                    End If

                End If
                ' This close covers both the no-row case and the unpaid case, so objrow can be
                ' reused by the next query on the same connection.
                objrow.Close()
            End If

            ' bOK means "still unresolved": True sends the code to the next lookup and, at the
            ' end, to the invalid-code alert. False means a product code was found. It starts as
            ' False, the default for a Boolean.
            sCodPrd = ""
            sCodInt = ""

            ' A code whose trimmed length equals the length of gParCodigoMaterialFormato is tried
            ' as a product code (CodPrd). Any other length skips straight to the internal-code
            ' (CodInt) lookup. Example: with a six-character format, "001234" is tried as CodPrd,
            ' while "1234" goes to the CodInt search.
            If Len(Trim(sCodigo)) = Len(gParCodigoMaterialFormato) Then
                sCodPrd = sCodigo
            Else
                bOK = True
            End If

            ' bOK is still False here only when the length matched, so this lookup runs only for
            ' codes of product-code length.
            If bOK = False Then
                ' busca pelo cod produto representado
                sSQL = ""
                sSQL = sSQL & "SELECT "
                sSQL = sSQL & "   CodInt "
                sSQL = sSQL & "FROM "
                sSQL = sSQL & "   StCadPro "
                sSQL = sSQL & "WHERE "
                sSQL = sSQL & "   CodPrd = '" & Replace(sCodPrd, "'", "''") & "'"

                ' A match keeps bOK False and records the internal code for the reply. No match
                ' sets bOK True, so the CodInt search below gets a chance.
                If gSubOpenDynaset(conn, sSQL, objrow) Then
                    If objrow.Read Then
                        sCodInt = gFunMostra(objrow, "CodInt", "")
                    Else
                        sCodPrd = sCodigo
                        bOK = True
                    End If
                    objrow.Close()
                End If
            End If
            ' se nao encontrar cod int. vamos varrer  , por causa   dos milhares de zeros...

            If bOK = True And gParCodMatInt <> 0 Then
                ' This search runs only when gParCodMatInt is non-zero. The typed code is matched
                ' against CodInt; on a match, the product's CodPrd becomes sCodPrd and the typed
                ' value becomes sCodInt.
                sSQL = "SELECT CodPrd , CodFam FROM StCadPro WHERE CodInt = '" & Replace(Trim(sCodigo), "'", "''") & "'"
                If gSubOpenDynaset(conn, sSQL, objrow) Then
                    If objrow.Read Then
                        sCodInt = sCodigo
                        sCodPrd = gFunMostra(objrow, "CodPrd", "")
                        bOK = False
                    Else
                        bOK = True
                    End If
                    objrow.Close()
                End If
            End If

            ' Reached with bOK True when neither lookup matched. It is also reached when the
            ' length differed and gParCodMatInt is zero, so no lookup ran at all.
            If bOK = True Then
                POST_SubMostraAlerta(gFunRetHTML("Código inválido"), "")
                conn.Close()
                Exit Sub
            End If

            ' busca pelo cod produto representado
            sSQL = ""
            ' Reads the price and description of the resolved product. A missing row falls to the
            ' Else branch below with the same invalid-code alert.
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   PRECO_VEND, "
            sSQL = sSQL & "   DESCRICAO "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   StCadPro "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   CodPrd = '" & Replace(Trim(sCodPrd), "'", "''") & "' "

            If gSubOpenDynaset(conn, sSQL, objrow) Then
                If objrow.Read Then
                    Dim sDesc As String
                    Dim sValor As String
                    Dim cValor As Decimal
                    sDesc = gFunMostra(objrow, "DESCRICAO", "")
                    ' The same rounded price feeds both the text shown in the grid and the Decimal
                    ' written to the row, so the two agree.
                    sValor = Format(gFunArredonda(gFunMostra(objrow, "PRECO_VEND", 0), 2), "0.00")
                    cValor = gFunArredonda(gFunMostra(objrow, "PRECO_VEND", 0), 2)
                    objrow.Close()

                    ' verifica se produdo o item ja ecitse' a comanda
                    ' verifica se o material ja ecitse' 
                    sSQL = ""
                    ' Counts existing lines of this product on the comanda. TipMov, SeqEmp, CodLoj
                    ' and CodMov select the comanda's lines and CODMAT the product; the update and
                    ' delete handlers address a line by this same key alone. That is why a second
                    ' line for the same product is refused.
                    sSQL = sSQL & "SELECT "
                    sSQL = sSQL & "   COUNT(*) AS Qtde "
                    sSQL = sSQL & "FROM "
                    sSQL = sSQL & "   StMovItemDpi "
                    sSQL = sSQL & "WHERE "
                    sSQL = sSQL & "   TipMov  = 'VEND'  AND "
                    sSQL = sSQL & "   SeqEmp  = 1  AND "
                    sSQL = sSQL & "   CodLoj  = " & Trim(gCtaCtbEstoque) & " AND "
                    ' Str(Val(...)) turns the comanda code into a numeric literal. Str writes a
                    ' leading space for non-negative numbers, and a non-numeric value becomes 0.
                    sSQL = sSQL & "   CodMov  = " & Str(Val(sCodElradex)) & " AND "
                    sSQL = sSQL & "   CODMAT  = '" & Replace(Trim(sCodPrd), "'", "''") & "' "



                    If gSubOpenDynaset(conn, sSQL, objrow) Then
                        If objrow.Read Then
                            If gFunMostra(objrow, "Qtde", 0) > 0 Then
                                POST_SubMostraAlerta(gFunRetHTML("Produto já foi lançado"), "")
                                objrow.Close()
                                conn.Close()
                                Exit Sub
                            End If
                        End If
                        objrow.Close()
                    End If

                    Dim sSubtexto As String
                    Dim sMsg As String

                    ' Builds the variant code as zeros, as many as the length of
                    ' gParCodigoSubMatFormato, at most eight because of the literal. A
                    ' three-character format gives "000".
                    sSubtexto = Mid("00000000", 1, Len(gParCodigoSubMatFormato))

                    ' Each "column = value ;" pair is separated by Chr(0), and the list goes to
                    ' gFunInsertUpdate, whose result completes the INSERT statement. The new line
                    ' starts with quantity 1 and no discount. Its unit, total and undiscounted
                    ' values all equal the list price. VlrSemDesc is the reference price the
                    ' change handler later compares edits against.
                    sMsg = ""
                    sMsg = sMsg & "TipMov        = 'VEND' ;" & Chr(0)
                    sMsg = sMsg & "SeqEmp        = 1  ;" & Chr(0)
                    sMsg = sMsg & "CodLoj        = " & Trim(gCtaCtbEstoque) & " ;" & Chr(0)
                    sMsg = sMsg & "CodMov        = " & Str(Val(sCodElradex)) & " ;" & Chr(0)
                    sMsg = sMsg & "SeqAlt        = 0  ;" & Chr(0)
                    sMsg = sMsg & "CODMAT        = '" & sCodPrd & "' ;" & Chr(0)
                    sMsg = sMsg & "CodVar        = '" & sSubtexto & "' ;" & Chr(0)
                    sMsg = sMsg & "QTDE          = " & Str(1) & " ;" & Chr(0)
                    sMsg = sMsg & "PerDesc       = " & Str(0) & " ;" & Chr(0)
                    ' Str always writes a period as the decimal separator, so the price becomes a
                    ' numeric SQL literal whatever the server culture.
                    sMsg = sMsg & "VlrUnit       = " & Str(cValor) & " ;" & Chr(0)
                    sMsg = sMsg & "VlrTotal      = " & Str(cValor) & " ;" & Chr(0)
                    sMsg = sMsg & "VlrSemDesc    = " & Str(cValor) & " ;" & Chr(0)
                    sMsg = sMsg & "CodUsuCxa_add = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                    sMsg = sMsg & "NomUsuCxa_add = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                    sMsg = sMsg & "DtaAdd        = GETDATE() ;" & Chr(0)

                    ' A failed insert reports the error text kept in gsErro and stops before any
                    ' XML is built.
                    sSQL = "INSERT INTO StMovItemDpi  " & gFunInsertUpdate(sMsg, 0) & " "
                    If Not gSubExecutaSQL(conn, sSQL) Then
                        POST_SubMostraAlerta(gFunRetHTML(gsErro), "")
                        conn.Close()
                        Exit Sub
                    End If

                    ' The reply row carries the product code in CODIGO. In txtCodPrd it carries
                    ' the internal code when gParCodMatInt is non-zero, and the product code
                    ' otherwise. Every value is HTML-encoded before it is placed in the XML.
                    sXML = sXML & "<item_prod>"
                    sXML = sXML & "<CODIGO>" & HttpUtility.HtmlEncode(sCodPrd) & "</CODIGO>"

                    If gParCodMatInt <> 0 Then
                        sXML = sXML & "<txtCodPrd>" & HttpUtility.HtmlEncode(sCodInt) & "</txtCodPrd>"
                    Else
                        sXML = sXML & "<txtCodPrd>" & HttpUtility.HtmlEncode(sCodPrd) & "</txtCodPrd>"
                    End If

                    sXML = sXML & "<txtColDesc>" & HttpUtility.HtmlEncode(sDesc) & "</txtColDesc>"
                    sXML = sXML & "<txtColVlrUnitario>" & HttpUtility.HtmlEncode(sValor) & "</txtColVlrUnitario>"
                    sXML = sXML & "<txtColQtd>" & HttpUtility.HtmlEncode("1") & "</txtColQtd>"
                    sXML = sXML & "<txtColPerDesc>" & HttpUtility.HtmlEncode(Format(0, "0.00")) & "</txtColPerDesc>"
                    sXML = sXML & "<txtColVlrTot>" & HttpUtility.HtmlEncode(sValor) & "</txtColVlrTot>"
                    ' The text returned by gSubRecalcProd for this comanda is appended right after
                    ' this row, so a single response carries both the row and the recalculated
                    ' data.
                    sXML = sXML & "</item_prod>"


                    ' begin Recalculo  ----------------------------------------------
                    ' begin Recalculo  ----------------------------------------------
                    ' begin Recalculo  ----------------------------------------------
                    sXML = sXML & gSubRecalcProd(sCodElradex)
                    ' end Recalculo  ----------------------------------------------
                    ' end Recalculo  ----------------------------------------------
                    ' end Recalculo  ----------------------------------------------

                    '-------------

                Else
                    ' Reached when the resolved product code has no StCadPro row; the reader is
                    ' closed before the alert.
                    POST_SubMostraAlerta(gFunRetHTML("Código inválido"), "")
                    objrow.Close()
                    conn.Close()
                    Exit Sub
                End If
                objrow.Close()
            End If


            ' If the price query could not be opened, sXML is still empty here and an empty reply
            ' is posted.
            POST_XML(sXML)
            conn.Close()

        Else
            ' Database-open failure: the message and return URL are stored in session for the
            ' error page.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub


    ''' <summary>
    ''' Applies an edit to one cell of an existing item line: unit price, discount percentage or
    ''' quantity, named by the Campo parameter. It recomputes the line total, writes the line back
    ''' and replies with the new cell values plus the output of gSubRecalcProd. The client sends the
    ''' current values of all three editable cells, and the handler works from those. The only
    ''' stored value it relies on is the undiscounted reference price.
    ''' </summary>
    Public Sub DPI_obj_txtColItemProd_change()

        Dim conn As New SqlConnection
        Dim sXML As String
        Dim sCodigo As String
        Dim sColName As String
        Dim nPerDesc As Decimal
        Dim nVlr As Decimal
        Dim nVlrTot As Decimal
        Dim nQtd As Decimal
        Dim sCodElradex As String
        Dim sAutoriz As String

        sXML = ""
        sColName = Request.QueryString("Campo")
        sCodigo = Request.QueryString("CodMat")
        ' gFunVal converts the query-string text to numbers, so the price, discount and quantity
        ' come from what the grid sent.
        nPerDesc = gFunVal(Request.QueryString("txtColPerDesc"))
        nVlr = gFunVal(Request.QueryString("txtColVlrUnitario"))
        nQtd = gFunVal(Request.QueryString("txtColQtd"))
        sCodElradex = Request.QueryString("CodElradex")
        sAutoriz = Request.QueryString("Autoriz")


        ' An empty CodMat stops the request before the database is touched.
        If sCodigo = "" Then
            POST_SubMostraAlerta(gFunRetHTML("Código inválido"), "")
            Exit Sub
        End If

        If gSubAbreDatabase(Session("UserDB"), _
                            Session("Password"), _
                            conn) Then
            '--------------------
            Dim objrow As SqlDataReader
            Dim sSQL As String
            Dim nPerDescAtual As Decimal
            Dim nVlrAtual As Decimal
            Dim nVlrSemDesc As Decimal

            objrow = Nothing
            sSQL = ""
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   COD_PAG, "
            sSQL = sSQL & "   VLPAGO "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   HIMVCORP "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   SALAO    = '" & gSalaoCorr & "' AND "
            sSQL = sSQL & "   CODIGO  = '" & Replace(sCodElradex, "'", "''") & "' "

            ' Same paid-state guard as the insert handler. A paid comanda stops the edit before
            ' the line is read or written.
            If gSubOpenDynaset(conn, sSQL, objrow) Then
                If objrow.Read Then
                    If gFunMostra(objrow, "COD_PAG", "") <> "" Then
                        Dim sMsg As String
                        sMsg = ""
                        sMsg = sMsg & "Erro na rotina de gravação" & Chr(13) & Chr(10)
                        sMsg = sMsg & "Esta comanda já foi paga pela comanda Num.:[" & gFunMostra(objrow, "COD_PAG", "") & "]" & Chr(13) & Chr(10)
                        sMsg = sMsg & "Favor cancelar a operação para que possa atualizar as informações"

                        objrow.Close()
                        POST_SubMostraAlerta(sMsg, "")
                        conn.Close()
                        Exit Sub
                    End If

                    If gFunMostra(objrow, "VLPAGO", 0) <> 0 Then
                        Dim sMsg As String
                        sMsg = ""
                        sMsg = sMsg & "Erro na rotina de gravação" & Chr(13) & Chr(10)
                        sMsg = sMsg & "Esta comanda já foi paga" & Chr(13) & Chr(10)
                        sMsg = sMsg & "Favur cancelar a operação para que possa atualizar as informações"

                        objrow.Close()
                        POST_SubMostraAlerta(sMsg, "")
                        conn.Close()
                        Exit Sub
                    End If

                End If
                objrow.Close()
            End If

            nPerDescAtual = 0
            nVlrAtual = 0
            nVlrSemDesc = 0
            nVlrTot = 0

            ' busca pelo cod produto representado
            sSQL = ""
            ' Reads the stored line; COALESCE makes VlrSemDesc fall back to VlrUnit where it is
            ' NULL. With no matching row, all three values stay at zero.
            sSQL = sSQL & "SELECT  "
            sSQL = sSQL & "   PerDesc, "
            sSQL = sSQL & "   VlrUnit, "
            sSQL = sSQL & "   COALESCE(VlrSemDesc, VlrUnit) AS VlrSemDesc "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   StMovItemDpi "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   TipMov  = 'VEND'  AND "
            sSQL = sSQL & "   SeqEmp  = 1  AND "
            sSQL = sSQL & "   CodLoj  = " & Trim(gCtaCtbEstoque) & " AND "
            sSQL = sSQL & "   CodMov  = " & Str(Val(sCodElradex)) & " AND "
            sSQL = sSQL & "   CODMAT  = '" & Replace(Trim(sCodigo), "'", "''") & "' "

            If gSubOpenDynaset(conn, sSQL, objrow) Then
                If objrow.Read Then
                    nPerDescAtual = gFunMostra(objrow, "PerDesc", 0)
                    nVlrAtual = gFunMostra(objrow, "VlrUnit", 0)
                    nVlrSemDesc = gFunMostra(objrow, "VlrSemDesc", 0)
                End If
                objrow.Close()
            End If


            ' Unit-price edit. A price below the reference price is turned into a discount: the
            ' reference stays as the unit price and the difference becomes PerDesc. Example:
            ' reference 50, typed 40 and quantity 2 give PerDesc (10 / 50) × 100 = 20, a total of
            ' 80 and a unit price of 50. The nVlrSemDesc > 0 test avoids dividing by zero. A price
            ' at or above the reference keeps the typed price and the sent discount: 50 with 10
            ' percent off and quantity 3 gives 45, passed through gFunArredondaSalao, then times
            ' 3.
            If sColName = "txtColVlrUnitario" Then
                ' altera preco
                ' tem duas opcoes:
                '    nVlr > nVlrSemDesc---> nesse caso manter o valor infomado e calcular as perc.
                '    nVlr < nVlrSemDesc---> nesse caso manter o val. desc e soh ajustar o valor

                If nVlr < nVlrSemDesc And nVlrSemDesc > 0 Then

                    nPerDesc = (((nVlrSemDesc - nVlr) / nVlrSemDesc) * 100)
                    ' In the below-reference case the total is the typed price times the quantity,
                    ' without going through gFunArredondaSalao.
                    nVlrTot = nVlr * nQtd
                    nVlr = nVlrSemDesc

                Else
                    ' em DPI a linha abaixop apresenta um bug... 
                    ' quando alteramos um produto com momeria nao temos como recuperar
                    ' pois ajmeria soh indica se usa desconto ou nao, se qtd = 10 cobra desc
                    ' soh que desc vem zerado tb
                    nVlrTot = gFunArredondaSalao(nVlr - ((nVlr * nPerDesc) / 100)) * nQtd
                End If
            ElseIf sColName = "txtColPerDesc" Then
                ' altera pede desconto
                nVlrTot = gFunArredondaSalao(nVlr - ((nVlr * nPerDesc) / 100)) * nQtd

            ElseIf sColName = "txtColQtd" Then
                ' altera a qdt da material
                nVlrTot = gFunArredondaSalao(nVlr - ((nVlr * nPerDesc) / 100)) * nQtd

            End If

            ' Discount and quantity edits use the same net-price formula as a price at or above
            ' the reference. A Campo value matching none of the three names leaves nVlrTot at
            ' zero, while the other columns still take the sent values.
            sSQL = ""
            sSQL = sSQL & "UPDATE "
            sSQL = sSQL & "   StMovItemDpi "
            sSQL = sSQL & "SET "

            ' Str keeps a period decimal separator, so quantity, discount and amounts stay valid
            ' numeric literals in the UPDATE.
            sSQL = sSQL & "   QTDE          = " & Str(nQtd) & " ,"
            sSQL = sSQL & "   PerDesc       = " & Str(nPerDesc) & " ,"
            sSQL = sSQL & "   VlrUnit       = " & Str(nVlr) & " ,"
            sSQL = sSQL & "   VlrTotal      = " & Str(nVlrTot) & ", "
            sSQL = sSQL & "   CodUsuCxa_Alt = '" & gFunTrataAspa(Session("gsUserID")) & "' ,"
            sSQL = sSQL & "   NomUsuCxa_Alt = '" & gFunTrataAspa(Session("gsUserName")) & "' ,"

            ' Only price and discount edits set CodUsuCxa_Des. Its value comes from the UserID
            ' query parameter, decrypted with gWordCrypt; quantity edits leave that column
            ' untouched.
            If sColName = "txtColPerDesc" Or sColName = "txtColVlrUnitario" Then
                Dim sTmp As String
                sTmp = Decrypt(Request.QueryString("UserID"), gWordCrypt)

                sSQL = sSQL & "   CodUsuCxa_Des = '" & gFunTrataAspa(sTmp) & "' ,"
            End If


            sSQL = sSQL & "   DtaAlt        = GETDATE() "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   TipMov  = 'VEND'  AND "
            sSQL = sSQL & "   SeqEmp  = 1  AND "
            sSQL = sSQL & "   CodLoj  = " & Trim(gCtaCtbEstoque) & " AND "
            sSQL = sSQL & "   CodMov  = " & Str(Val(sCodElradex)) & " AND "
            sSQL = sSQL & "   CODMAT  = '" & Replace(Trim(sCodigo), "'", "''") & "' "


            ' On failure the alert shows "Erro BD" followed by gsErro, and no XML is returned.
            If Not gSubExecutaSQL(conn, sSQL) Then
                POST_SubMostraAlerta(gFunRetHTML("Erro BD" & gsErro), "")
                conn.Close()
                Exit Sub
            End If

            ' The reply carries only the price, quantity, discount and total cells. After a
            ' below-reference price edit it carries the reference price and the derived discount,
            ' so the grid shows what was stored.
            sXML = sXML & "<item_prod>"
            sXML = sXML & "<txtColVlrUnitario>" & HttpUtility.HtmlEncode(Format(nVlr, "0.00")) & "</txtColVlrUnitario>"
            sXML = sXML & "<txtColQtd>" & HttpUtility.HtmlEncode(Str(nQtd)) & "</txtColQtd>"
            sXML = sXML & "<txtColPerDesc>" & HttpUtility.HtmlEncode(Format(nPerDesc, "0.00")) & "</txtColPerDesc>"
            sXML = sXML & "<txtColVlrTot>" & HttpUtility.HtmlEncode(Format(nVlrTot, "0.00")) & "</txtColVlrTot>"
            sXML = sXML & "</item_prod>"

            ' begin Recalculo  ----------------------------------------------
            ' begin Recalculo  ----------------------------------------------
            ' begin Recalculo  ----------------------------------------------
            sXML = sXML & gSubRecalcProd(sCodElradex)
            ' end Recalculo  ----------------------------------------------
            ' end Recalculo  ----------------------------------------------
            ' end Recalculo  ----------------------------------------------

            POST_XML(sXML)
            ' The connection is closed only after the reply has been posted.
            conn.Close()

        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub


    ''' <summary>
    ''' Removes a product's line from a comanda after the same paid-state guard, using the same key
    ''' as the insert and update handlers. It then calls gSubRecalcProd and posts an empty reply on
    ''' success, or an alert when the DELETE fails.
    ''' </summary>
    Public Sub DPI_obj_txtColItemProd_Delete()

        Dim conn As New SqlConnection
        Dim sXML As String = ""
        Dim sCodigo As String
        Dim sCodElradex As String

        sCodigo = Request.QueryString("CodMat")
        sCodElradex = Request.QueryString("CodElradex")

        ' Without a product code there is no line to address, so the request stops before
        ' connecting.
        If sCodigo = "" Then
            POST_SubMostraAlerta(gFunRetHTML("Código inválido"), "")
            Exit Sub
        End If


        If gSubAbreDatabase(Session("UserDB"), _
                            Session("Password"), _
                            conn) Then
            '--------------------
            Dim objrow As SqlDataReader
            Dim sSQL As String

            objrow = Nothing
            sSQL = ""
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   COD_PAG, "
            sSQL = sSQL & "   VLPAGO "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   HIMVCORP "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   SALAO    = '" & gSalaoCorr & "' AND "
            sSQL = sSQL & "   CODIGO  = '" & Replace(sCodElradex, "'", "''") & "' "

            ' Same paid-state guard as the other two handlers, so lines of a paid comanda cannot
            ' be removed.
            If gSubOpenDynaset(conn, sSQL, objrow) Then
                If objrow.Read Then
                    If gFunMostra(objrow, "COD_PAG", "") <> "" Then
                        Dim sMsg As String
                        sMsg = ""
                        sMsg = sMsg & "Erro na rotina de gravação" & Chr(13) & Chr(10)
                        sMsg = sMsg & "Esta comanda já foi paga pela comanda Num.:[" & gFunMostra(objrow, "COD_PAG", "") & "]" & Chr(13) & Chr(10)
                        sMsg = sMsg & "Favor cancelar a operação para que possa atualizar as informações"

                        objrow.Close()
                        POST_SubMostraAlerta(sMsg, "")
                        conn.Close()
                        Exit Sub
                    End If

                    If gFunMostra(objrow, "VLPAGO", 0) <> 0 Then
                        Dim sMsg As String
                        sMsg = ""
                        sMsg = sMsg & "Erro na rotina de gravação" & Chr(13) & Chr(10)
                        sMsg = sMsg & "Esta comanda já foi paga" & Chr(13) & Chr(10)
                        sMsg = sMsg & "Favur cancelar a operação para que possa atualizar as informações"

                        objrow.Close()
                        POST_SubMostraAlerta(sMsg, "")
                        conn.Close()
                        Exit Sub
                    End If

                End If
                objrow.Close()
            End If

            ' The WHERE clause matches on the same five columns used everywhere in this class;
            ' this is why the insert handler refuses a second line for the same product.
            sSQL = ""
            sSQL = sSQL & "DELETE "
            sSQL = sSQL & "   StMovItemDpi "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   TipMov  = 'VEND'  AND "
            sSQL = sSQL & "   SeqEmp  = 1  AND "
            sSQL = sSQL & "   CodLoj  = " & Trim(gCtaCtbEstoque) & " AND "
            sSQL = sSQL & "   CodMov  = " & Str(Val(sCodElradex)) & " AND "
            sSQL = sSQL & "   CODMAT  = '" & Replace(Trim(sCodigo), "'", "''") & "' "

            ' On failure no recalculation runs and the alert includes gsErro. On success
            ' gSubRecalcProd is called with the comanda code before the empty reply is sent.
            If Not gSubExecutaSQL(conn, sSQL) Then
                POST_SubMostraAlerta(gFunRetHTML("Erro BD" & gsErro), "")
            Else
                ' begin Recalculo  ----------------------------------------------
                ' begin Recalculo  ----------------------------------------------
                ' begin Recalculo  ----------------------------------------------
                sXML = gSubRecalcProd(sCodElradex)

                POST_XML("") ' faz um post "confirmando o delete
                ' end Recalculo  ----------------------------------------------
                ' end Recalculo  ----------------------------------------------
                ' end Recalculo  ----------------------------------------------
            End If

            ' Closed after both the success and the failure path of the DELETE.
            conn.Close()

        Else
            ' Database-open failure is reported through the session-based error page, as in the
            ' other two handlers.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub


End Class
