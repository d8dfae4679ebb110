' Builds an XML text describing one product and hands it to POST_XML for the response.
' PRO_MostraTela opens the user's database with credentials kept in Session. It first lists the
' StFamilia rows as id/description items. When the CodPrd query string value is present, it then
' reads that product with its supplier, family, class, account and fiscal lookups, emitting one
' element per field, and last adds the summed SINI quantity. One reader variable serves all three
' queries and each is closed before the next opens; if the database cannot be opened, an error
' message goes to Session and POST_SubMostraErro runs instead.
Imports System
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Security.Cryptography
Imports System.Web.Mail
Imports System.Data.SqlClient

Partial Class servtabela
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Produces two sibling elements, StFamilia and StCadPro, in that order. Output depends only on
    ''' Session credentials, the CodPrd query string value and the globals gParCodMatInt and
    ''' gCtaCtbEstoque.
    ''' </summary>
    Sub PRO_MostraTela()
        Dim dbCon As New SqlClient.SqlConnection
        ' Accumulates the whole XML text; nothing is sent until the single POST_XML call near the
        ' end, so a failure partway through sends no partial XML.
        Dim sNoXML As String = ""

        ' The Boolean result chooses between the XML path and the error path. dbCon is passed in
        ' to be opened, and both paths rely on that.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), dbCon) Then
            ' Declared outside the Try so the Finally block can still see the reader if an
            ' exception is thrown while it is open.
            Dim dbSta As SqlClient.SqlDataReader = Nothing
            Try
            Dim strSql As String

            ' Can be Nothing or empty; both compare equal to "" below, which skips the product
            ' query but not the family list or the SINI sum.
            Dim sCodPrd As String = Request.QueryString("CodPrd")

            sNoXML = sNoXML & "<StFamilia>"
            strSql = ""
            ' The family list is built whatever CodPrd is, so the page gets the families even when
            ' no product is selected.
            strSql = strSql & "SELECT * FROM StFamilia ORDER BY DESCRICAO "
            If gSubOpenDynaset(dbCon, strSql, dbSta) Then
                While dbSta.Read
                    ' The id attribute carries the trimmed CODFAM without HtmlEncode, while the
                    ' description text is encoded so characters such as & or < in it stay valid
                    ' XML.
                    sNoXML = sNoXML & "<item_StFamilia id=""" & Trim(gFunMostra(dbSta, "CODFAM", "")) & """>"
                    sNoXML = sNoXML & HttpUtility.HtmlEncode(gFunMostra(dbSta, "DESCRICAO", ""))
                    sNoXML = sNoXML & "</item_StFamilia>"
                End While
                ' Closed here because the same reader variable is reopened by the next query.
                dbSta.Close()
            End If
            sNoXML = sNoXML & "</StFamilia>"


            ' StCadPro is always opened and closed. With no CodPrd, or no matching row, it holds
            ' only the txtQtdIni element, or nothing at all.
            sNoXML = sNoXML & "<StCadPro>"

            If sCodPrd <> "" Then
                strSql = ""
                ' The column list is assembled piece by piece, and every piece except the last
                ' selected column ends in a comma. Any column added here must keep that pattern,
                ' and every column read below through gFunMostra must be present in this list.
                strSql = strSql & "SELECT stCadpro.Codprd,  "
                strSql = strSql & "       stCadpro.CodInt, "
                ' NovoCodigo is in the result only when gParCodMatInt is nonzero.
                If gParCodMatInt <> 0 Then
                    strSql = strSql & "       stCadpro.NovoCodigo, "
                End If
                strSql = strSql & "       stCadpro.DT_INC, "
                strSql = strSql & "       stCadpro.CodREF, "
                strSql = strSql & "       stCadpro.Descricao, "
                strSql = strSql & "       stCadpro.Descr_Det, "
                strSql = strSql & "       stCadpro.Descr_Det2, "
                strSql = strSql & "       stCadpro.Descr_Det3, "
                strSql = strSql & "       stCadpro.Descr_Det4, "
                strSql = strSql & "       stCadpro.UN, "
                strSql = strSql & "       stCadpro.Preco_Comp, "
                strSql = strSql & "       stCadpro.DtPreco_Comp, "
                strSql = strSql & "       stCadpro.Preco_Vend, "
                strSql = strSql & "       stCadpro.DtPreco_Vend, "
                strSql = strSql & "       stCadpro.Preco_CompUS, "
                strSql = strSql & "       stCadpro.DtPreco_CompUS, "
                strSql = strSql & "       stCadpro.Preco_Func, "
                strSql = strSql & "       stCadpro.CustoMedio, "
                strSql = strSql & "       stCadpro.PesoUnit, "
                strSql = strSql & "       stCadpro.QtdDec, "
                strSql = strSql & "       stCadpro.DimAlt, "
                strSql = strSql & "       stCadpro.DimLar, "
                strSql = strSql & "       stCadpro.DimQtde, "
                strSql = strSql & "       stCadpro.Local, "
                strSql = strSql & "       stCadpro.MargNeg, "
                strSql = strSql & "       stCadpro.FlaServ, "
                strSql = strSql & "       stCadpro.FlaLote, "
                strSql = strSql & "       stCadpro.FlaDefeito, "
                strSql = strSql & "       stCadpro.FlaInt, "
                strSql = strSql & "       stCadpro.FlaIpiEnt, "
                strSql = strSql & "       stCadpro.FlaIpiSai, "
                strSql = strSql & "       stCadpro.FlaIcmEnt, "
                strSql = strSql & "       stCadpro.FlaIcmSai, "
                strSql = strSql & "       stCadpro.SitTrib, "
                strSql = strSql & "       stCadpro.ClasFis, "
                strSql = strSql & "       SysClasFiscal.CodClasExt, "
                strSql = strSql & "       stCadpro.AliIpi, "
                strSql = strSql & "       stCadpro.AliIcms, "
                strSql = strSql & "       stCadpro.Param01, "
                strSql = strSql & "       stCadpro.Param02, "
                strSql = strSql & "       stCadpro.Param03, "
                strSql = strSql & "       stCadpro.Param04, "
                strSql = strSql & "       stCadpro.Param05, "
                strSql = strSql & "       stCadpro.Param06, "
                strSql = strSql & "       stCadpro.Param07, "
                strSql = strSql & "       stCadpro.Param08, "
                strSql = strSql & "       stCadpro.Param09, "
                strSql = strSql & "       stCadpro.Param10, "
                strSql = strSql & "       stCadpro.Param11, "
                strSql = strSql & "       stCadpro.Param12, "
                strSql = strSql & "       stCadpro.Param13, "
                strSql = strSql & "       stCadpro.Param14, "
                strSql = strSql & "       stCadpro.Param15, "
                strSql = strSql & "       stCadpro.Param16, "
                strSql = strSql & "       stCadpro.Param17, "
                strSql = strSql & "       stCadpro.Param18, "
                strSql = strSql & "       stCadpro.Param19, "
                strSql = strSql & "       stCadpro.Param20, "
                strSql = strSql & "       stCadpro.FlaNaoMov, "
                strSql = strSql & "       stCadpro.FlaComPreco, "
                strSql = strSql & "       stCadpro.CodEAN, "
                strSql = strSql & "       stCadpro.CodEANun, "
                strSql = strSql & "       stFornec.CodFor, "
                strSql = strSql & "       stFornec.NomFor, "
                strSql = strSql & "       stFornec.SeqReg, "
                strSql = strSql & "       stCadpro.SeqHis, "
                strSql = strSql & "       stCadpro.SeqBdg, "
                strSql = strSql & "       SysBudget.CodBudget,  "
                strSql = strSql & "       SysBudget.DesBudget, "
                strSql = strSql & "       SysHistorico.CodHis,  "
                strSql = strSql & "       SysHistorico.DesHis, "
                strSql = strSql & "       stCadpro.SeqHisCpa, "
                strSql = strSql & "       stCadpro.SeqBdgCpa, "
                strSql = strSql & "       SysBudgetCpa.CodBudget AS CodBudgetCpa,  "
                strSql = strSql & "       SysBudgetCpa.DesBudget AS DesBudgetCpa,  "
                strSql = strSql & "       SysHistoricoCpa.CodHis as CodHisCpa,  "
                strSql = strSql & "       SysHistoricoCpa.DesHis as DesHisCpa, "
                strSql = strSql & "       stFamilia.CodFam, "
                strSql = strSql & "       stFamilia.Descricao as NomFam, "
                strSql = strSql & "       stClasse.CodClasse, "
                strSql = strSql & "       stClasse.Descricao as NomClasse, "
                strSql = strSql & "       FlaCompLock, "
                strSql = strSql & "       StTabQtde.QtdeMin, "
                strSql = strSql & "       StTabQtde.QtdeMax "
                strSql = strSql & "FROM "
                strSql = strSql & "   stCadpro  "
                ' All lookups are LEFT JOINs, so the product row still comes back when its
                ' supplier, family, class, account, budget or fiscal class is missing; those
                ' joined columns are then NULL.
                strSql = strSql & "   LEFT JOIN stFornec "
                strSql = strSql & "     ON stFornec.SeqReg = stCadpro.SeqFor  "
                strSql = strSql & "   LEFT JOIN stFamilia "
                strSql = strSql & "     ON stFamilia.CodFam = stCadpro.CodFam  "
                strSql = strSql & "   LEFT JOIN stClasse "
                strSql = strSql & "     ON stClasse.CodClasse = stCadpro.CodClasse "
                strSql = strSql & "   LEFT JOIN SysHistorico "
                strSql = strSql & "     ON SysHistorico.SeqReg = stCadpro.SeqHis "
                strSql = strSql & "   LEFT JOIN SysHistorico SysHistoricoCpa "
                strSql = strSql & "     ON SysHistoricoCpa.SeqReg = stCadpro.SeqHisCpa "
                strSql = strSql & "   LEFT JOIN SysBudget "
                strSql = strSql & "     ON SysBudget.SeqReg = stCadpro.SeqBdg "
                strSql = strSql & "   LEFT JOIN SysBudget SysBudgetCpa "
                strSql = strSql & "     ON SysBudgetCpa.SeqReg = stCadpro.SeqBdgCpa "
                strSql = strSql & "   LEFT JOIN SysClasFiscal "
                strSql = strSql & "     ON SysClasFiscal.CodClas = stCadpro.ClasFis "
                strSql = strSql & "   LEFT JOIN StTabQtde "
                strSql = strSql & "     ON StTabQtde.SeqEmp = 1 AND "
                ' Str puts a leading space before a non-negative number, e.g. Str(5) gives " 5",
                ' which SQL accepts. If several StTabQtde rows match, the product row repeats, but
                ' only the first row is read below.
                strSql = strSql & "        StTabQtde.SeqLoj = " & Str(gCtaCtbEstoque) & " AND "
                strSql = strSql & "        StTabQtde.CodPrd = stCadpro.Codprd AND "
                strSql = strSql & "        StTabQtde.CodVar = '000' "
                strSql = strSql & "WHERE "
                ' Doubling single quotes keeps a quote in the code inside the SQL literal, e.g.
                ' A'B becomes 'A''B'. Trim removes surrounding spaces before the comparison.
                strSql = strSql & "   stCadpro.CodPrd = '" & Replace(Trim(sCodPrd), "'", "''") & "' "

                If gSubOpenDynaset(dbCon, strSql, dbSta) Then
                    ' Only the first row is used; if no product has this code, the StCadPro
                    ' element stays empty apart from the quantity added later.
                    If dbSta.Read Then
                        ' Flag and numeric fields get a default of 0 and are only trimmed, not
                        ' encoded. Text fields get "" and pass through HtmlEncode.
                        sNoXML = sNoXML & "<chkFlaServ>" & Trim(gFunMostra(dbSta, "FlaServ", 0)) & "</chkFlaServ>"
                        sNoXML = sNoXML & "<txtCodPrd>" & Trim(gFunMostra(dbSta, "Codprd", "")) & "</txtCodPrd>"
                        sNoXML = sNoXML & "<txtCodInterno>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "CodInt", "")) & "</txtCodInterno>"
                        ' Dates are written as two-digit day, two-digit month and four-digit year,
                        ' separated by slashes.
                        sNoXML = sNoXML & "<sayDt_Inc>" & Format(gFunMostra(dbSta, "DT_INC", ""), "dd/MM/yyyy") & "</sayDt_Inc>"
                        sNoXML = sNoXML & "<txtCodFam>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "CodFam", "")) & "</txtCodFam>"
                        sNoXML = sNoXML & "<txtNomFam>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "NomFam", "")) & "</txtNomFam>"
                        sNoXML = sNoXML & "<txtCodClasse>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "CodClasse", "")) & "</txtCodClasse>"
                        sNoXML = sNoXML & "<txtNomClasse>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "NomClasse", "")) & "</txtNomClasse>"
                        sNoXML = sNoXML & "<chkInterno>" & Trim(gFunMostra(dbSta, "FlaInt", 0)) & "</chkInterno>"
                        sNoXML = sNoXML & "<chkFlaNaoMov>" & Trim(gFunMostra(dbSta, "FlaNaoMov", 0)) & "</chkFlaNaoMov>"
                        sNoXML = sNoXML & "<chkFlaComPreco>" & Trim(gFunMostra(dbSta, "FlaComPreco", 0)) & "</chkFlaComPreco>"
                        sNoXML = sNoXML & "<getCod_Prd>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "CodREF", "")) & "</getCod_Prd>"
                        sNoXML = sNoXML & "<txtCodEAN>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "CodEAN", "")) & "</txtCodEAN>"
                        sNoXML = sNoXML & "<txtCodEANUN>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "CodEANun", "")) & "</txtCodEANUN>"
                        sNoXML = sNoXML & "<getDescricao>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "Descricao", "")) & "</getDescricao>"
                        ' The four detail description columns are joined into one text with no
                        ' separator, then encoded once as a whole.
                        sNoXML = sNoXML & "<getDescr_Det>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "Descr_Det", "") + gFunMostra(dbSta, "Descr_Det2", "") + gFunMostra(dbSta, "Descr_Det3", "") + gFunMostra(dbSta, "Descr_Det4", "")) & "</getDescr_Det>"
                        sNoXML = sNoXML & "<txtNomFor>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "NomFor", "")) & "</txtNomFor>"
                        sNoXML = sNoXML & "<txtSitTrib>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "SitTrib", "")) & "</txtSitTrib>"
                        sNoXML = sNoXML & "<txtClasFis>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "ClasFis", "")) & "</txtClasFis>"
                        sNoXML = sNoXML & "<txtCodClaExt>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "CodClasExt", "")) & "</txtCodClaExt>"
                        sNoXML = sNoXML & "<GetUN>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "UN", "")) & "</GetUN>"
                        sNoXML = sNoXML & "<txtQtdDec>" & Trim(gFunMostra(dbSta, "QtdDec", 0)) & "</txtQtdDec>"
                        ' Weight and the three dimension fields use four decimals, e.g. 1.5
                        ' becomes "1.5000". Prices, rates, margin and quantities below use two,
                        ' e.g. 12.5 becomes "12.50".
                        sNoXML = sNoXML & "<txtPesoLiq>" & Format(gFunMostra(dbSta, "PesoUnit", 0), "0.0000") & "</txtPesoLiq>"
                        sNoXML = sNoXML & "<txtDimAlt>" & Format(gFunMostra(dbSta, "DimAlt", 0), "0.0000") & "</txtDimAlt>"
                        sNoXML = sNoXML & "<txtDimLar>" & Format(gFunMostra(dbSta, "DimLar", 0), "0.0000") & "</txtDimLar>"
                        sNoXML = sNoXML & "<txtDimQtde>" & Format(gFunMostra(dbSta, "DimQtde", 0), "0.0000") & "</txtDimQtde>"
                        sNoXML = sNoXML & "<txtLocal>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "Local", "")) & "</txtLocal>"
                        ' When the rate column is NULL the txtPerICMS element is left out
                        ' entirely, rather than written as 0.00, so the XML can tell "no rate"
                        ' apart from a zero rate. txtPerIPI below follows the same rule.
                        If VarType(dbSta("AliIcms")) <> vbNull Then
                            sNoXML = sNoXML & "<txtPerICMS>" & Format(gFunMostra(dbSta, "AliIcms", 0), "0.00") & "</txtPerICMS>"
                        End If
                        If VarType(dbSta("AliIpi")) <> vbNull Then
                            sNoXML = sNoXML & "<txtPerIPI>" & Format(gFunMostra(dbSta, "AliIpi", 0), "0.00") & "</txtPerIPI>"
                        End If
                        ' Unlike the two rates above, the margin is always written, using whatever
                        ' gFunMostra returns for the default 0.
                        sNoXML = sNoXML & "<txtMargNeg>" & Format(gFunMostra(dbSta, "MargNeg", 0), "0.00") & "</txtMargNeg>"
                        sNoXML = sNoXML & "<chkFlaLote>" & Trim(gFunMostra(dbSta, "FlaLote", 0)) & "</chkFlaLote>"
                        sNoXML = sNoXML & "<chkFlaDefeito>" & Trim(gFunMostra(dbSta, "FlaDefeito", 0)) & "</chkFlaDefeito>"
                        sNoXML = sNoXML & "<getPreco_Comp>" & Format(gFunMostra(dbSta, "Preco_Comp", 0), "0.00") & "</getPreco_Comp>"
                        sNoXML = sNoXML & "<getPreco_Vend>" & Format(gFunMostra(dbSta, "Preco_Vend", 0), "0.00") & "</getPreco_Vend>"
                        sNoXML = sNoXML & "<getPreco_Func>" & Format(gFunMostra(dbSta, "Preco_Func", 0), "0.00") & "</getPreco_Func>"
                        sNoXML = sNoXML & "<txtPrecoMedio>" & Format(gFunMostra(dbSta, "CustoMedio", 0), "0.00") & "</txtPrecoMedio>"
                        sNoXML = sNoXML & "<getDtPreco_Comp>" & Format(gFunMostra(dbSta, "DtPreco_Comp", ""), "dd/MM/yyyy") & "</getDtPreco_Comp>"
                        sNoXML = sNoXML & "<getDtPreco_Vend>" & Format(gFunMostra(dbSta, "DtPreco_Vend", ""), "dd/MM/yyyy") & "</getDtPreco_Vend>"

                        ' The plain and Cpa columns come from the same SysHistorico and SysBudget
                        ' tables joined twice; the AS aliases in the query keep the two sets
                        ' apart.
                        sNoXML = sNoXML & "<txtColCodHis>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "CodHis", "")) & "</txtColCodHis>"
                        sNoXML = sNoXML & "<txtColHisDesc>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "DesHis", "")) & "</txtColHisDesc>"
                        sNoXML = sNoXML & "<txtColCodHisCpa>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "CodHisCpa", "")) & "</txtColCodHisCpa>"
                        sNoXML = sNoXML & "<txtColHisCpaDesc>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "DesHisCpa", "")) & "</txtColHisCpaDesc>"

                        sNoXML = sNoXML & "<txtColCodBud>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "CodBudget", "")) & "</txtColCodBud>"
                        sNoXML = sNoXML & "<txtColDesBud>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "DesBudget", "")) & "</txtColDesBud>"
                        sNoXML = sNoXML & "<txtColCodBudCpa>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "CodBudgetCpa", "")) & "</txtColCodBudCpa>"
                        sNoXML = sNoXML & "<txtColDesBudCpa>" & HttpUtility.HtmlEncode(gFunMostra(dbSta, "DesBudgetCpa", "")) & "</txtColDesBudCpa>"

                        sNoXML = sNoXML & "<chkFlaCompLock>" & Trim(gFunMostra(dbSta, "FlaCompLock", 0)) & "</chkFlaCompLock>"
                        sNoXML = sNoXML & "<txtQtdeMin>" & Format(gFunMostra(dbSta, "QtdeMin", 0), "0.00") & "</txtQtdeMin>"
                        sNoXML = sNoXML & "<txtQtdeMax>" & Format(gFunMostra(dbSta, "QtdeMax", 0), "0.00") & "</txtQtdeMax>"

                    End If
                    dbSta.Close()
                End If
            End If

            ' This sum runs even when CodPrd is empty, in which case CodMat is compared with an
            ' empty literal.
            strSql = ""
            strSql = strSql & "SELECT "
            strSql = strSql & "   SUM(Qtde) AS Qtde "
            strSql = strSql & "FROM "
            strSql = strSql & "   StMovItem "
            strSql = strSql & "WHERE "
            ' Only movements of type SINI for company 1 are summed for this product code.
            strSql = strSql & "   TipMov = 'SINI' AND "
            strSql = strSql & "   CodMat = '" & Replace(Trim(sCodPrd), "'", "''") & "' AND "
            strSql = strSql & "   SeqEmp = 1 "

            If gSubOpenDynaset(dbCon, strSql, dbSta) Then
                ' An aggregate with no GROUP BY always returns exactly one row, so Read succeeds
                ' even when there are no SINI movements. SUM is then NULL and gFunMostra is given
                ' a default of 0.
                If dbSta.Read Then
                    sNoXML = sNoXML & "<txtQtdIni>" & Format(gFunMostra(dbSta, "Qtde", 0), "0.00") & "</txtQtdIni>"
                End If
                dbSta.Close()
            End If

            sNoXML = sNoXML & "</StCadPro>"
            ' Called only after StCadPro is closed, so the XML handed over has both elements
            ' complete.
            Call POST_XML(sNoXML)

            Finally
                ' After a normal run every reader is already closed. This handles an exception
                ' thrown mid-read, and closes the reader before the connection it depends on.
                If dbSta IsNot Nothing AndAlso Not dbSta.IsClosed Then dbSta.Close()
                dbCon.Close()
            End Try
        Else
            ' The Session keys are set before POST_SubMostraErro is called, which reads them to
            ' show the text and the return link.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"

            Call POST_SubMostraErro()
        End If
    End Sub

End Class
