Option Strict Off
Option Explicit On


Imports System.Data.SqlClient
Imports System.Math
Imports System.Web.Script.Serialization
Imports System.Web.HttpUtility
Imports System.Web.UI
Imports garroTo.modDB
Imports garroTo.modGL
Imports garroTo.modCache
Imports garroTo.modSalao

Partial Public Class servcomanda
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Lists every booking and blocked span of the salon on one date, for all professionals. It
    ''' uses the same AgeCliente element layout as AGE_Inicia_Prof and adds FlaPago. Here Coluna is
    ''' the professional's column position on screen, not a day offset.
    ''' </summary>
    Sub AGE_ListaAgenda()
        Dim dbLocal As New SqlConnection
        Dim sRet As String = ""
        Dim vData As String
        ' Data is placed inside SQL string literals, so its quotes are doubled. It is compared
        ' directly with A.DATA, so it must be a date string SQL Server can convert, such as
        ' yyyyMMdd.
        vData = Replace(Request.QueryString("Data"), "'", "''")

        ' When the database cannot be opened, the message and return URL are left in Session for
        ' POST_SubMostraErro, and no XML is posted.
        If Not gSubAbreDatabase(Session("UserDB"), Session("Password"), dbLocal) Then
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
            Exit Sub
        End If

        Dim rs As SqlDataReader = Nothing
        Dim sSQL As String = ""
        sSQL += "SELECT "
        sSQL += "   CASE WHEN A.CodCli IS NULL THEN 'S' ELSE 'A' END AS Tipo, "
        sSQL += "   A.SeqReg, "
        sSQL += "   A.CodProf, "
        sSQL += "   A.Hora, "
        sSQL += "   COALESCE(A.Duracao,1) AS Duracao, "
        sSQL += "   A.CodCli, "
        sSQL += "   COALESCE(A.NomCli, 'Aviso!') AS NomCli, "
        sSQL += "   CASE "
        sSQL += "      WHEN COALESCE(A.NumTel,'') <> '' THEN '(' + A.NumDDD + ')' + A.NumTel "
        sSQL += "      ELSE '' "
        sSQL += "   END AS NumTel, "
        sSQL += "   A.FlaSemPref, "
        sSQL += "   A.FlaEncaixe, "
        sSQL += "   A.FlaAberto, "
        sSQL += "   CASE  "
        ' FlaPago is 1 when the linked HIMVCORP row, matched through CodElradex, has a non-empty
        ' COD_PAG or a non-zero VLPAGO. With no linked row, both COALESCEs fall back and the
        ' result is 0.
        sSQL += "      WHEN COALESCE(D.COD_PAG,'') <> '' OR COALESCE(D.VLPAGO,0) <> 0 THEN 1 "
        sSQL += "      ELSE 0 "
        sSQL += "   END AS FlaPago, "
        sSQL += "   A.Obs, "
        sSQL += "   CASE "
        ' This is the same off-grid or overlapped-start test as the per-professional agenda.
        ' Example: QtdAte 3 gives 20-minute slots, so Hora 0940 passes (40 % 20 = 0) and 0930 is
        ' flagged (30 % 20 = 10).
        sSQL += "      WHEN CONVERT(INT, SUBSTRING(A.Hora,3,2)) % CONVERT(INT, (60 / (CASE WHEN COALESCE(B.QtdAte,0) = 0 THEN 4 ELSE COALESCE(B.QtdAte,0) END) )) > 0 THEN 1 "
        sSQL += "      WHEN (SELECT "
        sSQL += "               COUNT(*) "
        sSQL += "            FROM "
        sSQL += "               AgeCliente Y "
        sSQL += "            WHERE "
        sSQL += "               Y.SALAO = A.SALAO AND "
        sSQL += "               Y.DATA = A.DATA AND "
        sSQL += "               Y.Hora <> '' AND "
        sSQL += "               Y.CodProf = A.CodProf AND "
        sSQL += "               A.Hora >= Y.Hora AND "
        sSQL += "               CONVERT(smalldatetime, substring(A.Hora,1,2) + ':' + substring(A.Hora,3,2)) < DATEADD(mi, COALESCE(Y.DURACAO,1) * (60 / (CASE WHEN COALESCE(B.QtdAte,0) = 0 THEN 4 ELSE COALESCE(B.QtdAte,0) END) ), substring(Y.Hora,1,2) + ':' + substring(Y.Hora,3,2)) AND "
        sSQL += "               A.SeqReg <> Y.SeqReg AND  "
        sSQL += "               CONVERT(INT, SUBSTRING(Y.Hora,3,2)) % CONVERT(INT, (60 / (CASE WHEN COALESCE(B.QtdAte,0) = 0 THEN 4 ELSE COALESCE(B.QtdAte,0) END) )) = 0 "
        sSQL += "           ) > 0 THEN 1 "
        sSQL += "      ELSE 0 "
        sSQL += "   END AS FlaHorTrun, "
        sSQL += "   B.QtdAte, "
        ' Coluna counts the salon professionals (FlagProf 'P') that sort before this one. First
        ' come those whose cargo CodOrd is lower, then those with the same CodOrd and a lower
        ' CODIGO. Example: codes 001 and 005 with CodOrd 1 and code 003 with CodOrd 2 give columns
        ' 0, 1 and 2.
        sSQL += "   (SELECT COUNT(*) "
        sSQL += "    FROM HiCdFunc X LEFT JOIN HICDCARGO Y ON Y.SeqReg = X.SeqRegCar "
        sSQL += "    WHERE "
        sSQL += "       X.FlagProf = 'P' AND "
        sSQL += "       X.SALAO = A.SALAO AND "
        ' A professional without a cargo row is treated as CodOrd 9999, so such professionals fall
        ' after all ranked ones.
        sSQL += "       COALESCE(Y.CodOrd,9999) < COALESCE(C.CodOrd,9999) ) + "
        sSQL += "   (SELECT COUNT(*) "
        sSQL += "    FROM HiCdFunc X  LEFT JOIN HICDCARGO Y ON Y.SeqReg = X.SeqRegCar "
        sSQL += "    WHERE "
        sSQL += "       X.FlagProf = 'P' AND "
        sSQL += "       X.SALAO = A.SALAO AND "
        sSQL += "       COALESCE(Y.CodOrd,9999) = COALESCE(C.CodOrd,9999) AND "
        sSQL += "       X.CODIGO < B.CODIGO) "
        sSQL += "   AS Coluna, "
        sSQL += "   NULL AS HorFim "
        sSQL += "FROM "
        sSQL += "   AgeCliente A "
        sSQL += "   LEFT JOIN HiCdFunc B ON B.SALAO = A.SALAO AND B.CODIGO = A.CodProf "
        sSQL += "   LEFT JOIN HICDCARGO C ON C.SeqReg = B.SeqRegCar "
        ' The LEFT JOIN keeps bookings that have no HIMVCORP row. FlaPago then evaluates to 0.
        sSQL += "   LEFT JOIN HIMVCORP D ON D.SALAO = A.SALAO AND D.CODIGO = A.CodElradex "
        sSQL += "WHERE "
        ' Bookings with FlaComanda set are left out, and a NULL FlaComanda counts as 0. Blocked
        ' spans from AgeFolga have no such filter.
        sSQL += "   COALESCE(A.FlaComanda,0) = 0 AND "
        sSQL += "   A.SALAO = '" & gSalaoCorr & "' AND "
        sSQL += "   A.DATA  = '" & vData & "' "
        ' Both halves return the same 17 columns in the same order, using NULL or 0 placeholders.
        ' DATA is not selected because the whole list covers a single date.
        sSQL += "UNION "
        sSQL += "SELECT "
        sSQL += "   'F' AS Tipo, "
        sSQL += "   A.SeqReg, "
        sSQL += "   A.CodProf, "
        ' The blocked start hour is zero-padded to four digits. This keeps the text sort on Hora
        ' consistent with the AgeCliente hours.
        sSQL += "   dbo.gFunPreencheZero(A.HorIni, 4) AS Hora, "
        ' This expresses the blocked span in slot units, like AgeCliente.Duracao. Example: 0900 to
        ' 1000 with QtdAte 3 is 60 / 20 = 3. The money conversion keeps fractions, so a 10-minute
        ' block gives 0.5.
        sSQL += "   CONVERT(money, DATEDIFF(mi, "
        sSQL += "            CONVERT(smalldatetime, substring(dbo.gFunPreencheZero(A.HorIni, 4),1,2) + ':' + substring(dbo.gFunPreencheZero(A.HorIni, 4),3,2)),  "
        sSQL += "            CONVERT(smalldatetime, substring(dbo.gFunPreencheZero(A.HorFim, 4),1,2) + ':' + substring(dbo.gFunPreencheZero(A.HorFim, 4),3,2)) "
        sSQL += "            )) / (60 / (CASE WHEN COALESCE(B.QtdAte,0) = 0 THEN 4 ELSE COALESCE(B.QtdAte,0) END) ) AS Duracao, "
        sSQL += "   NULL AS CodCli, "
        sSQL += "   NULL AS NomCli, "
        sSQL += "   NULL AS NumTel, "
        sSQL += "   NULL AS FlaSemPref, "
        sSQL += "   NULL AS FlaEncaixe, "
        sSQL += "   0 AS FlaAberto, "
        sSQL += "   0 AS FlaPago, "
        sSQL += "   A.Motivo AS Obs,  "
        sSQL += "   0 AS FlaHorTrun, "
        sSQL += "   B.QtdAte, "
        sSQL += "      (SELECT COUNT(*)  "
        sSQL += "       FROM HiCdFunc X LEFT JOIN HICDCARGO Y ON Y.SeqReg = X.SeqRegCar  "
        sSQL += "       WHERE  "
        sSQL += "          X.FlagProf = 'P' AND  "
        sSQL += "          X.SALAO = A.SALAO AND  "
        sSQL += "          COALESCE(Y.CodOrd,9999) < COALESCE(C.CodOrd,9999) ) +  "
        sSQL += "      (SELECT COUNT(*)  "
        sSQL += "       FROM HiCdFunc X  LEFT JOIN HICDCARGO Y ON Y.SeqReg = X.SeqRegCar  "
        sSQL += "       WHERE  "
        sSQL += "          X.FlagProf = 'P' AND  "
        sSQL += "          X.SALAO = A.SALAO AND  "
        sSQL += "          COALESCE(Y.CodOrd,9999) = COALESCE(C.CodOrd,9999) AND  "
        sSQL += "          X.CODIGO < B.CODIGO)  "
        sSQL += "      AS Coluna, "
        sSQL += "   dbo.gFunPreencheZero(A.HorFim, 4) AS HorFim "
        sSQL += "FROM "
        sSQL += "   AgeFolga A "
        sSQL += "   LEFT JOIN HiCdFunc B ON B.SALAO = A.SALAO AND B.CODIGO = A.CodProf  "
        sSQL += "   LEFT JOIN HICDCARGO C ON C.SeqReg = B.SeqRegCar "
        sSQL += "WHERE "
        sSQL += "   A.FlaTrab = 0 AND  "
        sSQL += "   A.HorIni IS NOT NULL AND  "
        sSQL += "   A.SALAO = '" & gSalaoCorr & "' AND  "
        sSQL += "   A.DATA  = '" & vData & "'  "
        ' The sort covers the whole union: rows are grouped by professional, then ordered by the
        ' four-digit text hour.
        sSQL += "ORDER BY "
        sSQL += "   CodProf, "
        sSQL += "   Hora "
        ' If the query cannot be opened, sRet stays empty and an empty body is still posted below.
        If gSubOpenDynaset(dbLocal, sSQL, rs) Then
            Do While rs.Read()
                sRet += "<AgeCliente>"
                sRet += "<Tipo>" & Trim(gFunMostra(rs, "Tipo", "")) & "</Tipo>"
                sRet += "<SeqReg>" & Trim(gFunMostra(rs, "SeqReg", 0)) & "</SeqReg>"
                sRet += "<CodProf>" & gFunMostra(rs, "CodProf", "") & "</CodProf>"
                sRet += "<Hora>" & gFunMostra(rs, "Hora", "") & "</Hora>"
                sRet += "<HoraFim>" & gFunMostra(rs, "HorFim", "") & "</HoraFim>"
                sRet += "<Duracao>" & Str(gFunMostra(rs, "Duracao", 0)) & "</Duracao>"
                ' Only the first name is sent here, cut to 10 characters. The abbreviated full
                ' name goes in NomCli_comp.
                sRet += "<NomCli>" & gFunRetHTML(Mid(mPegaPriNome(gFunMostra(rs, "NomCli", "")), 1, 10)) & "</NomCli>"
                sRet += "<NomCli_comp>" & gFunRetHTML(gFunAbrevNome(gFunMostra(rs, "NomCli", ""))) & "</NomCli_comp>"
                sRet += "<NumTel>" & gFunRetHTML(gFunMostra(rs, "NumTel", "")) & "</NumTel>"
                sRet += "<FlaSemPref>" & Str(gFunMostra(rs, "FlaSemPref", 0)) & "</FlaSemPref>"
                sRet += "<FlaEncaixe>" & Str(gFunMostra(rs, "FlaEncaixe", 0)) & "</FlaEncaixe>"
                sRet += "<FlaHorTrun>" & Str(gFunMostra(rs, "FlaHorTrun", 0)) & "</FlaHorTrun>"
                sRet += "<FlaAberto>" & Str(gFunMostra(rs, "FlaAberto", 0)) & "</FlaAberto>"
                sRet += "<FlaPago>" & Str(gFunMostra(rs, "FlaPago", 0)) & "</FlaPago>"
                sRet += "<Obs>" & System.Web.HttpUtility.HtmlEncode(gFunRetHTML(gFunMostra(rs, "Obs", ""))) & "</Obs>"
                ' A QtdAte of 0 or a missing QtdAte is sent as 4, the same divisor the SQL used
                ' for slot length.
                If gFunMostra(rs, "QtdAte", 0) = 0 Then
                    sRet += "<QtdAte>" & Str(4) & "</QtdAte>"
                Else
                    sRet += "<QtdAte>" & Str(gFunMostra(rs, "QtdAte", 0)) & "</QtdAte>"
                End If
                sRet += "<Coluna>" & Str(gFunMostra(rs, "Coluna", 0)) & "</Coluna>"
                Dim sIdCli As String = gFunMostra(rs, "CodCli", "")
                ' Rows of type 'S' and 'F' have no CodCli. Val of an empty or non-numeric code is
                ' 0, so these rows get the blank photo.
                If Val(sIdCli) = 0 Then
                    sRet += "<FileFoto_cli>" & HtmlEncode("../img/FotoBranco.png") & "</FileFoto_cli>"
                Else
                    Dim arqFoto As String = ""
                    ' The photo is looked up on the server's disk, in a subdirectory chosen by
                    ' gFunSubDirExt from the numeric client code.
                    arqFoto = gFunSubDirExt(gPathFoto & "_foto\CLI\", CLng(sIdCli), False) & "\" & Trim(sIdCli) & ".PNG"
                    ' When the file exists, the link points to frmGrap with "C" plus the client
                    ' code, not to the disk path.
                    If Dir(arqFoto) <> "" Then
                        arqFoto = "../_imgfoto/frmGrap.aspx?ID_FOTO=" & "C" & sIdCli & ""
                        sRet += "<FileFoto_cli>" & HtmlEncode(arqFoto) & "</FileFoto_cli>"
                    Else
                        sRet += "<FileFoto_cli>" & HtmlEncode("../img/FotoBranco.png") & "</FileFoto_cli>"
                    End If
                End If
                sRet += "</AgeCliente>"
            Loop
            rs.Close()
        End If

        POST_XML(sRet)
        dbLocal.Close()
    End Sub

    ''' <summary>
    ''' Builds the list of free start times for one professional on one date. A placeholder
    ''' 'Encaixe' entry is always included. SeqReg names a booking to ignore, so the slot that
    ''' booking holds shows as free while it is being edited.
    ''' </summary>
    Sub AGE_ListaHoraLivre()
        Dim dbLocal As New SqlConnection
        Dim sSQL As String
        Dim vData As String
        Dim vCodProf As String
        ' Both values go into SQL literals inside the batch, so their quotes are doubled.
        vData = Replace(Request.QueryString("Data"), "'", "''")
        vCodProf = Replace(Request.QueryString("CodProf"), "'", "''")
        ' A missing or non-numeric SeqReg gives 0 through Val, and then the exclusion below only
        ' skips a booking whose SeqReg is 0.
        Dim vSeqReg As Integer = Val(Request.QueryString("SeqReg"))

        If Not gSubAbreDatabase(Session("UserDB"), Session("Password"), dbLocal) Then
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
            Exit Sub
        End If

        Dim rs As SqlDataReader = Nothing
        Dim sRet As String = ""

        sSQL = ""
        sSQL += "IF EXISTS (SELECT * FROM tempdb..sysobjects where name = '#Tmp_HORALIVRE' ) "
        sSQL += "   DROP TABLE #Tmp_HORALIVRE "
        ' SELECT INTO creates the temp table and seeds it with the Encaixe row. Its Hora 'XXXX'
        ' sorts after the numeric hours in the final ORDER BY.
        sSQL += "SELECT 'Encaixe' AS DesHora, 'XXXX' AS Hora "
        sSQL += "INTO #Tmp_HORALIVRE "
        sSQL += "DECLARE "
        sSQL += "   @Data as smalldatetime, "
        sSQL += "   @CodProf as char(3), "
        sSQL += "   @CodSalao as char(3), "
        sSQL += "   @SeqReg as integer,  "
        sSQL += "   @HorIni as char(4),  "
        sSQL += "   @HorFim as char(4),  "
        sSQL += "   @QtdAte as integer, "
        sSQL += "   @MinPHora as integer, "
        sSQL += "   @Hor as integer,  "
        sSQL += "   @Min as integer, "
        sSQL += "   @HorDis as integer "
        sSQL += "   "
        sSQL += "SELECT "
        sSQL += "   @Data = '" & vData & "',"
        sSQL += "   @CodProf = '" & vCodProf & "',"
        sSQL += "   @CodSalao = '" & gSalaoCorr & "',"
        sSQL += "   @SeqReg = " & Trim(Val(vSeqReg)) & " "
        sSQL += " "
        sSQL += "/* Pega o hórário do Salão */ "
        ' These are the salon's hours for the weekday of @Data, from the rows with CodProf '000'.
        ' If no row matches, @HorIni stays NULL, the WHILE condition is not true, and only the
        ' Encaixe row remains.
        sSQL += "SELECT "
        sSQL += "   @HorIni = dbo.gFunPreencheZero(HorSal.HorIni,4) , "
        sSQL += "   @HorFim = dbo.gFunPreencheZero(HorSal.HorFim,4) "
        sSQL += "FROM  "
        sSQL += "   AgeHoras HorSal "
        sSQL += "WHERE  "
        sSQL += "   HorSal.SALAO   = @CodSalao AND  "
        sSQL += "   HorSal.CodProf = '000' AND "
        sSQL += "   HorSal.WeekDay = DATEPART(dw, @Data) "
        sSQL += " "
        sSQL += "/* Pega Qtde Ate por Profissional */ "
        ' This is the same rule as the agenda queries: a QtdAte of 0 or NULL means 4 slots per
        ' hour.
        sSQL += "SELECT "
        sSQL += "   @QtdAte = CASE "
        sSQL += "                WHEN COALESCE(QtdAte,0) = 0 THEN 4 "
        sSQL += "                ELSE COALESCE(QtdAte,0) "
        sSQL += "             END  "
        sSQL += "FROM  "
        sSQL += "   HiCdFunc  "
        sSQL += "WHERE  "
        sSQL += "   SALAO = @CodSalao AND  "
        sSQL += "   CODIGO = @CodProf "
        sSQL += "   "
        sSQL += "/* Calcula Fração de Minutos */ "
        ' Integer division gives the slot length in minutes. QtdAte 4 gives 15, 2 gives 30 and 3
        ' gives 20.
        sSQL += "SELECT @MinPHora = 60 / @QtdAte "
        sSQL += ""
        ' Hours are compared as four-digit text. This orders correctly only because every value is
        ' zero-padded, for example '0900' < '1800'.
        sSQL += "WHILE @HorIni < @HorFim "
        sSQL += "BEGIN "
        sSQL += "   SELECT @HorDis = 0 "
        sSQL += "   /* Verifica se está dentro do horário especial do profissional no dia */ "
        ' Extra working hours on this date take precedence. When one of them covers the slot (both
        ' ends inclusive), the weekly schedule is not consulted.
        sSQL += "   IF EXISTS (SELECT * FROM AgeFolga Y WHERE Y.SALAO = @CodSalao AND Y.CodProf = @CodProf AND Y.Data = @Data AND COALESCE(Y.FlaTrab,0) = 1  AND Y.HorIni <= @HorIni AND Y.HorFim >= @HorIni) "
        sSQL += "      BEGIN "
        sSQL += "      SELECT @HorDis = 1 "
        sSQL += "      END "
        sSQL += "   ELSE "
        sSQL += "      BEGIN "
        sSQL += "       /* Verifica se está dentro do horário do profissional no dia */ "
        ' Otherwise the slot must fall inside a weekly working row for the same weekday that is
        ' not marked FlaNaoTrab. Both ends are inclusive here too.
        sSQL += "       IF EXISTS (SELECT * FROM AgeHoras Y WHERE Y.SALAO = @CodSalao AND Y.CodProf = @CodProf AND Y.WeekDay = DATEPART(dw, @Data) AND COALESCE(Y.FlaNaoTrab,0) = 0  AND Y.HorIni <= @HorIni AND Y.HorFim >= @HorIni) "
        sSQL += "          BEGIN "
        sSQL += "          SELECT @HorDis = 1 "
        sSQL += "          END "
        sSQL += "      END "
        sSQL += "   IF @HorDis = 1 "
        sSQL += "      BEGIN "
        sSQL += "      /* Verifica se não tem folga */ "
        ' A blocked span uses HorFim > @HorIni, so its end slot stays free. Example: a block from
        ' 1200 to 1300 leaves 1300 available.
        sSQL += "      IF EXISTS (SELECT * FROM AgeFolga Y WHERE Y.SALAO = @CodSalao AND Y.CodProf = @CodProf AND Y.Data = @Data AND COALESCE(Y.FlaTrab,0) = 0  AND Y.HorIni <= @HorIni AND Y.HorFim > @HorIni) "
        sSQL += "         SELECT @HorDis = 0 "
        sSQL += "      ELSE "
        sSQL += "         /* Verifica se não horário agendado */ "
        ' A booking occupies the slots from its Hora up to Hora plus Duracao slots, not including
        ' that end time. Example: 0900 with Duracao 2 and 15-minute slots blocks 0900 and 0915,
        ' and 0930 stays free.
        sSQL += "         IF EXISTS (SELECT * FROM AgeCliente Y "
        sSQL += "                    WHERE Y.SALAO = @CodSalao AND Y.CodProf = @CodProf AND "
        sSQL += "                          Y.Data = @Data AND "
        sSQL += "                          Y.HORA <= @HorIni AND "
        sSQL += "                          DATEADD(mi, Duracao * @MinPHora, SUBSTRING(Y.HORA,1,2) + ':' + SUBSTRING(Y.HORA,3,2)) > CONVERT(datetime, SUBSTRING(@HorIni,1,2) + ':' + SUBSTRING(@HorIni,3,2)) AND "
        sSQL += "                          Y.SeqReg <> @SeqReg) "
        sSQL += "            SELECT @HorDis = 0 "
        sSQL += "      END "
        sSQL += "      "
        sSQL += "   IF @HorDis = 1 "
        ' Each free slot is stored twice: as an HH:MM label for display and as the HHmm key used
        ' for ordering and as the id.
        sSQL += "      INSERT INTO #Tmp_HORALIVRE "
        sSQL += "      SELECT SUBSTRING(@HorIni,1,2)+':'+SUBSTRING(@HorIni,3,2),  @HorIni      "
        sSQL += "   /* Soma a hora */ "
        sSQL += "   SELECT @Hor = convert(int,substring(@HorIni,1,2)), @Min = convert(int,substring(@HorIni,3,2)) "
        sSQL += "   SELECT @Min = @Min + @MinPHora "
        ' Minutes that reach 60 roll to 00 of the next hour. Example: 0945 plus 15 gives 1000.
        sSQL += "   IF @Min >= 60  "
        sSQL += "      SELECT @Hor = @Hor + 1, @Min = 0  "
        ' Hour and minute are padded back to two digits each, so the next loop comparison stays a
        ' valid four-digit text compare.
        sSQL += "   SELECT @HorIni = RTRIM(dbo.gFunPreencheZero(@Hor,2)) + RTRIM(dbo.gFunPreencheZero(@Min,2)) "
        sSQL += "END  "
        ' The batch runs on dbLocal, and the temp table it fills is read by the next query on the
        ' same connection. This is why the two steps must share dbLocal and run in this order.
        gSubExecutaSQL(dbLocal, sSQL)

        sSQL = ""
        sSQL += "SELECT * FROM #Tmp_HORALIVRE ORDER BY HORA"
        If gSubOpenDynaset(dbLocal, sSQL, rs) Then
            Do While rs.Read()
                ' The id attribute carries the HHmm key, or XXXX for Encaixe. The element text is
                ' the display label.
                sRet += "<item_Hora id=""" & gFunMostra(rs, "HORA", "") & """>"
                sRet += gFunRetHTML(gFunMostra(rs, "DesHora", ""))
                sRet += "</item_Hora>"
            Loop
            rs.Close()
        End If

        dbLocal.Close()
        POST_XML(sRet)
    End Sub

End Class
