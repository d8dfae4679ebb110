Option Strict Off
Imports System.Data.SqlClient
Imports System.Web
Partial Public Class servcomanda
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds an XML fragment for the selected day and posts it with POST_XML. The fragment holds
    ''' comandas from HIMVCORP and appointments from AgeCliente, optionally narrowed to one
    ''' professional (CodEquipe). The Modo parameter decides which of the two sets is queried: 0
    ''' picks a mode automatically, 1 lists appointments, 2 lists unpaid comandas and 3 lists paid
    ''' comandas.
    ''' </summary>
    Sub DPI_ListaComanda()
        Dim lConn As New SqlConnection
        Dim lRst As SqlDataReader
        Dim lSql As String
        Dim lXML As String
        Dim vCod As String
        Dim vCodAge As String
        Dim vCliAux As String
        Dim vAuxModo As String
        Dim vCodProf As String
        Dim vSeqRegAge As Integer

        Dim VID As String
        Dim vCOD_CLI As String
        Dim vNomArq As String
        Dim vPathFoto As String

        Dim vObs As String

        lXML = ""

        ' gSession("gDataSel") is read as yyyyMMdd: characters 7-8 give the day, 5-6 the month and
        ' 1-4 the year, which are emitted as dd/MM/yyyy.
        lXML = lXML & "<DataAtual>" & Mid(Session("gDataSel"), 7, 2) & "/" & Mid(Session("gDataSel"), 5, 2) & "/" & Mid(Session("gDataSel"), 1, 4) & "</DataAtual>"

        ' DataDif is 0 only when the selected date equals today on the server clock; any other
        ' date, past or future, gives 1.
        If Session("gDataSel") = Format(Now, "yyyyMMdd") Then
            lXML = lXML & "<DataDif>" & 0 & "</DataDif>"
        Else
            lXML = lXML & "<DataDif>" & 1 & "</DataDif>"
        End If

        ' If the connection fails, control jumps to vErro, which stores the message in Session and
        ' shows the error page, so no XML is posted.
        If Not gSubAbreDatabase(Session("UserDB"), Session("Password"), lConn) Then
            GoTo vErro
        End If

        lRst = Nothing
        lSql = ""

        vCodProf = Request.QueryString.Item("CodEquipe")

        vAuxModo = Request.QueryString.Item("Modo")

        ' Val turns a missing or non-numeric SeqRegAge into 0, and 0 is treated below as "no
        ' single appointment requested".
        vSeqRegAge = Val(Request.QueryString.Item("SeqRegAge"))


        ' Automatic mode counts the professional's unpaid comandas for the date; unpaid means an
        ' empty COD_PAG and a zero VLPAGO. A count above 0 switches to mode 2 (open comandas),
        ' otherwise to mode 1 (pending appointments). The resolved mode is echoed in <Modo> only
        ' in this case.
        If vAuxModo = "0" Then
            lSql = ""
            lSql = lSql & "SELECT "
            lSql = lSql & "   COUNT(*) AS Qtde "
            lSql = lSql & "FROM "
            lSql = lSql & "   HIMVCORP B "
            lSql = lSql & "   LEFT JOIN AgeCliente A "
            lSql = lSql & "      ON A.Salao = B.Salao AND A.CodElradex = B.CODIGO "
            lSql = lSql & "WHERE "
            lSql = lSql & "   B.SALAO = '" & gSalaoCorr & "' AND  "
            lSql = lSql & "   B.Data = '" & Session("gDataSel") & "' AND "
            ' Because A.CodProf is tested in WHERE, comandas without an appointment row for this
            ' professional are dropped even though the join is LEFT.
            lSql = lSql & "   A.CodProf = '" & Replace(vCodProf, "'", "''") & "' AND "
            lSql = lSql & "   COALESCE(B.COD_PAG,'') = '' AND COALESCE(B.VLPAGO,0) = 0 "

            If gSubOpenDynaset(lConn, lSql, lRst) Then
                If lRst.Read Then
                    If gFunMostra(lRst, "Qtde", 0) > 0 Then

                        vAuxModo = "2"
                    Else
                        vAuxModo = "1"
                    End If
                End If
                lRst.Close()
            End If

            lXML = lXML & "<Modo>" & vAuxModo & "</Modo>"
        End If

        lSql = ""

        ' With a professional, modes 2 and 3 list comandas reached through that professional's
        ' appointments. Mode 1 leaves lSql empty here, so only the appointment query further down
        ' runs.
        If vCodProf <> "" Then
            If vAuxModo = "2" Or vAuxModo = "3" Then
                lSql = lSql & "SELECT "
                lSql = lSql & "   'D' AS Tipo, "
                ' Comanda rows get CodSeq built from a fixed prefix plus CODIGO, so they can be
                ' sorted with the appointment rows' CodSeq in the final ORDER BY ... DESC.
                lSql = lSql & "   '9999' + '1' + B.CODIGO AS CodSeq, "
                lSql = lSql & "   B.COD_CLI, "
                lSql = lSql & "   A.HORA AS HOR_AGE, "
                lSql = lSql & "   B.HOR_ENT, "
                lSql = lSql & "   B.HOR_SAI, "
                lSql = lSql & "   B.CODIGO, "

                lSql = lSql & "   CASE "
                lSql = lSql & "      WHEN COALESCE(A.NumTel,'') <> '' THEN '(' + A.NumDDD + ')' + A.NumTel "
                lSql = lSql & "      ELSE '' "
                lSql = lSql & "   END AS NUM_TEL, "

                lSql = lSql & "   A.SeqReg AS COD_AGE, "

                lSql = lSql & "   B.CodNF AS CodNF, "
                lSql = lSql & "   C.ABREV AS ABREV,  "
                lSql = lSql & "   B.NOME_CLIEN AS NOMCLI,  "

                lSql = lSql & "   B.VLTOTAL AS VLTOTAL, "

                ' A comanda counts as paid when it has a COD_PAG or a nonzero VLPAGO. Paid
                ' comandas give 1 and open ones 0, while appointment rows use -1, so ORDER BY
                ' FlaFechado lists appointments first, then open comandas, then paid ones.
                lSql = lSql & "   CASE "
                lSql = lSql & "      WHEN COALESCE(B.COD_PAG,'') <> '' OR COALESCE(B.VLPAGO,0) <> 0 THEN 1 "
                lSql = lSql & "      ELSE 0 "
                lSql = lSql & "   END AS FlaFechado, "

                ' The status is 99 for a paid comanda and 2 when at least one linked appointment
                ' has FlaAberto below 2 (NULL counts as 0). Otherwise it is 3. Appointment-only
                ' rows use 1, which drives the HOR_ENT choice in the loop.
                lSql = lSql & "   CASE "
                lSql = lSql & "      WHEN COALESCE(B.COD_PAG,'') <> '' OR COALESCE(B.VLPAGO,0) <> 0 THEN 99"
                lSql = lSql & "      WHEN EXISTS (SELECT * FROM AgeCliente Y WHERE Y.Salao = B.Salao AND Y.CodElradex = B.CODIGO AND COALESCE(FlaAberto,0) < 2) THEN 2 "
                lSql = lSql & "      ELSE 3"
                lSql = lSql & "   END AS CodStatus, "

                ' These placeholder NULL columns keep the column count and order the same as the
                ' appointment SELECT, which the UNION needs.
                lSql = lSql & "   NULL AS OBS, "
                lSql = lSql & "   NULL AS FlaSemPref, "
                lSql = lSql & "   NULL AS FlaEncaixe "

                lSql = lSql & "FROM "
                lSql = lSql & "   HIMVCORP B "
                lSql = lSql & "   LEFT JOIN AgeCliente A "
                lSql = lSql & "      ON A.Salao = B.Salao AND A.CodElradex = B.CODIGO"
                lSql = lSql & "   LEFT JOIN HiCdFunc C"
                lSql = lSql & "     ON C.SALAO  = A.SALAO AND "
                lSql = lSql & "        C.CODIGO = A.CodProf "

                lSql = lSql & "WHERE "
                lSql = lSql & "   B.SALAO = '" & gSalaoCorr & "' AND  "
                lSql = lSql & "   B.Data = '" & Session("gDataSel") & "' AND "
                lSql = lSql & "   A.CodProf = '" & Replace(vCodProf, "'", "''") & "'  "
                ' Mode 2 keeps only unpaid comandas and mode 3 only paid ones, using the same paid
                ' test as FlaFechado.
                If vAuxModo = "2" Then
                    lSql = lSql & "   AND NOT (COALESCE(B.COD_PAG,'') <> '' OR COALESCE(B.VLPAGO,0) <> 0) "
                ElseIf vAuxModo = "3" Then
                    lSql = lSql & "   AND (COALESCE(B.COD_PAG,'') <> '' OR COALESCE(B.VLPAGO,0) <> 0) "
                End If
            End If
        Else
            ' Without a professional, every comanda of the date is listed. GROUP BY collapses a
            ' comanda with several appointments into one row: MIN gives the earliest appointment
            ' hour and MAX picks one value for columns outside the grouping keys. Phone and
            ' appointment code are NULL because they differ per appointment.
            lSql = lSql & "SELECT "
            lSql = lSql & "   'D' AS Tipo, "
            lSql = lSql & "   '9999' + '1' + B.CODIGO AS CodSeq, "
            lSql = lSql & "   B.COD_CLI, "
            lSql = lSql & "   MIN(A.HORA) AS HOR_AGE, "
            lSql = lSql & "   B.HOR_ENT, "
            lSql = lSql & "   B.HOR_SAI, "
            lSql = lSql & "   B.CODIGO, "

            lSql = lSql & "   NULL AS NUM_TEL, "

            lSql = lSql & "   NULL AS COD_AGE, "

            lSql = lSql & "   MAX(B.CodNF) AS CodNF, "
            lSql = lSql & "   MAX(C.ABREV) AS ABREV,  "
            lSql = lSql & "   MAX(B.NOME_CLIEN) AS NOMCLI,  "

            lSql = lSql & "   MAX(B.VLTOTAL) AS VLTOTAL, "

            lSql = lSql & "   CASE "
            lSql = lSql & "      WHEN MAX(COALESCE(B.COD_PAG,'')) <> '' OR MAX(COALESCE(B.VLPAGO,0)) <> 0 THEN 1 "
            lSql = lSql & "      ELSE 0 "
            lSql = lSql & "   END AS FlaFechado, "

            lSql = lSql & "   CASE "
            lSql = lSql & "      WHEN MAX(COALESCE(B.COD_PAG,'')) <> '' OR MAX(COALESCE(B.VLPAGO,0)) <> 0 THEN 99"
            lSql = lSql & "      WHEN EXISTS (SELECT * FROM AgeCliente Y WHERE Y.Salao = B.Salao AND Y.CodElradex = B.CODIGO AND COALESCE(FlaAberto,0) < 2) THEN 2 "
            lSql = lSql & "      ELSE 3"
            lSql = lSql & "   END AS CodStatus, "

            lSql = lSql & "   NULL AS OBS, "
            lSql = lSql & "   NULL AS FlaSemPref, "
            lSql = lSql & "   NULL AS FlaEncaixe "

            lSql = lSql & "FROM "
            lSql = lSql & "   HIMVCORP B "
            lSql = lSql & "   LEFT JOIN AgeCliente A "
            lSql = lSql & "      ON A.Salao = B.Salao AND A.CodElradex = B.CODIGO"
            lSql = lSql & "   LEFT JOIN HiCdFunc C"
            lSql = lSql & "     ON C.SALAO  = A.SALAO AND "
            lSql = lSql & "        C.CODIGO = A.CodProf "
            lSql = lSql & "WHERE "
            ' When a specific appointment is requested, only its SeqReg filters the rows; salon
            ' and date are not checked in that case.
            If vSeqRegAge <> 0 Then
                lSql = lSql & "   A.SeqReg = " & Str(vSeqRegAge) & " "
            Else
                lSql = lSql & "   B.SALAO = '" & gSalaoCorr & "' AND  "
                lSql = lSql & "   B.Data = '" & Session("gDataSel") & "'  "
            End If
            lSql = lSql & "GROUP BY "
            lSql = lSql & "   B.HOR_ENT, "
            lSql = lSql & "   B.Salao,"
            lSql = lSql & "   B.CODIGO, "
            lSql = lSql & "   B.COD_CLI,"
            lSql = lSql & "   B.HOR_SAI,"
            lSql = lSql & "   B.FlaFechado "
            lSql = lSql & ""
        End If

        ' Appointment rows are added when no professional is given or in mode 1; modes 2 and 3
        ' with a professional return comandas only.
        If vCodProf = "" Or vAuxModo = "1" Then

            ' UNION (not UNION ALL) also removes identical rows from the combined result.
            If lSql <> "" Then lSql = lSql & "UNION "

            lSql = lSql & "SELECT "
            ' Appointments without a client code are typed 'M' and those with one 'A'. The OBS
            ' composition in the loop only applies to 'A'.
            lSql = lSql & "   CASE WHEN A.CodCli IS NULL THEN 'M' ELSE 'A' END AS Tipo, "
            lSql = lSql & "   A.CodSeq, "
            lSql = lSql & "   A.CodCli AS COD_CLI, "
            lSql = lSql & "   A.HORA AS HOR_AGE, "
            lSql = lSql & "   NULL AS HOR_ENT, "
            lSql = lSql & "   NULL AS HOR_SAI, "
            lSql = lSql & "   NULL AS CODIGO, "

            lSql = lSql & "   CASE "
            lSql = lSql & "      WHEN COALESCE(A.NumTel,'') <> '' THEN '(' + A.NumDDD + ')' + A.NumTel "
            lSql = lSql & "      ELSE '' "
            lSql = lSql & "   END AS NUM_TEL, "

            lSql = lSql & "   A.SeqReg AS COD_AGE, "

            lSql = lSql & "   NULL AS CodNF, "
            lSql = lSql & "   C.ABREV,  "
            lSql = lSql & "   A.NomCli AS NOMCLI,"
            lSql = lSql & "   NULL AS VLTOTAL, "
            lSql = lSql & "   -1 AS FlaFechado, "
            lSql = lSql & "   1 AS CodStatus, "
            lSql = lSql & "   A.OBS, "
            lSql = lSql & "   A.FlaSemPref, "
            lSql = lSql & "   A.FlaEncaixe "
            lSql = lSql & "FROM "
            lSql = lSql & "   AgeCliente A "
            lSql = lSql & "   LEFT JOIN HiCdFunc C"
            lSql = lSql & "     ON C.SALAO  = A.SALAO AND "
            lSql = lSql & "        C.CODIGO = A.CodProf "
            lSql = lSql & "WHERE "
            ' This skips appointments whose CodElradex matches an existing comanda in the same
            ' salon, so an appointment does not appear twice beside its comanda.
            lSql = lSql & "   NOT EXISTS (SELECT * FROM HIMVCORP Y WHERE A.SALAO = Y.SALAO AND A.CodElradex = Y.CODIGO)  AND "
            If vSeqRegAge <> 0 Then
                lSql = lSql & "   A.SeqReg = " & Str(vSeqRegAge) & " "
            Else
                lSql = lSql & "   A.SALAO = '" & gSalaoCorr & "' AND  "
                lSql = lSql & "   A.Data = '" & Session("gDataSel") & "' AND "
                ' For the day listing, only appointments not yet attached to a comanda are shown.
                ' A professional's view also includes appointments with no client code; the
                ' salon-wide view requires one.
                lSql = lSql & "   A.CodElradex IS NULL "
                If vCodProf <> "" Then
                    lSql = lSql & "   AND A.CodProf = '" & Replace(vCodProf, "'", "''") & "'  "
                Else
                    lSql = lSql & "   AND A.CodCli IS NOT NULL "
                End If
            End If
        End If
        ' ORDER BY applies to the whole union, so both parts must expose FlaFechado and CodSeq.
        lSql = lSql & "ORDER BY "
        lSql = lSql & "   FlaFechado, "
        lSql = lSql & "   CodSeq DESC "

        If gSubOpenDynaset(lConn, lSql, lRst) Then
            Do While lRst.Read
                ' Appointment rows select CODIGO as NULL, so an empty vCod marks an appointment
                ' and a filled one marks a comanda.
                vCod = gFunMostra(lRst, "CODIGO", "")

                vCOD_CLI = gFunMostra(lRst, "COD_CLI", "")
                ' The appointment code is zero-padded to seven digits, e.g. 42 gives "0000042".
                ' Appointments get ID "A0000042" and comandas get "B" followed by CODIGO, which
                ' keeps the two kinds of ID apart.
                vCodAge = Format(gFunMostra(lRst, "COD_AGE", 0), "0000000")
                If vCod = "" Then
                    VID = "A" & vCodAge
                Else
                    VID = "B" & vCod
                End If

                lXML = lXML & "<ELRADEX>"

                lXML = lXML & "<Tipo>" & Trim(gFunMostra(lRst, "Tipo", "")) & "</Tipo>"

                lXML = lXML & "<ID>" & HttpUtility.HtmlEncode(VID) & "</ID>"

                lXML = lXML & "<CodStatus>" & HttpUtility.HtmlEncode(Trim(gFunMostra(lRst, "CodStatus", 0))) & "</CodStatus>"

                'monta path da foto
                vNomArq = ""
                ' The photo lookup tries the comanda's own PNG first, then the client's PNG, then
                ' falls back to the blank placeholder. Found files are served through frmGrap.aspx
                ' with prefix D for a comanda or C for a client.
                If vCod <> "" Then
                    vPathFoto = gFunSubDirExt(gPathFoto & "_foto\COMANDA\", vCod, False) & "\" & Trim(vCod) & ".PNG"
                    ' Dir returns an empty string when the file is absent, which is the only
                    ' existence test used here.
                    If Dir(vPathFoto) = "" Then
                        If vCOD_CLI = "" Then
                            vCliAux = ""
                            vNomArq = "../img/FotoBranco.png"
                        Else

                            vPathFoto = gFunSubDirExt(gPathFoto & "_foto\CLI\", vCOD_CLI, False) & "\" & Trim(vCOD_CLI) & ".PNG"
                            If Dir(vPathFoto) <> "" Then
                                vNomArq = "../_imgfoto/frmGrap.aspx?ID_FOTO=C" & vCOD_CLI
                            Else
                                vNomArq = "../img/FotoBranco.png"
                            End If
                        End If
                    Else
                        vNomArq = "../_imgfoto/frmGrap.aspx?ID_FOTO=D" & vCod
                    End If
                ElseIf vCOD_CLI = "" Then
                    vNomArq = "../img/FotoBranco.png"
                Else
                    vPathFoto = gFunSubDirExt(gPathFoto & "_foto\CLI\", vCOD_CLI, False) & "\" & Trim(vCOD_CLI) & ".PNG"
                    If Dir(vPathFoto) <> "" Then
                        vNomArq = "../_imgfoto/frmGrap.aspx?ID_FOTO=C" & vCOD_CLI
                    Else
                        vNomArq = "../img/FotoBranco.png"
                    End If
                End If

                lXML = lXML & "<vNomArq>" & HttpUtility.HtmlEncode(vNomArq) & "</vNomArq>"

                lXML = lXML & "<CODIGO>" & HttpUtility.HtmlEncode(gFunMostra(lRst, "CODIGO", "&nbsp")) & "</CODIGO>"

                ' Pending appointments (status 1) have no entry time, so HOR_ENT shows the
                ' scheduled hour instead. HORA is stored as HHMM, so "0930" is emitted as "09:30";
                ' comandas use their real HOR_ENT.
                If gFunMostra(lRst, "CodStatus", 0) = 1 Then
                    lXML = lXML & "<HOR_ENT>" & HttpUtility.HtmlEncode(Mid(gFunMostra(lRst, "HOR_AGE", ""), 1, 2) & ":" & Mid(gFunMostra(lRst, "HOR_AGE", ""), 3, 2)) & "</HOR_ENT>"
                Else
                    lXML = lXML & "<HOR_ENT>" & HttpUtility.HtmlEncode(gFunMostra(lRst, "HOR_ENT", "&nbsp")) & "</HOR_ENT>"
                End If
                lXML = lXML & "<HOR_AGE>" & HttpUtility.HtmlEncode(Mid(gFunMostra(lRst, "HOR_AGE", ""), 1, 2) & ":" & Mid(gFunMostra(lRst, "HOR_AGE", ""), 3, 2)) & "</HOR_AGE>"
                ' An empty professional abbreviation is replaced by the text "&nbsp"; otherwise
                ' the name is shortened with gFunAbrevNome.
                If gFunMostra(lRst, "ABREV", "") = "" Then
                    lXML = lXML & "<ABREV>" & HttpUtility.HtmlEncode("&nbsp") & "</ABREV>"
                Else
                    lXML = lXML & "<ABREV>" & HttpUtility.HtmlEncode(gFunAbrevNome(gFunMostra(lRst, "ABREV", ""))) & "</ABREV>"
                End If
                ' Appointment rows carry a NULL VLTOTAL, which is formatted with two decimals, so
                ' the intended output is "0.00".
                lXML = lXML & "<VLTOTAL>" & HttpUtility.HtmlEncode(Format(gFunMostra(lRst, "VLTOTAL", 0), "0.00")) & "</VLTOTAL>"
                lXML = lXML & "<NOMCLI>" & HttpUtility.HtmlEncode(gFunAbrevNome(gFunMostra(lRst, "NOMCLI", ""))) & "</NOMCLI>"
                lXML = lXML & "<COD_CLI>" & HttpUtility.HtmlEncode(gFunMostra(lRst, "COD_CLI", "")) & "</COD_CLI>"
                lXML = lXML & "<NUM_TEL>" & HttpUtility.HtmlEncode(gFunMostra(lRst, "NUM_TEL", "")) & "</NUM_TEL>"
                ' For client appointments, OBS is prefixed with the flags, joined by " - ". With
                ' both flags set and obs "x", the result is "Sem Preferência - Encaixe - x". Other
                ' row types pass obs through unchanged.
                If gFunMostra(lRst, "Tipo", "") = "A" Then
                    vObs = ""
                    If gFunMostra(lRst, "FlaSemPref", 0) = 1 Then
                        vObs = vObs & "Sem Preferência"
                    End If
                    If gFunMostra(lRst, "FlaEncaixe", 0) = 1 Then
                        If vObs <> "" Then vObs = vObs & " - "
                        vObs = vObs & "Encaixe"
                    End If
                    If vObs <> "" Then vObs = vObs & " - "
                    vObs = vObs + gFunMostra(lRst, "obs", "")

                    lXML = lXML & "<OBS>" & HttpUtility.HtmlEncode(vObs) & "</OBS>"
                Else
                    lXML = lXML & "<OBS>" & HttpUtility.HtmlEncode(gFunMostra(lRst, "obs", "")) & "</OBS>"
                End If
                lXML = lXML & "</ELRADEX>"
            Loop
            lRst.Close()

        End If

        ' The whole fragment is posted in one call after the reader is closed; the connection is
        ' closed afterwards.
        POST_XML(lXML)

        lConn.Close()
        Exit Sub

vErro:
        Session("Message") = "Erro ao abrir BD: " & gsErro
        Session("MessageAltURL") = "../default.aspx"
        POST_SubMostraErro()

    End Sub


    ''' <summary>
    ''' Detaches appointment SeqRegAge from its comanda by clearing CodElradex and setting FlaAberto
    ''' to 0; the appointment row itself is kept. The check and the update run as one SQL batch.
    ''' </summary>
    Sub DPI_obj_sprMarcado_Delete()
        Dim lConn As New SqlConnection
        Dim lRst As SqlDataReader
        Dim lSql As String
        Dim lXML As String

        Dim vSeqRegAge As Integer

        lXML = ""

        If Not gSubAbreDatabase(Session("UserDB"), Session("Password"), lConn) Then
            GoTo vErro
        End If

        lRst = Nothing
        ' With Option Strict Off the query string value is converted implicitly. A missing value
        ' becomes 0, while non-numeric text raises a conversion exception.
        vSeqRegAge = Request.QueryString.Item("SeqRegAge")

        lSql = ""
        ' The self-join counts appointments that share this appointment's comanda and
        ' professional, including itself, so a count of 1 means it is the last one. Only then are
        ' services in HIMVITEM for that professional checked. If any exist, RAISERROR is raised
        ' and GOTO FIM skips the update.
        lSql = lSql & "IF (SELECT COUNT(*) "
        lSql = lSql & "    FROM "
        lSql = lSql & "        AgeCliente A, "
        lSql = lSql & "        AgeCliente B "
        lSql = lSql & "    WHERE "
        ' Str prefixes a positive number with a space, which SQL ignores.
        lSql = lSql & "       A.SeqReg = " & Str(vSeqRegAge) & " AND "
        lSql = lSql & "       B.CodElradex = A.CodElradex AND "
        lSql = lSql & "       B.CodProf   = A.CodProf ) <= 1  "
        lSql = lSql & "   BEGIN "
        lSql = lSql & "   IF EXISTS (SELECT * "
        lSql = lSql & "              FROM "
        lSql = lSql & "                 AgeCliente A, "
        lSql = lSql & "                 HIMVITEM B "
        lSql = lSql & "              WHERE "
        lSql = lSql & "                 A.SeqReg = " & Str(vSeqRegAge) & " AND "
        lSql = lSql & "                 B.SALAO    = A.SALAO AND "
        lSql = lSql & "                 B.CODIGO   = A.CodElradex AND "
        lSql = lSql & "                 B.CODFUNC  = A.CodProf) "
        lSql = lSql & "      BEGIN     "
        lSql = lSql & "      RAISERROR('Este agendamento não pode ser apagado pois há serviços lançado para este profissional',16,1) "
        lSql = lSql & "      GOTO FIM "
        lSql = lSql & "      END "
        lSql = lSql & "   END "
        ' The update also filters on the current salon, so a SeqReg from another salon changes
        ' nothing.
        lSql = lSql & "UPDATE "
        lSql = lSql & "   AgeCliente "
        lSql = lSql & "SET "
        lSql = lSql & "   CodElradex = null, "
        lSql = lSql & "   FlaAberto = 0 "
        lSql = lSql & "WHERE "
        lSql = lSql & "   AgeCliente.SALAO  = '" & gSalaoCorr & "' AND "
        lSql = lSql & "   AgeCliente.SeqReg = " & Str(vSeqRegAge) & " "
        lSql = lSql & " "
        lSql = lSql & "FIM:  "

        ' A failure of the batch is shown as an alert built from gsErro through gFunRetHTML. On
        ' success, an empty XML response is posted.
        If Not gSubExecutaSQL(lConn, lSql) Then
            POST_SubMostraAlerta(gFunRetHTML(gsErro), "")
        Else

            POST_XML(lXML)
        End If
        lConn.Close()
        Exit Sub

vErro:
        Session("Message") = "Erro ao abrir BD: " & gsErro
        Session("MessageAltURL") = "../default.aspx"
        POST_SubMostraErro()

    End Sub


    ''' <summary>
    ''' Creates an appointment for a professional at a given hour, linked to comanda CodElradex. It
    ''' refuses when the comanda is already paid or the slot is taken. On success it returns the
    ''' refreshed comanda screen from DPI_MostraTelaElradex_atend.
    ''' </summary>
    Sub DPI_GravaAgenda()
        Dim lConn As New SqlConnection
        Dim lRst As SqlDataReader
        Dim lSql As String
        Dim lSql1 As String
        Dim lXML As String
        Dim vCodElradex As String
        Dim vAuxAgendaNomCli As String
        Dim vAuxAgendaCodCli As String
        Dim vAuxAgendaData As String
        Dim vAuxAgendaCodProf As String
        Dim vAuxAgendaHora As String

        lXML = ""

        If Not gSubAbreDatabase(Session("UserDB"), Session("Password"), lConn) Then
            GoTo vErro
        End If

        lRst = Nothing
        vCodElradex = Request.QueryString.Item("CodElradex")
        vAuxAgendaNomCli = Request.QueryString.Item("txtNomCli")
        vAuxAgendaCodCli = Request.QueryString.Item("txtCod")
        vAuxAgendaData = Request.QueryString.Item("txtData")
        vAuxAgendaCodProf = Request.QueryString.Item("cboProf_agenda")
        vAuxAgendaHora = Request.QueryString.Item("txtHora")

        vAuxAgendaData = Mid(vAuxAgendaData, 7, 4) & Mid(vAuxAgendaData, 4, 2) & Mid(vAuxAgendaData, 1, 2)

        lSql = ""
        lSql = lSql & "SELECT "
        lSql = lSql & "   COD_PAG, "
        lSql = lSql & "   VLPAGO "
        lSql = lSql & "FROM "
        lSql = lSql & "   HIMVCORP "
        lSql = lSql & "WHERE "
        lSql = lSql & "   SALAO    = '" & gSalaoCorr & "' AND "
        lSql = lSql & "   CODIGO  = '" & Replace(vCodElradex, "'", "''") & "' "

        ' The payment check runs before any write. A COD_PAG produces an alert naming the paying
        ' comanda, and a nonzero VLPAGO a generic one. Each path closes the reader and connection
        ' before leaving. A comanda that is not found passes the check.
        If gSubOpenDynaset(lConn, lSql, lRst) Then
            If lRst.Read Then
                If gFunMostra(lRst, "COD_PAG", "") <> "" Then
                    Dim vErro As String
                    vErro = ""
                    vErro = vErro & "Erro na rotina de gravação" & Chr(13) & Chr(10)
                    vErro = vErro & "Esta comanda já foi paga pela comanda Num.:[" & gFunMostra(lRst, "COD_PAG", "") & "]" & Chr(13) & Chr(10)
                    vErro = vErro & "Favor cancelar a operação para que possa atualizar as informações"
                    lRst.Close()
                    POST_SubMostraAlerta(vErro, "")
                    lConn.Close()
                    Exit Sub
                End If
                If gFunMostra(lRst, "VLPAGO", 0) <> 0 Then
                    Dim vErro As String
                    vErro = ""
                    vErro = vErro & "Erro na rotina de gravação" & Chr(13) & Chr(10)
                    vErro = vErro & "Esta comanda já foi paga" & Chr(13) & Chr(10)
                    vErro = vErro & "Favur cancelar a operação para que possa atualizar as informações"
                    lRst.Close()
                    POST_SubMostraAlerta(vErro, "")
                    lConn.Close()
                    Exit Sub
                End If
            End If
            lRst.Close()
        End If

        lSql = ""
        ' The slot is taken when the same salon, professional, session date (gDataSel) and hour
        ' already has an appointment. In that case RAISERROR fires and GOTO FIM skips the INSERT.
        lSql = lSql & "IF EXISTS (SELECT * "
        lSql = lSql & "    FROM "
        lSql = lSql & "        AgeCliente A "
        lSql = lSql & "    WHERE "
        lSql = lSql & "       SALAO   = '" & gSalaoCorr & "' AND "
        lSql = lSql & "       CodProf = '" & Replace(vAuxAgendaCodProf, "'", "''") & "' AND "
        lSql = lSql & "       DATA    = '" & Session("gDataSel") & "' AND "
        ' txtHora is expected as HH:MM and reduced to HHMM, e.g. "09:30" becomes "0930", to match
        ' the stored HORA format.
        lSql = lSql & "       HORA    = '" & Replace(Mid(vAuxAgendaHora, 1, 2) & Mid(vAuxAgendaHora, 4, 2), "'", "''") & "') "
        lSql = lSql & "   BEGIN     "
        lSql = lSql & "   RAISERROR('Já tem agendamento para esta hora',16,1) "
        lSql = lSql & "   GOTO FIM "
        lSql = lSql & "   END "

        ' Each entry is a "column = value ;" pair ended by Chr(0). gFunInsertUpdate turns this
        ' list into the INSERT part, with 0 passed as its mode.
        lSql1 = ""
        lSql1 = lSql1 & "CodCli     = '" & Replace(vAuxAgendaCodCli, "'", "''") & "' ;" & Chr(0)
        lSql1 = lSql1 & "NomCli     = '" & gFunTrataAspa(vAuxAgendaNomCli) & "' ;" & Chr(0)
        lSql1 = lSql1 & "FlaAberto  = 1 ;" & Chr(0)
        lSql1 = lSql1 & "CodElradex  =  '" & Replace(vCodElradex, "'", "''") & "' ;" & Chr(0)
        lSql1 = lSql1 & "SALAO      = '" & gSalaoCorr & "' ;" & Chr(0)
        lSql1 = lSql1 & "CodProf    = '" & Replace(vAuxAgendaCodProf, "'", "''") & "' ;" & Chr(0)
        lSql1 = lSql1 & "DATA       = '" & Session("gDataSel") & "' ;" & Chr(0)
        lSql1 = lSql1 & "HORA       = '" & Replace(Mid(vAuxAgendaHora, 1, 2) & Mid(vAuxAgendaHora, 4, 2), "'", "''") & "' ;" & Chr(0)
        ' Val makes a missing or unchecked checkbox parameter 0.
        lSql1 = lSql1 & "FlaSemPref = " & Val(Request.QueryString.Item("chkSemPref")) & " ;" & Chr(0)
        lSql1 = lSql1 & "FlaEncaixe = " & Val(Request.QueryString.Item("chkEncaixe")) & " ;" & Chr(0)

        lSql = lSql & "INSERT INTO AgeCliente " & gFunInsertUpdate(lSql1, 0) & " "
        lSql = lSql & "FIM: "

        If Not gSubExecutaSQL(lConn, lSql) Then
            POST_SubMostraAlerta(gFunRetHTML(gsErro), "")
        Else
            ' The response is the comanda view for this comanda and client, produced by
            ' DPI_MostraTelaElradex_atend with False as its third argument.
            lXML = DPI_MostraTelaElradex_atend(vCodElradex, vAuxAgendaCodCli, False)
            POST_XML(lXML)
        End If
        lConn.Close()

        Exit Sub

vErro:
        Session("Message") = "Erro ao abrir BD: " & gsErro
        Session("MessageAltURL") = "../default.aspx"
        POST_SubMostraErro()

    End Sub

End Class
