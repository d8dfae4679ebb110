Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class servcomanda
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the agenda start-up data for one day, given in the query string as Data, and sends it
    ''' as one XML string through POST_XML. After opening the session's database, it runs five
    ''' queries in turn on one connection and one reader variable, closing each reader before the
    ''' next query opens. The queries fetch the salon's professionals, the day's general hours, each
    ''' professional's weekly hours, each professional's special hours for that date, and whole-day
    ''' absences. Every query is filtered by gSalaoCorr, and the date string is split into year,
    ''' month and day digits to find the weekday. If the database cannot be opened, an error message
    ''' is put in Session and shown instead.
    ''' </summary>
    Public Sub AGE_Inicia()
        Dim oCon As New SqlConnection
        Dim sErro As String = ""
        Dim oDRComum As SqlDataReader
        ' asNomDias is indexed 1 to 7 by Weekday with Sunday as the first day, so elements 0 and 8
        ' stay unused.
        Dim asNomDias(8) As String
        Dim sSql As String
        Dim sDia As String

        ' Inicia dias da semana
        asNomDias(1) = "DOMINGO"
        asNomDias(2) = "SEGUNDA"
        asNomDias(3) = "TERÇA"
        asNomDias(4) = "QUARTA"
        asNomDias(5) = "QUINTA"
        asNomDias(6) = "SEXTA"
        asNomDias(7) = "SABADO"


        sDia = Request.QueryString("Data")
        ' Doubling single quotes lets the date be placed inside the SQL string literals below.
        sDia = Replace(sDia, "'", "''")

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), oCon) Then

            ' Recupera profissionais
            oDRComum = Nothing
            ' The reader and the connection share one Finally, so both are released even if a
            ' query or a read throws partway through building the XML.
            Try
            sSql = ""
            sSql &= "SELECT "
            sSql &= "   COALESCE(A.SeqRegCar,9999) AS SeqRegCar, "
            sSql &= "   B.NomCar, "
            sSql &= "   A.CODIGO , "
            sSql &= "   A.ABREV,"
            sSql &= "   A.QtdAte "
            sSql &= "FROM "
            sSql &= "   HiCdFunc A"
            ' The LEFT JOIN keeps professionals without a cargo; their SeqRegCar and sort key fall
            ' back to 9999, so they sort after those with a cargo, then by CODIGO.
            sSql &= "   LEFT JOIN HICDCARGO B ON B.SeqReg = A.SeqRegCar  "
            sSql &= "WHERE "
            sSql &= "   A.FlagProf = 'P' AND "
            sSql &= "   A.SALAO = '" & gSalaoCorr & "' "
            sSql &= "ORDER BY  "
            sSql &= "   COALESCE(B.CodOrd,9999),"
            sSql &= "   A.CODIGO  "
            ' sErro accumulates the XML for the whole response; each section tag is opened before
            ' its query, so the section appears even when the query fails or returns nothing.
            sErro &= "<profissional>"
            If gSubOpenDynaset(oCon, sSql, oDRComum) Then
                Do While oDRComum.Read
                    sErro &= "<item_prof>"
                    ' Str puts a leading space before a non-negative number, so 12 is written as "
                    ' 12".
                    sErro &= "<SeqRegCar>" & Str(gFunMostra(oDRComum, "SeqRegCar", 0)) & "</SeqRegCar>"
                    sErro &= "<NomCar>" & gFunRetHTML(gFunAbrevNome(gFunMostra(oDRComum, "NomCar", ""))) & "</NomCar>"
                    sErro &= "<Codigo>" & gFunRetHTML(gFunMostra(oDRComum, "CODIGO", "")) & "</Codigo>"
                    sErro &= "<Abrev>" & gFunRetHTML(gFunAbrevNome(gFunMostra(oDRComum, "ABREV", ""))) & "</Abrev>"
                    ' A QtdAte of 0 is written as 4; any other value passes through unchanged.
                    If gFunMostra(oDRComum, "QtdAte", 0) = 0 Then
                        sErro &= "<QtdAte>" & Str(4) & "</QtdAte>"
                    Else
                        sErro &= "<QtdAte>" & Str(gFunMostra(oDRComum, "QtdAte", 0)) & "</QtdAte>"
                    End If
                    sErro &= "</item_prof>"
                Loop
                oDRComum.Close()
            End If
            sErro &= "</profissional>"

            ' Recupera expediente do dia
            sSql = ""
            sSql &= "SELECT "
            ' COALESCE lets a date-specific AgeFolga row override the weekday hours from AgeHoras.
            sSql &= "   COALESCE(AgeFolga.HorIni, AgeHoras.HorIni) AS HorIni, "
            sSql &= "   COALESCE(AgeFolga.HorFim, AgeHoras.HorFim) AS HorFim, "
            sSql &= "   AgeFolga.FlaTrab, "
            sSql &= "   AgeFolga.Motivo "
            sSql &= "FROM "
            sSql &= "   AgeHoras "
            sSql &= "   LEFT JOIN AgeFolga "
            sSql &= "      ON AgeFolga.SALAO   = AgeHoras.SALAO AND "
            sSql &= "         AgeFolga.CodProf = AgeHoras.CodProf AND "
            sSql &= "         AgeFolga.Data    = '" & sDia & "' "
            sSql &= "WHERE "
            sSql &= "   AgeHoras.SALAO   = '" & gSalaoCorr & "' AND "
            ' Only the CodProf '000' row is read here, as the day's general schedule; the
            ' per-professional queries below exclude '000'.
            sSql &= "   AgeHoras.CodProf = '000' AND "
            ' sDia is read as yyyymmdd: characters 1–4 are the year, 5–6 the month and 7–8 the
            ' day; Weekday with Sunday first returns 1 to 7.
            sSql &= "   AgeHoras.WeekDay = " & Str(Weekday(DateSerial(Mid(sDia, 1, 4), Mid(sDia, 5, 2), Mid(sDia, 7, 2)), FirstDayOfWeek.Sunday)) & " "

            sErro &= "<parametro>"
            If gSubOpenDynaset(oCon, sSql, oDRComum) Then
                ' Only the first row is used.
                If oDRComum.Read Then
                    ' The day-off branch is taken only when FlaTrab reads as 0; it sends TemExp 0
                    ' with the fixed range 0000 to 2200 and the motive as the message.
                    If gFunMostra(oDRComum, "FlaTrab", 1) = 0 Then
                        sErro = sErro + "<MsgExp>" + System.Web.HttpUtility.HtmlEncode(gFunRetHTML(gFunMostra(oDRComum, "MOTIVO", "DIA DE FOLGA"))) + "</MsgExp>"
                        sErro &= "<TemExp>" & 0 & "</TemExp>"
                        sErro &= "<HorIni>" & "0000" & "</HorIni>"
                        sErro &= "<HorFim>" & "2200" & "</HorFim>"
                    Else
                        sErro &= "<MsgExp>" & "" & "</MsgExp>"
                        sErro &= "<TemExp>" & 1 & "</TemExp>"
                        ' Format pads to four digits, so 900 becomes "0900".
                        sErro &= "<HorIni>" & Format(gFunMostra(oDRComum, "HorIni", 0), "0000") & "</HorIni>"
                        sErro &= "<HorFim>" & Format(gFunMostra(oDRComum, "HorFim", 0), "0000") & "</HorFim>"
                    End If
                Else
                    ' With no general row for that weekday, the message names the weekday from
                    ' asNomDias; for example, a Sunday gives index 1 and "DOMINGO".
                    sErro &= "<MsgExp>" & "NÃO TEM EXPEDIENTE NO(A) " & asNomDias(Weekday(DateSerial(Mid(sDia, 1, 4), Mid(sDia, 5, 2), Mid(sDia, 7, 2)), FirstDayOfWeek.Sunday)) & "</MsgExp>"
                    sErro &= "<TemExp>" & 0 & "</TemExp>"
                    sErro &= "<HorIni>" & "0000" & "</HorIni>"
                    sErro &= "<HorFim>" & "2200" & "</HorFim>"
                End If
                oDRComum.Close()
            End If
            sErro &= "</parametro>"


            ' obtem os horarios de trabalho dos profissionais 
            sErro &= "<horas>"
            sSql = ""
            sSql &= "SELECT "
            sSql &= "   AgeHoras.CodProf, "
            sSql &= "   AgeHoras.HorIni, "
            sSql &= "   AgeHoras.HorFim "
            sSql &= "FROM "
            sSql &= "   AgeHoras "
            sSql &= "WHERE "
            sSql &= "   AgeHoras.SALAO   = '" & gSalaoCorr & "' AND "
            sSql &= "   AgeHoras.CodProf <> '000' AND "
            sSql &= "   AgeHoras.WeekDay = " & Str(Weekday(DateSerial(Mid(sDia, 1, 4), Mid(sDia, 5, 2), Mid(sDia, 7, 2)), FirstDayOfWeek.Sunday)) & " AND "
            ' Weekly rows flagged FlaNaoTrab are left out, and a null flag counts as working.
            sSql &= "   COALESCE(AgeHoras.FlaNaoTrab,0) = 0 "
            If gSubOpenDynaset(oCon, sSql, oDRComum) Then
                Do While oDRComum.Read
                    sErro &= "<AgeHora>"
                    ' AgeHora elements carry the regular weekly hours, while AgeHoraEsp below
                    ' carries the date-specific hours; both go inside the same horas section.
                    sErro = sErro + "<CodProf>" + gFunMostra(oDRComum, "CodProf", "") + "</CodProf>"
                    sErro &= "<HorIni>" & Format(gFunMostra(oDRComum, "HorIni", 0), "0000") & "</HorIni>"
                    sErro &= "<HorFim>" & Format(gFunMostra(oDRComum, "HorFim", 0), "0000") & "</HorFim>"
                    sErro &= "</AgeHora>"
                Loop
                oDRComum.Close()
            End If

            sSql = ""
            sSql &= "SELECT "
            sSql &= "   AgeFolga.CodProf, "
            sSql &= "   AgeFolga.HorIni, "
            sSql &= "   AgeFolga.HorFim "
            sSql &= "FROM "
            sSql &= "   AgeFolga "
            sSql &= "WHERE "
            sSql &= "   AgeFolga.Salao = '" & gSalaoCorr & "' AND "
            sSql &= "   AgeFolga.CodProf <> '000' AND "
            sSql &= "   AgeFolga.Data    = '" & sDia & "' AND "
            ' Only date rows with FlaTrab 1 are taken here, giving each professional's special
            ' working hours for that date.
            sSql &= "   COALESCE(AgeFolga.FlaTrab,0) = 1 "
            If gSubOpenDynaset(oCon, sSql, oDRComum) Then
                Do While oDRComum.Read
                    sErro &= "<AgeHoraEsp>"
                    sErro = sErro + "<CodProf>" + gFunMostra(oDRComum, "CodProf", "") + "</CodProf>"
                    sErro &= "<HorIni>" & Format(gFunMostra(oDRComum, "HorIni", 0), "0000") & "</HorIni>"
                    sErro &= "<HorFim>" & Format(gFunMostra(oDRComum, "HorFim", 0), "0000") & "</HorFim>"
                    sErro &= "</AgeHoraEsp>"
                Loop
                oDRComum.Close()
            End If
            sErro &= "</horas>"

            ' Folgas
            sSql = ""
            sSql &= "SELECT "
            sSql &= "   * "
            sSql &= "FROM "
            sSql &= "   AgeFolga "
            sSql &= "WHERE "
            sSql &= "   AgeFolga.SALAO = '" & gSalaoCorr & "' AND "
            sSql &= "   AgeFolga.Data  = '" & sDia & "' AND "
            sSql &= "   AgeFolga.FlaTrab = 0 AND "
            ' A FlaTrab 0 row with no HorIni is read as an absence for the whole day; rows that
            ' have hours are not listed here.
            sSql &= "   AgeFolga.HorIni IS NULL "

            sErro &= "<folgas>"
            If gSubOpenDynaset(oCon, sSql, oDRComum) Then
                Do While oDRComum.Read
                    sErro &= "<AgeFolga>"

                    sErro = sErro + "<CodProf>" + gFunMostra(oDRComum, "CodProf", "") + "</CodProf>"
                    ' motivo goes through gFunRetHTML and then HtmlEncode, the same way as MsgExp
                    ' above.
                    sErro &= "<motivo>" & System.Web.HttpUtility.HtmlEncode(gFunRetHTML(gFunMostra(oDRComum, "motivo", ""))) & "</motivo>"

                    sErro &= "</AgeFolga>"
                Loop
                oDRComum.Close()
            End If
            sErro &= "</folgas>"

            ' The sections profissional, parametro, horas and folgas are sent in this order as one
            ' string.
            POST_XML(sErro)

            oCon.Close()
            Finally
                ' The reader is closed here only if a failure left it open; the normal path closes
                ' it after each loop.
                If oDRComum IsNot Nothing AndAlso Not oDRComum.IsClosed Then oDRComum.Close()
                oCon.Close()
            End Try
        Else
            ' The message, with gsErro appended, and the alternate URL are stored in Session
            ' before POST_SubMostraErro is called.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

End Class
