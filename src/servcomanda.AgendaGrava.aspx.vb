Imports System.Data.SqlClient

Partial Public Class servcomanda
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Saves a client appointment (types "A"/"S") or a time-off block (type "F") as an INSERT when
    ''' SeqReg is 0 and otherwise as an UPDATE. It then rereads the saved row and posts it as one
    ''' AgeCliente XML element for the schedule grid. Any other type posts an empty XML body.
    ''' </summary>
    Public Sub AGE_GravaAgeCli()
        Dim MContent As String
        Dim MDr As SqlDataReader
        Dim MsSQL As String
        Dim MsSQLStCli As String
        Dim MComando As String
        Dim MCN As New SqlConnection

        MContent = ""
        ' If the connection fails, the method leaves through the session-based error page and no
        ' XML is posted.
        If Not gSubAbreDatabase(Session("UserDB"), Session("Password"), MCN) Then
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            Call POST_SubMostraErro()
            Exit Sub
        End If

        ' Stays empty unless a new client record must be created; it is later prepended to the
        ' appointment statement either way.
        MsSQLStCli = ""
        MDr = Nothing
        ' Despite its name, MsSQL holds the agenda type from the form, not SQL text.
        MsSQL = Request.QueryString("cbotipoAgenda")
        If MsSQL = "A" Or MsSQL = "S" Then
            Dim vHora As String
            Dim vCodprof As String
            Dim vData As String
            Dim vSeqReg As Integer
            Dim vCodCli As String
            Dim vDDD As String
            Dim vNumTel As String
            Dim vNomCli As String
            Dim vObs As String

            ' Each text field has single quotes doubled because the values are concatenated into
            ' SQL literals below.
            vNumTel = Replace(Request.QueryString("txtTel"), "'", "''")
            vDDD = Replace(Request.QueryString("txtDDD"), "'", "''")
            vNomCli = Replace(Request.QueryString("txtNomCli_txtTexto"), "'", "''")
            vCodCli = Replace(Request.QueryString("txtCodCli"), "'", "''")
            vObs = Replace(Request.QueryString("txtObs"), "'", "''")

            vHora = Replace(Request.QueryString("vAgenda_Hora"), "'", "''")
            vCodprof = Replace(Request.QueryString("vAgenda_CodProf"), "'", "''")
            vData = Replace(Request.QueryString("vAgenda_Data"), "'", "''")
            ' A vAgenda_SeqReg of 0, or a non-numeric value, means a new appointment.
            vSeqReg = Val(Request.QueryString("vAgenda_SeqReg"))

            ' --- Verifica se já não existe um agendamento neste horário ---
            MComando = ""
            ' Counts other appointments for the same salon, professional, date and hour. Excluding
            ' this record's own SeqReg lets an edit keep its current slot without conflicting with
            ' itself.
            MComando = MComando & "SELECT "
            MComando = MComando & "   Count(*) AS Qtde "
            MComando = MComando & "FROM "
            MComando = MComando & "   AgeCliente "
            MComando = MComando & "WHERE "
            MComando = MComando & "   SALAO   = '" & gSalaoCorr & "' AND "
            MComando = MComando & "   CodProf = '" & vCodprof & "' AND "
            MComando = MComando & "   DATA    = '" & vData & "' AND "
            MComando = MComando & "   HORA    = '" & vHora & "' AND "
            MComando = MComando & "   SeqReg <> " & Str(vSeqReg) & " "
            ' If the query cannot be opened, the check is skipped and saving continues.
            If gSubOpenDynaset(MCN, MComando, MDr) Then
                If MDr.Read Then
                    If gFunMostra(MDr, "Qtde", 0) > 0 Then
                        Call POST_SubMostraAlerta("Já tem agendamento neste horário", "")
                        MDr.Close()
                        MCN.Close()
                        Exit Sub
                    End If
                End If
                MDr.Close()
            End If

            ' A new client record is created only for type "A" when no client code was chosen.
            ' Type "S" never creates one.
            If vCodCli = "" And MsSQL = "A" Then
                ' --- Calcula o próximo CodCli ---
                Dim vNovCodCli As String
                vNovCodCli = ""
                MComando = ""
                MComando = MComando & "SELECT "
                MComando = MComando & "   MAX(CodCli) AS COD "
                MComando = MComando & "FROM "
                MComando = MComando & "   StCliente "
                MComando = MComando & "WHERE "
                ' This is a string comparison, so it takes the highest code at or below the
                ' current salon prefix followed by "999999". That code can belong to a lower
                ' prefix.
                MComando = MComando & "   CodCli <= '" & gSalaoCorr & "999999' "
                If gSubOpenDynaset(MCN, MComando, MDr) Then
                    If MDr.Read Then
                        ' The first two characters are compared with gSalaoCorr to tell whether
                        ' the maximum belongs to this salon. If it does not, numbering restarts at
                        ' 000001; if it does, the last six digits are incremented. For example,
                        ' with salon "01", a maximum of "01000123" gives "01000124", while
                        ' "00999999" gives "01000001".
                        If Mid(gFunMostra(MDr, "COD", "00000000"), 1, 2) <> gSalaoCorr Then
                            vNovCodCli = gSalaoCorr & "000001"
                        Else
                            vNovCodCli = gSalaoCorr & Format(Val(Mid(gFunMostra(MDr, "COD", "00000000"), 3, 6)) + 1, "000000")
                        End If
                    Else
                        ' No row read means no code was found, so numbering starts at 000001 for
                        ' this salon.
                        vNovCodCli = gSalaoCorr & "000001"
                    End If
                    MDr.Close()
                End If

                ' The appointment references the new code. If the MAX query could not be opened,
                ' this is the empty string.
                vCodCli = vNovCodCli

                ' --- Grava o cliente do Salão ---
                MsSQLStCli = ""
                ' This INSERT is not executed here. It is concatenated in front of the appointment
                ' statement so both run in the single gSubExecutaSQL call below, with FlaProv set
                ' to 1.
                MsSQLStCli = MsSQLStCli & "INSERT INTO StCliente "
                MsSQLStCli = MsSQLStCli & "   ("
                MsSQLStCli = MsSQLStCli & "      CodCLi, "
                MsSQLStCli = MsSQLStCli & "      NomCli, "
                MsSQLStCli = MsSQLStCli & "      FlaProv "
                MsSQLStCli = MsSQLStCli & "   ) "
                MsSQLStCli = MsSQLStCli & "      VALUES "
                MsSQLStCli = MsSQLStCli & "   ("
                MsSQLStCli = MsSQLStCli & "      '" & vNovCodCli & "', "
                MsSQLStCli = MsSQLStCli & "      '" & vNomCli & "', "
                MsSQLStCli = MsSQLStCli & "      1 "
                MsSQLStCli = MsSQLStCli & "   ) "

            End If

            ' --- Prepara o comando ---
            Dim MsComandoCmp As String
            ' Builds a list of "column = value ;" entries separated by vbNullChar.
            ' gFunInsertUpdate turns this list into the column/value part after INSERT INTO (mode
            ' 0) or after SET (mode 1).
            MsComandoCmp = ""
            ' Only type "A" stores client identity, phone and flags; type "S" saves just notes,
            ' duration, date and hour.
            If MsSQL = "A" Then ' Agenda
                MsComandoCmp = MsComandoCmp & "NumDDD = '" & vDDD & "' ;" & vbNullChar
                MsComandoCmp = MsComandoCmp & "NumTel = '" & vNumTel & "' ;" & vbNullChar
                MsComandoCmp = MsComandoCmp & "CodCli = '" & vCodCli & "' ;" & vbNullChar
                MsComandoCmp = MsComandoCmp & "NomCli = '" & vNomCli & "' ;" & vbNullChar
                ' Val turns a missing or unchecked checkbox value into 0.
                MsComandoCmp = MsComandoCmp & "FlaSemPref = " & Str(Val(Request.QueryString("chkSemPref"))) & " ;" & vbNullChar
                MsComandoCmp = MsComandoCmp & "FlaEncaixe = " & Str(Val(Request.QueryString("chkEncaixe"))) & " ;" & vbNullChar
            End If
            MsComandoCmp = MsComandoCmp & "Obs    = '" & vObs & "' ;" & vbNullChar
            MsComandoCmp = MsComandoCmp & "Duracao = '" & Replace(Request.QueryString("cboDuracao"), "'", "''") & "' ;" & vbNullChar
            MsComandoCmp = MsComandoCmp & "DATA    = '" & vData & "' ;" & vbNullChar
            ' "XXXX" asks the server to pick the hour. The value then refers to the @HORA variable
            ' declared in the insert batch below instead of a literal.
            If vHora = "XXXX" Then
                MsComandoCmp = MsComandoCmp & "HORA    = @HORA ;" & vbNullChar
            Else
                MsComandoCmp = MsComandoCmp & "HORA    = '" & vHora & "' ;" & vbNullChar
            End If

            If vSeqReg = 0 Then ' Novo
                MComando = ""
                If vHora = "XXXX" Then
                    ' This T-SQL block starts @HORA at the server's current time as HHMM: style
                    ' 108 gives hh:mi:ss, and characters 1-2 and 4-5 are kept. It advances one
                    ' minute at a time until no appointment of this professional on the server's
                    ' current date (style 112, yyyymmdd) uses that hour. For example, at 14:07
                    ' with 1407 taken and 1408 free, @HORA becomes "1408".
                    MComando = MComando & "DECLARE @HORA char(4) "
                    MComando = MComando & "SELECT @HORA = SUBSTRING(CONVERT(char(5), GETDATE(), 108),1,2) + SUBSTRING(CONVERT(char(5), GETDATE(), 108),4,2) "
                    MComando = MComando & "WHILE 1=1 "
                    MComando = MComando & "	BEGIN "
                    MComando = MComando & "		IF NOT EXISTS( "
                    MComando = MComando & "		   SELECT  "
                    MComando = MComando & "		      *  "
                    MComando = MComando & "		   FROM "
                    MComando = MComando & "		      AgeCliente "
                    MComando = MComando & "		   WHERE "
                    MComando = MComando & "		      SALAO = '" & gSalaoCorr & "' AND "
                    MComando = MComando & "		      CodProf = '" & vCodprof & "' AND "
                    MComando = MComando & "		      DATA = CONVERT(CHAR(8), GETDATE(), 112) AND "
                    MComando = MComando & "		      HORA = @HORA) "
                    MComando = MComando & "			BREAK "
                    MComando = MComando & "		ELSE "
                    MComando = MComando & "		   SELECT @HORA = REPLACE(CONVERT(char(5), DATEADD(mi, 1, CONVERT(smalldatetime, SUBSTRING(@HORA,1,2) + ':' + SUBSTRING(@HORA,3,2))), 108), ':', '') "
                    MComando = MComando & "	END "
                End If
                ' Salon and professional are written only on insert, so an update never moves an
                ' appointment to another professional or salon.
                MsComandoCmp = MsComandoCmp & "SALAO   = '" & gSalaoCorr & "' ;" & vbNullChar
                MsComandoCmp = MsComandoCmp & "CodProf = '" & vCodprof & "' ;" & vbNullChar

                ' *** Acoplando o cadastro do cliente junto ***
                MComando = MComando & MsSQLStCli & " "

                MComando = MComando & "INSERT INTO AgeCliente " & gFunInsertUpdate(MsComandoCmp, 0) & " "
            Else
                MComando = ""

                ' *** Acoplando o cadastro do cliente junto ***
                MComando = MComando & MsSQLStCli & " "

                MComando = MComando & "UPDATE "
                MComando = MComando & "   AgeCliente "
                MComando = MComando & "SET "
                MComando = MComando & "   " & gFunInsertUpdate(MsComandoCmp, 1) & " "
                MComando = MComando & "WHERE "
                MComando = MComando & "   SALAO    = '" & gSalaoCorr & "' AND "
                MComando = MComando & "   SeqReg   = " & Str(vSeqReg) & " "
            End If

            ' The whole batch is executed at once. On failure an alert is shown, and the empty
            ' MContent is still posted at the end of the method.
            If Not gSubExecutaSQL(MCN, MComando) Then
                Call POST_SubMostraAlerta(gFunRetHTML("Erro na gravação do agendamento para o cliente:" & gsErro), "")
            Else
                ' Rereads the saved appointment with the derived values the grid needs, so the
                ' client can redraw the cell without another request.
                MComando = ""
                MComando = MComando & "SELECT "
                MComando = MComando & "   A.SeqReg, "
                MComando = MComando & "   A.CodProf, "
                MComando = MComando & "   A.Hora, "
                ' A missing duration counts as one slot, and a missing client name is shown as
                ' 'Aviso!'.
                MComando = MComando & "   COALESCE(A.Duracao,1) AS Duracao, "
                MComando = MComando & "   A.CodCli, "
                MComando = MComando & "   COALESCE(A.NomCli, 'Aviso!') AS NomCli, "
                MComando = MComando & "   CASE "
                ' The phone is shown as "(DDD)number" only when a number exists; otherwise it is
                ' an empty string.
                MComando = MComando & "      WHEN COALESCE(A.NumTel,'') <> '' THEN '(' + A.NumDDD + ')' + A.NumTel "
                MComando = MComando & "      ELSE '' "
                MComando = MComando & "   END AS NumTel, "
                MComando = MComando & "   A.FlaSemPref, "
                MComando = MComando & "   A.FlaEncaixe, "
                MComando = MComando & "   A.FlaAberto, "
                MComando = MComando & "   0 AS FlaPago, "
                MComando = MComando & "   A.Obs, "
                MComando = MComando & "   CASE "
                ' FlaHorTrun is 1 when the minute is off the slot grid. The slot length is 60 /
                ' QtdAte minutes, with a QtdAte of 0 or null treated as 4, giving 15-minute slots.
                ' For example, hour "1410" gives 10 % 15 = 10, which is greater than 0, so the
                ' flag is 1.
                MComando = MComando & "      WHEN CONVERT(INT, SUBSTRING(A.Hora,3,2)) % CONVERT(INT, (60 / (CASE WHEN COALESCE(B.QtdAte,0) = 0 THEN 4 ELSE COALESCE(B.QtdAte,0) END) )) > 0 THEN 1 "
                ' Otherwise FlaHorTrun is 1 when another on-grid appointment of the same
                ' professional and date starts at or before this one and its Duracao slots reach
                ' past this start. For example, Y at "1400" with Duracao 2 and 15-minute slots
                ' ends at 14:30, so an appointment at "1415" is flagged.
                MComando = MComando & "      WHEN (SELECT "
                MComando = MComando & "               COUNT(*) "
                MComando = MComando & "            FROM "
                MComando = MComando & "               AgeCliente Y "
                MComando = MComando & "            WHERE "
                MComando = MComando & "               Y.SALAO = A.SALAO AND "
                MComando = MComando & "               Y.DATA = A.DATA AND "
                MComando = MComando & "               Y.Hora <> '' AND "
                MComando = MComando & "               Y.CodProf = A.CodProf AND "
                MComando = MComando & "               A.Hora >= Y.Hora AND "
                MComando = MComando & "               CONVERT(smalldatetime, substring(A.Hora,1,2) + ':' + substring(A.Hora,3,2)) < DATEADD(mi, COALESCE(Y.DURACAO,1) * (60 / (CASE WHEN COALESCE(B.QtdAte,0) = 0 THEN 4 ELSE COALESCE(B.QtdAte,0) END) ), substring(Y.Hora,1,2) + ':' + substring(Y.Hora,3,2)) AND "
                MComando = MComando & "               A.SeqReg <> Y.SeqReg AND  "
                MComando = MComando & "               CONVERT(INT, SUBSTRING(Y.Hora,3,2)) % CONVERT(INT, (60 / (CASE WHEN COALESCE(B.QtdAte,0) = 0 THEN 4 ELSE COALESCE(B.QtdAte,0) END) )) = 0 "
                MComando = MComando & "           ) > 0 THEN 1 "
                MComando = MComando & "      ELSE 0 "
                MComando = MComando & "   END AS FlaHorTrun, "
                MComando = MComando & "   B.QtdAte, "
                ' Coluna is this professional's zero-based column. It counts professionals
                ' (FlagProf 'P') of the salon whose cargo CodOrd is lower, with a missing order
                ' treated as 9999, plus those with the same order and a smaller CODIGO.
                MComando = MComando & "   (SELECT COUNT(*) "
                MComando = MComando & "    FROM HiCdFunc X LEFT JOIN HICDCARGO Y ON Y.SeqReg = X.SeqRegCar "
                MComando = MComando & "    WHERE "
                MComando = MComando & "       X.FlagProf = 'P' AND "
                MComando = MComando & "       X.SALAO = A.SALAO AND "
                MComando = MComando & "       COALESCE(Y.CodOrd,9999) < COALESCE(C.CodOrd,9999) ) + "
                MComando = MComando & "   (SELECT COUNT(*) "
                MComando = MComando & "    FROM HiCdFunc X  LEFT JOIN HICDCARGO Y ON Y.SeqReg = X.SeqRegCar "
                MComando = MComando & "    WHERE "
                MComando = MComando & "       X.FlagProf = 'P' AND "
                MComando = MComando & "       X.SALAO = A.SALAO AND "
                MComando = MComando & "       COALESCE(Y.CodOrd,9999) = COALESCE(C.CodOrd,9999) AND "
                MComando = MComando & "       X.CODIGO < B.CODIGO) "
                MComando = MComando & "   AS Coluna "
                MComando = MComando & "FROM "
                MComando = MComando & "   AgeCliente A "
                MComando = MComando & "   LEFT JOIN HiCdFunc B ON B.SALAO = A.SALAO AND B.CODIGO = A.CodProf "
                MComando = MComando & "   LEFT JOIN HICDCARGO C ON C.SeqReg = B.SeqRegCar "
                MComando = MComando & "WHERE "
                MComando = MComando & "   A.SALAO = '" & gSalaoCorr & "' AND "
                MComando = MComando & "   A.DATA    = '" & vData & "' AND "
                ' With a server-chosen hour the real hour is unknown here, so the newest SeqReg
                ' for this professional and date identifies the row. Otherwise the row is found by
                ' its hour.
                If vHora = "XXXX" Then
                    MComando = MComando & "   A.SeqReg  = (SELECT MAX(Z.SeqReg) FROM AgeCliente Z WHERE Z.SALAO = '" & gSalaoCorr & "' AND Z.CodProf = '" & vCodprof & "' AND Z.DATA = '" & vData & "') AND "
                Else
                    MComando = MComando & "   A.HORA    = '" & vHora & "' AND "
                End If
                MComando = MComando & "   A.CodProf = '" & vCodprof & "'  "

                If gSubOpenDynaset(MCN, MComando, MDr) Then
                    If MDr.Read Then
                        MContent = MContent & "<AgeCliente>"

                        ' The type echoed back is the one received, "A" or "S", so the client
                        ' knows which kind of cell to draw.
                        MContent = MContent & "<Tipo>" & Trim(MsSQL) & "</Tipo>"
                        MContent = MContent & "<SeqReg>" & Trim(gFunMostra(MDr, "SeqReg", 0)) & "</SeqReg>"

                        MContent = MContent & "<CodProf>" + gFunMostra(MDr, "CodProf", "") + "</CodProf>"
                        MContent = MContent & "<Hora>" + gFunMostra(MDr, "Hora", "") + "</Hora>"
                        MContent = MContent & "<Duracao>" & Str(gFunMostra(MDr, "Duracao", 0)) & "</Duracao>"

                        MContent = MContent & "<CodCli>" + gFunMostra(MDr, "CodCli", "") + "</CodCli>"
                        ' NomCli carries the result of mPegaPriNome cut to 10 characters.
                        ' NomCli_comp carries the abbreviated full name.
                        MContent = MContent & "<NomCli>" & gFunRetHTML(Mid(mPegaPriNome(gFunMostra(MDr, "NomCli", "")), 1 + 0, 10 - 0)) & "</NomCli>"
                        MContent = MContent & "<NomCli_comp>" & gFunRetHTML(gFunAbrevNome(gFunMostra(MDr, "NomCli", ""))) & "</NomCli_comp>"
                        MContent = MContent & "<NumTel>" & gFunRetHTML(gFunMostra(MDr, "NumTel", "")) & "</NumTel>"

                        MContent = MContent & "<FlaSemPref>" & Str(gFunMostra(MDr, "FlaSemPref", 0)) & "</FlaSemPref>"
                        MContent = MContent & "<FlaEncaixe>" & Str(gFunMostra(MDr, "FlaEncaixe", 0)) & "</FlaEncaixe>"
                        MContent = MContent & "<FlaHorTrun>" & Str(gFunMostra(MDr, "FlaHorTrun", 0)) & "</FlaHorTrun>"
                        MContent = MContent & "<FlaAberto>" & Str(gFunMostra(MDr, "FlaAberto", 0)) & "</FlaAberto>"

                        MContent = MContent & "<Obs>" & gFunRetHTML(gFunMostra(MDr, "Obs", "")) & "</Obs>"

                        ' A QtdAte of 0 is sent as 4, matching the 15-minute default used inside
                        ' the SQL.
                        If gFunMostra(MDr, "QtdAte", 0) = 0 Then
                            MContent = MContent & "<QtdAte>" & Str(4) & "</QtdAte>"
                        Else
                            MContent = MContent & "<QtdAte>" & Str(gFunMostra(MDr, "QtdAte", 0)) & "</QtdAte>"
                        End If
                        MContent = MContent & "<Coluna>" & Str(gFunMostra(MDr, "Coluna", 0)) & "</Coluna>"

                        Dim MCodCli As String
                        Dim MPathFoto As String
                        MCodCli = gFunMostra(MDr, "CodCli", "")
                        ' Val gives 0 for an empty or non-numeric client code, so such rows get
                        ' the blank photo.
                        If Val(MCodCli) = 0 Then
                            MContent = MContent & "<FileFoto_cli>" & Server.HtmlEncode("../img/FotoBranco.png") & "</FileFoto_cli>"
                        Else
                            ' The photo is looked up as <code>.PNG inside the folder built by
                            ' gFunSubDirExt under gPathFoto's _foto\CLI\. CLng requires the code
                            ' to be numeric, which the Val check above only partly guarantees.
                            MPathFoto = gFunSubDirExt(gPathFoto & "_foto\CLI\", CLng(MCodCli), False) & "\" & Trim(MCodCli) & ".PNG"

                            ' Dir returns an empty string when the file is missing, so the blank
                            ' photo is used instead of a broken link.
                            If Dir(MPathFoto) <> "" Then
                                ' The image is served through frmGrap.aspx with the client code
                                ' prefixed by "C".
                                MPathFoto = "../_imgfoto/frmGrap.aspx?ID_FOTO=C" & MCodCli & ""
                                MContent = MContent & "<FileFoto_cli>" & Server.HtmlEncode(MPathFoto) & "</FileFoto_cli>"
                            Else
                                MContent = MContent & "<FileFoto_cli>" & Server.HtmlEncode("../img/FotoBranco.png") & "</FileFoto_cli>"
                            End If
                        End If

                        MContent = MContent & "</AgeCliente>"
                    End If
                    MDr.Close()
                End If
            End If

        ElseIf MsSQL = "F" Then
            Dim vHoraF As String
            Dim vHoraFimF As String
            Dim vCodprofF As String
            Dim vDataF As String
            Dim vSeqRegF As Integer
            Dim vMotivoF As String

            ' Turns "HH:MM" into "HHMM" by keeping characters 1-2 and 4-5. For example, "09:30"
            ' becomes "0930", the fixed-width form the string comparisons below rely on.
            vHoraF = Replace(Mid(Request.QueryString("txtHora"), 1, 2) & Mid(Request.QueryString("txtHora"), 4, 2), "'", "''")
            vHoraFimF = Replace(Mid(Request.QueryString("txtHoraFim"), 1, 2) & Mid(Request.QueryString("txtHoraFim"), 4, 2), "'", "''")

            vCodprofF = Replace(Request.QueryString("vAgenda_CodProf"), "'", "''")
            vDataF = Replace(Request.QueryString("vAgenda_Data"), "'", "''")
            vSeqRegF = Val(Request.QueryString("vAgenda_SeqReg"))
            vMotivoF = Replace(Request.QueryString("txtMotivo"), "'", "''")

            ' --- Verifica se já não existe uma folga ou trabalho neste horário ---
            MComando = ""
            ' Finds overlap with another block of the same professional and day in three cases:
            ' the new start falls inside an existing block, the new end falls inside one, or an
            ' existing block lies fully inside the new one. Edges count, so 1000-1200 and
            ' 1200-1300 collide.
            MComando = MComando & "SELECT "
            MComando = MComando & "   Count(*) AS Qtde "
            MComando = MComando & "FROM "
            MComando = MComando & "   AgeFolga "
            MComando = MComando & "WHERE "
            MComando = MComando & "   SALAO   = '" & gSalaoCorr & "' AND "
            MComando = MComando & "   CodProf = '" & vCodprofF & "' AND "
            MComando = MComando & "   Data    = '" & vDataF & "' AND "
            MComando = MComando & "   ( "
            MComando = MComando & "     ( "
            MComando = MComando & "        HorIni  <= '" & vHoraF & "' AND "
            MComando = MComando & "        HorFim  >= '" & vHoraF & "' "
            MComando = MComando & "     ) OR "

            MComando = MComando & "     ( "
            MComando = MComando & "        HorIni  <= '" & vHoraFimF & "' AND "
            MComando = MComando & "        HorFim  >= '" & vHoraFimF & "' "
            MComando = MComando & "     ) OR "
            MComando = MComando & "     ( "
            MComando = MComando & "        HorIni  >= '" & vHoraF & "' AND "
            MComando = MComando & "        HorFim  <= '" & vHoraFimF & "' "
            MComando = MComando & "     )"
            MComando = MComando & "   ) AND "
            MComando = MComando & "   SeqReg <> " & Str(vSeqRegF) & " "
            If gSubOpenDynaset(MCN, MComando, MDr) Then
                If MDr.Read Then
                    If gFunMostra(MDr, "Qtde", 0) > 0 Then
                        Call POST_SubMostraAlerta("Horário coincide com outro agendamento", "")
                        MDr.Close()
                        MCN.Close()
                        Exit Sub
                    End If
                End If
                MDr.Close()
            End If

            ' --- Prepara o comando ---
            Dim MsComandoCmp As String
            MsComandoCmp = ""
            ' FlaTrab 0 marks time off; rows with FlaTrab 1 are the special working hours read by
            ' AGE_MostraHoraEsp.
            MsComandoCmp = MsComandoCmp & "FlaTrab = 0 ;" & vbNullChar
            MsComandoCmp = MsComandoCmp & "Motivo  = '" & vMotivoF & "' ;" & vbNullChar
            MsComandoCmp = MsComandoCmp & "HorIni  = '" & vHoraF & "' ;" & vbNullChar
            MsComandoCmp = MsComandoCmp & "HorFim  = '" & vHoraFimF & "' ;" & vbNullChar

            If vSeqRegF = 0 Then ' Novo
                ' Salon, professional and date are written only on insert, so editing a block
                ' changes its reason and hours but not its day or owner.
                MsComandoCmp = MsComandoCmp & "Salao   = '" & gSalaoCorr & "' ;" & vbNullChar
                MsComandoCmp = MsComandoCmp & "CodProf = '" & vCodprofF & "' ;" & vbNullChar
                MsComandoCmp = MsComandoCmp & "Data    = '" & vDataF & "' ;" & vbNullChar
                MComando = ""
                MComando = MComando & "INSERT INTO AgeFolga " & gFunInsertUpdate(MsComandoCmp, 0) & " "
            Else
                MComando = ""
                MComando = MComando & "UPDATE "
                MComando = MComando & "   AgeFolga "
                MComando = MComando & "SET "
                MComando = MComando & "   " & gFunInsertUpdate(MsComandoCmp, 1) & " "
                MComando = MComando & "WHERE "
                MComando = MComando & "   SALAO    = '" & gSalaoCorr & "' AND "
                MComando = MComando & "   SeqReg   = " & Str(vSeqRegF) & " "
            End If

            ' On failure the empty MContent is still posted at the end of the method.
            If Not gSubExecutaSQL(MCN, MComando) Then
                Call POST_SubMostraAlerta(gFunRetHTML("Erro na gravação do evento:" & gsErro), "")
            Else
                MComando = ""
                MComando = MComando & "SELECT "
                MComando = MComando & "   'F' AS Tipo, "
                MComando = MComando & "   A.SeqReg, "
                MComando = MComando & "   A.CodProf, "
                ' Duracao is the block's length in slots: the minutes between the zero-padded
                ' start and end, divided by the slot length. For example, 0900-1030 with QtdAte 4
                ' gives 90 / 15 = 6. The money conversion keeps the fractional part when the
                ' length is not a whole number of slots.
                MComando = MComando & "   dbo.gFunPreencheZero(A.HorIni, 4) AS Hora, "
                MComando = MComando & "   CONVERT(money, DATEDIFF(mi, "
                MComando = MComando & "            CONVERT(smalldatetime, substring(dbo.gFunPreencheZero(A.HorIni, 4),1,2) + ':' + substring(dbo.gFunPreencheZero(A.HorIni, 4),3,2)),  "
                MComando = MComando & "            CONVERT(smalldatetime, substring(dbo.gFunPreencheZero(A.HorFim, 4),1,2) + ':' + substring(dbo.gFunPreencheZero(A.HorFim, 4),3,2)) "
                MComando = MComando & "            )) / (60 / (CASE WHEN COALESCE(B.QtdAte,0) = 0 THEN 4 ELSE COALESCE(B.QtdAte,0) END) ) AS Duracao, "
                MComando = MComando & "   NULL AS CodCli, "
                MComando = MComando & "   NULL AS NomCli, "
                MComando = MComando & "   NULL AS NumTel, "
                MComando = MComando & "   NULL AS FlaSemPref, "
                MComando = MComando & "   NULL AS FlaEncaixe, "
                MComando = MComando & "   0 AS FlaAberto, "
                MComando = MComando & "   A.Motivo AS Obs,  "
                MComando = MComando & "   0 AS FlaHorTrun, "
                MComando = MComando & "   B.QtdAte, "
                ' Coluna uses the same column ranking as the appointment query above.
                MComando = MComando & "      (SELECT COUNT(*)  "
                MComando = MComando & "       FROM HiCdFunc X LEFT JOIN HICDCARGO Y ON Y.SeqReg = X.SeqRegCar  "
                MComando = MComando & "       WHERE  "
                MComando = MComando & "          X.FlagProf = 'P' AND  "
                MComando = MComando & "          X.SALAO = A.SALAO AND  "
                MComando = MComando & "          COALESCE(Y.CodOrd,9999) < COALESCE(C.CodOrd,9999) ) +  "
                MComando = MComando & "      (SELECT COUNT(*)  "
                MComando = MComando & "       FROM HiCdFunc X  LEFT JOIN HICDCARGO Y ON Y.SeqReg = X.SeqRegCar  "
                MComando = MComando & "       WHERE  "
                MComando = MComando & "          X.FlagProf = 'P' AND  "
                MComando = MComando & "          X.SALAO = A.SALAO AND  "
                MComando = MComando & "          COALESCE(Y.CodOrd,9999) = COALESCE(C.CodOrd,9999) AND  "
                MComando = MComando & "          X.CODIGO < B.CODIGO)  "
                MComando = MComando & "      AS Coluna, "
                MComando = MComando & "   dbo.gFunPreencheZero(A.HorFim, 4) AS HorFim "
                MComando = MComando & "FROM "
                MComando = MComando & "   AgeFolga A "
                MComando = MComando & "   LEFT JOIN HiCdFunc B ON B.SALAO = A.SALAO AND B.CODIGO = A.CodProf  "
                MComando = MComando & "   LEFT JOIN HICDCARGO C ON C.SeqReg = B.SeqRegCar "
                MComando = MComando & "WHERE "
                MComando = MComando & "   A.Salao   = '" & gSalaoCorr & "' AND "
                MComando = MComando & "   A.CodProf = '" & vCodprofF & "' AND "
                MComando = MComando & "   A.Data    = '" & vDataF & "' AND "
                ' The saved block is found by its start hour, not by SeqReg, so a new block is
                ' located without knowing its generated key.
                MComando = MComando & "   A.HorIni  = '" & vHoraF & "' "

                If gSubOpenDynaset(MCN, MComando, MDr) Then
                    If MDr.Read Then
                        MContent = MContent & "<AgeCliente>"

                        MContent = MContent & "<Tipo>F</Tipo>"
                        MContent = MContent & "<SeqReg>" & Trim(gFunMostra(MDr, "SeqReg", 0)) & "</SeqReg>"

                        MContent = MContent & "<CodProf>" + gFunMostra(MDr, "CodProf", "") + "</CodProf>"
                        MContent = MContent & "<Hora>" + gFunMostra(MDr, "Hora", "") + "</Hora>"
                        MContent = MContent & "<HoraFim>" + gFunMostra(MDr, "HorFim", "") + "</HoraFim>"
                        MContent = MContent & "<Duracao>" & Str(gFunMostra(MDr, "Duracao", 0)) & "</Duracao>"

                        ' Client-specific elements are sent empty so the element has the same
                        ' shape as an appointment.
                        MContent = MContent & "<CodCli></CodCli>"
                        MContent = MContent & "<NomCli></NomCli>"
                        MContent = MContent & "<NomCli_comp></NomCli_comp>"
                        MContent = MContent & "<NumTel></NumTel>"

                        MContent = MContent & "<FlaSemPref></FlaSemPref>"
                        MContent = MContent & "<FlaEncaixe></FlaEncaixe>"
                        MContent = MContent & "<FlaHorTrun></FlaHorTrun>"
                        MContent = MContent & "<FlaAberto></FlaAberto>"

                        ' The reason is passed through gFunRetHTML and then HTML-encoded before
                        ' being placed in the XML.
                        MContent = MContent & "<Obs>" & System.Web.HttpUtility.HtmlEncode(gFunRetHTML(gFunMostra(MDr, "Obs", ""))) & "</Obs>"

                        If gFunMostra(MDr, "QtdAte", 0) = 0 Then
                            MContent = MContent & "<QtdAte>" & Str(4) & "</QtdAte>"
                        Else
                            MContent = MContent & "<QtdAte>" & Str(gFunMostra(MDr, "QtdAte", 0)) & "</QtdAte>"
                        End If
                        MContent = MContent & "<Coluna>" & Str(gFunMostra(MDr, "Coluna", 0)) & "</Coluna>"

                        MContent = MContent & "<FileFoto_cli>" & Server.HtmlEncode("../img/FotoBranco.png") & "</FileFoto_cli>"

                        MContent = MContent & "</AgeCliente>"
                    End If
                    MDr.Close()
                End If
            End If

        End If

        ' Posts whatever was built. This is empty when a save failed, when no row was reread, or
        ' when the type was none of "A", "S" or "F".
        Call POST_XML(MContent)
        MCN.Close()

    End Sub

End Class
