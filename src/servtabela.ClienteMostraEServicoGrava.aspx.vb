Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class servtabela
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds one XML reply for the client form. It holds three option lists (price tables and the
    ''' two TabExtend type lists) and then the client row chosen by the SeqReg query value. All of
    ''' it shares one connection opened here and closed at the end, and each value read from the
    ''' database is HTML-encoded before it is appended.
    ''' </summary>
    Public Sub CLI_MostraTela()

        Dim cn As New SqlConnection
        Dim sResultXML As String = ""
        Dim VbSql As String
        Dim VbRs As SqlDataReader = Nothing

        ' On failure the message and a return URL are stored in Session for POST_SubMostraErro to
        ' show; no XML is written and the method returns.
        If Not gSubAbreDatabase(Session("UserDB"), Session("Password"), cn) Then
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            Call POST_SubMostraErro()
            Exit Sub
        End If

        ' Val yields 0 for a missing or non-numeric SeqReg, and 0 skips the client lookup, so the
        ' StCliente element is then sent empty.
        Dim iSeqCli As Integer = Val(Request.QueryString("SeqReg"))

        sResultXML = sResultXML & "<StTipPreco>"

        VbSql = ""
        VbSql = VbSql & "SELECT * FROM StTipPreco ORDER BY NomPre"

        ' A fixed first entry with id 0 labelled NORMAL comes before the table rows, so a client
        ' whose SeqPre is null (turned into 0 by the COALESCE below) still matches an option.
        sResultXML = sResultXML & "<item_cboTabPreco id=" & Chr(34) & (Trim(0)) & Chr(34) & ">"
        sResultXML = sResultXML & System.Web.HttpUtility.HtmlEncode("NORMAL")
        sResultXML = sResultXML & "</item_cboTabPreco>"

        ' The reader is read and closed only when gSubOpenDynaset reports success; on failure the
        ' list holds just the NORMAL entry and the method carries on.
        If gSubOpenDynaset(cn, VbSql, VbRs) Then

            While VbRs.Read

                ' Each option's id attribute carries the row's SeqReg and its text the price table
                ' name, e.g. SeqReg 3 named A becomes <item_cboTabPreco
                ' id="3">A</item_cboTabPreco>.
                sResultXML = sResultXML & "<item_cboTabPreco id=" & Chr(34) & (Trim(gFunMostra(VbRs, "SeqReg", 0))) & Chr(34) & ">"
                sResultXML = sResultXML & System.Web.HttpUtility.HtmlEncode(gFunMostra(VbRs, "NomPre", ""))
                sResultXML = sResultXML & "</item_cboTabPreco>"

            End While

            VbRs.Close()

        End If

        sResultXML = sResultXML & "</StTipPreco>"

        ' ****************************************
        ' TIPO - 1
        ' ****************************************
        sResultXML = sResultXML & "<TabExtend_FlaTipo1>"

        VbSql = ""
        ' Both type lists come from the same TabExtend table, told apart only by NomCampo; the
        ' client query joins this table twice by SeqReg to get the matching descriptions.
        VbSql = VbSql & "SELECT * FROM TabExtend WHERE NomCampo = 'FlaTipo1' "

        ' Same id 0 NORMAL default as the price list, so a FlaTipo1 of 0 selects it.
        sResultXML = sResultXML & "<item_cboTipo1 id=" & Chr(34) & (Trim(0)) & Chr(34) & ">"
        sResultXML = sResultXML & System.Web.HttpUtility.HtmlEncode("NORMAL")
        sResultXML = sResultXML & "</item_cboTipo1>"

        If gSubOpenDynaset(cn, VbSql, VbRs) Then

            While VbRs.Read

                sResultXML = sResultXML & "<item_cboTipo1 id=" & Chr(34) & (Trim(gFunMostra(VbRs, "SeqReg", 0))) & Chr(34) & ">"
                sResultXML = sResultXML & System.Web.HttpUtility.HtmlEncode(gFunMostra(VbRs, "Descricao", ""))
                sResultXML = sResultXML & "</item_cboTipo1>"

            End While

            VbRs.Close()

        End If

        sResultXML = sResultXML & "</TabExtend_FlaTipo1>"

        ' ****************************************
        ' TIPO - 2
        ' ****************************************
        sResultXML = sResultXML & "<TabExtend_FlaTipo2>"

        VbSql = ""
        VbSql = VbSql & "SELECT * FROM TabExtend WHERE NomCampo = 'FlaTipo2' "

        ' Same pattern as the FlaTipo1 list, for the second type field.
        sResultXML = sResultXML & "<item_cboTipo2 id=" & Chr(34) & (Trim(0)) & Chr(34) & ">"
        sResultXML = sResultXML & System.Web.HttpUtility.HtmlEncode("NORMAL")
        sResultXML = sResultXML & "</item_cboTipo2>"

        If gSubOpenDynaset(cn, VbSql, VbRs) Then

            While VbRs.Read

                sResultXML = sResultXML & "<item_cboTipo2 id=" & Chr(34) & (Trim(gFunMostra(VbRs, "SeqReg", 0))) & Chr(34) & ">"
                sResultXML = sResultXML & System.Web.HttpUtility.HtmlEncode(gFunMostra(VbRs, "Descricao", ""))
                sResultXML = sResultXML & "</item_cboTipo2>"

            End While

            VbRs.Close()

        End If

        sResultXML = sResultXML & "</TabExtend_FlaTipo2>"


        ' ****************************************
        ' CADASTRO CLIENTES
        ' ****************************************
        sResultXML = sResultXML & "<StCliente>"

        ' The client lookup runs only for a non-zero SeqReg; otherwise the outer StCliente element
        ' closes with no content.
        If iSeqCli <> 0 Then

            VbSql = ""
            VbSql = VbSql & "SELECT "
            VbSql = VbSql & "   StCliente.CodCli, "
            VbSql = VbSql & "   StCliente.CodCgcCpf, "
            VbSql = VbSql & "   StCliente.FlaProv, "
            VbSql = VbSql & "   StCliente.NomCli, "
            VbSql = VbSql & "   StCliente.EndUf, "
            VbSql = VbSql & "   StCliente.EndCid, "
            VbSql = VbSql & "   StCliente.EndBai, "
            VbSql = VbSql & "   StCliente.EndLog, "
            VbSql = VbSql & "   StCliente.EndNom, "
            VbSql = VbSql & "   StCliente.EndNum, "
            VbSql = VbSql & "   StCliente.EndCEP, "
            VbSql = VbSql & "   StCliente.NumTel, "
            VbSql = VbSql & "   StCliente.TEL_COM, "
            VbSql = VbSql & "   StCliente.TEL_CEL, "
            VbSql = VbSql & "   StCliente.PROFISSAO, "
            VbSql = VbSql & "   StCliente.EMail, "
            VbSql = VbSql & "   StCliente.FlaEMailYes, "
            VbSql = VbSql & "   StCliente.CodCGCCPF, "
            VbSql = VbSql & "   StCliente.DtaEdt, "
            VbSql = VbSql & "   StCliente.DtaAdt, "
            VbSql = VbSql & "   StCliente.DtaNasc, "
            VbSql = VbSql & "   StCliente.FlaTipo1, "
            VbSql = VbSql & "   StCliente.Obs, "
            VbSql = VbSql & "   TabTipo1.Descricao AS DesTipo1, "
            VbSql = VbSql & "   StCliente.FlaTipo2, "
            VbSql = VbSql & "   TabTipo2.Descricao AS DesTipo2, "
            VbSql = VbSql & "   StCliente.DT_CORTE, "
            ' COALESCE turns a missing price table into 0, the id of the NORMAL option emitted
            ' above.
            VbSql = VbSql & "   COALESCE(StCliente.SeqPre,0) AS SeqPre, "
            VbSql = VbSql & "   CASE "
            ' FlaTemPac is 1 when at least one HIMVITEMPRE row for this client has a null CODBAI,
            ' else 0.
            VbSql = VbSql & "      WHEN EXISTS(SELECT * FROM HIMVITEMPRE Y WHERE Y.COD_CLI = StCliente.CodCli AND Y.CODBAI IS NULL ) THEN 1 "
            VbSql = VbSql & "      ELSE 0 "
            VbSql = VbSql & "   END AS FlaTemPac, "
            ' The self-join on COD_CLI_REF supplies the referring client's code and name; both are
            ' null when COD_CLI_REF has no match.
            VbSql = VbSql & "   StClienteRef.CodCli AS txtCod_cliPend, "
            VbSql = VbSql & "   StClienteRef.NomCli AS txtNomePend "
            VbSql = VbSql & "FROM "
            VbSql = VbSql & "   StCliente "
            VbSql = VbSql & "   LEFT JOIN TabExtend TabTipo1 "
            VbSql = VbSql & "      ON TabTipo1.SeqReg = StCliente.FlaTipo1 "
            VbSql = VbSql & "   LEFT JOIN TabExtend TabTipo2 "
            VbSql = VbSql & "      ON TabTipo2.SeqReg = StCliente.FlaTipo2 "
            VbSql = VbSql & "   LEFT JOIN StCliente StClienteRef "
            VbSql = VbSql & "      ON StClienteRef.CodCli = StCliente.COD_CLI_REF "
            VbSql = VbSql & "WHERE "
            ' iSeqCli is an Integer, so the WHERE value is always numeric; Str adds a leading
            ' space for non-negative numbers, which SQL ignores.
            VbSql = VbSql & "   StCliente.SeqReg = " & (Str(iSeqCli)) & " "

            If gSubOpenDynaset(cn, VbSql, VbRs) Then

                If VbRs.Read Then

                    '************** Abre Foto
                    Dim CodCliFoto As String
                    ' The code is kept before the loop because it names the photo file after the
                    ' columns are written.
                    CodCliFoto = gFunMostra(VbRs, "CodCli", "")

                    ' This inner StCliente sits inside the outer one opened above, so the client
                    ' fields appear at StCliente/StCliente.
                    sResultXML = sResultXML & "<StCliente>"

                    ' Each selected column becomes an element named after the column, so adding a
                    ' column to the SELECT adds an element to the reply; only the date columns get
                    ' special formatting.
                    For I As Integer = 0 To VbRs.FieldCount - 1

                        If VbRs.GetName(I) = "DtaNasc" Then

                            ' A DBNull value has VarType vbNull, so a null birth date produces no
                            ' DtaNasc element rather than an empty one.
                            If VarType(VbRs("DtaNasc")) <> vbNull Then

                                ' Two forms are sent, the full date and day/month only; e.g. a
                                ' birth date of 15 March 1990 gives 15/03/1990 and 15/03.
                                sResultXML = sResultXML & "<DtaNasc>" & System.Web.HttpUtility.HtmlEncode(Format(gFunMostra(VbRs, VbRs.GetName(I), 0), "dd/MM/yyyy")) & "</DtaNasc>"
                                sResultXML = sResultXML & "<DtaNasc_Res>" & System.Web.HttpUtility.HtmlEncode(Format(gFunMostra(VbRs, VbRs.GetName(I), 0), "dd/MM")) & "</DtaNasc_Res>"

                            End If

                        ElseIf VbRs.GetName(I) = "DT_CORTE" Or VbRs.GetName(I) = "DtaAdt" Or VbRs.GetName(I) = "DtaEdt" Then

                            ' Same null rule for the other three date columns, each formatted
                            ' dd/MM/yyyy under its own column name.
                            If VarType(VbRs(VbRs.GetName(I))) <> vbNull Then

                                sResultXML = sResultXML & "<" & VbRs.GetName(I) & ">" & System.Web.HttpUtility.HtmlEncode(Format(gFunMostra(VbRs, VbRs.GetName(I), 0), "dd/MM/yyyy")) & "</" & VbRs.GetName(I) & ">"

                            End If

                        Else

                            ' Non-date columns are read through gFunMostra with an empty-string
                            ' default.
                            sResultXML = sResultXML & "<" & VbRs.GetName(I) & ">" & System.Web.HttpUtility.HtmlEncode(gFunMostra(VbRs, VbRs.GetName(I), "")) & "</" & VbRs.GetName(I) & ">"

                        End If

                    Next

                    ' aniversario is 1 only when the birth month equals the server's current
                    ' month, whatever the day; a null birth date gives 0 and keeps CDate from
                    ' being called on DBNull.
                    If VarType(VbRs("DtaNasc")) = vbNull Then

                        sResultXML = sResultXML & "<aniversario>0</aniversario>"

                    ElseIf Month(CDate(VbRs("DtaNasc"))) = Month(Now) Then

                        sResultXML = sResultXML & "<aniversario>1</aniversario>"

                    Else

                        sResultXML = sResultXML & "<aniversario>0</aniversario>"

                    End If

                    ' The photo path is gPathFoto, then a subfolder from gFunSubDirExt for the
                    ' client code, then the trimmed code with a .PNG extension.
                    Dim Arquivo As String = gFunSubDirExt(gPathFoto & "_foto\CLI\", CodCliFoto, False) & "\" & Trim(CodCliFoto) & ".PNG"

                    'Carregar Foto
                    If Dir(Arquivo) <> "" Then
                        ' Dir returns an empty string when the file is missing; an existing photo
                        ' is linked through the image page with the code prefixed by C, otherwise
                        ' a blank placeholder image is linked.
                        sResultXML = sResultXML & "<FileFoto>" & System.Web.HttpUtility.HtmlEncode("../_imgfoto/frmGrap.aspx?ID_FOTO=C" & CodCliFoto & "") & "</FileFoto>"
                    Else
                        sResultXML = sResultXML & "<FileFoto>" & System.Web.HttpUtility.HtmlEncode("../img/FotoBranco.png") & "</FileFoto>"
                    End If

                    sResultXML = sResultXML & "</StCliente>"


                    VbRs.Close()

                End If

            Else
                ' A failed client query sends an alert instead of XML and closes the connection
                ' before leaving.
                Call POST_SubMostraAlerta(gFunRetHTML("Erro BD:" & gsErro), "")
                cn.Close()
                Exit Sub
            End If

        End If

        sResultXML = sResultXML & "</StCliente>"


        ' POST_XML receives the document only after all four sections are appended, so an early
        ' exit above sends none of it.
        Call POST_XML(sResultXML)

        cn.Close()

    End Sub

    ''' <summary>
    ''' Saves a service record in HICADSRV from query-string values. It updates when SeqReg holds a
    ''' non-zero code and otherwise inserts under a newly numbered code, then returns the saved row
    ''' as XML.
    ''' </summary>
    Public Sub SER_Grava()

        Dim cn As New SqlConnection
        Dim sResultXML As String = ""
        Dim VbSql As String
        Dim VbRs As SqlDataReader = Nothing

        If Not gSubAbreDatabase(Session("UserDB"), Session("Password"), cn) Then
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            Call POST_SubMostraErro()
            Exit Sub
        End If

        Dim sCodServ As String = Request.QueryString("SeqReg")


        Dim sSql As String

        sSql = ""
        ' Each entry is "column = value ;" ending in vbNullChar; the gFunInsertUpdate result
        ' follows SET in the UPDATE (mode 1) and the table name in the INSERT (mode 0). Text
        ' values pass through gFunTrataAspa before being quoted.
        sSql = sSql & "FAMILIA     = '" & gFunTrataAspa(Request.QueryString("cboGrupo_text")) & "' ;" & vbNullChar
        sSql = sSql & "ESPECIFICA  = '" & gFunTrataAspa(Request.QueryString("txtEspecifica")) & "' ;" & vbNullChar
        sSql = sSql & "RESUMIDO    = '" & gFunTrataAspa(Request.QueryString("txtResumido")) & "' ;" & vbNullChar
        ' Str always writes a period as the decimal separator, so a price of 12.5 reaches the SQL
        ' as 12.5 whatever the server's regional settings.
        sSql = sSql & "PRECO       =  " & Str(gFunVal(Request.QueryString("txtPreco"))) & " ;" & vbNullChar
        sSql = sSql & "VlrMax      =  " & Str(gFunVal(Request.QueryString("txtVlrMax"))) & " ;" & vbNullChar
        sSql = sSql & "VlrMin      =  " & Str(gFunVal(Request.QueryString("txtVlrMin"))) & " ;" & vbNullChar
        sSql = sSql & "VlrEstac    =  " & Str(gFunVal(Request.QueryString("txtVlrEstac"))) & " ;" & vbNullChar

        ' A non-zero Val means an existing code is being edited; an empty or zero SeqReg takes the
        ' insert path.
        If Val(sCodServ) <> 0 Then

            VbSql = "UPDATE HICADSRV SET " & gFunInsertUpdate(sSql, 1) & " WHERE CODIGO = '" & gFunTrataAspa(sCodServ) & "' "

            If Not gSubExecutaSQL(cn, VbSql) Then
                Call POST_SubMostraAlerta("Erro:" & gsErro, "")
                cn.Close()
                Exit Sub
            End If

        Else

            VbSql = ""
            VbSql = VbSql & "SELECT "
            VbSql = VbSql & "   MAX(CODIGO) AS CODIGO "
            VbSql = VbSql & "FROM "
            VbSql = VbSql & "   HICADSRV "
            VbSql = VbSql & "WHERE "
            VbSql = VbSql & "   CODGRP = '" & gFunTrataAspa(Request.QueryString("cboGrupo")) & "' "


            If gSubOpenDynaset(cn, VbSql, VbRs) Then
                If VbRs.Read Then
                    ' New codes are the group code followed by a four-digit sequence. With group
                    ' 01 and current maximum 010007, Mid from position 3 takes 0007; adding 1
                    ' gives 8, Format gives 0008, and the new code becomes 010008. When gFunMostra
                    ' falls back to its 000000 default, the sequence starts at 0001.
                    sCodServ = Format(Val(Mid(gFunMostra(VbRs, "CODIGO", "000000"), 3, 4)) + 1, "0000")
                Else
                    sCodServ = Format(1, "0000")
                End If

                VbRs.Close()
            Else
                Call POST_SubMostraAlerta("Erro:" & gsErro, "")
                cn.Close()
                Exit Sub
            End If

            ' The prefix is the raw cboGrupo value, which is also stored as CODGRP below, so a new
            ' code and its group agree.
            sCodServ = Request.QueryString("cboGrupo") & sCodServ

            ' CODGRP and CODIGO are added only for inserts, so an update never changes a service's
            ' group or code.
            sSql = sSql & "CODGRP      = '" & gFunTrataAspa(Request.QueryString("cboGrupo")) & "' ;" & vbNullChar
            sSql = sSql & "CODIGO      = '" & gFunTrataAspa(sCodServ) & "' ;" & vbNullChar

            VbSql = "INSERT INTO HICADSRV " & gFunInsertUpdate(sSql, 0)

            If Not gSubExecutaSQL(cn, VbSql) Then
                Call POST_SubMostraAlerta("Erro:" & gsErro, "")
                cn.Close()
                Exit Sub
            End If

        End If

        ' ****************************************
        ' servtabela
        ' ****************************************
        sResultXML = sResultXML & "<servico>"

        ' After either save path the row is read back by code and joined to TabGrpElradex for the
        ' group description.
        VbSql = ""
        VbSql = VbSql & "SELECT "
        VbSql = VbSql & "   HICADSRV.Codigo, "
        VbSql = VbSql & "   TabGrpElradex.DesGrp, "
        VbSql = VbSql & "   HICADSRV.Codigo, "
        VbSql = VbSql & "   HICADSRV.Especifica, "
        VbSql = VbSql & "   HICADSRV.Resumido, "
        VbSql = VbSql & "   HICADSRV.PRECO "
        VbSql = VbSql & "FROM "
        VbSql = VbSql & "   HICADSRV "
        VbSql = VbSql & "   LEFT JOIN TabGrpElradex "
        VbSql = VbSql & "      ON TabGrpElradex.CodGrp = HICADSRV.CodGrp "
        VbSql = VbSql & "WHERE "
        VbSql = VbSql & "   HICADSRV.Codigo = '" & gFunTrataAspa(Trim(sCodServ)) & "' "
        VbSql = VbSql & "ORDER BY "
        VbSql = VbSql & "   TabGrpElradex.DesGrp, "
        VbSql = VbSql & "   HICADSRV.ESPECIFICA "

        If gSubOpenDynaset(cn, VbSql, VbRs) Then
            While VbRs.Read

                sResultXML = sResultXML & "<item_servico>"

                    ' SeqReg and codigo both carry the service code, since HICADSRV rows are
                    ' located by CODIGO here.
                    sResultXML = sResultXML & "<SeqReg>" & System.Web.HttpUtility.HtmlEncode(gFunMostra(VbRs, "codigo", "")) & "</SeqReg>"
                    sResultXML = sResultXML & "<codigo>" & System.Web.HttpUtility.HtmlEncode(gFunMostra(VbRs, "codigo", "")) & "</codigo>"
                    sResultXML = sResultXML & "<DesGrp>" & System.Web.HttpUtility.HtmlEncode(gFunMostra(VbRs, "DesGrp", "")) & "</DesGrp>"
                    sResultXML = sResultXML & "<Especifica>" & System.Web.HttpUtility.HtmlEncode(gFunMostra(VbRs, "Especifica", "")) & "</Especifica>"
                    sResultXML = sResultXML & "<Resumido>" & System.Web.HttpUtility.HtmlEncode(gFunMostra(VbRs, "Resumido", "")) & "</Resumido>"
                    ' PRECO is formatted with two decimals using the current culture's separator
                    ' and is not HTML-encoded, being numeric.
                    sResultXML = sResultXML & "<PRECO>" & Format(gFunMostra(VbRs, "PRECO", 0), "0.00") & "</PRECO>"

                sResultXML = sResultXML & "</item_servico>"

            End While

            VbRs.Close()

        End If

        sResultXML = sResultXML & "</servico>"

        ' Each error exit above closes the connection itself; on the normal path it is closed only
        ' after the XML is posted.
        Call POST_XML(sResultXML)

        'Aqui tenho que fecha o banco da rotina
        cn.Close()

    End Sub


End Class
