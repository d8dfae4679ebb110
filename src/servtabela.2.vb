' Builds one XML text for a record in HICDFUNC and the lookup lists around it, then sends it with
' POST_XML. The connection is opened with the UserDB and Password session values, and every query
' is filtered by the gSalaoCorr parameter where it filters by salon. When the query string carries
' "codigo", the <user> block is filled with that record's fields and time slots, and the group and
' activity lists mark the entries linked to that code. One reader, RSWeb, is reused for every
' query, so each reader is closed before the next gSubOpenDynaset call. If the connection fails,
' an error message is put in the session instead of any XML.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Web

Partial Public Class servtabela
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The result is built only by string concatenation into sXML. The sections follow in a fixed
    ''' order: &lt;user&gt;, the '000' hours, &lt;HICDCARGO&gt;, &lt;HIEQUIPE&gt;,
    ''' &lt;GrpElradex&gt; and &lt;SegAtivCab&gt;. They are joined side by side, with no single
    ''' element enclosing them all.
    ''' </summary>
    Sub USU_MostraTela()
        Dim DB As New SqlConnection
        Dim sCmd As String
        Dim sXML As String = ""
        Dim RSWeb As SqlDataReader = Nothing
        ' All of the work below runs only when gSubAbreDatabase returns True. DB is closed only at
        ' the end of this branch.
        If modDB.gSubAbreDatabase(Session("UserDB"), Session("Password"), DB) = True Then
            '
            Dim sCodigo As String
            ' If "codigo" is absent, QueryString returns Nothing, and VB compares Nothing with ""
            ' as equal. An absent code and an empty code therefore both give an empty
            ' <user></user> and the unmarked list queries further down.
            sCodigo = Request.QueryString("codigo")
            '
            sXML = sXML & "<user>"
            '
            If sCodigo <> "" Then
                '
                sCmd = ""

                sCmd = sCmd + "SELECT "
                sCmd = sCmd + "   * "
                sCmd = sCmd + "FROM "
                sCmd = sCmd + "   HICDFUNC "
                sCmd = sCmd + "WHERE "
                ' Doubling single quotes keeps the code inside the SQL literal, so a code such as
                ' A'B is sent as 'A''B'.
                sCmd = sCmd + "   CODIGO = '" & Replace(sCodigo, "'", "''") & "' AND "
                sCmd = sCmd + "   SALAO = '" & gFunPegaParametroSQL(DB, "gSalaoCorr", "") & "'  "
                If modDB.gSubOpenDynaset(DB, sCmd, RSWeb) = True Then
                    ' Only the first matching row is read. If nothing matches, <user> holds no
                    ' fields, but the slot query below still runs for the same code.
                    If RSWeb.Read = True Then
                        sXML = sXML & "<CODIGO>" & _
                                      HttpUtility.HtmlEncode(modDB.gFunMostra(RSWeb, "CODIGO", "")) & _
                                      "</CODIGO>"
                        sXML = sXML & "<ABREV>" & _
                                      HttpUtility.HtmlEncode(modDB.gFunMostra(RSWeb, "ABREV", "")) & _
                                      "</ABREV>"
                        sXML = sXML & "<FLAGPROF>" & _
                                      HttpUtility.HtmlEncode(modDB.gFunMostra(RSWeb, "FLAGPROF", "")) & _
                                      "</FLAGPROF>"
                        sXML = sXML & "<NOME>" & _
                                      HttpUtility.HtmlEncode(modDB.gFunMostra(RSWeb, "NOME", "")) & _
                                      "</NOME>"
                        sXML = sXML & "<SALAO>" & _
                                      HttpUtility.HtmlEncode(modDB.gFunMostra(RSWeb, "SALAO", "")) & _
                                      "</SALAO>"
                        ' Numeric fields use the "0.00" pattern, so 12.5 becomes "12.50". Format
                        ' follows the current culture, so the decimal separator can be a comma.
                        sXML = sXML & "<COMISSAO>" & _
                                      Format(modDB.gFunMostra(RSWeb, "COMISSAO", 0), "0.00") & _
                                      "</COMISSAO>"
                        sXML = sXML & "<ComAss>" & _
                                      Format(modDB.gFunMostra(RSWeb, "ComAss", 0), "0.00") & _
                                      "</ComAss>"
                        sXML = sXML & "<PerDesPro>" & _
                                      Format(modDB.gFunMostra(RSWeb, "PerDesPro", 0), "0.00") & _
                                      "</PerDesPro>"
                        sXML = sXML & "<PerDesSer>" & _
                                      Format(modDB.gFunMostra(RSWeb, "PerDesSer", 0), "0.00") & _
                                      "</PerDesSer>"
                        sXML = sXML & "<CodEquipe>" & _
                                      HttpUtility.HtmlEncode(modDB.gFunMostra(RSWeb, "CodEquipe", "")) & _
                                      "</CodEquipe>"
                        ' Trim turns the numeric value into text. Here the value is written as it
                        ' comes, without HtmlEncode or a fixed format.
                        sXML = sXML & "<SeqRegCar>" & Trim(modDB.gFunMostra(RSWeb, "SeqRegCar", 0)) & "</SeqRegCar>"
                        sXML = sXML & "<QtdAte>" & Trim(modDB.gFunMostra(RSWeb, "QtdAte", 0)) & "</QtdAte>"
                        sXML = sXML & "<HabWeb>" & Trim(modDB.gFunMostra(RSWeb, "HabWeb", 0)) & "</HabWeb>"
                    End If
                    RSWeb.Close()
                End If
                '
                sCmd = ""
                ' The correlated subquery numbers each slot within its day. It counts the slots
                ' with the same salon, professional and weekday whose HorIni is less than or equal
                ' to this one. For example, slots starting at 800 and 1400 on weekday 2 get Seq 1
                ' and 2. Two slots with the same HorIni get the same Seq.
                sCmd = sCmd & "SELECT "
                sCmd = sCmd & "   (SELECT "
                sCmd = sCmd & "       COUNT(*) "
                sCmd = sCmd & "    FROM "
                sCmd = sCmd & "       AgeHoras Y "
                sCmd = sCmd & "    WHERE "
                sCmd = sCmd & "       Y.SALAO = A.SALAO AND "
                sCmd = sCmd & "       Y.CodProf = A.CodProf AND "
                sCmd = sCmd & "       Y.WeekDay = A.WeekDay AND "
                sCmd = sCmd & "       Y.HorIni <= A.HorIni) AS Seq,"
                sCmd = sCmd & "   A.WeekDay, "
                sCmd = sCmd & "   A.HorIni,  "
                sCmd = sCmd & "   A.HorFim "
                sCmd = sCmd & "FROM "
                sCmd = sCmd & "   AgeHoras A "
                sCmd = sCmd & "WHERE "
                sCmd = sCmd & "   A.SALAO = '" & gFunPegaParametroSQL(DB, "gSalaoCorr", "") & "' AND "
                sCmd = sCmd & "   A.CodProf = '" & Replace(sCodigo, "'", "''") & "' "
                If modDB.gSubOpenDynaset(DB, sCmd, RSWeb) = True Then
                    While RSWeb.Read = True
                        ' Element names combine Seq and WeekDay, as in txtHorIni_2_3. HorIni is
                        ' padded to four digits and split into hours and minutes, so 830 becomes
                        ' "0830" and then "08:30". Slots that tie on Seq produce repeated element
                        ' names.
                        sXML = sXML & "<txtHorIni_" & Trim(gFunMostra(RSWeb, "Seq", 0)) & "_" & Trim(gFunMostra(RSWeb, "Weekday", 0)) & ">" & Mid$(Format(gFunMostra(RSWeb, "HorIni", 0), "0000"), 1, 2) & ":" & Mid$(Format(gFunMostra(RSWeb, "HorIni", 0), "0000"), 3, 2) & "</txtHorIni_" & Trim(gFunMostra(RSWeb, "Seq", 0)) & "_" & Trim(gFunMostra(RSWeb, "Weekday", 0)) & ">"
                        sXML = sXML & "<txtHorFim_" & Trim(gFunMostra(RSWeb, "Seq", 0)) & "_" & Trim(gFunMostra(RSWeb, "Weekday", 0)) & ">" & Mid$(Format(gFunMostra(RSWeb, "HorFim", 0), "0000"), 1, 2) & ":" & Mid$(Format(gFunMostra(RSWeb, "HorFim", 0), "0000"), 3, 2) & "</txtHorFim_" & Trim(gFunMostra(RSWeb, "Seq", 0)) & "_" & Trim(gFunMostra(RSWeb, "Weekday", 0)) & ">"
                    End While
                    RSWeb.Close()
                End If
            End If
            '
            sXML = sXML & "</user>"
            '
            sCmd = "SELECT * FROM AgeHoras WHERE Salao = '" & gFunPegaParametroSQL(DB, "gSalaoCorr", "") & "' AND CodProf = '000' "
            ' The rows stored under CodProf '000' are written after </user>, whether or not a code
            ' was given. Their names carry only the weekday, as in txtHorIni3, with no Seq. The
            ' times are shown with the same four-digit "HH:MM" split.
            If modDB.gSubOpenDynaset(DB, sCmd, RSWeb) = True Then
                While RSWeb.Read = True
                    sXML = sXML & "<txtHorIni" & Trim(gFunMostra(RSWeb, "Weekday", 0)) & ">" & Mid$(Format(gFunMostra(RSWeb, "HorIni", 0), "0000"), 1, 2) & ":" & Mid$(Format(gFunMostra(RSWeb, "HorIni", 0), "0000"), 3, 2) & "</txtHorIni" & Trim(gFunMostra(RSWeb, "Weekday", 0)) & ">"
                    sXML = sXML & "<txtHorFim" & Trim(gFunMostra(RSWeb, "Weekday", 0)) & ">" & Mid$(Format(gFunMostra(RSWeb, "HorFim", 0), "0000"), 1, 2) & ":" & Mid$(Format(gFunMostra(RSWeb, "HorFim", 0), "0000"), 3, 2) & "</txtHorFim" & Trim(gFunMostra(RSWeb, "Weekday", 0)) & ">"
                End While
                RSWeb.Close()
            End If
            '
            '
            sXML = sXML & "<HICDCARGO>"
            '
            sCmd = ""
            '
            sCmd = sCmd & "select "
            ' All HICDCARGO rows are read, with no salon filter. Before them, the list gets a
            ' fixed first item with id 0 and the text "nenhum", so it has at least one entry even
            ' when the query fails or returns nothing.
            sCmd = sCmd & "   * "
            sCmd = sCmd & "from "
            sCmd = sCmd & "   HICDCARGO "
            '
            sXML = sXML & "<item_HICDCARGO id=""" & Trim(0) & """>"
            '
            sXML = sXML & HttpUtility.HtmlEncode("nenhum")
            '
            sXML = sXML & "</item_HICDCARGO>"
            '
            If modDB.gSubOpenDynaset(DB, sCmd, RSWeb) = True Then
                While RSWeb.Read = True
                    ' The id attribute comes from SeqReg and is only trimmed, not encoded. The
                    ' visible text NomCar is HTML-encoded.
                    sXML = sXML & "<item_HICDCARGO id=""" & Trim(modDB.gFunMostra(RSWeb, "SeqReg", "")) & """>"
                    sXML = sXML & HttpUtility.HtmlEncode(modDB.gFunMostra(RSWeb, "NomCar", ""))
                    sXML = sXML & "</item_HICDCARGO>"
                End While
                RSWeb.Close()
            End If
            '
            sXML = sXML & "</HICDCARGO>"
            '
            ' Equipes de Produção
            sXML = sXML & "<HIEQUIPE>"
            '
            sCmd = ""
            ' Only rows of the current salon with FlagProf 'P' are listed. As with the role list,
            ' a fixed "nenhum" item is written first, here with id "000".
            sCmd = sCmd & "SELECT "
            sCmd = sCmd & "   CODIGO, "
            sCmd = sCmd & "   NOME "
            sCmd = sCmd & "FROM "
            sCmd = sCmd & "   HICDFUNC "
            sCmd = sCmd & "WHERE "
            sCmd = sCmd & "   SALAO = '" & gFunPegaParametroSQL(DB, "gSalaoCorr", "") & "' AND "
            sCmd = sCmd & "   FlagProf = 'P' "
            '
            sXML = sXML & "<item_HIEQUIPE id=""000"">"
            sXML = sXML & HttpUtility.HtmlEncode("nenhum")
            sXML = sXML & "</item_HIEQUIPE>"
            '
            If modDB.gSubOpenDynaset(DB, sCmd, RSWeb) = True Then
                While RSWeb.Read = True
                    sXML = sXML & "<item_HIEQUIPE id=""" & Trim(modDB.gFunMostra(RSWeb, "CODIGO", "")) & """>"
                    sXML = sXML & HttpUtility.HtmlEncode(modDB.gFunMostra(RSWeb, "NOME", ""))
                    sXML = sXML & "</item_HIEQUIPE>"
                End While
                RSWeb.Close()
            End If
            '
            sXML = sXML & "</HIEQUIPE>"
            '
            ' GRUPO DE ELRADEX
            '
            If sCodigo <> "" Then
                ' The LEFT JOIN keeps every TabGrpElradex row. FlaMarca is 1 when HIFUNSER has a
                ' row for this salon, this code and that group, and 0 otherwise. In the 0 case,
                ' HIFUNSER.Comissao comes back NULL.
                sCmd = ""
                sCmd = sCmd & "SELECT "
                sCmd = sCmd & "   TabGrpElradex.CodGrp, "
                sCmd = sCmd & "   TabGrpElradex.DesGrp, "
                sCmd = sCmd & "   HIFUNSER.Comissao, "
                sCmd = sCmd & "   CASE WHEN HIFUNSER.SALAO IS NULL THEN 0 ELSE 1 END AS FlaMarca "
                sCmd = sCmd & "FROM "
                sCmd = sCmd & "   TabGrpElradex "
                sCmd = sCmd & "   LEFT JOIN HIFUNSER "
                sCmd = sCmd & "      ON HIFUNSER.Salao  = '" & gFunPegaParametroSQL(DB, "gSalaoCorr", "") & "' AND "
                sCmd = sCmd & "         HIFUNSER.Codigo = '" & Replace(sCodigo, "'", "''") & "'    AND "
                sCmd = sCmd & "         HIFUNSER.CodPrd = TabGrpElradex.CodGrp "
                sCmd = sCmd & "ORDER BY "
                sCmd = sCmd & "    TabGrpElradex.CODPRD "
            Else
                ' With no code, both Comissao and FlaMarca are constant zeros. The columns keep
                ' the same names as the joined query, so one reading loop serves both cases.
                sCmd = ""
                sCmd = sCmd & "SELECT "
                sCmd = sCmd & "   TabGrpElradex.CodGrp, "
                sCmd = sCmd & "   TabGrpElradex.DesGrp, "
                sCmd = sCmd & "   0 AS Comissao, "
                sCmd = sCmd & "   0 AS FlaMarca "
                sCmd = sCmd & "FROM "
                sCmd = sCmd & "   TabGrpElradex "
                sCmd = sCmd & "ORDER BY "
                sCmd = sCmd & "    TabGrpElradex.CODPRD "
            End If
            sXML = sXML & "<GrpElradex>"
            If modDB.gSubOpenDynaset(DB, sCmd, RSWeb) = True Then
                While RSWeb.Read = True
                    sXML = sXML & "<item_GrpElradex>"
                    sXML = sXML & "<CodGrp>" & _
                                  HttpUtility.HtmlEncode(modDB.gFunMostra(RSWeb, "CodGrp", "")) & _
                                   "</CodGrp>"
                    sXML = sXML & "<DesGrp>" & _
                                  HttpUtility.HtmlEncode(modDB.gFunMostra(RSWeb, "DesGrp", "")) & _
                                  "</DesGrp>"

                    ' <Comissao> is left out when the value read is 0. A group can therefore carry
                    ' FlaMarca 1 and still have no <Comissao> element if its stored commission is
                    ' zero.
                    If modDB.gFunMostra(RSWeb, "Comissao", 0) <> 0 Then
                        sXML = sXML & "<Comissao>" & _
                                      Format(modDB.gFunMostra(RSWeb, "Comissao", 0), "0.00") & _
                                      "</Comissao>"
                    End If

                    ' FlaMarca is always written, as 0 or 1 from the CASE or the constant column.
                    sXML = sXML & "<FlaMarca>" & Trim(modDB.gFunMostra(RSWeb, "FlaMarca", 0)) & "</FlaMarca>"
                    sXML = sXML & "</item_GrpElradex>"
                End While
                RSWeb.Close()
            End If
            sXML = sXML & "</GrpElradex>"
            '
            '
            ' Áreas e Habilidades
            '
            If sCodigo <> "" Then
                ' Activities are taken from SegAtivCab, limited to rows with a CodHie and sorted
                ' by CodHie and then SeqReg. FlaMarca is 1 when SegHabilCab links that activity
                ' (SeqSer = SeqReg) to this salon and code. If several SegHabilCab rows match the
                ' same activity, that activity appears once for each match.
                sCmd = ""
                '
                sCmd = sCmd & "SELECT "
                sCmd = sCmd & "   A.SeqReg, "
                sCmd = sCmd & "   A.NomAtv, "
                sCmd = sCmd & "   A.CodAtv, "
                sCmd = sCmd & "   A.CodHie, "
                sCmd = sCmd & "   CASE "
                sCmd = sCmd & "      WHEN B.SeqSer IS NOT NULL THEN 1 "
                sCmd = sCmd & "      ELSE 0  "
                sCmd = sCmd & "   END AS FlaMarca "
                sCmd = sCmd & "FROM  "
                sCmd = sCmd & "   SegAtivCab A "
                sCmd = sCmd & "   LEFT JOIN SegHabilCab B "
                sCmd = sCmd & "      ON B.SeqSer = A.SeqReg AND "
                sCmd = sCmd & "         B.Salao = '" & gFunPegaParametroSQL(DB, "gSalaoCorr", "") & "' AND "
                sCmd = sCmd & "         B.CodUsu = '" & Replace(sCodigo, "'", "''") & "' "
                sCmd = sCmd & "WHERE "
                sCmd = sCmd & "   A.CodHie IS NOT NULL "
                sCmd = sCmd & "order by "
                sCmd = sCmd & "   A.CodHie, "
                sCmd = sCmd & "   A.SeqReg "
                '
            Else
                '
                sCmd = ""
                '
                sCmd = sCmd & "SELECT "
                ' The variant without a code lists the same activities in the same order, all
                ' unmarked.
                sCmd = sCmd & "   A.SeqReg, "
                sCmd = sCmd & "   A.NomAtv, "
                sCmd = sCmd & "   A.CodAtv, "
                sCmd = sCmd & "   A.CodHie, "
                sCmd = sCmd & "   0 AS FlaMarca "
                sCmd = sCmd & "FROM  "
                sCmd = sCmd & "   SegAtivCab A "
                sCmd = sCmd & "WHERE "
                sCmd = sCmd & "   A.CodHie IS NOT NULL "
                sCmd = sCmd & "order by "
                sCmd = sCmd & "   A.CodHie, "
                sCmd = sCmd & "   A.SeqReg "
                '
            End If
            sXML = sXML & "<SegAtivCab>"
            If modDB.gSubOpenDynaset(DB, sCmd, RSWeb) = True Then
                While RSWeb.Read = True
                    sXML = sXML & "<item_SegAtivCab>"
                    ' Only SeqReg, NomAtv, CodHie and FlaMarca are written. CodAtv is selected but
                    ' not put into the XML.
                    sXML = sXML & "<SeqReg>" & Trim(modDB.gFunMostra(RSWeb, "SeqReg", 0)) & "</SeqReg>"
                    sXML = sXML & "<NomAtv>" & _
                                  HttpUtility.HtmlEncode(modDB.gFunMostra(RSWeb, "NomAtv", "")) & _
                                  "</NomAtv>"
                    sXML = sXML & "<CodHie>" & _
                                  HttpUtility.HtmlEncode(modDB.gFunMostra(RSWeb, "CodHie", "")) & _
                                  "</CodHie>"
                    sXML = sXML & "<FlaMarca>" & Trim(modDB.gFunMostra(RSWeb, "FlaMarca", 0)) & "</FlaMarca>"
                    sXML = sXML & "</item_SegAtivCab>"
                End While
                RSWeb.Close()
            End If
            sXML = sXML & "</SegAtivCab>"
            '
            POST_XML(sXML)
            ' The connection is closed after the XML has been handed to POST_XML.
            DB.Close()
        Else
            ' On failure, the text from gsErro is added to the session message, and the return URL
            ' is set to the default page before the error display runs. No XML is produced on this
            ' path.
            Session("Message") = "Erro ao abrir BD: " & modDB.gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

End Class
