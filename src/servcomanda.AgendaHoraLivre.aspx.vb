Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports System.Math
Imports System.Security.Cryptography
Imports System.DBNull



Partial Public Class servcomanda
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns, for a professional, date and hour, the schedule context and the list of durations
    ''' that fit before the next limit. It reports whether the hour is on the slot grid, a suggested
    ''' grid hour if not, whether the slot is already taken (encaixe), and the hour to use.
    ''' </summary>
    Public Sub AGE_HoraLivre()
        Dim vSql As String
        Dim vDbSys As New SqlConnection
        Dim vCodProf As String
        Dim vData As String
        Dim vHora As String
        Dim vStr As String = ""


        vData = Replace(Request.QueryString("Data"), "'", "''")
        vHora = Replace(Request.QueryString("Hora"), "'", "''")
        vCodProf = Replace(Request.QueryString("CodProf"), "'", "''")

        ' A server-chosen hour ("XXXX") gets a single duration item with id 0 and "00:00", without
        ' opening the database.
        If vHora = "XXXX" Then
            vStr = vStr & "<duracao>"
            vStr = vStr & "<item_dur id=" & Chr(34) & Trim(0) & Chr(34) & ">"
            vStr = vStr & "00:00"
            vStr = vStr & "</item_dur>"
            vStr = vStr & "</duracao>"
            
            '-- Faz POST e retorna
            POST_XML(vStr)
            Exit Sub
        End If

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), vDbSys) Then

            Dim vDbLinha As SqlDataReader = Nothing
            ' The Finally block closes the reader and connection even when Exit Sub leaves early,
            ' on top of the explicit closes along the way.
            Try
            Dim vQtdeAte As Integer
            Dim vNomProf As String
            Dim vFlaEncaixe As Boolean
            Dim vFlaHorPadrao As Boolean
            Dim vHorSugerida As String
            Dim vHorAnt As String
            Dim vLoteIni As String
            Dim vLoteHor As Integer
            Dim vLoteMin As Integer
            Dim vHorAtu As Integer
            Dim vMinAtu As Integer
            Dim vDurTotal As Integer
            Dim vDurItem As Integer
            Dim vSegIntervalo As Integer

            vQtdeAte = 0
            vNomProf = ""
            vFlaEncaixe = False
            vFlaHorPadrao = True
            vHorAnt = ""
            vHorSugerida = ""


            '-- Busca a quantidade de Atendimentos ao mesmo tempo do profissional selecionado
            vSql = ""
            vSql = vSql & "SELECT "
            vSql = vSql & "   QtdAte, "
            vSql = vSql & "   Nome "
            vSql = vSql & "FROM "
            vSql = vSql & "   HiCdFunc A "
            vSql = vSql & "WHERE "
            vSql = vSql & "   A.SALAO = '" & gSalaoCorr & "' AND "
            vSql = vSql & "   A.CODIGO = '" & vCodProf & "'"
            ' Loads how many clients the professional attends per hour (QtdAte) and the
            ' professional's name.
            If gSubOpenDynaset(vDbSys, vSql, vDbLinha) Then

                If vDbLinha.Read Then
                    vQtdeAte = gFunMostra(vDbLinha, "QtdAte", 0)
                    vNomProf = gFunMostra(vDbLinha, "Nome", "")
                End If

                vDbLinha.Close()
            End If
            ' A QtdAte of 0, or no professional row, means 4 per hour, which gives 15-minute
            ' slots.
            If vQtdeAte = 0 Then vQtdeAte = 4

            ' The hour is on the grid when its minutes are a multiple of the slot length. For
            ' example, "0910" gives 10 Mod 15 = 10, so it is not on the standard grid.
            If Val(Mid(vHora, 3, 2)) Mod (60 / vQtdeAte) > 0 Then
                vFlaHorPadrao = False
            End If

            '-- Busca a Proxima Hora livre
            If Not vFlaHorPadrao Then
                ' A suggestion is computed only for off-grid hours; otherwise HorSugerida is sent
                ' empty.
                vHorSugerida = gFunRetornaProxHora(vDbSys, vData, vHora, vQtdeAte, vCodProf)
            End If

            '------------------------------------------------------------------
            '-- Verifica Encaixe
            '------------------------------------------------------------------
            vSql = ""
            ' Any appointment already at this exact hour turns the request into a fit-in. When the
            ' slot is free, the requested hour itself is returned as Hora.
            vSql = vSql & "SELECT "
            vSql = vSql & "   COUNT(*) AS Qtde "
            vSql = vSql & "FROM "
            vSql = vSql & "   AgeCliente A "
            vSql = vSql & "WHERE "
            vSql = vSql & "   A.SALAO = '" & gSalaoCorr & "' AND "
            vSql = vSql & "   A.DATA  = '" & vData & "' AND "
            vSql = vSql & "   A.CodProf = '" & vCodProf & "'AND "
            vSql = vSql & "   A.Hora = '" & vHora & "' "
            If gSubOpenDynaset(vDbSys, vSql, vDbLinha) Then
                If vDbLinha.Read Then
                    If gFunMostra(vDbLinha, "Qtde", 0) > 0 Then
                        vFlaEncaixe = True
                    Else
                        vHorAnt = vHora
                    End If
                End If
                vDbLinha.Close()
            End If

            '------------------------------------------------------------------
            '-- BUSCA A DURACAO TOTAL 
            '------------------------------------------------------------------
            If vFlaEncaixe Then
                ' The last minute of the slot is its start plus the slot length minus 1. For
                ' example, "0915" with 15-minute slots gives "0929".
                vLoteMin = Val(Mid(vHora, 3, 2)) + (60 / vQtdeAte) - 1
                vLoteHor = Val(Mid(vHora, 1, 2))
                vLoteIni = Format(vLoteHor, "00") & Format(vLoteMin, "00")

                vSql = ""
                vSql = vSql & "SELECT "
                vSql = vSql & "   MAX(A.HORA) AS HORA "
                vSql = vSql & "FROM "
                vSql = vSql & "   AgeCliente A "
                vSql = vSql & "WHERE "
                vSql = vSql & "   A.SALAO = '" & gSalaoCorr & "' AND "
                vSql = vSql & "   A.DATA  = '" & vData & "' AND "
                vSql = vSql & "   A.CodProf = '" & vCodProf & "'AND "
                vSql = vSql & "   A.Hora >= '" & vHora & "' AND "
                vSql = vSql & "   A.Hora <= '" & vLoteIni & "' "
                If gSubOpenDynaset(vDbSys, vSql, vDbLinha) Then
                    If vDbLinha.Read Then
                        ' If the slot's last minute is already booked, no minute is left for
                        ' another fit-in and the request is refused.
                        If gFunMostra(vDbLinha, "HORA", "") = vLoteIni Then
                            '-- Faz POST e retorna
                            POST_SubMostraAlerta(gFunRetHTML("Não existem mais encaixes disponíveis"), "")
                            vDbLinha.Close()
                            vDbSys.Close()
                            Exit Sub
                        End If
                        ' The fit-in goes one minute after the latest booking in the slot. For
                        ' example, a latest booking of "0916" gives 917, formatted as "0917".
                        vHorAnt = Format(Val(gFunMostra(vDbLinha, "HORA", "")) + 1, "0000")
                    End If
                    vDbLinha.Close()
                End If
            End If

            '------------------------------------------------------------------
            '-- Busca a ultima hora Livre
            '------------------------------------------------------------------
            Dim vHorFim As String = ""


            vSql = ""
            vSql = vSql & "SELECT "
            ' The end limit is the smallest, over the joined rows, of the first non-null of: a
            ' time-off start (FlaTrab 0) at or after the hour; the end of special working hours
            ' (FlaTrab 1) covering the hour; the professional's weekday end; and the salon's
            ' default end, stored under CodProf '000'. The two AgeFolga joins match only when a
            ' professional-specific AgeHoras row exists.
            vSql = vSql & "   MIN(COALESCE(HorFol.HorIni, HorEsp.HorFim, HorPro.HorFim, HorSal.HorFim)) AS HorFim "
            vSql = vSql & "FROM "
            vSql = vSql & "   AgeHoras HorSal "
            vSql = vSql & "   LEFT JOIN AgeHoras HorPro "
            vSql = vSql & "      ON HorPro.weekday = HorSal.weekday AND "
            vSql = vSql & "         HorPro.Salao = HorSal.Salao AND "
            vSql = vSql & "         HorPro.CodProf = '" & vCodProf & "' "
            vSql = vSql & "   LEFT JOIN AgeFolga HorEsp "
            vSql = vSql & "      ON HorEsp.Salao = HorSal.Salao AND "
            vSql = vSql & "         HorEsp.DATA = '" & vData & "' AND  "
            vSql = vSql & "         HorEsp.CodProf = HorPro.CodProf AND "
            vSql = vSql & "         COALESCE(HorEsp.FlaTrab,0) = 1 AND "
            vSql = vSql & "         HorEsp.HorIni <= '" & vHora & "' AND "
            vSql = vSql & "         HorEsp.HorFim >= '" & vHora & "' "
            vSql = vSql & "   LEFT JOIN AgeFolga HorFol "
            vSql = vSql & "      ON HorFol.Salao = HorSal.Salao AND "
            vSql = vSql & "         HorFol.DATA = '" & vData & "' AND "
            vSql = vSql & "         HorFol.CodProf = HorPro.CodProf AND "
            vSql = vSql & "         COALESCE(HorFol.FlaTrab,0) = 0 AND "
            vSql = vSql & "         HorFol.HorIni >= '" & vHora & "' "
            vSql = vSql & "WHERE "
            vSql = vSql & "   HorSal.weekday = datepart(dw,'" & vData & "') AND "
            vSql = vSql & "   HorSal.Salao = '" & gSalaoCorr & "' AND "
            vSql = vSql & "   HorSal.CodProf = '000' "
            If gSubOpenDynaset(vDbSys, vSql, vDbLinha) Then
                If vDbLinha.Read Then
                    ' If no row is read, vHorFim stays empty and the check below rejects any
                    ' non-empty hour.
                    vHorFim = Format(gFunMostra(vDbLinha, "HorFim", 0), "0000")
                End If
                vDbLinha.Close()
            End If

            '-- Verifica se a hora passada nao é maior que o fechamento do salao ou Profissional
            If vHora > vHorFim Then
                '-- Faz POST e retorna
                POST_SubMostraAlerta(gFunRetHTML("Horário acima do permitido"), "")
                vDbSys.Close()
                Exit Sub
            End If

            '------------------------------------------------------------------
            '-- Verifica a Hora Minima 
            '------------------------------------------------------------------
            vSql = ""
            ' The next appointment after the requested hour also limits the durations, when it
            ' comes earlier than the limit found above.
            vSql = vSql & "SELECT "
            vSql = vSql & "   MIN(A.HORA) AS HORA "
            vSql = vSql & "FROM "
            vSql = vSql & "   AgeCliente A "
            vSql = vSql & "WHERE "
            vSql = vSql & "   A.SALAO = '" & gSalaoCorr & "' AND "
            vSql = vSql & "   A.DATA  = '" & vData & "' AND "
            vSql = vSql & "   A.CodProf = '" & vCodProf & "' AND "
            vSql = vSql & "   A.Hora > '" & vHora & "' "
            If gSubOpenDynaset(vDbSys, vSql, vDbLinha) Then
                If vDbLinha.Read Then
                    ' MIN over no rows returns NULL, which arrives here as the "" fallback and is
                    ' ignored.
                    If vHorFim > gFunMostra(vDbLinha, "HORA", "") And gFunMostra(vDbLinha, "HORA", "") <> "" Then
                        vHorFim = gFunMostra(vDbLinha, "HORA", "")
                    End If
                End If
                vDbLinha.Close()
            End If

            '---------------------------------------------------------------
            '-- ENVIA O INTERVALO ENTRE OS HORARIOS LIVRES 
            '-------------------------------------------------------------
            vSegIntervalo = 60 / vQtdeAte
            vDurItem = Int(vSegIntervalo / 60)
            vDurTotal = vSegIntervalo Mod 60


            vStr = ""

            '-- Profissional das Horas mostradas
            vStr = vStr & "<Agenda_cli>"
            vStr = vStr & "<NomProf>" & gFunRetHTML(vNomProf) & "</NomProf>"
            vStr = vStr & "<Hora>" & HttpUtility.HtmlEncode(vHorAnt) & "</Hora>"
            vStr = vStr + "<FlaEncaixe>" + IIf(vFlaEncaixe, "1", "0") + "</FlaEncaixe>"
            vStr = vStr + "<HorPadrao>" + IIf(vFlaHorPadrao, "1", "0") + "</HorPadrao>"
            vStr = vStr & "<HorSugerida>" & vHorSugerida & "</HorSugerida>"
            vStr = vStr & "</Agenda_cli>"

            '-- Inicio Duração
            vStr = vStr & "<duracao>"

            '-- Envia as duracoes
            vStr = vStr & "<item_dur id=" & Chr(34) & "1" & Chr(34) & ">"
            vStr = vStr & Format(vDurItem, "00") & ":" & Format(vDurTotal, "00")
            vStr = vStr & "</item_dur>"

            vHorAtu = Val(Mid(vHora, 1, 2))
            vMinAtu = Val(Mid(vHora, 3, 2))
            Dim vPos As Integer

            ' Items 2 to 8 offer 2 to 8 slots. An item is kept only while its start plus the
            ' previous item's length stays before vHorFim. For example, from "0900" with vHorFim
            ' "0945" and 15-minute slots, items "00:30" and "00:45" are sent, and the loop stops
            ' at the third step because "0945" is not before "0945".
            For vPos = 2 To 8
                vSegIntervalo = 60 / vQtdeAte * vPos
                vDurItem = Int(vSegIntervalo / 60)
                vDurTotal = vSegIntervalo Mod 60

                vMinAtu = vMinAtu + (60 / vQtdeAte)
                ' Minutes reset to 0 on rollover rather than keeping the remainder, which matches
                ' on-grid hours.
                If vMinAtu >= 60 Then
                    vHorAtu = vHorAtu + 1
                    vMinAtu = 0
                End If

                If Format(vHorAtu, "00") & Format(vMinAtu, "00") >= vHorFim Then
                    Exit For
                End If
                vStr = vStr & "<item_dur id=" & Chr(34) & Trim(vPos) & Chr(34) & ">"
                vStr = vStr & Format(vDurItem, "00") & ":" & Format(vDurTotal, "00")
                vStr = vStr & "</item_dur>"
            Next

            vStr = vStr & "</duracao>"

            '-- Faz POST e retorna
            POST_XML(vStr)

            vDbSys.Close()
            Finally
                If vDbLinha IsNot Nothing Then vDbLinha.Close()
                vDbSys.Close()
            End Try
        Else
            ' When the database cannot be opened, the message and return URL are left in the
            ' session for the error page.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"

            '-- Faz POST e redireciona para pagina de erro
            POST_SubMostraErro()
        End If
    End Sub
    ''' <summary>
    ''' Looks for the first free on-grid hour for the professional on the date, starting from vHora
    ''' rounded to the nearest slot. It returns the hour as HHMM, or an empty string once it passes
    ''' 2400 or the professional's end hour.
    ''' </summary>
    Public Function gFunRetornaProxHora(ByVal vDbSys As SqlConnection, ByVal vData As String, ByVal vHora As String, ByVal vQtdeAte As Integer, ByVal vCodProf As String) As String
        Dim vSql As String
        Dim vDbLinha As SqlDataReader = Nothing
        Dim vQtdeMin As Integer
        Dim vHorLivre As String
        Dim vHorAux As Integer
        Dim vMinAux As Integer

        '-- Retorna o intervalo de cada horario marcado
        vQtdeMin = 60 / vQtdeAte

        vHorLivre = ""
        vHorAux = Val(Mid(vHora, 1, 2))
        vMinAux = Val(Mid(vHora, 3, 2))

        ' Rounds the minutes to the nearest slot; Math.Round on a Decimal rounds halves to even.
        ' For example, with 15-minute slots, "0910" gives 0.667, which becomes 1 and then minute
        ' 15; "0953" gives 3.53, which becomes 4, then 60, and rolls over to "1000".
        Dim vResult As Decimal = CDec(vMinAux / vQtdeMin)

        vMinAux = Convert.ToInt32(System.Math.Round(vResult, 0))
        vMinAux = vMinAux * vQtdeMin

        If vMinAux >= 60 Then
            vHorAux = vHorAux + 1
            vMinAux = 0
        End If

        Do
            vHorLivre = Format(vHorAux, "00") & Format(vMinAux, "00")

            If vHorLivre > "2400" Then
                Return ""
            End If

            '-- verifica as horas de acordo com a configuracao da empresa
            vSql = "SELECT * FROM AgeHoras WHERE Salao = '" & gSalaoCorr & "' AND CodProf = '" & vCodProf & "' AND " & _
                        "WeekDay = " & Str(Weekday(DateSerial(Mid(vData, 1, 4), Mid(vData, 5, 2), Mid(vData, 7, 2)))) & " "

            If gSubOpenDynaset(vDbSys, vSql, vDbLinha) Then
                If vDbLinha.Read Then
                    '-- Verifica se a horalivre é maior que fechamento do salao ou do profissional
                    If vHorLivre > Format(gFunMostra(vDbLinha, "HorFim", 0), "0000") Then
                        vDbLinha.Close()
                        Return ""
                    End If

                    ' An hour before the professional's start jumps straight to the start hour.
                    ' The variables are reset so later increments continue from there.
                    If vHorLivre < Format(gFunMostra(vDbLinha, "HorIni", 0), "0000") Then
                        vHorLivre = Format(gFunMostra(vDbLinha, "HorIni", 0), "0000")
                        vHorAux = Val(Mid(vHorLivre, 1, 2))
                        vMinAux = Val(Mid(vHorLivre, 3, 2))
                    End If
                End If
                vDbLinha.Close()
            End If


            '-- Verifica se a Hora está disponovel
            vSql = ""
            vSql = vSql & "SELECT "
            vSql = vSql & "   COUNT(*) AS Qtde "
            vSql = vSql & "FROM "
            vSql = vSql & "   AgeCliente A "
            vSql = vSql & "WHERE "
            vSql = vSql & "   A.SALAO = '" & gSalaoCorr & "' AND "
            vSql = vSql & "   A.DATA  = '" & vData & "' AND "
            vSql = vSql & "   A.CodProf = '" & vCodProf & "'AND "
            vSql = vSql & "   A.Hora = '" & vHorLivre & "' "

            ' The first candidate with no appointment at that exact hour is returned as the
            ' suggestion.
            If gSubOpenDynaset(vDbSys, vSql, vDbLinha) Then

                If vDbLinha.Read Then
                    If gFunMostra(vDbLinha, "Qtde", 0) = 0 Then
                        '-- Encontrou Horario Livre
                        vDbLinha.Close()
                        Return vHorLivre
                    End If
                End If
                vDbLinha.Close()
            End If

            '-- INCREMENTA A HORA DO AGENDAMENTO PARA A PROXIMA HORA A ATENDER
            vMinAux = vMinAux + vQtdeMin
            If vMinAux >= 60 Then
                vHorAux = vHorAux + 1
                vMinAux = 0
                Continue Do
            End If
        Loop
    End Function
    ''' <summary>
    ''' Posts a professional's special schedule for a date. A whole-day time-off (FlaTrab 0 with no
    ''' start hour) is sent as Tipo S with its reason. Otherwise Tipo H is sent with up to two
    ''' special working intervals.
    ''' </summary>
    Public Sub AGE_MostraHoraEsp()
        Dim vSql As String
        Dim vDbSys As New SqlConnection
        Dim vStr As String = ""
        Dim vCodProf As String
        Dim vData As String


        vCodProf = Replace(Request.QueryString("CodProf"), "'", "''")
        vData = Replace(Request.QueryString("Data"), "'", "''")

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), vDbSys) Then

            Dim vDbLinha As SqlDataReader = Nothing
            Dim vRegFeriado As Boolean

            '-- Verifica se é folga total
            vRegFeriado = False
            vSql = ""
            vSql = vSql & " SELECT "
            vSql = vSql & "    A.CodProf, "
            vSql = vSql & "    A.Data, "
            vSql = vSql & "    A.HorIni, "
            vSql = vSql & "    A.HorFim, "
            vSql = vSql & "    A.Motivo "
            vSql = vSql & " FROM "
            vSql = vSql & "    AgeFolga A "
            vSql = vSql & "WHERE "
            vSql = vSql & "    A.Salao = '" & gSalaoCorr & "' AND "
            vSql = vSql & "    A.CodProf = '" & vCodProf & "' AND "
            vSql = vSql & "    A.Data = '" & vData & "' AND "
            ' A null HorIni is what marks the time-off as covering the whole day.
            vSql = vSql & "    A.FlaTrab = 0 AND "
            vSql = vSql & "    A.HorIni IS NULL "

            If gSubOpenDynaset(vDbSys, vSql, vDbLinha) Then
                If vDbLinha.Read Then
                    vRegFeriado = True
                    vStr = vStr & "<Tipo>S</Tipo>"
                    vStr = vStr & "<Motivo>" & HttpUtility.HtmlEncode(gFunRetHTML(gFunMostra(vDbLinha, "Motivo", ""))) & "</Motivo>"
                End If

                vDbLinha.Close()
            End If

            ' Special working hours are looked up only when no whole-day time-off was found.
            If Not vRegFeriado Then
                vSql = ""
                vSql = vSql & " SELECT "
                vSql = vSql & "    A.CodProf, "
                vSql = vSql & "    A.Data, "
                vSql = vSql & "    A.HorIni, "
                vSql = vSql & "    A.HorFim, "
                vSql = vSql & "    A.Motivo "
                vSql = vSql & " FROM "
                vSql = vSql & "    AgeFolga A "
                vSql = vSql & "WHERE "
                vSql = vSql & "    A.Salao = '" & gSalaoCorr & "' AND "
                vSql = vSql & "    A.CodProf = '" & vCodProf & "' AND "
                vSql = vSql & "    A.Data = '" & vData & "' AND "
                vSql = vSql & "    A.FlaTrab = 1 "

                If gSubOpenDynaset(vDbSys, vSql, vDbLinha) Then
                    If vDbLinha.Read Then
                        vRegFeriado = True
                        vStr = vStr & "<Tipo>H</Tipo>"
                        ' Hours are zero-padded to four digits and split as HH:MM, so a stored 930
                        ' is sent as "09:30".
                        vStr = vStr & "<HoraIni1>" & Mid(Format(gFunMostra(vDbLinha, "HorIni", 0), "0000"), 1, 2) & ":" & Mid(Format(gFunMostra(vDbLinha, "HorIni", 0), "0000"), 3, 2) & "</HoraIni1>"
                        vStr = vStr & "<HoraFim1>" & Mid(Format(gFunMostra(vDbLinha, "HorFim", 0), "0000"), 1, 2) & ":" & Mid(Format(gFunMostra(vDbLinha, "HorFim", 0), "0000"), 3, 2) & "</HoraFim1>"
                        ' Only a second row is read; any further rows are ignored. With no ORDER
                        ' BY, the first two rows come in whatever order the database returns them.
                        If vDbLinha.Read Then
                            vStr = vStr & "<HoraIni2>" & Mid(Format(gFunMostra(vDbLinha, "HorIni", 0), "0000"), 1, 2) & ":" & Mid(Format(gFunMostra(vDbLinha, "HorIni", 0), "0000"), 3, 2) & "</HoraIni2>"
                            vStr = vStr & "<HoraFim2>" & Mid(Format(gFunMostra(vDbLinha, "HorFim", 0), "0000"), 1, 2) & ":" & Mid(Format(gFunMostra(vDbLinha, "HorFim", 0), "0000"), 3, 2) & "</HoraFim2>"
                        End If

                    Else
                        ' Tipo H with no intervals tells the client there are no special working
                        ' hours that day.
                        vStr = vStr & "<Tipo>H</Tipo>"
                    End If
                    vDbLinha.Close()
                End If
            End If

            '-- Faz POST e retorna
            POST_XML(vStr)

            vDbSys.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"

            '-- Faz POST e redireciona para pagina de erro
            POST_SubMostraErro()
        End If
    End Sub
    ''' <summary>
    ''' Loads one entry by SeqReg for editing: AgeFolga when vTipo is "F", AgeCliente for any other
    ''' type. The fields are posted as flat XML elements.
    ''' </summary>
    Public Sub AGE_MostraAgeCli()
        Dim vSql As String
        Dim vDbSys As New SqlConnection
        Dim vSeqReg As Integer
        Dim vStr As String = ""
        Dim vTipo As String

        vTipo = Request.QueryString("vTipo")
        vSeqReg = Val(Request.QueryString("SeqReg"))

        ' Val turns a missing or non-numeric SeqReg into 0, which is rejected before opening the
        ' database.
        If vSeqReg = 0 Then
            '-- Mostra Mensagem
            POST_SubMostraAlerta("Agendamento inválido", "")
            Exit Sub
        End If

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), vDbSys) Then
            Dim vDbLinha As SqlDataReader = Nothing

            If vTipo <> "F" Then
                '------------------------------------------------------------------
                '-- Verifica se há Comandas já abertas para este Horario
                '------------------------------------------------------------------
                vSql = ""
                vSql = vSql & "SELECT "
                vSql = vSql & "   * "
                vSql = vSql & "FROM "
                vSql = vSql & "   AgeCliente "
                vSql = vSql & "WHERE "
                vSql = vSql & "   SeqReg = " & Str(vSeqReg) & "  "

                If gSubOpenDynaset(vDbSys, vSql, vDbLinha) Then

                    If vDbLinha.Read Then
                        ' An appointment whose order is already open cannot be edited. The alert
                        ' includes the row's CodElradex value, and the method leaves without
                        ' posting XML.
                        If gFunMostra(vDbLinha, "FlaAberto", 0) <> 0 Then
                            '-- Não Pode ALTERAR Pois Já Foi Aberto A Comanda Para Ele
                            POST_SubMostraAlerta("Este agendamento não pode ser alterada ou excluida pois já foi aberto a Comanda para ele [" + gFunMostra(vDbLinha, "CodElradex", "") + "]", "")
                            vDbLinha.Close()
                            vDbSys.Close()
                            Exit Sub
                        End If
                    End If
                    vDbLinha.Close()
                End If

                vSql = ""
                vSql = vSql & " SELECT "
                vSql = vSql & "    A.CodProf, "
                vSql = vSql & "    A.Data, "
                vSql = vSql & "    A.Hora, "
                vSql = vSql & "    A.NumDDD, "
                vSql = vSql & "    A.Numtel, "
                vSql = vSql & "    A.CodCli, "
                vSql = vSql & "    A.NomCli,"
                vSql = vSql & "    A.Obs, "
                vSql = vSql & "    A.FlaSemPref, "
                vSql = vSql & "    A.FlaEncaixe, "
                vSql = vSql & "    A.Duracao, "
                vSql = vSql & "    B.NOME AS NomFunc, "
                vSql = vSql & "    B.ABREV  "
                vSql = vSql & " FROM "
                vSql = vSql & "    AgeCliente A "
                vSql = vSql & "   LEFT JOIN HICDFUNC B "
                vSql = vSql & "      ON B.SALAO = A.SALAO AND "
                vSql = vSql & "         B.CODIGO = A.CodProf "
                vSql = vSql & "WHERE "
                vSql = vSql & "   A.SeqReg = " & Str(vSeqReg) & "  "


                If gSubOpenDynaset(vDbSys, vSql, vDbLinha) Then

                    If vDbLinha.Read Then
                        vStr = vStr + "<CodProf>" + gFunMostra(vDbLinha, "CodProf", "") + "</CodProf>"
                        vStr = vStr & "<NomFunc>" & gFunRetHTML(gFunMostra(vDbLinha, "NomFunc", "")) & "</NomFunc>"
                        vStr = vStr & "<NomFuncAbr>" & gFunRetHTML(gFunMostra(vDbLinha, "ABREV", "")) & "</NomFuncAbr>"
                        ' Dates go out as yyyyMMdd, the format the save methods send back as
                        ' vAgenda_Data.
                        vStr = vStr & "<Data>" & Format(gFunMostra(vDbLinha, "Data", ""), "yyyyMMdd") & "</Data>"
                        vStr = vStr + "<Hora>" + gFunMostra(vDbLinha, "Hora", "") + "</Hora>"
                        vStr = vStr + "<NumDDD>" + gFunMostra(vDbLinha, "NumDDD", "") + "</NumDDD>"
                        vStr = vStr + "<NumTel>" + gFunMostra(vDbLinha, "NumTel", "") + "</NumTel>"
                        vStr = vStr + "<CodCli>" + gFunMostra(vDbLinha, "CodCli", "") + "</CodCli>"
                        vStr = vStr & "<NomCli>" & gFunRetHTML(gFunMostra(vDbLinha, "NomCli", "")) & "</NomCli>"
                        ' A missing duration is sent as one slot.
                        vStr = vStr & "<Duracao>" & Trim(gFunMostra(vDbLinha, "Duracao", 1)) & "</Duracao>"
                        vStr = vStr & "<Obs>" & gFunRetHTML(gFunMostra(vDbLinha, "Obs", "")) & "</Obs>"
                        vStr = vStr & "<FlaSemPref>" & Trim(gFunMostra(vDbLinha, "FlaSemPref", 0)) & "</FlaSemPref>"
                        vStr = vStr & "<FlaEncaixe>" & Trim(gFunMostra(vDbLinha, "FlaEncaixe", 0)) & "</FlaEncaixe>"

                    End If
                    vDbLinha.Close()
                End If
            Else
                vSql = ""
                vSql = vSql & " SELECT "
                vSql = vSql & "    A.CodProf, "
                vSql = vSql & "    A.Data, "
                vSql = vSql & "    A.HorIni, "
                vSql = vSql & "    A.HorFim, "
                vSql = vSql & "    A.Motivo "
                vSql = vSql & " FROM "
                vSql = vSql & "    AgeFolga A "
                vSql = vSql & "WHERE "
                vSql = vSql & "   A.SeqReg = " & Str(vSeqReg) & "  "

                If gSubOpenDynaset(vDbSys, vSql, vDbLinha) Then
                    If vDbLinha.Read Then
                        vStr = vStr + "<CodProf>" + gFunMostra(vDbLinha, "CodProf", "") + "</CodProf>"
                        vStr = vStr & "<Data>" & Format(gFunMostra(vDbLinha, "Data", ""), "yyyyMMdd") & "</Data>"
                        ' Time-off start and end are sent as four-digit HHMM strings.
                        vStr = vStr & "<Hora>" & Format(gFunMostra(vDbLinha, "HorIni", 0), "0000") & "</Hora>"
                        vStr = vStr & "<HoraFim>" & Format(gFunMostra(vDbLinha, "HorFim", 0), "0000") & "</HoraFim>"
                        vStr = vStr & "<Motivo>" & HttpUtility.HtmlEncode(gFunRetHTML(gFunMostra(vDbLinha, "Motivo", ""))) & "</Motivo>"
                    End If
                    vDbLinha.Close()
                End If
            End If


            '-- Faz POST e retorna
            POST_XML(vStr)

            vDbSys.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"

            '-- Faz POST e redireciona para pagina de erro
            POST_SubMostraErro()
        End If

    End Sub

End Class
