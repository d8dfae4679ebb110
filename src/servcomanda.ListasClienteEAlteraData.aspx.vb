Imports System
Imports System.Web
Imports System.Data.SqlClient
Imports System.Net.Mail

Partial Public Class servcomanda
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds an XML list of package items for the client whose code comes in the query string
    ''' txtCod, then posts it. Each open package line becomes a TIPO 001 row, followed by TIPO 002
    ''' rows for the items of that package that already have a CODBAI. If the database cannot be
    ''' opened, an error message and a redirect target are stored in Session and the error page is
    ''' shown instead.
    ''' </summary>
    Sub CLI_ListaPacote()

        Dim oSQLConnect As New SqlConnection

        Dim sXMLResp As String = ""


        sXMLResp = ""

        'Abre o Banco de Dados
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), oSQLConnect) Then

            Dim oDyn As SqlClient.SqlDataReader = Nothing
            ' Single quotes are doubled so the client code can sit inside the quoted SQL literals
            ' used in both branches of the query.
            Dim sCodCliente As String = Replace(Request.QueryString("txtCod"), "'", "''")
            Dim sSQL As String = ""

            sSQL = ""
            ' The first branch covers rows whose CODBAI is null. Grouping collapses identical
            ' salon/code/package/service/date rows, so QTDE counts them and VALOR_TOT takes the
            ' largest total of the HIMVITEM row for the package code. For example, three open rows
            ' for the same package and service yield one row with QTDE 3.
            sSQL += "SELECT "
            sSQL += "   A.SALAO, "
            sSQL += "   A.CODIGO, "
            sSQL += "   A.COD_PAC, "
            sSQL += "   A.SERV,  "
            sSQL += "   '001' AS TIPO,  "
            sSQL += "   D.DATA,  "
            sSQL += "   C.ESPECIFICA AS NOMPAC,  "
            sSQL += "   B.ESPECIFICA,  "
            sSQL += "   MAX(E.VALOR_TOT) AS VALOR_TOT,  "
            sSQL += "   COUNT(*) AS QTDE,  "
            sSQL += "   NULL AS CODBAI,  "
            sSQL += "   NULL AS DTABAI "
            sSQL += "FROM   "
            sSQL += "   HIMVITEMPRE A  "
            sSQL += "   LEFT JOIN HICADSRV B  "
            sSQL += "      ON B.CODIGO = A.SERV "
            sSQL += "   LEFT JOIN HICADSRV C "
            sSQL += "      ON C.CODIGO = A.COD_PAC "
            sSQL += "   LEFT JOIN HIMVCORP D "
            sSQL += "      ON D.SALAO = A.SALAO AND  "
            sSQL += "         D.CODIGO = A.CODIGO  "
            sSQL += "   LEFT JOIN HIMVITEM E "
            sSQL += "      ON E.SALAO = A.SALAO AND  "
            sSQL += "         E.CODIGO = A.CODIGO AND  "
            sSQL += "         E.SERV = A.COD_PAC "
            sSQL += "WHERE "
            sSQL += "   A.COD_CLI = '" & sCodCliente & "' AND "
            sSQL += "   A.CODBAI IS NULL "
            sSQL += "GROUP BY "
            sSQL += "   A.SALAO, "
            sSQL += "   A.CODIGO, "
            sSQL += "   A.COD_PAC, "
            sSQL += "   D.DATA, "
            sSQL += "   A.SERV , "
            sSQL += "   B.ESPECIFICA, "
            sSQL += "   C.ESPECIFICA "
            sSQL += ""
            ' Both branches must return the same number of columns in the same order, which is why
            ' the second branch fills NOMPAC, ESPECIFICA, VALOR_TOT and QTDE with NULL. UNION also
            ' drops rows that are identical across branches.
            sSQL += "UNION "
            sSQL += ""
            ' The second branch lists rows that already have a CODBAI. A row is kept only while
            ' the same salon, code, service and package still has a row with a null CODBAI, so a
            ' package that is fully consumed does not appear.
            sSQL += "SELECT "
            sSQL += "   A.SALAO, "
            sSQL += "   A.CODIGO, "
            sSQL += "   A.COD_PAC, "
            sSQL += "   A.SERV,  "
            sSQL += "   '002' AS TIPO, "
            sSQL += "   D.DATA,"
            sSQL += "   NULL AS NOMPAC,  "
            sSQL += "   NULL AS ESPECIFICA,  "
            sSQL += "   NULL AS VALOR_TOT,  "
            sSQL += "   NULL AS QTDE, "
            sSQL += "   A.CODBAI,  "
            sSQL += "   A.DTABAI  "
            sSQL += "FROM  "
            sSQL += "   HIMVITEMPRE A "
            sSQL += "   LEFT JOIN HIMVCORP D  "
            sSQL += "      ON D.SALAO = A.SALAO AND  "
            sSQL += "         D.CODIGO = A.CODIGO     "
            sSQL += "WHERE "
            sSQL += "   A.COD_CLI = '" & sCodCliente & "' AND  "
            sSQL += "   A.CODBAI IS NOT NULL AND  "
            sSQL += "   EXISTS ( "
            sSQL += "      SELECT "
            sSQL += "         * "
            sSQL += "      FROM "
            sSQL += "         HIMVITEMPRE Y "
            sSQL += "      WHERE  "
            sSQL += "         Y.SALAO = A.SALAO AND  "
            sSQL += "         Y.CODIGO = A.CODIGO AND  "
            sSQL += "         Y.SERV = A.SERV AND  "
            sSQL += "         Y.COD_PAC = A.COD_PAC AND  "
            sSQL += "         Y.CODBAI IS NULL  "
            sSQL += "      ) "
            ' Sorting by TIPO after the key columns places each 001 row just before the 002 rows
            ' of the same package and service, with the newest DATA first.
            sSQL += "ORDER BY "
            sSQL += "   D.DATA DESC,"
            sSQL += "   A.SALAO, "
            sSQL += "   A.CODIGO, "
            sSQL += "   A.COD_PAC, "
            sSQL += "   A.SERV,"
            sSQL += "   TIPO "


            If gSubOpenDynaset(oSQLConnect, sSQL, oDyn) Then
                While oDyn.Read
                    sXMLResp &= "<pac_cliente>"
                    sXMLResp = sXMLResp + "<TIPO>" + gFunMostra(oDyn, "TIPO", "") + "</TIPO>"
                    sXMLResp = sXMLResp + "<SERV>" + gFunMostra(oDyn, "SERV", "") + "</SERV>"
                    sXMLResp &= "<DATA>" & Format(gFunMostra(oDyn, "DATA", ""), "dd/MM/yy") & "</DATA>"
                    sXMLResp &= "<NOMPAC>" & gFunRetHTML(gFunAbrevNome(gFunMostra(oDyn, "NOMPAC", ""))) & "</NOMPAC>"
                    sXMLResp &= "<ESPECIFICA>" & gFunRetHTML(gFunAbrevNome(gFunMostra(oDyn, "ESPECIFICA", ""))) & "</ESPECIFICA>"
                    ' The default 0 is passed for QTDE and VALOR_TOT because these columns are
                    ' null on every TIPO 002 row.
                    sXMLResp &= "<QTDE>" & Format(gFunMostra(oDyn, "QTDE", 0), "0") & "</QTDE>"
                    sXMLResp &= "<VALOR_TOT>" & Format(gFunMostra(oDyn, "VALOR_TOT", 0), "0.00") & "</VALOR_TOT>"
                    sXMLResp = sXMLResp + "<CODBAI>" + gFunMostra(oDyn, "CODBAI", "") + "</CODBAI>"
                    ' DTABAI is written only when it is not null, so TIPO 001 rows, whose DTABAI
                    ' is always NULL, carry no DTABAI element. It uses a four-digit year, unlike
                    ' DATA.
                    If VarType(oDyn("DTABAI")) <> vbNull Then
                        sXMLResp &= "<DTABAI>" & Format(oDyn("DTABAI"), "dd/MM/yyyy") & "</DTABAI>"
                    End If
                    sXMLResp &= "</pac_cliente>"
                End While
                oDyn.Close()
            End If

            ' The accumulated string is posted even when the query failed or returned nothing, in
            ' which case it is empty.
            POST_XML(sXMLResp)

            oSQLConnect.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub

    ''' <summary>
    ''' Posts the client's visit history as his_cliente elements, one per joined item row, newest
    ''' first. The optional CodElradex value makes the list start at visits whose Codigo is at or
    ''' below it.
    ''' </summary>
    Sub CLI_ListaHistorico()

        Dim oSQLConnect As New SqlConnection

        Dim sXMLResp As String = ""


        sXMLResp = ""

        'Abre o Banco de Dados
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), oSQLConnect) Then

            Dim oDyn As SqlClient.SqlDataReader = Nothing
            Dim sCodCliente, sCodElradex As String
            ' lCount counts distinct visit codes, not rows.
            Dim lCount As Long = 0

            'Le os Parâmetros passados pela URL
            sCodCliente = Replace(Request.QueryString("txtCod"), "'", "''")
            sCodElradex = Replace(Request.QueryString("CodElradex"), "'", "''")

            Dim sSQL As String = ""

            sSQL = ""
            sSQL += "SELECT "
            sSQL += "     HIMvCorp.Data, "
            sSQL += "     HIMvCorp.Codigo, "
            sSQL += "     HICadSrv.Especifica, "
            sSQL += "     HICdFunc.Abrev, "
            sSQL += "     HIMvCorp.Obs "
            'Tabelas
            sSQL += "FROM "
            sSQL += "     HIMvCorp "
            sSQL += "     Left Join HIMvItem "
            sSQL += "     ON  HIMvItem.Codigo = HIMvCorp.Codigo AND "
            sSQL += "         HIMvItem.Salao = HIMvCorp.Salao "
            sSQL += "     Left Join HICadSrv "
            sSQL += "     ON  HICadSrv.Codigo = HIMvItem.Serv "
            sSQL += "     Left Join HICdFunc "
            sSQL += "     ON  HICdFunc.Codigo = HIMvItem.CodFunc AND "
            sSQL += "         HICdFunc.Salao = HIMvItem.Salao "
            'Clausula Where
            sSQL += "WHERE "
            sSQL += "     HIMvCorp.Cod_Cli = '" & sCodCliente & "' "
            ' With no CodElradex the filter is omitted and the list starts at the newest visit.
            ' The comparison is between quoted strings, so it follows string order.
            If sCodElradex <> "" Then
                sSQL += " AND HIMvCorp.Codigo <= '" & sCodElradex & "' "
            End If
            sSQL += "ORDER BY "
            ' Sorting by Data and then Codigo, both descending, keeps all item rows of one visit
            ' together, which the change-of-code test in the loop relies on.
            sSQL += "     HIMvCorp.Data DESC, "
            sSQL += "     HIMvCorp.Codigo DESC, "
            sSQL += "     HICdFunc.Abrev "

            If gSubOpenDynaset(oSQLConnect, sSQL, oDyn) Then
                Dim iCodigo As String = ""

                While oDyn.Read

                    ' A new visit starts whenever Codigo differs from the previous row. When the
                    ' 20th distinct visit is reached, only an empty placeholder carrying its code
                    ' is written and the loop ends. With 25 visits, visits 1–19 are output in full
                    ' and visit 20 appears only as that code. Passing this code as CodElradex
                    ' makes the next call start at that visit, because of the <= filter.
                    If iCodigo <> gFunMostra(oDyn, "codigo", "") Then
                        lCount = lCount + 1
                        If lCount >= 20 Then
                            sXMLResp &= "<his_cliente>"
                            sXMLResp = sXMLResp + "<codigo>" + gFunMostra(oDyn, "codigo", "") + "</codigo>"
                            sXMLResp &= "<data></data>"
                            sXMLResp &= "<especifica></especifica>"
                            sXMLResp &= "<abrev></abrev>"

                            sXMLResp &= "<obs></obs>"
                            sXMLResp &= "<foto></foto>"
                            sXMLResp &= "</his_cliente>"
                            Exit While
                        End If

                        iCodigo = gFunMostra(oDyn, "codigo", "")
                    End If

                    sXMLResp &= "<his_cliente>"
                    sXMLResp = sXMLResp + "<codigo>" + gFunMostra(oDyn, "codigo", "") + "</codigo>"
                    sXMLResp &= "<data>" & Format(gFunMostra(oDyn, "Data", ""), "dd/MM/yy") & "</data>"
                    sXMLResp &= "<especifica>" & gFunRetHTML(gFunAbrevNome(gFunMostra(oDyn, "especifica", ""))) & "</especifica>"
                    sXMLResp &= "<abrev>" & gFunRetHTML(gFunAbrevNome(gFunMostra(oDyn, "abrev", ""))) & "</abrev>"

                    sXMLResp &= "<obs>" & gFunRetHTML(gFunMostra(oDyn, "obs", "")) & "</obs>"

                    ' The photo path joins gPathFoto, "_foto\COMANDA\", a subfolder from
                    ' gFunSubDirExt and the trimmed code plus ".PNG". Dir returns an empty string
                    ' when the file is absent. The check runs again for every item row of the same
                    ' visit.
                    Dim sNomeFoto As String = gFunSubDirExt(gPathFoto & "_foto\COMANDA\", gFunMostra(oDyn, "codigo", ""), False) & "\" & Trim(gFunMostra(oDyn, "codigo", "")) & ".PNG"
                    If Dir(sNomeFoto) = "" Then
                        'Não existe foto
                        sXMLResp &= "<foto></foto>"
                    Else
                        'Existe foto
                        sXMLResp = sXMLResp + "<foto>" + "../_imgfoto/frmGrap.aspx?ID_FOTO=D" + gFunMostra(oDyn, "codigo", "") + "" + "</foto>"
                    End If

                    sXMLResp &= "</his_cliente>"

                End While
                oDyn.Close()
            End If

            POST_XML(sXMLResp)

            oSQLConnect.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub

    ''' <summary>
    ''' Posts the appointments whose CodElradex equals the query value, ordered by HORA, as
    ''' his_agenda elements holding the phone, time, professional abbreviation and a note.
    ''' </summary>
    Sub DPI_ListaAgenda()

        Dim oSQLConnect As New SqlConnection

        Dim sXMLResp As String = ""


        sXMLResp = ""

        'Abre o Banco de Dados
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), oSQLConnect) Then

            Dim oDyn As SqlClient.SqlDataReader = Nothing
            Dim sCodElradex As String
            Dim lCount As Long = 0

            'Le os Parâmetros passados pela URL
            sCodElradex = Replace(Request.QueryString("CodElradex"), "'", "''")

            Dim sSQL As String = ""

            sSQL = ""
            sSQL = ""
            sSQL += "SELECT "
            sSQL += "   CASE "
            ' COALESCE treats a null number as empty, so the phone becomes "(DDD)number" only when
            ' NumTel has content, and an empty string otherwise.
            sSQL += "      WHEN COALESCE(A.NumTel,'') <> '' THEN '(' + A.NumDDD + ')' + A.NumTel "
            sSQL += "      ELSE '' "
            sSQL += "   END AS NumTel, "
            sSQL += "   A.HORA, "
            sSQL += "   C.ABREV, "
            sSQL += "   A.OBS, "
            sSQL += "   A.FlaSemPref, "
            sSQL += "   A.FlaEncaixe "
            sSQL += "FROM "
            sSQL += "   AgeCliente A "
            sSQL += "   LEFT JOIN HiCdFunc C "
            sSQL += "      ON C.SALAO  = A.SALAO AND "
            sSQL += "         C.CODIGO = A.CodProf "
            sSQL += "WHERE "
            sSQL += "   A.CodElradex = '" & sCodElradex & "' "
            sSQL += "ORDER BY "
            sSQL += "   A.HORA "

            If gSubOpenDynaset(oSQLConnect, sSQL, oDyn) Then
                Dim iCodigo As String = ""

                While oDyn.Read

                    ' The note joins the two flags and the free text with <br> between the parts.
                    ' Both flags plus the text "X" give "Sem Preferência<br>Encaixe<br>X", and no
                    ' flags give just the text. Because the note is passed through HtmlEncode on
                    ' output, the <br> parts travel as encoded text.
                    Dim sObs As String = ""
                    If gFunMostra(oDyn, "FlaSemPref", 0) = 1 Then
                        sObs = sObs & "Sem Preferência"
                    End If
                    If gFunMostra(oDyn, "FlaEncaixe", 0) = 1 Then
                        If sObs <> "" Then
                            sObs = sObs & "<br>"
                        End If
                        sObs = sObs & "Encaixe"
                    End If
                    If sObs <> "" Then
                        sObs = sObs & "<br>"
                    End If
                    sObs = sObs + gFunMostra(oDyn, "obs", "")

                    sXMLResp &= "<his_agenda>"
                    ' Fields in this list are encoded with HttpUtility.HtmlEncode, whereas the two
                    ' client lists use gFunRetHTML.
                    sXMLResp &= "<telefone>" & HttpUtility.HtmlEncode(gFunMostra(oDyn, "NumTel", "")) & "</telefone>"
                    ' Takes characters 1–2 and 3–4 of Hora, so a stored "0930" becomes "09:30".
                    sXMLResp &= "<Hora>" & HttpUtility.HtmlEncode(Mid(gFunMostra(oDyn, "Hora", ""), 1, 2) & ":" & Mid(gFunMostra(oDyn, "Hora", ""), 3, 2)) & "</Hora>"
                    sXMLResp &= "<abrev>" & HttpUtility.HtmlEncode(gFunAbrevNome(gFunMostra(oDyn, "abrev", ""))) & "</abrev>"
                    sXMLResp &= "<obs>" & HttpUtility.HtmlEncode(sObs) & "</obs>"
                    sXMLResp &= "</his_agenda>"

                End While
                oDyn.Close()
            End If

            POST_XML(sXMLResp)

            oSQLConnect.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub

    ''' <summary>
    ''' Checks the query value Data and, if it passes, stores it in Session("gDataSel") as yyyyMMdd
    ''' and posts an empty XML answer. Every rejection shows the "Data Inválida" alert and leaves
    ''' the session value unchanged.
    ''' </summary>
    Sub DPI_AlteraData()

        Dim sData As String
        Dim iDia As Long
        Dim iMes As Long
        Dim iAno As Long

        sData = Request.QueryString("Data")

        If Trim(sData) = "" Then
            POST_SubMostraAlerta("Data Inválida", "")
            Exit Sub
        End If

        ' IsDate only checks that the text parses as a date. The parts below are then read at
        ' fixed positions that assume the dd/MM/yyyy layout.
        If Not IsDate(sData) Then
            POST_SubMostraAlerta("Data Inválida", "")
            Exit Sub
        End If

        ' Day, month and year come from characters 1–2, 4–5 and 7–10. "25/12/2024" gives 25, 12
        ' and 2024. An unpadded "5/3/2024" gives month Val("/2") = 0 and is rejected by the month
        ' range check.
        iDia = CLng(Val(Mid(sData, 1, 2)))
        iMes = CLng(Val(Mid(sData, 4, 2)))
        iAno = CLng(Val(Mid(sData, 7, 4)))

        If (iDia > 31) Or (iDia < 1) Then
            POST_SubMostraAlerta("Data Inválida", "")
            Exit Sub
        End If

        If (iMes > 12) Or (iMes < 1) Then
            POST_SubMostraAlerta("Data Inválida", "")
            Exit Sub
        End If

        ' Only years from 1970 to 2100 are accepted. Each part is range-checked on its own,
        ' without checking days against the length of the month.
        If (iAno > 2100) Or (iAno < 1970) Then
            POST_SubMostraAlerta("Data Inválida", "")
            Exit Sub
        End If

        ' Zero-padded parts give "20241225" for "25/12/2024".
        Session("gDataSel") = Format(iAno, "0000") & Format(iMes, "00") & Format(iDia, "00")

        POST_XML("")

    End Sub

End Class
