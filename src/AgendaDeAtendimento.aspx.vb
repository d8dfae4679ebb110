Imports System
Imports System.Data.SqlClient

Partial Public Class servcomanda
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Replaces one professional's special hours for one date in AgeFolga. It first deletes that
    ''' date's rows that are either days off without hours (FlaTrab 0, HorIni null) or working
    ''' intervals (FlaTrab 1). It then inserts the new entries and posts an empty XML reply on
    ''' success. Rows with FlaTrab 0 and a non-null HorIni survive the delete.
    ''' </summary>
    Sub AGE_GravaHoraEsp()

        Dim oConn As New SqlConnection
        Dim sXML As String = ""

        If gSubAbreDatabase(Session("UserDB"), _
                            Session("Password"), _
                            oConn) Then

            Dim sSQL As String = ""
            Dim oRs As SqlDataReader = Nothing

            Dim vHorEsp_Data As String
            Dim vHorEsp_CodProf As String
            Dim vTipoHoraEsp As String

            ' Single quotes are doubled because these values are concatenated into SQL literals;
            ' vTipoHoraEsp is only compared below and never embedded, so it is not escaped.
            vHorEsp_CodProf = Replace(Request.QueryString("vHorEsp_CodProf"), "'", "''")
            vHorEsp_Data = Replace(Request.QueryString("vHorEsp_Data"), "'", "''")

            vTipoHoraEsp = Request.QueryString("cbotipoHoraEsp")
            Dim vHoraIni1, vHoraIni2, vHoraFim1, vHoraFim2 As String

            ' Times arrive as text such as "09:30"; joining characters 1-2 and 4-5 drops the
            ' separator, giving "0930". An empty field gives "".
            vHoraIni1 = Replace(Mid(Request.QueryString("txtHoraIni1"), 1, 2) & Mid(Request.QueryString("txtHoraIni1"), 4, 2), "'", "''")
            vHoraFim1 = Replace(Mid(Request.QueryString("txtHoraFim1"), 1, 2) & Mid(Request.QueryString("txtHoraFim1"), 4, 2), "'", "''")

            vHoraIni2 = Replace(Mid(Request.QueryString("txtHoraIni2"), 1, 2) & Mid(Request.QueryString("txtHoraIni2"), 4, 2), "'", "''")
            vHoraFim2 = Replace(Mid(Request.QueryString("txtHoraFim2"), 1, 2) & Mid(Request.QueryString("txtHoraFim2"), 4, 2), "'", "''")

            Dim vMotivo As String
            vMotivo = Replace(Request.QueryString("txtMotivoEsp"), "'", "''")

            sSQL = ""
            ' The delete is sent as its own statement before the inserts, so saving the same date
            ' again replaces its earlier entries rather than adding beside them.
            sSQL = sSQL & "DELETE"
            sSQL = sSQL & "   AgeFolga "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   SALAO   = '" & gSalaoCorr & "' AND "
            sSQL = sSQL & "   CodProf = '" & vHorEsp_CodProf & "' AND "
            sSQL = sSQL & "   Data    = '" & vHorEsp_Data & "' AND "
            sSQL = sSQL & "   ("
            sSQL = sSQL & "     ("
            sSQL = sSQL & "        FlaTrab = 0 AND "
            sSQL = sSQL & "        HorIni IS NULL "
            sSQL = sSQL & "     ) OR "
            sSQL = sSQL & "     ("
            sSQL = sSQL & "        FlaTrab = 1  "
            sSQL = sSQL & "     ) "
            sSQL = sSQL & "  ) "

            Call gSubExecutaSQL(oConn, sSQL)


            sSQL = ""

            ' When the type is "H", one or two working intervals (FlaTrab 1, no reason) are
            ' stored. Any other value, including a missing parameter, stores a single day off
            ' (FlaTrab 0) with the reason and null hours.
            If vTipoHoraEsp = "H" Then

                Dim vInsert As String
                ' The row is described as "column = value ;" pairs separated by vbNullChar and
                ' passed to gFunInsertUpdate with 0. Its result is appended after "INSERT INTO
                ' AgeFolga".
                vInsert = ""
                vInsert = vInsert & "Salao   = '" & gSalaoCorr & "' ;" & vbNullChar
                vInsert = vInsert & "CodProf = '" & vHorEsp_CodProf & "' ;" & vbNullChar
                vInsert = vInsert & "Data    = '" & vHorEsp_Data & "' ;" & vbNullChar
                vInsert = vInsert & "FlaTrab = 1 ;" & vbNullChar
                vInsert = vInsert & "Motivo  = NULL ;" & vbNullChar
                vInsert = vInsert & "HorIni  = '" & vHoraIni1 & "' ;" & vbNullChar
                vInsert = vInsert & "HorFim  = '" & vHoraFim1 & "' ;" & vbNullChar
                sSQL = sSQL & "INSERT INTO AgeFolga " & _
                              gFunInsertUpdate(vInsert, 0) & " "

                ' The second interval is added only when its start time is filled. Both INSERTs
                ' share one SQL string separated by a space, so they run in the single
                ' gSubExecutaSQL call below.
                If Not vHoraIni2 = "" Then
                    vInsert = ""
                    vInsert = vInsert & "Salao   = '" & gSalaoCorr & "' ;" & vbNullChar
                    vInsert = vInsert & "CodProf = '" & vHorEsp_CodProf & "' ;" & vbNullChar
                    vInsert = vInsert & "Data    = '" & vHorEsp_Data & "' ;" & vbNullChar
                    vInsert = vInsert & "FlaTrab = 1 ;" & vbNullChar
                    vInsert = vInsert & "Motivo  = NULL ;" & vbNullChar
                    vInsert = vInsert & "HorIni  = '" & vHoraIni2 & "' ;" & vbNullChar
                    vInsert = vInsert & "HorFim  = '" & vHoraFim2 & "' ;" & vbNullChar
                    sSQL = sSQL & "INSERT INTO AgeFolga " & _
                                  gFunInsertUpdate(vInsert, 0) & " "
                End If


            Else

                Dim vInsert As String
                vInsert = ""
                vInsert = vInsert & "Salao   = '" & gSalaoCorr & "' ;" & vbNullChar
                vInsert = vInsert & "CodProf = '" & vHorEsp_CodProf & "' ;" & vbNullChar
                vInsert = vInsert & "Data    = '" & vHorEsp_Data & "' ;" & vbNullChar
                vInsert = vInsert & "FlaTrab = 0 ;" & vbNullChar
                vInsert = vInsert & "Motivo  = '" & vMotivo & "' ;" & vbNullChar
                vInsert = vInsert & "HorIni  = NULL ;" & vbNullChar
                vInsert = vInsert & "HorFim  = NULL ;" & vbNullChar
                sSQL = sSQL & "INSERT INTO AgeFolga " & _
                              gFunInsertUpdate(vInsert, 0) & " "

            End If

            ' On failure an alert carrying gsErro is shown instead of the XML reply; the
            ' connection is closed in both cases.
            If gSubExecutaSQL(oConn, sSQL) = False Then
                Call POST_SubMostraAlerta(gFunRetHTML("Erro na gravação do evento:" & gsErro), "")
            Else
                Call POST_XML(sXML)
            End If

            oConn.Close()

        Else

            ' When the database cannot be opened, the message and return URL are left in Session
            ' for POST_SubMostraErro.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            Call POST_SubMostraErro()

        End If

    End Sub

    ''' <summary>
    ''' Deletes one phone number of a client from AgeTel, matching client code, DDD and number. With
    ''' an empty phone nothing is deleted, but the empty XML reply is still posted.
    ''' </summary>
    Private Sub AGE_obj_lstCliente_del()

        Dim oConn As New SqlConnection
        Dim sXML As String = ""

        Dim vCodCli, vTel, vDDD As String
        vTel = Request.QueryString("txtTel")
        vDDD = Request.QueryString("txtDDD")
        vCodCli = Request.QueryString("CodCli")

        If gSubAbreDatabase(Session("UserDB"), _
                            Session("Password"), _
                            oConn) Then

            If Not vTel = "" Then

                ' Numbers shorter than 8 characters are left-padded with zeros: "1234567" becomes
                ' "01234567". Val stops at the first non-digit, so "1234-567" becomes "00001234".
                ' Numbers of 8 or more characters are kept as entered.
                If Len(vTel) < 8 Then
                    vTel = Format(Val(vTel), "00000000")
                End If

                ' The DDD is always normalized to three digits: "11" becomes "011", and an empty
                ' DDD becomes "000".
                vDDD = Format(Val(vDDD), "000")

                Dim sSQL As String
                sSQL = ""

                sSQL = sSQL & "DELETE "
                sSQL = sSQL & "   AgeTel "
                sSQL = sSQL & "WHERE "
                sSQL = sSQL & "   AgeTel.CodCli = @CodCli AND "
                sSQL = sSQL & "   AgeTel.NumDDD = @NumDDD AND "

                ' A 9-digit number also matches its 8-digit form without the first digit. For
                ' example, "912345678" matches either "912345678" or "12345678" (@NumTel2 =
                ' Mid(vTel, 2)).
                If Len(vTel) = 9 Then
                    sSQL = sSQL & "   ("
                    sSQL = sSQL & "      AgeTel.NumTel = @NumTel OR "
                    sSQL = sSQL & "      AgeTel.NumTel = @NumTel2 "
                    sSQL = sSQL & "   ) "
                Else
                    sSQL = sSQL & "   AgeTel.NumTel = @NumTel "
                End If

                Dim oCmd As New SqlCommand(sSQL, oConn)
                ' A missing CodCli is sent as an empty string, so the parameter always carries a
                ' value.
                oCmd.Parameters.AddWithValue("@CodCli", If(vCodCli, ""))
                oCmd.Parameters.AddWithValue("@NumDDD", vDDD)
                oCmd.Parameters.AddWithValue("@NumTel", vTel)
                If Len(vTel) = 9 Then
                    oCmd.Parameters.AddWithValue("@NumTel2", Mid(vTel, 2))
                End If

                Try
                    oCmd.ExecuteNonQuery()
                Catch ex As SqlException

                    ' On a SQL error the alert shows the server message, the connection is closed
                    ' and the method returns without posting XML.
                    Call POST_SubMostraAlerta(gFunRetHTML(ex.Message), "")
                    oConn.Close()
                    Exit Sub

                End Try

            End If

            Call POST_XML(sXML)

            oConn.Close()

        Else

            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            Call POST_SubMostraErro()

        End If

    End Sub

    ''' <summary>
    ''' Looks up clients by DDD and phone and replies with &lt;Clientes&gt; holding one &lt;Item_cli
    ''' id="CodCli"&gt; per match, whose text is the name passed through gFunLowCaseNome and
    ''' gFunRetHTML. Normalization matches the delete method, so a number searched here is matched
    ''' the same way it is deleted.
    ''' </summary>
    Private Sub AGE_obj_txtTel_LostFocus()

        Dim oConn As New SqlConnection
        Dim sXML As String = ""

        Dim vDDD, vTel As String
        vTel = Request.QueryString("txtTel")
        vDDD = Request.QueryString("txtDDD")

        If gSubAbreDatabase(Session("UserDB"), _
                            Session("Password"), _
                            oConn) Then

            Dim oRs As SqlDataReader = Nothing
            Dim fAchou As Boolean = False

            ' The root element is opened before the phone check, so an empty phone yields
            ' "<Clientes></Clientes>".
            sXML = "<Clientes>"

            If Not vTel = "" Then

                If Len(vTel) < 8 Then
                    vTel = Format(Val(vTel), "00000000")
                End If

                vDDD = Format(Val(vDDD), "000")

                Dim sSQL As String
                sSQL = ""

                ' DISTINCT collapses duplicates when a client has both the 8- and 9-digit forms
                ' stored.
                sSQL = sSQL & "SELECT DISTINCT "
                sSQL = sSQL & "   AgeTel.CodCli, "
                sSQL = sSQL & "   StCliente.NomCli "
                sSQL = sSQL & "FROM "
                sSQL = sSQL & "   AgeTel "
                ' The LEFT JOIN keeps phone rows whose client has no StCliente row, so such codes
                ' are still listed.
                sSQL = sSQL & "   LEFT JOIN StCliente  "
                sSQL = sSQL & "     ON StCliente.CodCli = AgeTel.CodCli "
                sSQL = sSQL & "WHERE "
                sSQL = sSQL & "   AgeTel.NumDDD = @NumDDD AND "

                If Len(vTel) = 9 Then
                    sSQL = sSQL & "   ("
                    sSQL = sSQL & "      AgeTel.NumTel = @NumTel OR "
                    sSQL = sSQL & "      AgeTel.NumTel = @NumTel2 "
                    sSQL = sSQL & "   ) "
                Else
                    sSQL = sSQL & "   AgeTel.NumTel = @NumTel "
                End If

                sSQL = sSQL & "ORDER BY "
                sSQL = sSQL & "   StCliente.NomCli "

                Dim oCmd As New SqlCommand(sSQL, oConn)
                oCmd.Parameters.AddWithValue("@NumDDD", vDDD)
                oCmd.Parameters.AddWithValue("@NumTel", vTel)
                If Len(vTel) = 9 Then
                    oCmd.Parameters.AddWithValue("@NumTel2", Mid(vTel, 2))
                End If

                Try
                    oRs = oCmd.ExecuteReader()

                    Do While oRs.Read

                        fAchou = True
                        sXML = sXML + "<Item_cli id=""" + gFunMostra(oRs, "CodCli", "") + """>"
                        sXML = sXML & gFunRetHTML(gFunLowCaseNome(gFunMostra(oRs, "NomCli", "")))
                        sXML = sXML & "</Item_cli>"

                    Loop
                Catch ex As SqlException

                    ' The reader is closed before the alert, and the method returns without
                    ' posting the partial XML.
                    If oRs IsNot Nothing Then
                        oRs.Close()
                    End If
                    Call POST_SubMostraAlerta(gFunRetHTML(ex.Message), "")
                    oConn.Close()
                    Exit Sub

                End Try

                If oRs IsNot Nothing Then
                    oRs.Close()
                End If

            End If

            sXML = sXML & "</Clientes>"
            Call POST_XML(sXML)

            oConn.Close()

        Else

            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            Call POST_SubMostraErro()

        End If
    End Sub

    ''' <summary>
    ''' Replies with an empty XML body and touches no database.
    ''' </summary>
    Private Sub SESSION_OK()
        Call POST_XML("")
    End Sub

    ''' <summary>
    ''' When gParArred is 0.5, the value is rounded to cents and then snapped to a 0.05 step by its
    ''' hundredths digit. Digits 7-9 round to one decimal (12.38 to 12.4). Digits 3-6 give the
    ''' floored tenth plus 0.05 (12.34 to 12.35). Digits 0-2 floor to the tenth (12.32 to 12.3).
    ''' </summary>
    Public Function gFunArredondaSalao(ByVal vValor As Decimal) As Decimal

        If Val(gParArred) = 0.5 Then

            Dim vValorTxt As String
            vValor = Math.Round(vValor, 2, MidpointRounding.AwayFromZero)
            ' "0.00" guarantees two decimals, so the last character is always the hundredths
            ' digit; for example, 12.3 becomes "12.30", giving digit 0.
            vValorTxt = Format(vValor, "0.00")

            If Val(Mid(vValorTxt, Len(vValorTxt), 1)) >= 7 Then
                vValor = Math.Round(vValor, 1)
            ElseIf Val(Mid(vValorTxt, Len(vValorTxt), 1)) >= 3 And Val(Mid(vValorTxt, Len(vValorTxt), 1)) < 7 Then
                ' Int floors toward negative infinity, so negatives move down. For example, -12.32
                ' gives Int(-123.2) = -124, which is -12.4.
                vValor = Int(vValor * 10) / 10 + 0.05
            Else
                vValor = Int(vValor * 10) / 10
            End If
            Return vValor

        Else
            ' Math.Round with two arguments rounds midpoints to even, so 2.345 becomes 2.34. This
            ' differs from the AwayFromZero rounding used in the 0.5 branch.
            Return Math.Round(vValor, 2)
        End If

    End Function

End Class
