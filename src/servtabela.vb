Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Data.SqlClient
Imports System

Imports System.Web.Script.Serialization



Partial Public Class servtabela
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Sends the current salon's staff to the client with POST_XML as a two-level list. Rows come
    ''' sorted by role sequence and then by code. Whenever the role sequence changes, a level-0
    ''' header item for that role is written before its level-1 staff items. Staff with no role fall
    ''' into group 999, named 'Não definido'.
    ''' </summary>
    Public Sub USU_Lista()
        Dim sSQL As String
        Dim iSqlDBConID As New SqlConnection
        Dim XMLUsuarios As String = ""
        Dim iDBRes As SqlDataReader = Nothing

        ' The connection is opened with the database credentials held in Session. If it fails, the
        ' Else branch shows an error page and nothing is posted.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), iSqlDBConID) = True Then


            ' Without the TABFUN permission, XMLUsuarios stays empty and POST_XML still runs below
            ' with an empty string.
            If SEG_PegaHabSalao(iSqlDBConID, Session("gsUserID"), "TABFUN") = True Then


                XMLUsuarios &= "<users>"

                sSQL = ""
                sSQL &= "SELECT "
                sSQL &= "   COALESCE(B.SeqReg,999) AS SeqCargo, "
                sSQL &= "   A.Codigo, "
                sSQL &= "   COALESCE(B.NomCar, 'Não definido') AS NomCar, "
                sSQL &= "   A.Abrev, "
                sSQL &= "   C.Abrev AS AbrevEqu, "
                sSQL &= "   A.HabWeb "
                sSQL &= "FROM "
                sSQL &= "   HICDFUNC A "
                sSQL &= "   LEFT JOIN HICDCARGO B ON B.SeqReg = A.SeqRegCar "
                ' The self-join C finds the member named by CodEquipe in the same salon and takes
                ' its abbreviation. The C.CODIGO <> A.CODIGO condition stops a member whose
                ' CodEquipe is his own code from getting his own name as team.
                sSQL &= "   LEFT JOIN HICDFUNC C ON C.SALAO = A.SALAO AND C.CODIGO = A.CodEquipe AND C.CODIGO <> A.CODIGO  "
                sSQL &= "WHERE "
                sSQL &= "   A.SALAO = '" & gFunPegaParametroSQL(iSqlDBConID, "gSalaoCorr", "") & "'  "
                sSQL &= "ORDER BY "
                ' Ordering by the same COALESCE expression as the SeqCargo column puts all rows of
                ' one role next to each other. The loop relies on this to detect a group change by
                ' comparing each row with the previous one.
                sSQL &= "   COALESCE(B.SeqReg,999), "
                sSQL &= "   A.Codigo   "

                If gSubOpenDynaset(iSqlDBConID, sSQL, iDBRes) = True Then
                    ' Holds the role sequence of the group being written. It starts at 0, so the
                    ' first row opens a header unless its role's SeqReg is itself 0.
                    Dim _SeqCargoAtu As Integer = 0

                    Do While iDBRes.Read = True

                        If _SeqCargoAtu <> gFunMostra(iDBRes, "SeqCargo", 0) Then
                            XMLUsuarios &= "<item_user>"
                            ' A header's CodOrdem is the role sequence alone, padded to five
                            ' digits. For example, 3 gives "00003", which sorts before every
                            ' member key that begins with the same five digits.
                            XMLUsuarios &= "<CodOrdem>" & Format(gFunMostra(iDBRes, "SeqCargo", 0), "00000") & "</CodOrdem>"
                            XMLUsuarios &= "<Nivel>0</Nivel>"
                            XMLUsuarios &= "<SeqCargo>" & Trim(gFunMostra(iDBRes, "SeqCargo", 0)) & "</SeqCargo>"
                            ' The header takes HabWeb from the first staff row of its group, since
                            ' that is the row being read when the header is written.
                            XMLUsuarios &= "<HabWeb>" & Trim(gFunMostra(iDBRes, "HabWeb", 0)) & "</HabWeb>"
                            XMLUsuarios &= "<codigo></codigo>"
                            XMLUsuarios &= "<nome>" & HttpUtility.HtmlEncode(gFunMostra(iDBRes, "NomCar", "")) & "</nome>"
                            XMLUsuarios &= "</item_user>"

                            _SeqCargoAtu = gFunMostra(iDBRes, "SeqCargo", 0)
                        End If

                        XMLUsuarios &= "<item_user>"
                        ' A member key joins the role and the numeric code, each padded to five
                        ' digits. For example, SeqCargo 3 and Codigo "012" give "00003" & "00012"
                        ' = "0000300012". Val drops the leading zeros, so codes of different
                        ' widths still line up.
                        XMLUsuarios &= "<CodOrdem>" & Format(gFunMostra(iDBRes, "SeqCargo", 0), "00000") & Format(Val(gFunMostra(iDBRes, "Codigo", 0)), "00000") & "</CodOrdem>"
                        XMLUsuarios &= "<Nivel>1</Nivel>"
                        XMLUsuarios &= "<SeqCargo>" & Trim(gFunMostra(iDBRes, "SeqCargo", 0)) & "</SeqCargo>"
                        XMLUsuarios &= "<codigo>" & HttpUtility.HtmlEncode(gFunMostra(iDBRes, "Codigo", "")) & "</codigo>"
                        ' When a team is found, its abbreviation is added in brackets. For
                        ' example, Abrev "Ana" with team "Bia" gives "Ana[Bia]".
                        If gFunMostra(iDBRes, "AbrevEqu", "") <> "" Then
                            XMLUsuarios &= "<nome>" & HttpUtility.HtmlEncode(gFunMostra(iDBRes, "Abrev", "")) & "[" & HttpUtility.HtmlEncode(gFunMostra(iDBRes, "AbrevEqu", "")) & "]" & "</nome>"
                        Else
                            XMLUsuarios &= "<nome>" & HttpUtility.HtmlEncode(gFunMostra(iDBRes, "Abrev", "")) & "</nome>"
                        End If
                        XMLUsuarios &= "</item_user>"
                    Loop
                    iDBRes.Close()

                End If

                XMLUsuarios &= "</users>"
            End If

            POST_XML(XMLUsuarios)

            iSqlDBConID.Close()

        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub


    ''' <summary>
    ''' Saves one staff record of the current salon. Most fields come from the query string; the
    ''' password comes from the form. An empty txtCodigo means insert with a new code, and any other
    ''' value updates that code. The method then rewrites the record's working hours, service links
    ''' and permission links, and answers with XML for the saved record.
    ''' </summary>
    Public Sub USU_Grava()
        Dim sSQL As String = ""
        Dim iSqlDBConID As New SqlConnection
        Dim XMLUsuarios As String = ""
        Dim iDBRes As SqlDataReader = Nothing

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), iSqlDBConID) = True Then

            ' Without TABFUN it posts empty XML and returns before any write.
            If SEG_PegaHabSalao(iSqlDBConID, Session("gsUserID"), "TABFUN") = False Then
                POST_XML(XMLUsuarios)
                iSqlDBConID.Close()
                Exit Sub
            End If

            Dim bInclusao As Boolean
            ' Quotes are doubled here once, because U_Codigo is pasted into many statements below.
            Dim U_Codigo As String = Replace(Request.QueryString.Item("txtCodigo"), "'", "''")
            Dim Salao As String
            Dim bUsuNaoEncontrado As Boolean = False

            bInclusao = False

            Dim bHabProg As Boolean
            Dim bHabSenha As Boolean

            Salao = gFunPegaParametroSQL(iSqlDBConID, "gSalaoCorr", "")

            ' TABFUNHAB allows the discount percentages and the HABI_ permission entries to be
            ' written. TABFUNSEN allows the password to be changed.
            bHabProg = SEG_PegaHabSalao(iSqlDBConID, Session("gsUserID"), "TABFUNHAB")
            bHabSenha = SEG_PegaHabSalao(iSqlDBConID, Session("gsUserID"), "TABFUNSEN")

            ' Counts staff in the same salon that already use the requested abbreviation. On an
            ' update the record's own code is excluded, so saving a record without changing Abrev
            ' is not seen as a duplicate.
            sSQL = ""
            sSQL &= "SELECT "
            sSQL &= "   COUNT(*) AS Qtde "
            sSQL &= "FROM "
            sSQL &= "   HICDFUNC "
            sSQL &= "WHERE "
            sSQL &= "   SALAO = '" & Salao & "' AND "
            sSQL &= "   ABREV = '" & gFunTrataAspa(Request.QueryString.Item("txtAbrev")) & "' "
            If U_Codigo <> "" Then
                sSQL &= "   AND CODIGO <> '" & U_Codigo & "' "
            End If

            If gSubOpenDynaset(iSqlDBConID, sSQL, iDBRes) = True Then
                If iDBRes.Read = True Then
                    ' Any match stops the whole save with an alert before anything has been
                    ' written.
                    If gFunMostra(iDBRes, "Qtde", 0) > 0 Then
                        POST_SubMostraAlerta("UserID duplicado", "")
                        iDBRes.Close()
                        iSqlDBConID.Close()
                        Exit Sub
                    End If
                End If
                iDBRes.Close()
            End If


            If U_Codigo = "" Then
                bInclusao = True

                'pega a max. sequ. , se estiver inserindo
                sSQL = ""
                sSQL = "SELECT MAX(CODIGO) AS CODIGO FROM HICDFUNC WHERE SALAO = '" & Salao & "' "

                If gSubOpenDynaset(iSqlDBConID, sSQL, iDBRes) = True Then
                    If iDBRes.Read = True Then
                        ' The new code is the highest code plus one, formatted to three digits.
                        ' For example, "041" gives Val 41 + 1, which becomes "042". If the value
                        ' read is empty, Val gives 0 and the new code is "001".
                        U_Codigo = Format(Val(gFunMostra(iDBRes, "CODIGO", "")) + 1, "000")
                    End If
                    iDBRes.Close()
                Else
                    POST_SubMostraAlerta("Erro:" & gsErro, "")
                    iSqlDBConID.Close()
                    Exit Sub
                End If
            End If

            ' Collects "FIELD = value ;" entries separated by Chr(0). It is passed to
            ' gFunInsertUpdate with 0 for the INSERT and with 1 for the UPDATE below.
            Dim sCampos As String = ""

            If bInclusao = True Then
                ' SALAO and CODIGO are set only on insert. On update they are the key in the WHERE
                ' clause and are not changed.
                sCampos &= "SALAO = '" & Salao & "' ;" & Chr(0)
                sCampos &= "CODIGO = '" & U_Codigo & "' ;" & Chr(0)
            End If

            ' The password comes in the request body (POST), never in the URL, which gets logged.
            If bHabSenha And Trim(Request.Form.Item("txtSenha")) <> "" Then
                ' A blank password leaves SENHA_CRYPT out of the field list, so an update keeps
                ' the stored value. The password is run through Crypt with gWordCrypt before its
                ' quotes are doubled.
                sCampos &= "SENHA_CRYPT = '" & gFunTrataAspa(Crypt(Request.Form.Item("txtSenha"), gWordCrypt)) & "' ;" & Chr(0)
            End If

            sCampos &= "ABREV      = '" & gFunTrataAspa(Request.QueryString.Item("txtAbrev")) & "' ;" & Chr(0)
            sCampos &= "FLAGPROF   = '" & gFunTrataAspa(Request.QueryString.Item("cboTipoProf")) & "' ;" & Chr(0)
            sCampos &= "NOME       = '" & gFunTrataAspa(Request.QueryString.Item("txtNome")) & "' ;" & Chr(0)
            sCampos &= "CodEquipe  = '" & gFunTrataAspa(Request.QueryString.Item("cboEquipe")) & "' ;" & Chr(0)
            sCampos &= "SeqRegCar  = '" & gFunTrataAspa(Request.QueryString.Item("cboCargo")) & "' ;" & Chr(0)

            'ajusta div. por zero
            If Val(Request.QueryString.Item("cboTipoProf")) = 1 And Val(Request.QueryString.Item("cboQtdAte")) = 0 Then
                sCampos &= "QtdAte     = 4 ;" & Chr(0)
            Else
                sCampos &= "QtdAte     = '" & gFunTrataAspa(Request.QueryString.Item("cboQtdAte")) & "' ;" & Chr(0)
            End If

            ' Str always uses a period as the decimal point, for example "12.5". The value is
            ' therefore written unquoted, whatever the server's locale.
            sCampos &= "COMISSAO   =  " & Str(gFunVal(Request.QueryString.Item("txtComiss"))) & " ;" & Chr(0)
            sCampos &= "ComAss     =  " & Str(gFunVal(Request.QueryString.Item("txtComissAssi"))) & " ;" & Chr(0)

            ' Code "001" is always written with HabWeb 1. That is also the code USU_Exclui refuses
            ' to delete.
            If U_Codigo = "001" Then
                sCampos &= "HabWeb =  " & 1 & " ;" & Chr(0)
            Else
                sCampos &= "HabWeb =  " & Str(Val(Request.QueryString.Item("chkHabWeb"))) & " ;" & Chr(0)
            End If

            'Habilita indicacao de funcionario para desconto em produto e servico
            If bHabProg = True Then
                sCampos &= "PerDesPro  =  " & Str(gFunVal(Request.QueryString.Item("txtPerDesPro"))) & " ;" & Chr(0)
                sCampos &= "PerDesSer  =  " & Str(gFunVal(Request.QueryString.Item("txtPerDesSer"))) & " ;" & Chr(0)
            End If


            If bInclusao = True Then
                ' The insert uses the code computed above. The child tables below are keyed by
                ' Salao and U_Codigo, so they apply to the new code as well.
                sSQL = "INSERT INTO HICDFUNC " & gFunInsertUpdate(sCampos, 0)
            Else
                sSQL = ""
                sSQL &= "UPDATE "
                sSQL &= "   HICDFUNC "
                sSQL &= "SET "
                sSQL &= "   " & gFunInsertUpdate(sCampos, 1) & " "
                sSQL &= "WHERE "
                sSQL &= "   CODIGO = '" & U_Codigo & "' AND "
                sSQL &= "   SALAO = '" & Salao & "' "
            End If

            gSubExecutaSQL(iSqlDBConID, sSQL)


            'AgeHoras
            sSQL = "DELETE AgeHoras WHERE Salao = '" & Salao & "' AND CodProf = '" & U_Codigo & "' "
            ' The working hours are replaced as a whole: every row for this professional is
            ' deleted, and only the filled-in pairs are inserted again.
            gSubExecutaSQL(iSqlDBConID, sSQL)

            Dim _Idx1 As Integer
            Dim _Idx2 As Integer

            Dim _ObjName1 As String
            Dim _ObjName2 As String
            Dim _WeekDay As String

            ' Field names encode the interval and the weekday. For example, txtHorIni2_5 is the
            ' start of the second interval on day 5. Seven days with two intervals each gives at
            ' most 14 rows.
            For _Idx1 = 1 To 7
                For _Idx2 = 1 To 2

                    _ObjName1 = "txtHorIni" & Trim(_Idx2) & "_" & Trim(_Idx1)
                    _ObjName2 = "txtHorFim" & Trim(_Idx2) & "_" & Trim(_Idx1)

                    _WeekDay = Trim(_Idx1)

                    ' A pair is saved only when both start and end are filled in and neither is
                    ' the empty mask "__:__". For weekdays 1 to 7 the length check always passes.
                    If Len(Trim(_WeekDay)) = 1 And Request.QueryString(_ObjName1) <> "" And Request.QueryString(_ObjName1) <> "__:__" And Request.QueryString(_ObjName2) <> "" And Request.QueryString(_ObjName2) <> "__:__" Then
                        sSQL = ""
                        sSQL &= "   INSERT INTO AgeHoras (Salao, CodProf, WeekDay, HorIni, HorFim) "
                        sSQL &= "   VALUES ( "
                        sSQL &= "     '" & Salao & "', "
                        sSQL &= "     '" & U_Codigo & "', "
                        sSQL &= "     '" & _WeekDay & "', "
                        ' Characters 1-2 and 4-5 are kept and the colon is dropped, so "08:30" is
                        ' stored as "0830".
                        sSQL &= "     '" & Replace(Mid(Request.QueryString(_ObjName1), 1, 2), "'", "''") & Replace(Mid(Request.QueryString(_ObjName1), 4, 2), "'", "''") & "', "
                        sSQL &= "     '" & Replace(Mid(Request.QueryString(_ObjName2), 1, 2), "'", "''") & Replace(Mid(Request.QueryString(_ObjName2), 4, 2), "'", "''") & "' "
                        sSQL &= "  ) "
                        gSubExecutaSQL(iSqlDBConID, sSQL)
                    End If

                Next
            Next

            'servicos prestados
            Dim idx As Integer

            Dim _Serv As String
            Dim _Habilit As String

            ' Walks every query-string key. After the prefix, a SERV_ key carries a service code
            ' and a HABI_ key carries a permission sequence. Services and permissions missing from
            ' the query string are left untouched.
            For idx = 0 To Request.QueryString.Count - 1

                If Mid(Request.QueryString.Keys(idx), 1, 5) = "SERV_" Then
                    _Serv = Replace(Mid(Request.QueryString.Keys(idx), 6), "'", "''")

                    ' A value of 1 creates or updates the HIFUNSER link. Its commission comes from
                    ' COMISSAO_<code>, or NULL when that field is empty. Any other value deletes
                    ' the link.
                    If Val(Request.QueryString(Request.QueryString.Keys(idx))) = 1 Then
                        sSQL = ""

                        ' A single IF NOT EXISTS … INSERT … ELSE UPDATE batch covers both a new
                        ' link and an existing one in one call.
                        sSQL &= "IF NOT EXISTS (SELECT * FROM HIFUNSER Y WHERE Y.Salao  = '" & Salao & _
                                                "' AND Y.Codigo = '" & U_Codigo & "' AND Y.CodPrd = '" & _Serv & "')  "
                        sSQL &= "   INSERT INTO HIFUNSER (Salao, Codigo, CodPrd, Comissao) "
                        sSQL &= "   VALUES ( "
                        sSQL &= "     '" & Salao & "', "
                        sSQL &= "     '" & U_Codigo & "', "
                        sSQL &= "     '" & _Serv & "', "
                        If Request.QueryString.Item("COMISSAO_" & _Serv) = "" Then
                            sSQL &= " NULL "
                        Else
                            sSQL &= " " & Str(gFunVal(Request.QueryString.Item("COMISSAO_" & _Serv))) & " "
                        End If
                        sSQL &= "          ) "

                        sSQL &= "ELSE "
                        sSQL &= "   UPDATE "
                        sSQL &= "      HIFUNSER "
                        sSQL &= "   SET  "
                        If Request.QueryString.Item("COMISSAO_" & _Serv) = "" Then
                            sSQL &= "      Comissao = NULL "
                        Else
                            sSQL &= "      Comissao = " & Str(gFunVal(Request.QueryString.Item("COMISSAO_" & _Serv))) & " "
                        End If
                        sSQL &= "   WHERE "
                        sSQL &= "      Salao  = '" & Salao & "' AND "
                        sSQL &= "      Codigo = '" & U_Codigo & "' AND "
                        sSQL &= "      CodPrd = '" & _Serv & "' "

                    Else

                        sSQL = "DELETE HIFUNSER WHERE Salao  = '" & Salao & "' AND Codigo = '" & U_Codigo & "' AND CodPrd = '" & _Serv & "' "
                    End If

                    gSubExecutaSQL(iSqlDBConID, sSQL)


                ElseIf Mid(Request.QueryString.Keys(idx), 1, 5) = "HABI_" And bHabProg = True Then

                    ' Val, Str and Trim reduce the suffix to a number so it can be written as an
                    ' unquoted literal. For example, "HABI_12x" gives "12", and "HABI_abc" gives
                    ' "0".
                    _Habilit = Trim(Str(Val(Mid(Request.QueryString.Keys(idx), 6))))

                    ' This is an insert-if-missing only. The table has no extra column to refresh,
                    ' so an existing link is left as it is.
                    If Val(Request.QueryString(Request.QueryString.Keys(idx))) = 1 Then
                        sSQL = ""

                        sSQL &= "IF NOT EXISTS (SELECT * FROM SegHabilCab Y WHERE Y.Salao = '" & Salao & "' AND Y.CodUsu = '" & _
                                                U_Codigo & "' AND Y.SeqSer = " & _Habilit & ") "
                        sSQL &= "   INSERT INTO SegHabilCab (Salao, CodUsu, SeqSer) "
                        sSQL &= "   VALUES ( "
                        sSQL &= "     '" & Salao & "', "
                        sSQL &= "     '" & U_Codigo & "', "
                        sSQL &= "      " & _Habilit & ")"

                    Else

                        sSQL = "DELETE SegHabilCab WHERE Salao  = '" & Salao & "' AND CodUsu = '" & U_Codigo & "' AND SeqSer = " & _Habilit & " "
                    End If

                    gSubExecutaSQL(iSqlDBConID, sSQL)


                End If

            Next

            ' Reads the saved record back with the same joins as USU_Lista, but only for this
            ' code, and without HabWeb.
            sSQL = ""
            sSQL &= "SELECT "
            sSQL &= "   COALESCE(B.SeqReg,999) AS SeqCargo, "
            sSQL &= "   A.Codigo, "
            sSQL &= "   COALESCE(B.NomCar, 'Não definido') AS NomCar, "
            sSQL &= "   A.Abrev, "
            sSQL &= "   C.Abrev AS AbrevEqu "
            sSQL &= "FROM "
            sSQL &= "   HICDFUNC A "
            sSQL &= "   LEFT JOIN HICDCARGO B ON B.SeqReg = A.SeqRegCar "
            sSQL &= "   LEFT JOIN HICDFUNC C ON C.SALAO = A.SALAO AND C.CODIGO = A.CodEquipe AND C.CODIGO <> A.CODIGO  "
            sSQL &= "WHERE "
            sSQL &= "   A.SALAO = '" & Salao & "' AND "
            sSQL &= "   A.CODIGO = '" & U_Codigo & "' "

            If gSubOpenDynaset(iSqlDBConID, sSQL, iDBRes) = True Then

                Dim _Cont As Integer = 0

                If iDBRes.Read = True Then

                    ' Unlike the list, one <user> element carries both the role header values (the
                    ' _cargo tags) and the member's own code, order key and name.
                    XMLUsuarios &= "<user>"

                    XMLUsuarios &= "<SeqCargo>" & Trim(gFunMostra(iDBRes, "SeqCargo", 0)) & "</SeqCargo>"
                    XMLUsuarios &= "<CodOrdem_cargo>" & Format(gFunMostra(iDBRes, "SeqCargo", 0), "00000") & "</CodOrdem_cargo>"
                    XMLUsuarios &= "<Nome_cargo>" & HttpUtility.HtmlEncode(gFunMostra(iDBRes, "NomCar", "")) & "</Nome_cargo>"

                    XMLUsuarios &= "<codigo>" & HttpUtility.HtmlEncode(gFunMostra(iDBRes, "Codigo", "")) & "</codigo>"
                    XMLUsuarios &= "<CodOrdem>" & Format(gFunMostra(iDBRes, "SeqCargo", 0), "00000") & Format(Val(gFunMostra(iDBRes, "Codigo", 0)), "00000") & "</CodOrdem>"
                    If gFunMostra(iDBRes, "AbrevEqu", "") <> "" Then
                        XMLUsuarios &= "<nome>" & HttpUtility.HtmlEncode(gFunMostra(iDBRes, "Abrev", "")) & "[" & HttpUtility.HtmlEncode(gFunMostra(iDBRes, "AbrevEqu", "")) & "]" & "</nome>"
                    Else
                        XMLUsuarios &= "<nome>" & HttpUtility.HtmlEncode(gFunMostra(iDBRes, "Abrev", "")) & "</nome>"
                    End If

                    XMLUsuarios &= "</user>"
                End If

                iDBRes.Close()
            End If

            ' If the read-back finds no row, an empty string is posted.
            POST_XML(XMLUsuarios)

            iSqlDBConID.Close()

        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub

    ''' <summary>
    ''' Deletes one staff record of the current salon. Its rows in AgeHoras, HIFUNSER and
    ''' SegHabilCab are deleted first, then its HICDFUNC row, and finally empty XML is posted.
    ''' </summary>
    Public Sub USU_Exclui()
        Dim sSQL As String
        Dim iSqlDBConID As New SqlConnection
        Dim XMLUsuarios As String = ""
        Dim U_Codigo As String
        U_Codigo = Replace(Request.QueryString.Item("txtCodigo"), "'", "''")


        ' This check runs before the database is opened. Either the abbreviation MASTER, in any
        ' letter case because of UCase, or the code "001" blocks the deletion.
        If UCase(Request.QueryString.Item("txtAbrev")) = "MASTER" Or U_Codigo = "001" Then
            POST_SubMostraAlerta("Usuário Master não pode ser excluido", "")
            Exit Sub
        End If

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), iSqlDBConID) = True Then

            If SEG_PegaHabSalao(iSqlDBConID, Session("gsUserID"), "TABFUN") = False Then
                POST_XML(XMLUsuarios)
                iSqlDBConID.Close()
                Exit Sub
            End If

            ' The child tables are cleared before the parent row. The current salon is looked up
            ' again through gFunPegaParametroSQL for each statement.
            sSQL = "DELETE AgeHoras WHERE Salao = '" & gFunPegaParametroSQL(iSqlDBConID, "gSalaoCorr", "") & "' AND CodProf = '" & U_Codigo & "' "
            gSubExecutaSQL(iSqlDBConID, sSQL)

            sSQL = "DELETE HIFUNSER WHERE Salao  = '" & gFunPegaParametroSQL(iSqlDBConID, "gSalaoCorr", "") & "' AND Codigo = '" & U_Codigo & "' "
            gSubExecutaSQL(iSqlDBConID, sSQL)

            sSQL = "DELETE SegHabilCab WHERE Salao  = '" & gFunPegaParametroSQL(iSqlDBConID, "gSalaoCorr", "") & "' AND CodUsu = '" & U_Codigo & "' "
            gSubExecutaSQL(iSqlDBConID, sSQL)


            sSQL = ""
            sSQL &= "DELETE "
            sSQL &= "   HICDFUNC "
            sSQL &= "WHERE "
            sSQL &= "   CODIGO = '" & U_Codigo & "' AND "
            sSQL &= "   SALAO = '" & gFunPegaParametroSQL(iSqlDBConID, "gSalaoCorr", "") & "' "

            gSubExecutaSQL(iSqlDBConID, sSQL)

            POST_XML(XMLUsuarios)

            iSqlDBConID.Close()

        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If


    End Sub


End Class
