' Serves as one request endpoint for a set of screens. Page_Load checks the session and then calls
' one handler chosen by the "tipo" query-string value. The handlers share Session values: UserDB
' and Password open the database, and gsUserID marks a logged-in user. Errors are reported by
' putting text in Session("Message") and a return page in Session("MessageAltURL"), then calling
' POST_SubMostraErro. CLI_MostraTela reads one client row and builds an XML fragment from it,
' which is either posted as the response or handed back to the caller through vRet.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System

Partial Class servcomanda
    Inherits System.Web.UI.Page

    Public Sub New()
    End Sub
    '
    '------------------------------------------------------------------------------------
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sTxt As String
        Dim sSQL As String

        ' An absent UserDB entry also matches here, because Visual Basic compares Nothing as equal
        ' to an empty string. The database check runs before the user check, so an expired session
        ' is reported first.
        If Session("UserDB") = "" Then
            Session("Message") = "Sessão Expirada"
            Session("MessageAltURL") = "../default.aspx"
            Call POST_SubMostraErro()
            Exit Sub
        End If

        sTxt = Request.QueryString("tipo")

        ' SEG_Login is the only value let through without a user ID. This lets a session that
        ' already has a database log in.
        If (Session("gsUserID") = "") And (sTxt <> "SEG_Login") Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            ' When there is a referrer, its path is passed as urldest so the login page can send
            ' the user back. For example, a referrer of /crm/agenda.aspx becomes
            ' ?urldest=%2fcrm%2fagenda.aspx.
            If Request.UrlReferrer Is Nothing Then
                Session("MessageAltURL") = "../default.aspx"
            Else
                Session("MessageAltURL") = "../default.aspx?urldest=" & Server.UrlEncode(Request.UrlReferrer.AbsolutePath)
            End If
            Call POST_SubMostraErro()
            Exit Sub
        End If

        ' There is no Case Else, so an unrecognised or empty tipo writes nothing to the response.
        Select Case sTxt
            Case "SESSION_OK"
                SESSION_OK()
            Case "SEG_Login"
                SEG_Login()
            Case "SEG_Logoff"
                SEG_Logoff()
            Case "SEG_PegaHabSalao"
                ' This value calls gFunPegaHabSalao_POST, which has a name unlike the SEG_ name
                ' used to select it.
                gFunPegaHabSalao_POST()
            Case "CLI_MostraTela"
                CLI_MostraTela()
            Case "CLI_Grava"
                CLI_Grava()
            Case "CLI_ListaPendura"
                CLI_ListaPendura()
            Case "CLI_ListaPacote"
                CLI_ListaPacote()
            Case "CLI_ListaHistorico"
                CLI_ListaHistorico()

            Case "DPI_ListaAgenda"
                DPI_ListaAgenda()
            Case "DPI_AlteraData"
                DPI_AlteraData()
            Case "DPI_ListaComanda"
                DPI_ListaComanda()
            Case "DPI_PreencheFicha"
                DPI_PreencheFicha()

            Case "AGE_Inicia"
                AGE_Inicia()
            Case "AGE_Inicia_prof"
                AGE_Inicia_Prof()
            Case "AGE_ListaAgenda"
                AGE_ListaAgenda()
            Case "AGE_HoraLivre"
                AGE_HoraLivre()
            Case "AGE_GravaAgeCli"
                AGE_GravaAgeCli()

            Case "AGE_ExcluiAgeCli"
                AGE_ExcluiAgeCli()

            Case "AGE_MostraAgeCli"
                AGE_MostraAgeCli()

            Case "AGE_MostraHoraEsp"
                AGE_MostraHoraEsp()

            Case "AGE_GravaHoraEsp"
                AGE_GravaHoraEsp()

            Case "AGE_PegaNomeProf"
                AGE_PegaNomeProf()
            Case "AGE_obj_txtTel_LostFocus"
                AGE_obj_txtTel_LostFocus()
            Case "AGE_obj_lstCliente_del"
                AGE_obj_lstCliente_del()
            Case "AGE_ListaHoraLivre"
                AGE_ListaHoraLivre()
            Case "DPI_MostraTelaElradex"
                DPI_MostraTelaElradex()
            Case "DPI_LimpaTelaElradex"
                DPI_LimpaTelaElradex()
            Case "DPI_MostraTelaAge"
                DPI_MostraTelaAge()
            Case "DPI_GravaElradex001"
                DPI_GravaElradex001()
            Case "DPI_GravaElradex003"
                DPI_GravaElradex003()
            Case "DPI_GravaElradex004"
                DPI_GravaElradex004()
            Case "DPI_obj_cmdCancPagto_Click"
                DPI_obj_cmdCancPagto_Click()
            Case "DPI_SalvaObs"
                DPI_SalvaObs()
            Case "TER_SalvaStatus"
                TER_SalvaStatus()
            Case "DPI_obj_cboTabPreco_Click"
                DPI_obj_cboTabPreco_Click()
            Case "DPI_obj_txtDescTotal_change"
                DPI_obj_txtDescTotal_change()
            Case "DPI_GravaItem"
                DPI_GravaItem()
            Case "DPI_ExcluiItem"
                DPI_ExcluiItem()
            Case "DPI_MostraServProf"
                DPI_MostraServProf()
            Case "DPI_obj_CBoxTipo_click"
                DPI_obj_CBoxTipo_click()
            Case "DPI_obj_CBoxProf_click"
                DPI_obj_CBoxProf_click()
            Case "DPI_MostraProf"
                DPI_MostraProf()
            Case "DPI_obj_txtColCodigo_change"
                DPI_obj_txtColCodigo_change()
            Case "DPI_obj_txtColItemProd_change"
                DPI_obj_txtColItemProd_change()
            Case "DPI_obj_txtColItemProd_Delete"
                DPI_obj_txtColItemProd_Delete()
            Case "DPI_GravaAgenda"
                DPI_GravaAgenda()
            Case "DPI_obj_sprMarcado_Delete"
                DPI_obj_sprMarcado_Delete()
            Case "DPI_ListaCaixinha"
                DPI_ListaCaixinha()
            Case "DPI_PreencheCaixinha"
                DPI_PreencheCaixinha()
            Case "DPI_MostraTelaElradex_sumario"
                DPI_MostraTelaElradex_sumario()
            Case "DPI_obj_cboESTAC_click"
                DPI_obj_cboESTAC_click()

            Case "DPI_obj_cboOperadora_Click"
                DPI_obj_cboOperadora_Click()

            Case "DPI_ImpCaixinha"
                DPI_ImpCaixinha()
            Case "TER_MostraTelaElradex"
                TER_MostraTelaElradex()
            Case "TER_ListaAssist"
                TER_ListaAssist()
            Case "SAI_MostraTela"
                SAI_MostraTela()
            Case "SAI_AdicionaItem"
                SAI_AdicionaItem()
            Case "SAI_Altera"
                SAI_Altera()
            Case "SAI_Delete"
                SAI_Delete()
            Case "FOT_SalvaFoto"
                FOT_SalvaFoto()
            Case "FOT_DeleteFoto"
                FOT_DeleteFoto()
            Case "FOT_PadraoFoto"
                FOT_PadraoFoto()
        End Select
    End Sub
    '
    '------------------------------------------------------------------------------------
    '
    Sub CLI_MostraTela(Optional ByVal vFlaTexto As Boolean = False, Optional ByVal vCodCliSol As String = "", Optional ByRef vRet As String = "")
        ' When vFlaTexto is True, the XML is returned in vRet and nothing is posted. A non-empty
        ' vCodCliSol replaces the client code taken from the query string.
        Dim dbCn As New SqlConnection
        Dim sCod As String
        Dim iSeqReg As Integer
        Dim sTxt As String

        Dim vReader As SqlDataReader = Nothing
        Dim sSQL As String

        sTxt = ""

        sCod = Request.QueryString("txtCod")
        iSeqReg = CInt(Request.QueryString("SeqReg"))
        ' The code is padded to eight digits. For example, "123" becomes "00000123", and text that
        ' is not numeric, such as "abc", becomes "00000000" because Val returns 0.
        sCod = Format(Val(sCod), "00000000")
        If vCodCliSol <> "" Then
            ' A code passed in vCodCliSol is used exactly as given, without the eight-digit
            ' padding.
            sCod = vCodCliSol
        End If



        ' gsErro holds the error text that is shown when opening the database fails here or when
        ' the query fails later.
        If modDB.gSubAbreDatabase(Session("UserDB"), Session("Password"), dbCn) Then

            sSQL = ""
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   StCliente.CodCli, "
            sSQL = sSQL & "   StCliente.CodCgcCpf, "
            sSQL = sSQL & "   StCliente.FlaProv, "

            sSQL = sSQL & "   StCliente.NomCli, "
            sSQL = sSQL & "   StCliente.EndUf, "
            sSQL = sSQL & "   StCliente.EndCid, "
            sSQL = sSQL & "   StCliente.EndBai, "
            sSQL = sSQL & "   StCliente.EndLog, "
            sSQL = sSQL & "   StCliente.EndNom, "
            sSQL = sSQL & "   StCliente.EndNum, "
            sSQL = sSQL & "   StCliente.EndCEP, "

            sSQL = sSQL & "   StCliente.NumTel, "
            sSQL = sSQL & "   StCliente.TEL_COM, "
            sSQL = sSQL & "   StCliente.TEL_CEL, "
            sSQL = sSQL & "   StCliente.PROFISSAO, "

            sSQL = sSQL & "   StCliente.EMail, "
            sSQL = sSQL & "   StCliente.FlaEMailYes, "
            sSQL = sSQL & "   StCliente.CodCGCCPF, "
            sSQL = sSQL & "   StCliente.DtaEdt, "
            sSQL = sSQL & "   StCliente.DtaAdt, "
            sSQL = sSQL & "   StCliente.DtaNasc, "

            sSQL = sSQL & "   StCliente.FlaTipo1, "
            sSQL = sSQL & "   TabTipo1.Descricao AS DesTipo1, "
            sSQL = sSQL & "   StCliente.FlaTipo2, "
            sSQL = sSQL & "   TabTipo2.Descricao AS DesTipo2, "

            sSQL = sSQL & "   StCliente.DT_CORTE, "
            ' SeqPre is turned into 0 when it is null, so the XML always carries a number for it.
            sSQL = sSQL & "   COALESCE(StCliente.SeqPre,0) AS SeqPre, "
            sSQL = sSQL & "   CASE "
            ' FlaTemPac is 1 when the client has at least one HIMVITEMPRE row whose CODBAI is
            ' null, and 0 otherwise.
            sSQL = sSQL & "      WHEN EXISTS(SELECT * FROM HIMVITEMPRE Y WHERE Y.COD_CLI = StCliente.CodCli AND Y.CODBAI IS NULL ) THEN 1 "
            sSQL = sSQL & "      ELSE 0 "
            sSQL = sSQL & "   END AS FlaTemPac, "


            ' These aliases come from the client named in COD_CLI_REF. Because of the left join,
            ' both are null when no such client exists.
            sSQL = sSQL & "   StClienteRef.CodCli AS txtCod_cliPend, "
            sSQL = sSQL & "   StClienteRef.NomCli AS txtNomePend "


            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   StCliente "

            ' Left joins keep the client row even when FlaTipo1 or FlaTipo2 points at no TabExtend
            ' row; the matching description is then null.
            sSQL = sSQL & "   LEFT JOIN TabExtend TabTipo1 "
            sSQL = sSQL & "      ON TabTipo1.SeqReg = StCliente.FlaTipo1 "
            sSQL = sSQL & "   LEFT JOIN TabExtend TabTipo2 "
            sSQL = sSQL & "      ON TabTipo2.SeqReg = StCliente.FlaTipo2 "

            sSQL = sSQL & "   LEFT JOIN StCliente StClienteRef "
            sSQL = sSQL & "      ON StClienteRef.CodCli = StCliente.COD_CLI_REF "


            sSQL = sSQL & "WHERE "
            ' Single quotes are doubled before being placed in the literal, so a code such as 12'3
            ' is sent as '12''3'.
            sSQL = sSQL & "   StCliente.CodCli = '" & Replace(sCod, "'", "''") & "' "

            If gSubOpenDynaset(dbCn, sSQL, vReader) Then

                ' If no client matches, sTxt stays empty. Even when vFlaTexto is True, control
                ' then reaches POST_XML with an empty string, and vRet is left as it was.
                If vReader.Read() = True Then

                    sTxt = sTxt & "<StCliente>"
                    Dim iLoop As Integer

                    ' Each column becomes an element named after its column name or alias, with
                    ' its value HTML-encoded.
                    For iLoop = 0 To vReader.FieldCount - 1
                        ' A null date column is left out of the XML entirely. Any other null
                        ' column is written with the "" default passed to gFunMostra.
                        If vReader.GetName(iLoop) = "DtaNasc" Then
                            If VarType(vReader.Item("DtaNasc")) <> vbNull Then
                                sTxt = sTxt & "<DtaNasc>" & HttpUtility.HtmlEncode(Format(gFunMostra(vReader, vReader.GetName(iLoop), 0), "dd/MM/yyyy")) & "</DtaNasc>"
                                ' DtaNasc_Res holds only day and month. For example, a birth date
                                ' of 15/03/1990 gives 15/03.
                                sTxt = sTxt & "<DtaNasc_Res>" & HttpUtility.HtmlEncode(Format(gFunMostra(vReader, vReader.GetName(iLoop), 0), "dd/MM")) & "</DtaNasc_Res>"
                            End If
                        ElseIf vReader.GetName(iLoop) = "DT_CORTE" Or vReader.GetName(iLoop) = "DtaAdt" Or vReader.GetName(iLoop) = "DtaEdt" Then
                            If VarType(vReader.Item(vReader.GetName(iLoop))) <> vbNull Then
                                sTxt = sTxt & "<" & vReader.GetName(iLoop) & ">" & HttpUtility.HtmlEncode(Format(gFunMostra(vReader, vReader.GetName(iLoop), 0), "dd/MM/yyyy")) & "</" & vReader.GetName(iLoop) & ">"
                            End If
                        Else
                            sTxt = sTxt & "<" & vReader.GetName(iLoop) & ">" & HttpUtility.HtmlEncode(gFunMostra(vReader, vReader.GetName(iLoop), "")) & "</" & vReader.GetName(iLoop) & ">"
                        End If
                    Next
                    ' aniversario is 1 when the birth month equals the server's current month. For
                    ' example, a DtaNasc in March gives 1 for any request made in March, whatever
                    ' the year.
                    If VarType(vReader.Item("DtaNasc")) = vbNull Then
                        sTxt = sTxt & "<aniversario>0</aniversario>"
                    Else
                        If Month(vReader.Item("DtaNasc")) = Month(Now()) Then
                            sTxt = sTxt & "<aniversario>1</aniversario>"
                        Else
                            sTxt = sTxt & "<aniversario>0</aniversario>"
                        End If
                    End If


                    Dim sFileFoto As String

                    ' The photo path is gPathFoto plus "_foto\CLI\", then a subfolder chosen by
                    ' gFunSubDirExt from the numeric code, then the code with a .PNG extension.
                    sFileFoto = gFunSubDirExt(gPathFoto & "_foto\CLI\", CLng(sCod), False) & "\" & Trim(sCod) & ".PNG"

                    ' Dir returns an empty string when the file is absent, and in that case the
                    ' placeholder image is used.
                    If FileSystem.Dir(sFileFoto, vbNormal) <> "" Then
                        ' The URL points to frmGrap.aspx with ID_FOTO set to "C" followed by the
                        ' client code, for example C00000123.
                        sTxt = sTxt & "<FileFoto>" & HttpUtility.HtmlEncode("../_imgfoto/frmGrap.aspx?ID_FOTO=C" & sCod & "") & "</FileFoto>"
                    Else
                        sTxt = sTxt & "<FileFoto>" & HttpUtility.HtmlEncode("../img/FotoBranco.png") & "</FileFoto>"
                    End If


                    sTxt = sTxt & "</StCliente>"

                    ' The reader is closed before the early return, so the connection can be
                    ' closed without an open reader.
                    vReader.Close()

                    If vFlaTexto = True Then
                        vRet = sTxt
                        dbCn.Close()
                        Exit Sub
                    End If

                End If
            Else
                ' When the query fails, an alert is shown and no XML is posted, so a caller
                ' passing vFlaTexto gets no vRet.
                Call POST_SubMostraAlerta(gFunRetHTML("Erro BD:" & gsErro), "")
                dbCn.Close()
                Exit Sub
            End If

            ' This runs both after a found client and when no row matched, so the caller always
            ' receives an XML response, possibly empty.
            Call POST_XML(sTxt)

            dbCn.Close()

        Else
            ' database could not be opened
            Session("Message") = "Erro ao abrir BD: " & gsErro
            ' When the database cannot be opened, the message page sends the user back to the
            ' start page.
            Session("MessageAltURL") = "../default.aspx"
            Call POST_SubMostraErro()
        End If

    End Sub
    '
    '------------------------------------------------------------------------------------
    '
End Class
