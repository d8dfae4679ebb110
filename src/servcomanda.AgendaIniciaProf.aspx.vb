' Builds an XML description of one professional's schedule over a date window and sends it back
' through POST_XML. The window starts at the date held in Session("gDataSel") and runs QtdDia days
' further; the professional code comes from the CodEquipe query string. Once the database opens
' with the session credentials, it appends in order: a day header, a salon block with attendant
' count and opening hours, dated working hours, weekly working hours, full-day absences, and
' finally bookings merged with timed absences. All queries share one connection and one reader
' variable, and each reader is closed before the next query reuses it. If the database cannot be
' opened, an error message and return URL go into the session and POST_SubMostraErro is called
' instead.
Imports System.Data.SqlClient
Imports System.Web

Partial Public Class servcomanda
    Inherits System.Web.UI.Page

    Sub AGE_Inicia_Prof()
        'Monta conteudo XML
        Dim cn As New SqlConnection
        Dim dr As SqlDataReader = Nothing
        Dim DtFim As Date
        Dim DtIni As Date
        Dim sSQL As String
        Dim sXML As String
        Dim sCodProf As String
        Dim sHorIni As Integer
        Dim sHorFim As Integer
        Dim k As Integer
        Dim DiasDaSemana() As String
        Dim iQtdCli As Integer
        Dim sFileFoto As String
        Dim sCod As String
        Dim iNumDias As Integer
        Dim sDay As Date

        sXML = ""

        ' Single quotes are doubled so the code can sit inside the quoted SQL literals below; for
        ' example O'B becomes O''B.
        sCodProf = Replace(Request.QueryString.Item("CodEquipe"), "'", "''")
        'Parametrizes
        iNumDias = Val(Request.QueryString.Item("QtdDia"))

        ' gDataSel is read as yyyyMMdd text: characters 1-4 give the year, 5-6 the month and 7-8
        ' the day.
        DtIni = DateSerial(CInt(Mid(Session("gDataSel"), 1, 4)), _
        CInt(Mid(Session("gDataSel"), 5, 2)), _
        CInt(Mid(Session("gDataSel"), 7, 2)))

        ' Val returns 0 for a missing or non-numeric QtdDia, so DtFim equals DtIni and the window
        ' is a single day.
        DtFim = DateAdd(DateInterval.Day, iNumDias, DtIni)

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cn) = True Then
            dr = Nothing

            ' Indices run 0 to 8, but only 1 to 7 are filled. Weekday(…, 1) returns 1 for Sunday
            ' through 7 for Saturday, so its result indexes the array directly.
            ReDim DiasDaSemana(8)

            ' These hours are kept as the defaults when the salon-wide hours query returns no row.
            sHorIni = 600
            sHorFim = 2300
            iQtdCli = 0

            DiasDaSemana(1) = "Dom"
            DiasDaSemana(2) = "Seg"
            DiasDaSemana(3) = "Ter"
            DiasDaSemana(4) = "Qua"
            DiasDaSemana(5) = "Qui"
            DiasDaSemana(6) = "Sex"
            DiasDaSemana(7) = "Sab"

            'Monta cabeçalho
            sXML = sXML & "<vHeadprof>"
            ' The loop is inclusive, so QtdDia 6 produces 7 header days. It matches the inclusive
            ' DtIni..DtFim filters below.
            For k = 0 To iNumDias
                ' Each day of the window yields one header item holding its weekday abbreviation,
                ' its two-digit day of month and its weekday number. The item for k = 0 is DtIni.
                sDay = DateAdd(DateInterval.Day, k, DtIni)
                sXML = sXML & "<vHeadprof_item>"
                sXML = sXML & "<DiaSem>" & DiasDaSemana(Weekday(sDay, 1)) & "</DiaSem>"
                sXML = sXML & "<Data>" & Format(sDay, "dd") & "</Data>"
                sXML = sXML & "<Weekday>" & Trim(Weekday(sDay, 1)) & "</Weekday>"
                sXML = sXML & "</vHeadprof_item>"
            Next
            sXML = sXML & "</vHeadprof>"

            'Aqui pega QT de atendente
            sXML = sXML & "<Salao>"

            sSQL = ""
            sSQL = sSQL + "SELECT "
            sSQL = sSQL + "   QtdAte "
            sSQL = sSQL + "FROM "
            sSQL = sSQL + "   HICDFUNC "
            sSQL = sSQL + "WHERE "
            sSQL = sSQL + "   CODIGO  = '" & sCodProf & "' "
            ' QtdAte is looked up by professional code alone, without a salon filter, and only the
            ' first row read is used.
            If gSubOpenDynaset(cn, sSQL, dr) = True Then
                If dr.Read = True Then
                    iQtdCli = gFunMostra(dr, "QtdAte", 0)
                End If
                dr.Close()
            End If

            ' A missing row or a stored zero both leave iQtdCli at 0 here, so the salon block
            ' reports 2. The per-booking fallback further down uses 4 instead.
            If iQtdCli = 0 Then
                iQtdCli = 2
            End If
            sXML = sXML & "<vQtdAte>" & Trim(iQtdCli) & "</vQtdAte>"

            'Pega primeiro horario 
            sSQL = ""
            sSQL = sSQL + "SELECT "
            sSQL = sSQL + "   MIN(AgeHoras.HorIni) AS HorIni, "
            sSQL = sSQL + "   MAX(AgeHoras.HorFim) AS HorFim "
            sSQL = sSQL + "FROM "
            sSQL = sSQL + "   AgeHoras "
            sSQL = sSQL + "WHERE "
            ' The earliest start and latest end are taken across all AgeHoras rows whose CodProf
            ' is '000' for the current salon.
            sSQL = sSQL + "   AgeHoras.SALAO   = '" & gSalaoCorr & "' AND "
            sSQL = sSQL + "   AgeHoras.CodProf = '000' "

            If gSubOpenDynaset(cn, sSQL, dr) = True Then
                If dr.Read = True Then
                    sHorIni = gFunMostra(dr, "HorIni", sHorIni)
                    sHorFim = gFunMostra(dr, "HorFim", sHorFim)
                End If
                dr.Close()
            End If

            ' The "0000" format zero-pads the hours, so 800 becomes "0800".
            sXML = sXML & "<vHorIni>" & Trim(Format(sHorIni, "0000")) & "</vHorIni>"
            sXML = sXML & "<vHorFim>" & Trim(Format(sHorFim, "0000")) & "</vHorFim>"

            sXML = sXML & "</Salao>"

            sSQL = ""
            sSQL = sSQL + "SELECT "
            sSQL = sSQL + "   AgeFolga.Data, "
            sSQL = sSQL + "   AgeFolga.HorIni, "
            sSQL = sSQL + "   AgeFolga.HorFim "
            sSQL = sSQL + "FROM "
            sSQL = sSQL + "   AgeFolga "
            sSQL = sSQL + "WHERE "
            sSQL = sSQL + "   AgeFolga.Salao = '" & gSalaoCorr & "' AND "
            sSQL = sSQL + "   AgeFolga.CodProf = '" & sCodProf & "' AND "
            sSQL = sSQL + "   AgeFolga.Data    >= '" & Format(DtIni, "yyyyMMdd") & "' AND "
            sSQL = sSQL + "   AgeFolga.Data    <= '" & Format(DtFim, "yyyyMMdd") & "' AND "
            sSQL = sSQL + "   COALESCE(AgeFolga.FlaTrab,0) = 1 "

            ' Rows with FlaTrab = 1 within the window become AgeHoraEsp items, each giving a date
            ' and a start and end hour. COALESCE treats a null FlaTrab as 0, which excludes the
            ' row.
            If gSubOpenDynaset(cn, sSQL, dr) = True Then

                While dr.Read = True
                    sXML = sXML & "<AgeHoraEsp>"
                    sXML = sXML & "<Data>" & Format(gFunMostra(dr, "Data", ""), "yyyyMMdd") & "</Data>"
                    sXML = sXML & "<HorIni>" & Format(gFunMostra(dr, "HorIni", 0), "0000") & "</HorIni>"
                    sXML = sXML & "<HorFim>" & Format(gFunMostra(dr, "HorFim", 0), "0000") & "</HorFim>"
                    sXML = sXML & "</AgeHoraEsp>"
                End While

                dr.Close()

            End If

            'Pega horario de trabalho do profissional'
            sSQL = ""
            sSQL = sSQL + "SELECT "
            sSQL = sSQL + "   AgeHoras.WeekDay, "
            sSQL = sSQL + "   AgeHoras.HorIni, "
            sSQL = sSQL + "   AgeHoras.HorFim "
            sSQL = sSQL + "FROM "
            sSQL = sSQL + "   AgeHoras "
            sSQL = sSQL + "WHERE "
            sSQL = sSQL + "   AgeHoras.SALAO   = '" & gSalaoCorr & "' AND "
            sSQL = sSQL + "   COALESCE(AgeHoras.FlaNaoTrab,0) = 0 AND "
            ' Weekly hours for the professional are selected here. COALESCE counts a null
            ' FlaNaoTrab as 0, so those rows are included; only rows with FlaNaoTrab set to a
            ' nonzero value are left out.
            sSQL = sSQL + "   AgeHoras.CodProf = '" & sCodProf & "' "

            If gSubOpenDynaset(cn, sSQL, dr) = True Then

                While dr.Read = True
                    sXML = sXML & "<AgeHora>"
                    sXML = sXML & "<WeekDay>" & Trim(gFunMostra(dr, "WeekDay", 0)) & "</WeekDay>"
                    sXML = sXML & "<HorIni>" & Format(gFunMostra(dr, "HorIni", 0), "0000") & "</HorIni>"
                    sXML = sXML & "<HorFim>" & Format(gFunMostra(dr, "HorFim", 0), "0000") & "</HorFim>"
                    sXML = sXML & "</AgeHora>"
                End While

                dr.Close()

            End If

            'Folga 
            sSQL = ""
            sSQL = sSQL + "SELECT "
            sSQL = sSQL + "   AgeFolga.Data, "
            sSQL = sSQL + "   AgeFolga.motivo "
            sSQL = sSQL + "FROM "
            sSQL = sSQL + "   AgeFolga "
            sSQL = sSQL + "WHERE "
            sSQL = sSQL + "   AgeFolga.SALAO = '" & gSalaoCorr & "' AND "
            ' Full-day absences are rows with FlaTrab 0 and no HorIni. Absences that do have a
            ' HorIni are not emitted here; they come through the 'F' half of the union below. Rows
            ' with a null FlaTrab match neither filter.
            sSQL = sSQL + "   AgeFolga.FlaTrab = 0 AND "
            sSQL = sSQL + "   AgeFolga.HorIni IS NULL AND "
            sSQL = sSQL + "   AgeFolga.CodProf = '" & sCodProf & "' AND "
            sSQL = sSQL + "   AgeFolga.Data    >= '" & Format(DtIni, "yyyyMMdd") & "' AND "
            sSQL = sSQL + "   AgeFolga.Data    <= '" & Format(DtFim, "yyyyMMdd") & "' "

            If gSubOpenDynaset(cn, sSQL, dr) = True Then

                While dr.Read = True
                    sXML = sXML & "<AgeFolga>"
                    sXML = sXML & "<Data>" & Format(gFunMostra(dr, "Data", ""), "yyyyMMdd") & "</Data>"
                    ' The reason text is passed through gFunRetHTML and then HTML-encoded before
                    ' it is placed in the XML.
                    sXML = sXML & "<motivo>" & HttpUtility.HtmlEncode(gFunRetHTML(gFunMostra(dr, "motivo", ""))) & "</motivo>"
                    sXML = sXML & "</AgeFolga>"
                End While

                dr.Close()

            End If

            'Quem esta ocupando horarios

            'Cliente/Aviso 
            sSQL = ""
            sSQL = sSQL + "SELECT "
            ' Tipo is 'S' for a row without a client, whose NomCli then defaults to 'Aviso!', and
            ' 'A' for a client booking. The second half of the union marks timed absences as 'F'.
            sSQL = sSQL + "   CASE WHEN A.CodCli IS NULL THEN 'S' ELSE 'A' END AS Tipo, "
            sSQL = sSQL + "   A.DATA, "
            sSQL = sSQL + "   A.SeqReg, "
            sSQL = sSQL + "   A.CodProf, "
            sSQL = sSQL + "   A.Hora, "
            ' Duracao counts slots, and a null duration counts as one slot.
            sSQL = sSQL + "   COALESCE(A.Duracao,1) AS Duracao, "
            sSQL = sSQL + "   A.CodCli, "
            sSQL = sSQL + "   COALESCE(A.NomCli, 'Aviso!') AS NomCli, "
            sSQL = sSQL + "   CASE "
            sSQL = sSQL + "      WHEN COALESCE(A.NumTel,'') <> '' THEN '(' + A.NumDDD + ')' + A.NumTel "
            sSQL = sSQL + "      ELSE '' "
            sSQL = sSQL + "   END AS NumTel, "
            sSQL = sSQL + "   A.FlaSemPref, "
            sSQL = sSQL + "   A.FlaEncaixe, "
            sSQL = sSQL + "   A.FlaAberto, "
            sSQL = sSQL + "   A.Obs, "
            sSQL = sSQL + "   CASE "
            ' FlaHorTrun uses a slot length of 60 / QtdAte minutes, taking QtdAte as 4 (15
            ' minutes) when it is null or 0. The flag is 1 when the minutes of Hora are not a
            ' multiple of the slot length; for example, '0910' gives 10 % 15 = 10. It is also 1
            ' when another aligned booking for the same professional and day starts at or before
            ' this one and ends after it starts. For example, a booking at 0900 lasting 2 slots
            ' ends at 0930, which flags a booking at 0915.
            sSQL = sSQL + "      WHEN CONVERT(INT, SUBSTRING(A.Hora,3,2)) % CONVERT(INT, (60 / (CASE WHEN COALESCE(B.QtdAte,0) = 0 THEN 4 ELSE COALESCE(B.QtdAte,0) END) )) > 0 THEN 1 "
            sSQL = sSQL + "      WHEN (SELECT "
            sSQL = sSQL + "               COUNT(*) "
            sSQL = sSQL + "            FROM "
            sSQL = sSQL + "               AgeCliente Y "
            sSQL = sSQL + "            WHERE "
            sSQL = sSQL + "               Y.SALAO = A.SALAO AND "
            sSQL = sSQL + "               Y.DATA = A.DATA AND "
            sSQL = sSQL + "               Y.Hora <> '' AND "
            sSQL = sSQL + "               Y.CodProf = A.CodProf AND "
            sSQL = sSQL + "               A.Hora >= Y.Hora AND "
            sSQL = sSQL + "               CONVERT(smalldatetime, substring(A.Hora,1,2) + ':' + substring(A.Hora,3,2)) < DATEADD(mi, COALESCE(Y.DURACAO,1) * (60 / (CASE WHEN COALESCE(B.QtdAte,0) = 0 THEN 4 ELSE COALESCE(B.QtdAte,0) END) ), substring(Y.Hora,1,2) + ':' + substring(Y.Hora,3,2)) AND "
            sSQL = sSQL + "               A.SeqReg <> Y.SeqReg AND  "
            sSQL = sSQL + "               CONVERT(INT, SUBSTRING(Y.Hora,3,2)) % CONVERT(INT, (60 / (CASE WHEN COALESCE(B.QtdAte,0) = 0 THEN 4 ELSE COALESCE(B.QtdAte,0) END) )) = 0 "
            sSQL = sSQL + "           ) > 0 THEN 1 "
            sSQL = sSQL + "      ELSE 0 "
            sSQL = sSQL + "   END AS FlaHorTrun, "
            sSQL = sSQL + "   B.QtdAte, "
            ' Coluna is the 0-based day offset from DtIni, so it matches the header item produced
            ' for the same k.
            sSQL = sSQL + "   datediff(d,'" & Format(DtIni, "yyyyMMdd") & "', A.DATA) AS Coluna, "
            sSQL = sSQL + "   NULL AS HorFim "
            sSQL = sSQL + "FROM "
            sSQL = sSQL + "   AgeCliente A "
            ' The LEFT JOIN keeps bookings for which no HiCdFunc row exists. QtdAte is then null
            ' and the SQL falls back to 4.
            sSQL = sSQL + "   LEFT JOIN HiCdFunc B ON B.SALAO = A.SALAO AND B.CODIGO = A.CodProf "
            sSQL = sSQL + "   LEFT JOIN HICDCARGO C ON C.SeqReg = B.SeqRegCar "
            sSQL = sSQL + "WHERE "
            sSQL = sSQL + "   A.SALAO = '" & gSalaoCorr & "' AND "
            sSQL = sSQL + "   A.CodProf = '" & sCodProf & "' AND "
            sSQL = sSQL + "   A.DATA  >= '" & Format(DtIni, "yyyyMMdd") & "' AND "
            sSQL = sSQL + "   A.DATA  <= '" & Format(DtFim, "yyyyMMdd") & "'  "
            ' UNION requires both SELECTs to list the same number of columns in the same order. It
            ' also drops rows that are identical across both halves.
            sSQL = sSQL + "UNION "

            'Horario cancelado
            sSQL = sSQL + "SELECT "
            sSQL = sSQL + "   'F' AS Tipo, "
            sSQL = sSQL + "   A.DATA, "
            sSQL = sSQL + "   A.SeqReg, "
            sSQL = sSQL + "   A.CodProf, "
            sSQL = sSQL + "   dbo.gFunPreencheZero(A.HorIni, 4) AS Hora, "
            ' The absence length is converted into slots as minutes between HorIni and HorFim
            ' divided by the slot length. For example, 1000 to 1130 with QtdAte 4 gives 90 / 15 =
            ' 6. Converting to money keeps fractional slots for intervals that are not whole
            ' slots.
            sSQL = sSQL + "   CONVERT(money, DATEDIFF(mi, "
            sSQL = sSQL + "            CONVERT(smalldatetime, substring(dbo.gFunPreencheZero(A.HorIni, 4),1,2) + ':' + substring(dbo.gFunPreencheZero(A.HorIni, 4),3,2)),  "
            sSQL = sSQL + "            CONVERT(smalldatetime, substring(dbo.gFunPreencheZero(A.HorFim, 4),1,2) + ':' + substring(dbo.gFunPreencheZero(A.HorFim, 4),3,2)) "
            sSQL = sSQL + "            )) / (60 / (CASE WHEN COALESCE(B.QtdAte,0) = 0 THEN 4 ELSE COALESCE(B.QtdAte,0) END) ) AS Duracao, "
            sSQL = sSQL + "   NULL AS CodCli, "
            sSQL = sSQL + "   NULL AS NomCli, "
            sSQL = sSQL + "   NULL AS NumTel, "
            sSQL = sSQL + "   NULL AS FlaSemPref, "
            sSQL = sSQL + "   NULL AS FlaEncaixe, "
            sSQL = sSQL + "   0 AS FlaAberto, "
            sSQL = sSQL + "   A.Motivo AS Obs,  "
            sSQL = sSQL + "   0 AS FlaHorTrun, "
            sSQL = sSQL + "   B.QtdAte, "
            sSQL = sSQL + "   datediff(d,'" & Format(DtIni, "yyyyMMdd") & "', A.DATA) AS Coluna, "
            sSQL = sSQL + "   dbo.gFunPreencheZero(A.HorFim, 4) AS HorFim "
            sSQL = sSQL + "FROM "
            sSQL = sSQL + "   AgeFolga A "
            sSQL = sSQL + "   LEFT JOIN HiCdFunc B ON B.SALAO = A.SALAO AND B.CODIGO = A.CodProf  "
            sSQL = sSQL + "   LEFT JOIN HICDCARGO C ON C.SeqReg = B.SeqRegCar "
            sSQL = sSQL + "WHERE "
            sSQL = sSQL + "   A.FlaTrab = 0 AND  "
            sSQL = sSQL + "   A.HorIni IS NOT NULL AND  "
            sSQL = sSQL + "   A.SALAO = '" & gSalaoCorr & "' AND  "
            sSQL = sSQL + "   A.CodProf = '" & sCodProf & "' AND "
            sSQL = sSQL + "   A.DATA  >= '" & Format(DtIni, "yyyyMMdd") & "' AND "
            sSQL = sSQL + "   A.DATA  <= '" & Format(DtFim, "yyyyMMdd") & "'  "
            ' Hora is text, so the ordering is chronological only while every value has four
            ' digits.
            sSQL = sSQL + "ORDER BY "
            sSQL = sSQL + "   CodProf, "
            sSQL = sSQL + "   Hora "
            If gSubOpenDynaset(cn, sSQL, dr) = True Then

                While dr.Read = True

                    sXML = sXML & "<AgeCliente>"

                    sXML = sXML & "<DATA>" & Format(gFunMostra(dr, "DATA", ""), "yyyyMMdd") & "</DATA>"
                    sXML = sXML & "<Tipo>" & Trim(gFunMostra(dr, "Tipo", "")) & "</Tipo>"
                    sXML = sXML & "<SeqReg>" & Trim(gFunMostra(dr, "SeqReg", 0)) & "</SeqReg>"
                    sXML = sXML + "<CodProf>" + gFunMostra(dr, "CodProf", "") + "</CodProf>"
                    sXML = sXML + "<Hora>" + gFunMostra(dr, "Hora", "") + "</Hora>"
                    sXML = sXML + "<HoraFim>" + gFunMostra(dr, "HorFim", "") + "</HoraFim>"
                    sXML = sXML & "<Duracao>" & Str(gFunMostra(dr, "Duracao", 0)) & "</Duracao>"
                    sXML = sXML & "<CodCli>" & gFunRetHTML(gFunMostra(dr, "CodCli", "")) & "</CodCli>"
                    ' NomCli holds at most the first 10 characters of the name returned by
                    ' mPegaPriNome. NomCli_comp carries the full name as abbreviated by
                    ' gFunAbrevNome.
                    sXML = sXML & "<NomCli>" & gFunRetHTML(Mid(mPegaPriNome(gFunMostra(dr, "NomCli", "")), 1, 10)) & "</NomCli>"
                    sXML = sXML & "<NomCli_comp>" & gFunRetHTML(gFunAbrevNome(gFunMostra(dr, "NomCli", ""))) & "</NomCli_comp>"
                    sXML = sXML & "<NumTel>" & gFunRetHTML(gFunMostra(dr, "NumTel", "")) & "</NumTel>"
                    sXML = sXML & "<FlaSemPref>" & Str(gFunMostra(dr, "FlaSemPref", 0)) & "</FlaSemPref>"
                    sXML = sXML & "<FlaEncaixe>" & Str(gFunMostra(dr, "FlaEncaixe", 0)) & "</FlaEncaixe>"
                    sXML = sXML & "<FlaHorTrun>" & Str(gFunMostra(dr, "FlaHorTrun", 0)) & "</FlaHorTrun>"
                    sXML = sXML & "<FlaAberto>" & Str(gFunMostra(dr, "FlaAberto", 0)) & "</FlaAberto>"
                    sXML = sXML & "<Obs>" & HttpUtility.HtmlEncode(gFunRetHTML(gFunMostra(dr, "Obs", ""))) & "</Obs>"

                    ' This per-row fallback of 4 matches the value the SQL substitutes for a
                    ' missing QtdAte when it computes slot lengths.
                    If gFunMostra(dr, "QtdAte", 0) = 0 Then
                        sXML = sXML & "<QtdAte>" & Str(4) & "</QtdAte>"
                    Else
                        sXML = sXML & "<QtdAte>" & Str(gFunMostra(dr, "QtdAte", 0)) & "</QtdAte>"
                    End If

                    sXML = sXML & "<Coluna>" & Str(gFunMostra(dr, "Coluna", 0)) & "</Coluna>"

                    'Envia caminho de foto
                    sCod = gFunMostra(dr, "CodCli", "")
                    ' An empty or null client code gives Val = 0, so notices and absences always
                    ' receive the blank placeholder photo.
                    If Val(sCod) = 0 Then
                        sFileFoto = HttpUtility.HtmlEncode("../img/FotoBranco.png")
                        sXML = sXML & "<FileFoto_cli>" & sFileFoto & "</FileFoto_cli>"
                    Else
                        'Cliente
                        sFileFoto = gFunSubDirExt(gPathFoto + "_foto\CLI\", CLng(sCod), False) & "\" & Trim(sCod) & ".PNG"
                        ' Dir returns an empty string when the PNG is absent, which sends the row
                        ' to the placeholder. Otherwise the client's photo is referenced through
                        ' frmGrap.aspx, with the code prefixed by "C".
                        If Dir(sFileFoto) <> "" Then
                            sFileFoto = "../_imgfoto/frmGrap.aspx?ID_FOTO=" & "C" & sCod & ""
                            sXML = sXML & "<FileFoto_cli>" & HttpUtility.HtmlEncode(sFileFoto) & "</FileFoto_cli>"
                        Else
                            sFileFoto = HttpUtility.HtmlEncode("../img/FotoBranco.png")
                            sXML = sXML & "<FileFoto_cli>" & sFileFoto & "</FileFoto_cli>"
                        End If
                    End If
                    sXML = sXML & "</AgeCliente>"
                End While

                dr.Close()

            End If

            ''REALIZA POSTAGEM
            POST_XML((sXML))
            ''FIM REALIZA POSTAGEM
            cn.Close()
        Else
            ' On the failure path gsErro is appended to the message, and the user is pointed back
            ' to the default page.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub

End Class
