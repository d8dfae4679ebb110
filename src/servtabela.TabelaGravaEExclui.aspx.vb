#Region "Imports"
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
#End Region

Partial Public Class servtabela
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Saves one row of the auxiliary table named by the query-string field Tabela. It answers
    ''' through POST_XML with &lt;SeqReg&gt;key&lt;/SeqReg&gt;, the key that TAB_Exclui and later
    ''' saves expect back. A SeqReg whose Val is not 0 means update; otherwise it means insert.
    ''' Every failed step shows an alert, closes the connection and leaves without calling POST_XML.
    ''' A Tabela matching no branch still answers, with an empty result.
    ''' </summary>
    Public Sub TAB_Grava()
        Dim cn As New SqlConnection
        Dim sResult As String

        sResult = ""

        ' The connection is opened with the credentials kept in Session. If that fails, the
        ' message and a return URL are put in Session for POST_SubMostraErro, and no XML is sent.
        If gSubAbreDatabase(CStr(Session("UserDB")), CStr(Session("Password")), cn) Then
            Dim rrsMST As SqlDataReader = Nothing
            Dim sSQL As String
            Dim sSeqReg As String
            sSeqReg = Request.QueryString("SeqReg")
            If Request.QueryString("Tabela") = "HICDCARGO" Then
                ' Val reads the leading number of SeqReg, so an empty, missing or non-numeric
                ' value gives 0 and takes the insert branch, while "12" updates row 12.
                If Val(sSeqReg) <> 0 Then
                    'Atualizar
                    sSQL = ""
                    sSQL = sSQL & "UPDATE "
                    sSQL = sSQL & "   HICDCARGO "
                    sSQL = sSQL & "SET "
                    sSQL = sSQL & "   NomCar = '" & gFunTrataAspa(Request.QueryString("NomCar")) & "' ,"
                    ' Str(Val(...)) turns a missing CodOrd into 0 and writes a period as decimal
                    ' separator whatever the server culture, so the number stays valid in the SQL
                    ' text.
                    sSQL = sSQL & "   CodOrd = " & Str(Val(Request.QueryString("CodOrd"))) & " "
                    sSQL = sSQL & "WHERE "
                    ' Trim(Val(sSeqReg)) rebuilds the key from its numeric part, so " 12x" becomes
                    ' 12; the same form is echoed back in the result.
                    sSQL = sSQL & "   SeqReg = " & Trim(Val(sSeqReg)) & " "
                    If Not gSubExecutaSQL(cn, sSQL) Then
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        cn.Close()
                        Exit Sub
                    End If
                    sResult &= "<SeqReg>" & Trim(Val(sSeqReg)) & "</SeqReg>"
                Else
                    'Inserir
                    sSQL = ""
                    sSQL = sSQL & "INSERT INTO HICDCARGO (NomCar, CodOrd) "
                    sSQL = sSQL & "VALUES "
                    sSQL = sSQL & "( "
                    sSQL = sSQL & "  '" & gFunTrataAspa(Request.QueryString("NomCar")) & "', "
                    sSQL = sSQL & "   " & Str(Val(Request.QueryString("CodOrd"))) & " "
                    sSQL = sSQL & ") "
                    ' The insert and the EXEC go in one batch so that @@IDENTITY still holds the
                    ' identity of the row just inserted when it is handed to GravaControle.
                    sSQL = sSQL & "EXEC GravaControle @Identidade = @@IDENTITY "
                    If Not gSubExecutaSQL(cn, sSQL) Then
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        cn.Close()
                        Exit Sub
                    End If
                    ' @@SPID names the session of cn, so this query must run on the same
                    ' connection as the insert batch to find the row for this save. If it returns
                    ' no row, the answer carries no SeqReg element.
                    sSQL = "Select Identidade from SysControle Where SPID = @@SPID "
                    If gSubOpenDynaset(cn, sSQL, rrsMST) Then
                        If rrsMST.Read Then
                            sResult &= "<SeqReg>" & Trim(gFunMostra(rrsMST, "Identidade", 0)) & "</SeqReg>"
                        End If
                        rrsMST.Close()
                    End If
                End If
            ElseIf Request.QueryString("Tabela") = "HIESTAC" Then
                ' HIESTAC is keyed by HORA, and SeqReg carries that time as HHMM, e.g. "0830" for
                ' "08:30". Val("0000") is 0, so midnight is tested by text to keep it on the
                ' update path instead of the insert.
                If Val(sSeqReg) <> 0 OrElse Trim(sSeqReg) = "0000" Then
                    ' The duplicate check runs only when the hour is being changed. HORA "09:15"
                    ' against SeqReg "0830" differs from "08:30", so the new hour must not exist
                    ' yet before the row is renamed.
                    If Request.QueryString("HORA") <> Mid(Request.QueryString("SeqReg"), 1, 2) & ":" & Mid(Request.QueryString("SeqReg"), 3, 2) Then
                        sSQL = "SELECT * FROM HIESTAC WHERE HORA = '" & gFunTrataAspa(Request.QueryString("HORA")) & "' "
                        If gSubOpenDynaset(cn, sSQL, rrsMST) Then
                            If rrsMST.Read Then
                                rrsMST.Close()
                                POST_SubMostraAlerta("Já existe este horário cadastrado", "")
                                cn.Close()
                                Exit Sub
                            End If
                            rrsMST.Close()
                        End If
                    End If
                    'Atualizar
                    sSQL = ""
                    sSQL = sSQL & "UPDATE "
                    sSQL = sSQL & "   HIESTAC "
                    sSQL = sSQL & "SET "
                    sSQL = sSQL & "   HORA = '" & gFunTrataAspa(Request.QueryString("HORA")) & "' ,"
                    sSQL = sSQL & "   VALOR = " & Str(gFunVal(Request.QueryString("VALOR"))) & " "
                    sSQL = sSQL & "WHERE "
                    ' The old row is found by the hour rebuilt from SeqReg, since HORA in the
                    ' query string already holds the new value.
                    sSQL = sSQL & "   HORA = '" & gFunTrataAspa(Mid(Request.QueryString("SeqReg"), 1, 2)) & ":" & gFunTrataAspa(Mid(Request.QueryString("SeqReg"), 3, 2)) & "' "
                    If Not gSubExecutaSQL(cn, sSQL) Then
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        cn.Close()
                        Exit Sub
                    End If
                    ' The new key is HORA with its colon dropped, taking characters 1-2 and 4-5,
                    ' so it assumes the HH:MM layout; "09:15" answers 0915.
                    sResult &= "<SeqReg>" & Mid(Request.QueryString("HORA"), 1, 2) & Mid(Request.QueryString("HORA"), 4, 2) & "</SeqReg>"
                Else
                    'Inserir
                    sSQL = "SELECT * FROM HIESTAC WHERE HORA = '" & gFunTrataAspa(Request.QueryString("HORA")) & "' "
                    ' An insert is refused when the hour already exists, since no identity is used
                    ' here and HORA alone identifies the row.
                    If gSubOpenDynaset(cn, sSQL, rrsMST) Then
                        If rrsMST.Read Then
                            rrsMST.Close()
                            POST_SubMostraAlerta("Já existe este horário cadastrado", "")
                            cn.Close()
                            Exit Sub
                        End If
                        rrsMST.Close()
                    End If
                    sSQL = ""
                    sSQL = sSQL & "INSERT INTO HIESTAC (HORA, VALOR) "
                    sSQL = sSQL & "VALUES "
                    sSQL = sSQL & "( "
                    sSQL = sSQL & "  '" & gFunTrataAspa(Request.QueryString("HORA")) & "', "
                    sSQL = sSQL & "   " & Str(gFunVal(Request.QueryString("VALOR"))) & " "
                    sSQL = sSQL & ") "
                    If Not gSubExecutaSQL(cn, sSQL) Then
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        cn.Close()
                        Exit Sub
                    End If
                    sResult &= "<SeqReg>" & Mid(Request.QueryString("HORA"), 1, 2) & Mid(Request.QueryString("HORA"), 4, 2) & "</SeqReg>"
                End If
            ElseIf Request.QueryString("Tabela") = "StTipPreco" Then
                If Val(sSeqReg) <> 0 Then
                    'Atualizar
                    sSQL = ""
                    sSQL = sSQL & "UPDATE "
                    sSQL = sSQL & "   StTipPreco "
                    sSQL = sSQL & "SET "
                    sSQL = sSQL & "   NomPre = '" & gFunTrataAspa(Request.QueryString("NomPre")) & "' "
                    sSQL = sSQL & "WHERE "
                    sSQL = sSQL & "   SeqReg = " & Trim(Val(sSeqReg)) & " "

                    ' Both UPDATEs run as one batch, and each fragment ends with a space so the
                    ' two statements stay apart when concatenated. The Stpreco row shares the key:
                    ' its SeqPre equals the StTipPreco SeqReg.
                    sSQL = sSQL & "UPDATE "
                    sSQL = sSQL & "   Stpreco "
                    sSQL = sSQL & "SET "
                    ' The factor is the multiplier left after the discount percentage: PercDesc 15
                    ' gives (100 - 15) / 100 = 0.85, and PercDesc 0 gives 1.
                    sSQL = sSQL & "   FatorMult = " & Str((100 - gFunVal(Request.QueryString("PercDesc"))) / 100) & " "
                    sSQL = sSQL & "WHERE "
                    sSQL = sSQL & "   SeqPre = " & Trim(Val(sSeqReg)) & " "

                    If Not gSubExecutaSQL(cn, sSQL) Then
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        cn.Close()
                        Exit Sub
                    End If
                    sResult &= "<SeqReg>" & Trim(Val(sSeqReg)) & "</SeqReg>"
                Else
                    'Inserir
                    sSQL = ""
                    sSQL = sSQL & "INSERT INTO StTipPreco (NomPre) VALUES ('" & gFunTrataAspa(Request.QueryString("NomPre")) & "') "
                    sSQL = sSQL & "EXEC GravaControle @Identidade = @@IDENTITY "
                    ' SeqPre is taken from @@IDENTITY. This links the Stpreco row to the new
                    ' StTipPreco row only while nothing run between them, GravaControle included,
                    ' inserts into a table with an identity column.
                    sSQL = sSQL & "INSERT INTO Stpreco (SeqPre, FatorMult) VALUES (@@IDENTITY, " & Str((100 - gFunVal(Request.QueryString("PercDesc"))) / 100) & ") "
                    If Not gSubExecutaSQL(cn, sSQL) Then
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        cn.Close()
                        Exit Sub
                    End If
                    sSQL = "Select Identidade from SysControle Where SPID = @@SPID "
                    If gSubOpenDynaset(cn, sSQL, rrsMST) Then
                        If rrsMST.Read Then
                            sResult &= "<SeqReg>" & Trim(gFunMostra(rrsMST, "Identidade", 0)) & "</SeqReg>"
                        End If
                        rrsMST.Close()
                    End If
                End If
            ElseIf Request.QueryString("Tabela") = "FinCtaBanco" Then
                ' Same update-or-insert pattern as HICDCARGO, with all four columns sent as quoted
                ' text.
                If Val(sSeqReg) <> 0 Then
                    'Atualizar
                    sSQL = ""
                    sSQL = sSQL & "UPDATE "
                    sSQL = sSQL & "   FinCtaBanco "
                    sSQL = sSQL & "SET "
                    sSQL = sSQL & "   CodBanco = '" & gFunTrataAspa(Request.QueryString("CodBanco")) & "' ,"
                    sSQL = sSQL & "   CodAge = '" & gFunTrataAspa(Request.QueryString("CodAge")) & "' ,"
                    sSQL = sSQL & "   CodCta = '" & gFunTrataAspa(Request.QueryString("CodCta")) & "' ,"
                    sSQL = sSQL & "   DesCta = '" & gFunTrataAspa(Request.QueryString("DesCta")) & "' "
                    sSQL = sSQL & "WHERE "
                    sSQL = sSQL & "   SeqReg = " & Trim(Val(sSeqReg)) & " "
                    If Not gSubExecutaSQL(cn, sSQL) Then
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        cn.Close()
                        Exit Sub
                    End If
                    sResult &= "<SeqReg>" & Trim(Val(sSeqReg)) & "</SeqReg>"
                Else
                    'Inserir
                    sSQL = ""
                    sSQL = sSQL & "INSERT INTO FinCtaBanco (CodBanco, CodAge, CodCta, DesCta) "
                    sSQL = sSQL & "VALUES "
                    sSQL = sSQL & "( "
                    sSQL = sSQL & "  '" & gFunTrataAspa(Request.QueryString("CodBanco")) & "', "
                    sSQL = sSQL & "  '" & gFunTrataAspa(Request.QueryString("CodAge")) & "', "
                    sSQL = sSQL & "  '" & gFunTrataAspa(Request.QueryString("CodCta")) & "', "
                    sSQL = sSQL & "  '" & gFunTrataAspa(Request.QueryString("DesCta")) & "' "
                    sSQL = sSQL & ") "
                    sSQL = sSQL & "EXEC GravaControle @Identidade = @@IDENTITY "
                    If Not gSubExecutaSQL(cn, sSQL) Then
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        cn.Close()
                        Exit Sub
                    End If
                    sSQL = "Select Identidade from SysControle Where SPID = @@SPID "
                    If gSubOpenDynaset(cn, sSQL, rrsMST) Then
                        If rrsMST.Read Then
                            sResult &= "<SeqReg>" & Trim(gFunMostra(rrsMST, "Identidade", 0)) & "</SeqReg>"
                        End If
                        rrsMST.Close()
                    End If
                End If
            ElseIf Request.QueryString("Tabela") = "StFamilia" Then
                ' StFamilia is keyed by the text code CodFam, yet the branch still tests Val, so a
                ' code whose numeric value is 0 takes the insert path.
                If Val(sSeqReg) <> 0 Then
                    'Atualizar
                    sSQL = ""
                    sSQL = sSQL & "UPDATE "
                    sSQL = sSQL & "   StFamilia "
                    sSQL = sSQL & "SET "
                    sSQL = sSQL & "   Descricao = '" & gFunTrataAspa(Request.QueryString("Descricao")) & "' "
                    sSQL = sSQL & "WHERE "
                    ' The WHERE compares the trimmed SeqReg as text, so its leading zeros must
                    ' match the stored code.
                    sSQL = sSQL & "   CodFam = '" & gFunTrataAspa(Trim(sSeqReg)) & "' "
                    If Not gSubExecutaSQL(cn, sSQL) Then
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        cn.Close()
                        Exit Sub
                    End If
                    sResult &= "<SeqReg>" & Trim(sSeqReg) & "</SeqReg>"
                Else
                    'Inserir
                    Dim sCodFam As String
                    sCodFam = ""
                    ' The next code is the highest existing one plus 1, padded with zeros to the
                    ' length of the parameter gParCodigoFamilia. With MAX "007" and a
                    ' three-character parameter, Val gives 7, plus 1 is 8, and Format(8, "000")
                    ' gives "008". An empty parameter gives an empty format and no padding.
                    sSQL = "SELECT MAX(Codfam) AS CodFam FROM StFamilia "
                    If gSubOpenDynaset(cn, sSQL, rrsMST) Then
                        If rrsMST.Read Then
                            sCodFam = Format(Val(gFunMostra(rrsMST, "CodFam", "")) + 1, New String("0"c, Len(gFunPegaParametro("gParCodigoFamilia", ""))))
                        Else
                            sCodFam = Format(1, New String("0"c, Len(gFunPegaParametro("gParCodigoFamilia", ""))))
                        End If
                        rrsMST.Close()
                    Else
                        ' Unlike the identity-keyed tables, a failed MAX read stops the save here,
                        ' since no code could be built.
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        cn.Close()
                        Exit Sub
                    End If
                    sSQL = ""
                    sSQL = sSQL & "INSERT INTO StFamilia (CodFam, Descricao) "
                    sSQL = sSQL & "VALUES "
                    sSQL = sSQL & "( "
                    sSQL = sSQL & "  '" & sCodFam & "', "
                    sSQL = sSQL & "  '" & gFunTrataAspa(Request.QueryString("Descricao")) & "' "
                    sSQL = sSQL & ") "
                    If Not gSubExecutaSQL(cn, sSQL) Then
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        cn.Close()
                        Exit Sub
                    End If
                    sResult &= "<SeqReg>" & Trim(sCodFam) & "</SeqReg>"
                End If
            End If
            ' Reached only when every step of the chosen branch succeeded; the connection is
            ' closed after the answer is written.
            POST_XML(sResult)
            cn.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

    'Deletes the row of the auxiliary table (Tabela, SeqReg) that TAB_Grava, TAB_GravaCartao or TAB_GravaGrupo writes.
    Public Sub TAB_Exclui()
        Dim cn As New SqlConnection
        ' The key arrives in the same form TAB_Grava answers with: a number, an HHMM time, or a
        ' text code.
        Dim sSeqReg As String = Trim(Request.QueryString("SeqReg"))
        ' By default the key is numeric: Val("12") is the Double 12, which AddWithValue sends as a
        ' float parameter for the numeric key columns.
        Dim vChave As Object = Val(sSeqReg)
        Dim sSQL As String = ""
        ' A Tabela not listed leaves sSQL empty, so nothing is deleted and an empty XML answer is
        ' still sent.
        Select Case Request.QueryString("Tabela")
            Case "HICDCARGO" : sSQL = "DELETE HICDCARGO WHERE SeqReg = @Chave "
            Case "FinCtaBanco" : sSQL = "DELETE FinCtaBanco WHERE SeqReg = @Chave "
            ' Each case that spans several tables deletes the dependent rows first and the row of
            ' the named table last, all in one command with the single @Chave parameter.
            Case "StTipPreco" : sSQL = "DELETE Stpreco WHERE SeqPre = @Chave DELETE StTipPreco WHERE SeqReg = @Chave "
            ' The HHMM key is turned back into the stored hour: "0830" becomes "08:30".
            Case "HIESTAC" : sSQL = "DELETE HIESTAC WHERE HORA = @Chave " : vChave = Mid(sSeqReg, 1, 2) & ":" & Mid(sSeqReg, 3, 2)
            ' StFamilia and TabGrpElradex keep the trimmed text, so the leading zeros of the code
            ' are preserved.
            Case "StFamilia" : sSQL = "DELETE StFamilia WHERE CodFam = @Chave " : vChave = sSeqReg
            Case "TabCartao" : sSQL = "DELETE TabParcela WHERE Tipo = 'C' AND Codigo = @Chave DELETE SysOpCartDep WHERE SeqCar = @Chave DELETE SysOpCartao WHERE SeqReg = @Chave DELETE TabCartao WHERE CodCart = @Chave "
            ' For TabCartEle the SysOpCartao and SysOpCartDep rows are keyed by the code plus 100,
            ' whereas TabCartao uses the code itself. Key 3 deletes those rows at 103, then
            ' TabCartEle row 3.
            Case "TabCartEle" : sSQL = "DELETE SysOpCartDep WHERE SeqCar = @Chave + 100 DELETE SysOpCartao WHERE SeqReg = @Chave + 100 DELETE TabCartEle WHERE CodCart = @Chave "
            Case "TabGrpElradex" : sSQL = "DELETE TabGrpElradex WHERE CodGrp = @Chave " : vChave = sSeqReg
        End Select

        If gSubAbreDatabase(CStr(Session("UserDB")), CStr(Session("Password")), cn) Then
            If sSQL <> "" Then
                Dim vCmd As New SqlCommand(sSQL, cn)
                vCmd.Parameters.AddWithValue("@Chave", vChave)
                ' Only a SqlException is caught: it shows the server's message as an alert and
                ' ends without an XML answer.
                Try
                    vCmd.ExecuteNonQuery()
                Catch ex As SqlException
                    POST_SubMostraAlerta("Erro:" & ex.Message, "")
                    cn.Close()
                    Exit Sub
                End Try
            End If
            POST_XML("")
            cn.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub
End Class
