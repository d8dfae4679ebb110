Imports System.Data.SqlClient

Partial Public Class servcomanda
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Saves a comanda row in HIMVCORP from query-string values and then links or unlinks agenda
    ''' rows to it. An empty CodElradex creates a new row with the next free code for the current
    ''' salon. A non-empty one updates the existing row, logs field changes first, and may also
    ''' update StCliente. The resulting code is sent back as XML. Every database failure shows an
    ''' alert, closes the connection and leaves the method before any later step runs.
    ''' </summary>
    Sub DPI_GravaElradex001()

        Dim db As New SqlConnection
        Dim Xml As String = ""
        Dim rs As Data.SqlClient.SqlDataReader

        ' The connection is opened with the credentials held in Session; when that fails, the Else
        ' branch at the end reports the error and nothing is read or written.
        If modDB.gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then

            Dim loc_Elradex As String
            Dim e As Long

            Dim logMsg As String
            Dim CodCli As String
            Dim NomCli As String
            Dim inclusao As Boolean = False
            Dim strSQL As String
            Dim strInsertUpdate As String

            ' rs is handed to gSubOpenDynaset in both branches, so it starts as Nothing rather
            ' than unassigned.
            rs = Nothing 'inicializar a variavel

            'INICIO DO update NA COMANDA
            loc_Elradex = Request.QueryString("CodElradex")


            CodCli = Request.QueryString("txtCod")
            NomCli = Request.QueryString("txtNomCli")

            ' The presence of CodElradex chooses the path: empty means a new comanda (INSERT),
            ' anything else means editing the comanda with that code (UPDATE).
            If loc_Elradex = "" Then

                inclusao = True

                'INCLUSAO DADOS COMANDA
                strSQL = ""
                strSQL = strSQL & "SELECT "
                strSQL = strSQL & "   MAX(CODIGO) AS CODIGO "
                strSQL = strSQL & "FROM "
                strSQL = strSQL & "   HIMVCORP "
                strSQL = strSQL & "WHERE "
                ' The next code is computed per salon from the highest existing CODIGO, so codes
                ' are sequential within each SALAO value.
                strSQL = strSQL & "   SALAO  = '" & gSalaoCorr & "' "

                If gSubOpenDynaset(db, strSQL, rs) Then
                    If rs.Read Then
                        ' Val turns the stored code into a number, adds one, and pads back to
                        ' seven digits; for example "0000042" becomes 43 and then "0000043". If
                        ' gFunMostra yields its "" default for a NULL maximum, Val("") is 0 and
                        ' the result is "0000001".
                        loc_Elradex = Format(Val(gFunMostra(rs, "CODIGO", "")) + 1, "0000000")
                    Else
                        loc_Elradex = "0000001"
                    End If

                    rs.Close()
                Else
                    ' A failed lookup stops here, before any log entry or insert is written, so no
                    ' partial comanda is created.
                    POST_SubMostraAlerta(gsErro, "")
                    db.Close()
                    Exit Sub
                End If



                strInsertUpdate = ""

                Dim log As String = ""
                log = log & "Inclusão da comanda " & loc_Elradex


                ' The inclusion log statement is built by gFunSubGravaLog and executed on its own
                ' at once, before the INSERT below is assembled.
                strInsertUpdate = strInsertUpdate & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, _
                                                                    "HIMVCORP", "ALT", log, loc_Elradex, Val(loc_Elradex))

                gSubExecutaSQL(db, strInsertUpdate)

                strInsertUpdate = ""

                ' Each assignment is written as "COLUMN = value ;" followed by Chr(0) as a
                ' separator. gFunInsertUpdate turns that list into the INSERT column and value
                ' part with mode 0, or into a SET list with mode 1 in the edit branch.
                strInsertUpdate = strInsertUpdate & "SALAO              = '" & gSalaoCorr & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "CODIGO             = '" & loc_Elradex & "' ;" & Chr(0)
                ' HOR_ENT keeps the entry time as "HH:mm", while HOR_CHEIA keeps only the hour.
                strInsertUpdate = strInsertUpdate & "HOR_ENT            = '" & Format(Now(), "HH:mm") & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "HOR_CHEIA          = '" & Format(Now(), "HH") & "' ;" & Chr(0)
                ' The period comes from the hour of entry: before 12 is 'M', 12 through 15 is 'T',
                ' and 16 or later is 'N'. For example, 15:59 gives hour 15, which is 'T', and
                ' 16:00 gives 'N'.
                If Val(Mid(Format(Now(), "HH:mm"), 1, 2)) < 12 Then
                    strInsertUpdate = strInsertUpdate & "PERIODO        = 'M' ;" & Chr(0)
                ElseIf Val(Mid(Format(Now(), "HH:mm"), 1, 2)) >= 12 And Val(Mid(Format(Now(), "HH:mm"), 1, 2)) <= 15 Then
                    strInsertUpdate = strInsertUpdate & "PERIODO        = 'T' ;" & Chr(0)
                Else
                    strInsertUpdate = strInsertUpdate & "PERIODO        = 'N' ;" & Chr(0)
                End If
                ' DATA is the date selected in the session, while DT_INCL is the session's current
                ' date; the two can differ when a comanda is created for another day.
                strInsertUpdate = strInsertUpdate & "DATA               = '" & Session("gDataSel") & "' ;" & Chr(0)

                strInsertUpdate = strInsertUpdate & "DT_INCL            = '" & Session("gDataAtual") & "' ;" & Chr(0)

                ' Text fields are trimmed and passed through gFunTrataAspa before being placed
                ' between quotes. Numeric fields go through Val, which yields 0 for empty or
                ' non-numeric input, and then Str, which adds a leading space for non-negative
                ' numbers; for example "3" becomes " 3".
                strInsertUpdate = strInsertUpdate & "COD_CLI            = '" & gFunTrataAspa(Trim(CodCli)) & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "COD_CLI_PEN        = '" & gFunTrataAspa(Trim(Request.QueryString("txtCod_cliPend"))) & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "NOME_CLIEN         = '" & gFunTrataAspa(Trim(Request.QueryString("txtNomCli"))) & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "FlaTipo1           =  " & Str(Val(Request.QueryString("cboTipo1_txtCodigo"))) & " ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "FlaTipo2           =  " & Str(Val(Request.QueryString("cboTipo2_txtCodigo"))) & " ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "OBS                = '" & gFunTrataAspa(Trim(Request.QueryString("txtObs"))) & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "Ch_Obs             = '" & gFunTrataAspa(Request.QueryString("GetCh_Obs")) & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "SeqPre             =  " & Str(Val(Request.QueryString("cboTabPreco"))) & " ;" & Chr(0)

                ' A missing cboProf gives Val 0 and therefore seller "000". Only a negative value
                ' stores NULL. For example, "7" is stored as "007".
                If Val(Request.QueryString("cboProf")) >= 0 Then
                    strInsertUpdate = strInsertUpdate & "CodFunVen      = '" & Format(Val(Request.QueryString("cboProf")), "000") & "' ;" & Chr(0)
                Else
                    strInsertUpdate = strInsertUpdate & "CodFunVen      = null ;" & Chr(0)
                End If

                ' The user ID and name of the creator come from the session, and DtaAdd uses the
                ' database server's clock rather than the web server's.
                strInsertUpdate = strInsertUpdate & "CodUsuCxa_add      = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "NomUsuCxa_add      = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "DtaAdd             = GETDATE() ;" & Chr(0)

                strSQL = ""
                strSQL = strSQL & "INSERT INTO " & _
                          "HIMVCORP " & _
                          gFunInsertUpdate(strInsertUpdate, 0) & " "

            Else

                'CAPTURAR OS DADOS DO CLIENTE
                strSQL = ""
                ' This read fetches the stored values of the fields that the edit below can
                ' change, so they can be compared with the submitted values for the change log.
                strSQL = strSQL & "SELECT "
                strSQL = strSQL & "   HIMVCORP.FlaFechado, "
                strSQL = strSQL & "   HIMVCORP.COD_CLI, "
                strSQL = strSQL & "   HIMVCORP.NOME_CLIEN, "
                strSQL = strSQL & "   HIMVCORP.FlaTipo1, "
                strSQL = strSQL & "   HIMVCORP.FlaTipo2, "
                strSQL = strSQL & "   HIMVCORP.OBS, "
                strSQL = strSQL & "   HIMVCORP.SeqPre, "
                strSQL = strSQL & "   HIMVCORP.CodFunVen, "
                strSQL = strSQL & "   HIMVCORP.Ch_Obs "
                strSQL = strSQL & "FROM "
                strSQL = strSQL & "   HIMVCORP "
                strSQL = strSQL & "WHERE "
                strSQL = strSQL & "   SALAO   = '" & gSalaoCorr & "' AND "
                strSQL = strSQL & "   CODIGO  = '" & gFunTrataAspa(loc_Elradex) & "' "

                'ABRIR A COMANDA PARA edição
                If gSubOpenDynaset(db, strSQL, rs) Then
                    Dim log As String = ""
                    If rs.Read Then
                        ' Field changes are logged only when the stored row has FlaFechado = 1.
                        ' Each difference appends one log statement to log, and all of them run
                        ' together after the reader is closed.
                        If gFunMostra(rs, "FlaFechado", 0) = 1 Then

                            ' Both sides are compared as trimmed request text against the stored
                            ' value, so a change only in surrounding spaces of the stored value
                            ' also counts as a change.
                            If gFunMostra(rs, "COD_CLI", "") <> Trim(CodCli) Then
                                logMsg = "Codigo de Cliente " & gFunMostra(rs, "COD_CLI", "") & " para " & Trim(CodCli)
                                'registrar no LOG
                                log = log & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, _
                                                            "HIMVCORP", "ALT", logMsg, loc_Elradex, Val(loc_Elradex))
                            End If

                            If gFunMostra(rs, "NOME_CLIEN", "") <> Trim(Request.QueryString("txtNomCli")) Then
                                logMsg = "Nome do Cliente " & gFunMostra(rs, "NOME_CLIEN", "") & " para " & Trim(Request.QueryString("txtNomCli"))
                                'registrar no LOG
                                log = log & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, _
                                                            "HIMVCORP", "ALT", logMsg, loc_Elradex, Val(loc_Elradex))
                            End If

                            ' FlaTipo1 is compared as a number with Val of the submitted code, so
                            ' an empty submission compares as 0.
                            If gFunMostra(rs, "FlaTipo1", 0) <> Val(Request.QueryString("cboTipo1_txtCodigo")) Then
                                logMsg = "Tipo1 do Cliente de " & Trim(gFunMostra(rs, "FlaTipo1", 0)) & " para " & Trim(Val(Request.QueryString("cboTipo1_txtCodigo")))

                                'registrar no LOG
                                log = log & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, _
                                                            "HIMVCORP", "ALT", logMsg, loc_Elradex, Val(loc_Elradex))
                            End If

                            If gFunMostra(rs, "FlaTipo2", 0) <> Val(Request.QueryString("cboTipo2_txtCodigo")) Then

                                logMsg = "Tipo2 do Cliente de " & Trim(gFunMostra(rs, "FlaTipo2", 0)) & " para " & Trim(Val(Request.QueryString("cboTipo2_txtCodigo")))
                                'registrar no LOG
                                log = log & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, _
                                                            "HIMVCORP", "ALT", logMsg, loc_Elradex, Val(loc_Elradex))
                            End If

                            If gFunMostra(rs, "OBS", "") <> Trim(Request.QueryString("txtObs")) Then

                                logMsg = "Observação de  " & gFunMostra(rs, "OBS", "") & " para " & Trim(Request.QueryString("txtObs"))
                                'registrar no LOG
                                log = log & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, _
                                                            "HIMVCORP", "ALT", logMsg, loc_Elradex, Val(loc_Elradex))
                            End If

                            If gFunMostra(rs, "SeqPre", 0) <> Val(Request.QueryString("cboTabPreco")) Then

                                logMsg = "Preço de  " & Trim(gFunMostra(rs, "SeqPre", 0)) & " para " & Request.QueryString("cboTabPreco")
                                'registrar no LOG
                                log = log & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, _
                                                            "HIMVCORP", "ALT", logMsg, loc_Elradex, Val(loc_Elradex))
                            End If

                            ' The cheque note is not compared with the stored value; any non-empty
                            ' submission is logged as given.
                            If Request.QueryString("GetCh_Obs") <> "" Then

                                logMsg = "Observacao de Cheque " & Request.QueryString("GetCh_Obs")
                                'registrar no LOG
                                log = log & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, _
                                                            "HIMVCORP", "ALT", logMsg, loc_Elradex, Val(loc_Elradex))
                            End If

                            'TESTAR ALT DE VENDEDOR
                            If Val(Request.QueryString("cboProf")) >= 0 Then
                                ' The seller is compared in its three-digit form, matching how it
                                ' is stored below.
                                If gFunMostra(rs, "CodFunVen", "") <> Format(Val(Request.QueryString("cboProf")), "000") Then
                                    logMsg = "Vendedor de  " & gFunMostra(rs, "CodFunVen", "") & " para " & Format(Val(Request.QueryString("cboProf")), "000")

                                    'registrar no LOG
                                    log = log & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, _
                                                                "HIMVCORP", "ALT", logMsg, loc_Elradex, Val(loc_Elradex))
                                End If
                            ElseIf gFunMostra(rs, "CodFunVen", "") <> "" Then

                                ' A negative cboProf with a stored seller is logged as a change to
                                ' <<NENHUM>>, although the UPDATE below leaves CodFunVen untouched
                                ' in that case.
                                logMsg = "Vendedor de " & gFunMostra(rs, "CodFunVen", "") & " para <<NENHUM>>"
                                'registrar no LOG
                                log = log & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, _
                                                            "HIMVCORP", "ALT", logMsg, loc_Elradex, Val(loc_Elradex))
                            End If

                        End If
                    End If
                    ' The reader is closed before the log batch runs because the same connection
                    ' db is used for both.
                    rs.Close()
                    If log <> "" Then
                        gSubExecutaSQL(db, log)
                    End If
                End If

                inclusao = False
                strInsertUpdate = ""
                ' These field values are built the same way as in the insert path, so new and
                ' edited comandas store their fields in the same format.
                strInsertUpdate = strInsertUpdate & "COD_CLI            = '" & gFunTrataAspa(Trim(CodCli)) & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "COD_CLI_PEN        = '" & gFunTrataAspa(Trim(Request.QueryString("txtCod_cliPend"))) & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "NOME_CLIEN         = '" & gFunTrataAspa(Trim(Request.QueryString("txtNomCli"))) & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "FlaTipo1           =  " & Str(Val(Request.QueryString("cboTipo1_txtCodigo"))) & " ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "FlaTipo2           =  " & Str(Val(Request.QueryString("cboTipo2_txtCodigo"))) & " ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "OBS                = '" & gFunTrataAspa(Trim(Request.QueryString("txtObs"))) & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "Ch_Obs             = '" & gFunTrataAspa(Request.QueryString("GetCh_Obs")) & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "SeqPre             =  " & Str(Val(Request.QueryString("cboTabPreco"))) & " ;" & Chr(0)

                ' Unlike the insert path, a negative cboProf adds no CodFunVen assignment here, so
                ' the stored seller is kept rather than set to NULL.
                If Val(Request.QueryString("cboProf")) >= 0 Then
                    strInsertUpdate = strInsertUpdate & "CodFunVen          = '" & Format(Val(Request.QueryString("cboProf")), "000") & "' ;" & Chr(0)
                End If
                ' Editing records the altering user and DtaAlt in place of the creation fields,
                ' which stay as the insert wrote them.
                strInsertUpdate = strInsertUpdate & "CodUsuCxa_Alt      = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "NomUsuCxa_Alt      = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                strInsertUpdate = strInsertUpdate & "DtaAlt             = GETDATE() ;" & Chr(0)

                strSQL = ""
                strSQL = strSQL & "UPDATE "
                strSQL = strSQL & "   HIMVCORP "
                strSQL = strSQL & "SET "
                strSQL = strSQL & "   " & gFunInsertUpdate(strInsertUpdate, 1) & " "
                strSQL = strSQL & "WHERE "
                strSQL = strSQL & "   SALAO     = '" & gSalaoCorr & "' AND "
                strSQL = strSQL & "   CODIGO    = '" & gFunTrataAspa(loc_Elradex) & "' "

                'SE NAO FOR CORTEJO
                If (CodCli <> "") And (CodCli <> "99999999") Then

                    strSQL = strSQL & "UPDATE "
                    strSQL = strSQL & "   StCliente "
                    strSQL = strSQL & "SET "
                    strSQL = strSQL & "   DT_CORTE    = '" & Session("gDataSel") & "' , "
                    strSQL = strSQL & "   COD_CLI_REF =  '" & gFunTrataAspa(Trim(Request.QueryString("txtCod_cliPend"))) & "' , "
                    strSQL = strSQL & "   FlaTipo1    =  " & Str(Val(Request.QueryString("cboTipo1_txtCodigo"))) & " ,"
                    strSQL = strSQL & "   FlaTipo2    =  " & Str(Val(Request.QueryString("cboTipo2_txtCodigo"))) & " "
                    strSQL = strSQL & "WHERE "
                    strSQL = strSQL & "   CodCli = '" & gFunTrataAspa(Trim(CodCli)) & "' "

                End If
            End If

            ' This call runs the INSERT, or the UPDATE together with any appended StCliente
            ' update. A failure stops before any agenda row is touched.
            If Not gSubExecutaSQL(db, strSQL) Then
                POST_SubMostraAlerta(gFunRetHTML(gsErro), "")
                db.Close()
                Exit Sub
            End If

            'AGENDAMENTO
            strSQL = ""
            Dim i As String
            ' The agenda rows come as groups of keys that share a suffix, such as ChkAteProf_3,
            ' SeqRegAge_3 and ChkMrkProf_3. Mid from position 12 removes the 11-character prefix
            ' to give the suffix, and a zero or missing SeqReg skips that group.
            For e = 0 To Request.QueryString.Count - 1
                If Mid(Request.QueryString.Keys(e), 1, 11) = "ChkAteProf_" Then
                    i = Mid(Request.QueryString.Keys(e), 12)
                    Dim seq As Integer = Val(Request.QueryString("SeqRegAge_" & i))
                    If seq <> 0 Then
                        ' A checked row ("1") is attached to this comanda. FlaAberto is raised to
                        ' 1 when it is NULL, 0 or 1, and higher values are kept; for example 2
                        ' stays 2. The client code and name are copied onto the agenda row.
                        If Request.QueryString("ChkAteProf_" & i) = "1" Then
                            strSQL = ""
                            strSQL = strSQL + "UPDATE "
                            strSQL = strSQL + "   AgeCliente "
                            strSQL = strSQL + "SET "
                            strSQL = strSQL + "   FlaAberto = CASE WHEN COALESCE(FlaAberto, 0) <= 1 THEN 1 ELSE COALESCE(FlaAberto, 0) END , "
                            strSQL = strSQL + "   CodElradex = '" & gFunTrataAspa(loc_Elradex) & "', "
                            strSQL = strSQL + "   CodCli    = '" & gFunTrataAspa(CodCli) & "' , "
                            strSQL = strSQL + "   NomCli    = '" & gFunTrataAspa(NomCli) & "'  "
                            strSQL = strSQL + "WHERE "
                            strSQL = strSQL + "   SALAO  = '" & gSalaoCorr & "' AND "
                            strSQL = strSQL + "   SeqReg = " & Str(Val(seq)) & " "
                            strSQL = strSQL + " "
                            ' In the same batch, the agenda row's phone is copied into AgeTel only
                            ' when AgeTel has no row with the same DDD, number and client, and
                            ' only when the agenda row's NumTel is not NULL. This keeps AgeTel
                            ' free of duplicates from repeated saves.
                            strSQL = strSQL + "IF NOT EXISTS ( "
                            strSQL = strSQL + "         SELECT "
                            strSQL = strSQL + "             AgeCliente.CodCli "
                            strSQL = strSQL + "         FROM "
                            strSQL = strSQL + "             AgeCliente, "
                            strSQL = strSQL + "             AgeTel "
                            strSQL = strSQL + "         WHERE   "
                            strSQL = strSQL + "             AgeTel.NumDDD = AgeCliente.NumDDD AND "
                            strSQL = strSQL + "             AgeTel.NumTel = AgeCliente.NumTel AND "
                            strSQL = strSQL + "             AgeTel.CodCli = AgeCliente.CodCli AND "
                            strSQL = strSQL + "             AgeCliente.SeqReg = " & Str(Val(seq)) & " "
                            strSQL = strSQL + "              ) "
                            strSQL = strSQL + "   IF (SELECT NumTel FROM AgeCliente WHERE AgeCliente.SeqReg = " & Str(Val(seq)) & " ) IS NOT NULL "
                            strSQL = strSQL + "      INSERT INTO AgeTel (NumDDD, NumTel, CodCli) "
                            strSQL = strSQL + "             SELECT "
                            strSQL = strSQL + "                NumDDD, "
                            strSQL = strSQL + "                NumTel, "
                            strSQL = strSQL + "                CodCli "
                            strSQL = strSQL + "             FROM "
                            strSQL = strSQL + "                AgeCliente "
                            strSQL = strSQL + "             WHERE   "
                            strSQL = strSQL + "                AgeCliente.SeqReg = " & Str(Val(seq)) & " "
                            If Not gSubExecutaSQL(db, strSQL) Then
                                POST_SubMostraAlerta(gFunRetHTML(gsErro), "")
                                db.Close()
                                Exit Sub
                            End If
                        Else
                            ' An unchecked row is processed only when its state differs from the
                            ' submitted ChkMrkProf_ value, so unchanged unchecked rows cause no
                            ' write.
                            If Not Request.QueryString("ChkAteProf_" & i) = Request.QueryString("ChkMrkProf_" & i) Then
                                strSQL = ""
                                ' When at most one agenda row shares this row's comanda and
                                ' professional, and HIMVITEM already has items for that comanda
                                ' and professional, the batch jumps to FIM and the row stays
                                ' attached. When several agenda rows share them, the item check is
                                ' not made and detaching goes ahead.
                                strSQL = strSQL + "IF (SELECT COUNT(*) "
                                strSQL = strSQL + "    FROM "
                                strSQL = strSQL + "        AgeCliente A, "
                                strSQL = strSQL + "        AgeCliente B "
                                strSQL = strSQL + "    WHERE "
                                strSQL = strSQL + "       A.SeqReg = " & Str(seq) & " AND "
                                strSQL = strSQL + "       B.CodElradex = A.CodElradex AND "
                                strSQL = strSQL + "       B.CodProf   = A.CodProf ) <= 1  "
                                strSQL = strSQL + "   BEGIN "
                                strSQL = strSQL + "   IF EXISTS (SELECT * "
                                strSQL = strSQL + "              FROM "
                                strSQL = strSQL + "                 AgeCliente A, "
                                strSQL = strSQL + "                 HIMVITEM B "
                                strSQL = strSQL + "              WHERE "
                                strSQL = strSQL + "                 A.SeqReg = " & Str(Val(seq)) & " AND "
                                strSQL = strSQL + "                 B.SALAO    = A.SALAO AND "
                                strSQL = strSQL + "                 B.CODIGO   = A.CodElradex AND "
                                strSQL = strSQL + "                 B.CODFUNC  = A.CodProf) "
                                strSQL = strSQL + "      BEGIN     "
                                strSQL = strSQL + "      GOTO FIM "
                                strSQL = strSQL + "      END "
                                strSQL = strSQL + "   END "
                                ' A row with FlaComanda = 1 is deleted. Any other row is kept but
                                ' detached by clearing CodElradex and resetting FlaAberto to 0.
                                strSQL = strSQL + "IF (SELECT COALESCE(FlaComanda,0) FROM AgeCliente WHERE SeqReg = " & Str(Val(seq)) & ") = 1 "
                                strSQL = strSQL + "   DELETE AgeCliente WHERE SALAO = '" & gSalaoCorr & "' AND SeqReg = " & Str(Val(seq)) & " "
                                strSQL = strSQL + "ELSE "
                                strSQL = strSQL + "   UPDATE "
                                strSQL = strSQL + "      AgeCliente "
                                strSQL = strSQL + "   SET "
                                strSQL = strSQL + "      CodElradex = null, "
                                strSQL = strSQL + "      FlaAberto = 0 "
                                strSQL = strSQL + "   WHERE "
                                strSQL = strSQL + "      AgeCliente.SALAO  = '" & gSalaoCorr & "' AND "
                                strSQL = strSQL + "      AgeCliente.SeqReg = " & Str(Val(seq)) & " "
                                strSQL = strSQL + "FIM: "
                                If Not gSubExecutaSQL(db, strSQL) Then
                                    POST_SubMostraAlerta(gFunRetHTML(gsErro), "")
                                    db.Close()
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If
            Next e

            'FIM DA GRAVACAO DE DADOS
            '===================================


            Xml = ""
            ' The code is returned for both paths: the newly generated one after an insert, or the
            ' one received for an edit. It is HTML-encoded before it is placed in the XML.
            Xml = Xml & "<sayCodElradex>" & Server.HtmlEncode(loc_Elradex) & "</sayCodElradex>"
            POST_XML(Xml)
            db.Close()

        Else

            ' When the database cannot be opened, the message and a return URL are left in Session
            ' for POST_SubMostraErro to show.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()

        End If

    End Sub

End Class
