Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class servcomanda
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Deletes one schedule entry picked by the SeqReg query value. A vTipo of "A" or "S" targets
    ''' AgeCliente, and any other value, including an empty one, targets AgeFolga. The result goes
    ''' back as an empty XML body or as an alert.
    ''' </summary>
    Public Sub AGE_ExcluiAgeCli()
        Dim CnEx As New SqlConnection
        Dim iSeq As Integer
        Dim sRet As String
        Dim sQuery As String
        Dim rsRet As SqlDataReader = Nothing
        Dim sTemp As String
        Dim sDesc As String
        Dim sProg As String
        sRet = ""
        sDesc = ""
        sProg = ""

        sTemp = Request.QueryString("vTipo")


        ' Val yields 0 for a missing or non-numeric SeqReg, so such a request stops here before
        ' any connection is opened.
        iSeq = Val(Request.QueryString("SeqReg"))

        If iSeq = 0 Then
            Call POST_SubMostraAlerta("Agendamento inválido", "")
            Exit Sub
        End If


        'Abre BD especifico
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), CnEx) Then

            ' Only type "A" checks the open-order flag and writes a log entry; type "S" goes
            ' straight to the delete built below.
            If sTemp = "A" Or sTemp = "S" Then

                'Atualiza Agendamento cliente
                If sTemp = "A" Then

                    sQuery = ""
                    sQuery += "SELECT "
                    sQuery += "   A.*, "
                    sQuery += "   B.NOME AS NomFunc "
                    sQuery += "FROM "
                    sQuery += "   AgeCliente A "
                    sQuery += "   LEFT JOIN HICDFUNC B "
                    sQuery += "      ON B.SALAO = A.SALAO AND "
                    sQuery += "         B.CODIGO = A.CodProf "
                    sQuery += "WHERE "
                    ' This lookup filters by SeqReg alone, while the DELETE below also restricts
                    ' the row to the current salon in gSalaoCorr.
                    sQuery += "   A.SeqReg  = " & Trim(iSeq) & " "

                    If gSubOpenDynaset(CnEx, sQuery, rsRet) Then
                        If rsRet.Read Then

                            ' A non-zero FlaAberto means an order was already opened for this
                            ' appointment, so the delete is refused. The reader and connection are
                            ' closed before leaving.
                            If gFunMostra(rsRet, "FlaAberto", 0) <> 0 Then
                                Call POST_SubMostraAlerta("Este agendamento não pode ser excluida pois já foi aberto a Comanda para ele", "")
                                rsRet.Close()
                                CnEx.Close()
                                Exit Sub
                            End If

                            iSeq = gFunMostra(rsRet, "SeqReg", 0)

                            'Gravacao log
                            sDesc = "Cli: " + gFunTrataAspa(gFunMostra(rsRet, "NomCli", "")) + " Fone:(" + gFunTrataAspa(gFunMostra(rsRet, "NumDDD", "")) + ")" + gFunTrataAspa(gFunMostra(rsRet, "NumTel", "")) + " Data: " + Format(gFunMostra(rsRet, "Data", ""), "dd/MM/yyyy") + " Hora: " + gFunMostra(rsRet, "HORA", "") + " Prof: " + gFunMostra(rsRet, "NomFunc", "")
                            ' The log helper's result is collected as SQL text and executed below,
                            ' before the delete. It stays empty when no row was read, so nothing
                            ' is logged then.
                            sProg = ""
                            sProg += gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "AgeCliente", "DEL", sDesc, "", iSeq)
                        End If
                        rsRet.Close()
                    End If

                    'Atualiza dados FISICAMENTE
                    If sProg <> "" Then
                        Call gSubExecutaSQL(CnEx, sProg)
                    End If
                End If


                ' Str of a positive integer adds a leading space, which is harmless inside the SQL
                ' text.
                sQuery = ""
                sQuery += "DELETE "
                sQuery += "   AgeCliente "
                sQuery += "WHERE "
                sQuery += "   SALAO  = '" & gSalaoCorr & "' AND "
                sQuery += "   SeqReg = " & Str(iSeq) & " "

            Else

                sQuery = ""
                sQuery += "DELETE "
                sQuery += "   AgeFolga "
                sQuery += "WHERE "
                sQuery += "   Salao  = '" & gSalaoCorr & "' AND "
                sQuery += "   SeqReg = " & Str(iSeq) & " "

            End If


            ' Runs whichever DELETE was built. Success posts the empty sRet as XML, and failure
            ' shows an alert carrying gsErro.
            If gSubExecutaSQL(CnEx, sQuery) = False Then
                Call POST_SubMostraAlerta(gFunRetHTML("Erro na Exclusão do agendamento:" & gsErro), "")
            Else
                Call POST_XML(sRet)
            End If

            CnEx.Close()
        Else
            ' When the database cannot be opened, the message and return URL are left in the
            ' session for the error page.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            Call POST_SubMostraErro()
        End If

    End Sub
End Class
