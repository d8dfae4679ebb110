' Prepares the page on every request before any user data is shown. It sends anonymous visitors to
' the login page and builds two connection strings, one for the main database and one for a
' postal-code address database. It hands those strings to the lookup controls and fills the
' dropdowns from database tables. It also hides panels whose lists came back empty and copies
' system parameters into hidden fields for client script. All of this runs from InitComplete
' through mSubIniciaControles, which opens, reads and closes one connection in a fixed order.
Imports garroTo.MagCombo20.AspNet.VB.Controls
Imports AjaxControlToolkit
Imports System.Drawing.Imaging
Imports System.Data.SqlClient
Imports System.Math
Imports System.Configuration
Imports System.Web.UI.WebControls

Partial Public Class frmAbreElradex
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' View state and posted values are applied after InitComplete, so the lists rebuilt here on
    ''' every request, postbacks included, are already in place when the posted selections are
    ''' matched.
    ''' </summary>
    Private Sub frmAbreElradex_InitComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.InitComplete
        mSubIniciaControles()
    End Sub

    ''' <summary>
    ''' Reads session values, app settings and parameters, and writes only to page controls and
    ''' hidden fields. The return value is set to True just before the end, and the InitComplete
    ''' handler ignores it.
    ''' </summary>
    Function mSubIniciaControles() As Boolean

        ' A missing session key also compares equal to "", so it is treated as not logged in.
        ' Response.Redirect with one argument ends the response, so nothing below runs for that
        ' request.
        If Session("gsUserID") = "" Then
            Response.Redirect("../default.aspx?urldest=" + Server.UrlEncode("_comanda\frmAbreElradex.aspx"))
        Else
            ' Only the encrypted user id reaches the browser. The key is gWordCrypt, the same key
            ' used to decrypt the address database password below.
            gsCodUsuCxa.Value = Crypt(Session("gsUserID"), gWordCrypt)
            UserID.InnerHtml = Session("gsUserName")
        End If

        Session("Message") = "ATENÇÃO! Versão do browser incompatível com este programa. <br>Tente com Internet Explorer 10, Google Chrome ou Apple Safari"

        Dim mDb As New SqlClient.SqlConnection, saiFuncao As Boolean

        'ABRE DATABASE
        Dim mConexSalao As String
        mConexSalao = ""
        ' The UserDB value "WinMode" selects a local SQL Express user instance that attaches
        ' SalaoCabNW.mdf under Windows authentication. Any other value is used as the SQL login,
        ' with the password from the session and the server and database names from app settings.
        If Session("UserDB") = "WinMode" Then
            mConexSalao = "data source=.\SQLEXPRESS;" & _
                    "Integrated Security=SSPI;" & _
                    "AttachDBFilename=|DataDirectory|\SalaoCabNW.mdf;" & _
                    "User Instance=true"
        Else
            mConexSalao = "server=" & ConfigurationManager.AppSettings("ServerName").Trim() & _
                     ";User ID=" & Session("UserDB") & _
                     ";Password=" & Session("Password") & _
                     ";database=" & ConfigurationManager.AppSettings("DataBaseName").Trim() & _
                     ""
        End If
        'ENDERECO/BAIRRO/CIDADE
        Dim mConex As String
        mConex = ""

        ' The address database follows the same WinMode switch, but it reads UserID_CEP from app
        ' settings instead of the session. Its password is stored encrypted in config. If
        ' ServerName_CEP is blank, mConex stays "", and the address controls get no connection.
        If System.Configuration.ConfigurationManager.AppSettings("UserID_CEP").Trim() = "WinMode" Then
            mConex = "data source=.\SQLEXPRESS;" & _
                     "Integrated Security=SSPI;" & _
                     "AttachDBFilename=|DataDirectory|\CEP_Data.MDF;" & _
                     "User Instance=true"
        Else
            If Not System.Configuration.ConfigurationManager.AppSettings("ServerName_CEP").Trim() = "" Then
                mConex = "server=" & System.Configuration.ConfigurationManager.AppSettings("ServerName_CEP").Trim() & _
                    ";User ID=" & System.Configuration.ConfigurationManager.AppSettings("UserID_CEP").Trim() & _
                    ";Password=" & Decrypt(System.Configuration.ConfigurationManager.AppSettings("Password_CEP").Trim(), gWordCrypt) & _
                    ";database=" & System.Configuration.ConfigurationManager.AppSettings("DataBaseName_CEP").Trim() & _
                    ""
            End If
        End If

        'DATA ALTERAÇÃO
        txtDtaAlt.Text = Format(Now, "dd/MM/yyyy")

        txtNome.Connection = mConexSalao
        txtNomePend.Connection = mConexSalao

        'ENDERECO/BAIRRO/CIDADE
        If Not mConex = "" Then
            ' Each address control gets its lookup query and client handlers. The handler
            ' arguments are control IDs in order state, city, neighborhood and street, so each
            ' handler receives the IDs of the fields chosen before it.
            txtESTADO.Connection = mConex
            txtESTADO.SQL = "SELECT * FROM CEP_UF"
            txtCIDADE.Connection = mConex
            txtCIDADE.SQL = "SELECT * FROM CEP_LOC"
            txtCIDADE.onFocus = "txtCIDADE_focus('txtCIDADE', 'txtESTADO');"
            txtBAIRRO.Connection = mConex
            txtBAIRRO.SQL = "SELECT * FROM CEP_BAI"
            txtBAIRRO.onFocus = "txtBAIRRO_focus('txtESTADO', 'txtCIDADE', 'txtBAIRRO');"
            txtENDERECO.Connection = mConex
            ' The LEFT JOIN matches neighborhoods on state, locality key and neighborhood key.
            ' Streets with no matching neighborhood are still listed, with an empty neighborhood
            ' name.
            txtENDERECO.SQL = "SELECT A.NOME_LOG, B.EXTENSO_BAI, A.CEP8_LOG " & _
                    "FROM CEP_LOG A LEFT JOIN CEP_BAI B ON " & _
                    "B.UF_BAI = A.UF_LOG AND " & _
                    "B.CHVLOC_BAI = A.CHVLOCAL_LOG AND " & _
                    "B.CHAVE_BAI  = A.CHVBAI1_LOG " & _
                    ""
            ' Unlike the focus handler, the change handler is also given the txtCEP ID, so the
            ' selected street's data can reach that field on the client.
            txtENDERECO.onChange = "txtENDERECO_change('txtESTADO', 'txtCIDADE', 'txtBAIRRO', 'txtENDERECO', 'txtCEP');"
            txtENDERECO.onFocus = "txtENDERECO_focus('txtESTADO', 'txtCIDADE', 'txtBAIRRO', 'txtENDERECO');"
        Else
            ' Clearing the connections keeps these controls from querying anything when no address
            ' database is configured.
            txtESTADO.Connection = ""
            txtCIDADE.Connection = ""
            txtBAIRRO.Connection = ""
            txtENDERECO.Connection = ""
        End If

        'TIPO 1 E 2
        cboTipo1.Connection = mConexSalao
        cboTipo2.Connection = mConexSalao
        ' These are client-side script calls, not server events.
        txtNome.onChange = "txtNome_onchange();"
        txtNomePend.onChange = "txtNomePend_onchange();"
        txtColDesc.Connection = mConexSalao

        txtColDesc_saiPro.Connection = mConexSalao

        'FOTO
        If Request.Browser.IsMobileDevice Then
            ' On mobile browsers the accept value restricts the upload to images and hints that
            ' the camera should be used.
            uploadimage.Accept = "image/*;capture=camera"
        End If

        ' The limit is the larger of the gMaxDesCxa parameter and the session's PerDesMaxSer, and
        ' Val turns blank or non-numeric text into 0. For example, a parameter of 10 with a
        ' session value of 15 gives 15.
        If Val(gFunPegaParametro("gMaxDesCxa", "")) > Val(Session("PerDesMaxSer")) Then
            gMaxDesCxa.Value = Val(gFunPegaParametro("gMaxDesCxa", ""))
        Else
            gMaxDesCxa.Value = Val(Session("PerDesMaxSer"))
        End If

        'ABRE DATABASE        
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), mDb) Then   ' ABRE o Banco de Dados
            '                                                'TABELAS DE PRECO
            Dim mTabRec As SqlClient.SqlDataReader, mSql As String
            ' Each reader is closed after its loop so the next query can reuse mDb, because a
            ' SqlConnection does not allow a second open reader by default.
            mTabRec = Nothing
            mSql = ""
            mSql = ""
            mSql = mSql & "SELECT "
            mSql = mSql & "   NomPre, "
            mSql = mSql & "   SeqReg, "
            mSql = mSql & "   CodPre "
            mSql = mSql & "FROM "
            mSql = mSql & "   StTipPreco "
            mSql = mSql & "ORDER BY "
            mSql = mSql & "   NomPre"
            cboTabPreco.Items.Clear()
            ' "Normal" with value 0 always comes first, ahead of the rows sorted by name.
            cboTabPreco.Items.Add(New ListItem("Normal", 0))
            If gSubOpenDynaset(mDb, mSql, mTabRec) Then
                While mTabRec.Read
                    cboTabPreco.Items.Add(New ListItem(gFunMostra(mTabRec, "NomPre", ""), gFunMostra(mTabRec, "SeqReg", 0)))
                End While
                mTabRec.Close()
            End If

            '                                                'PROFISSIONAIS
            mSql = ""
            mSql = mSql & "SELECT "
            mSql = mSql & "   HICdFunc.Abrev, "
            mSql = mSql & "   HICdFunc.Codigo "
            mSql = mSql & "FROM "
            mSql = mSql & "   HICdFunc "
            mSql = mSql & "WHERE "
            ' Single quotes in gSalaoCorr are doubled so the value stays inside the SQL string
            ' literal.
            mSql = mSql & "   HICdFunc.Salao  = '" & Replace(gSalaoCorr, "'", "''") & "' "
            mSql = mSql & "ORDER BY "
            mSql = mSql & "   HICdFunc.Abrev "
            cboProf.Items.Clear()
            cboProf.Items.Add(New ListItem("", ""))
            If gSubOpenDynaset(mDb, mSql, mTabRec) Then
                While mTabRec.Read
                    ' The code is padded to three digits, so 7 becomes "007". A blank entry with
                    ' value "" comes first.
                    cboProf.Items.Add(New ListItem(gFunMostra(mTabRec, "ABREV", ""), Format(Val(gFunMostra(mTabRec, "CODIGO", 0)), "000")))
                End While
                mTabRec.Close()
            End If

            '                                                'HORAS
            mSql = ""
            mSql = mSql & "SELECT "
            mSql = mSql & "  * "
            mSql = mSql & "FROM "
            mSql = mSql & "   HIEstac "
            mSql = mSql & "ORDER BY "
            mSql = mSql & "   HORA "
            cboESTAC.Items.Clear()
            ' The values are row positions, not database values: the blank entry is "00", the
            ' first hour is "01", the second "02", and so on in HORA order.
            cboESTAC.Items.Add(New ListItem("", "00"))
            If gSubOpenDynaset(mDb, mSql, mTabRec) Then
                Dim mValInd As Integer
                mValInd = 1
                While mTabRec.Read
                    cboESTAC.Items.Add(New ListItem(gFunMostra(mTabRec, "HORA", ""), Format(mValInd, "00")))
                    mValInd = mValInd + 1
                End While
                mTabRec.Close()
            End If

            ' A count of 1 means HIEstac returned no rows and only the blank entry remains.
            If cboESTAC.Items.Count = 1 Then
                PnlEstac.Style.Add("display", "none")
                PnlTotEstac.Style.Add("display", "none")
            End If

            'CAIXA
            '                                                    'CAREGA COMBO DAS CONTAS BANCARIAS
            mSql = "SELECT * FROM dbo.FinCtaBanco WHERE COALESCE(FlaDesativo,0) = 0 "
            ' COALESCE counts a NULL FlaDesativo as 0, so accounts with no flag are listed. Only a
            ' nonzero flag excludes an account.
            cboCtaDep0.Items.Clear()
            cboCtaDep0.Items.Add(New ListItem("NENHUM", 0))
            If gSubOpenDynaset(mDb, mSql, mTabRec) Then
                While mTabRec.Read
                    cboCtaDep0.Items.Add(New ListItem(gFunMostra(mTabRec, "DesCta", ""), gFunMostra(mTabRec, "SeqReg", 0)))
                End While
                mTabRec.Close()
            End If
            ' If no account beyond "NENHUM" was loaded, the deposit panel is hidden.
            If cboCtaDep0.Items.Count = 1 Then
                PnlPagDep.Style.Add("display", "none")
            End If

            ' The installment choices are fixed at 1 through 5 and do not come from the database.
            cboParChq.Items.Clear()
            cboParChq.Items.Add(New ListItem("1", 1))
            cboParChq.Items.Add(New ListItem("2", 2))
            cboParChq.Items.Add(New ListItem("3", 3))
            cboParChq.Items.Add(New ListItem("4", 4))
            cboParChq.Items.Add(New ListItem("5", 5))

            '                                                    'CAREGA COMBO DA TABELA DE TIPO DE PAGAMENTOS
            mSql = "SELECT * FROM TabCartEle "
            ' All four dropdowns get "NENHUM" (0) and the same TabCartEle rows. Checking only the
            ' first list's count therefore covers all four.
            cboOperVista0.Items.Clear()
            cboOperVista1.Items.Clear()
            cboOperVista2.Items.Clear()
            cboOperVista3.Items.Clear()
            cboOperVista0.Items.Add(New ListItem("NENHUM", 0))
            cboOperVista1.Items.Add(New ListItem("NENHUM", 0))
            cboOperVista2.Items.Add(New ListItem("NENHUM", 0))
            cboOperVista3.Items.Add(New ListItem("NENHUM", 0))
            If gSubOpenDynaset(mDb, mSql, mTabRec) Then
                While mTabRec.Read
                    cboOperVista0.Items.Add(New ListItem(gFunMostra(mTabRec, "DesCart", ""), gFunMostra(mTabRec, "CodCart", 0)))
                    cboOperVista1.Items.Add(New ListItem(gFunMostra(mTabRec, "DesCart", ""), gFunMostra(mTabRec, "CodCart", 0)))
                    cboOperVista2.Items.Add(New ListItem(gFunMostra(mTabRec, "DesCart", ""), gFunMostra(mTabRec, "CodCart", 0)))
                    cboOperVista3.Items.Add(New ListItem(gFunMostra(mTabRec, "DesCart", ""), gFunMostra(mTabRec, "CodCart", 0)))
                End While
                mTabRec.Close()
            End If
            If cboOperVista0.Items.Count = 1 Then
                PnlPagCCD.Style.Add("display", "none")
            End If

            '                                                    'CAREGA COMBO DA TABELA DE TIPO DE PAGAMENTOS
            mSql = "SELECT * FROM TabCartao "
            ' The same pattern as above, fed from TabCartao. The credit panel is hidden when that
            ' table has no rows.
            cboOperadora0.Items.Clear()
            cboOperadora1.Items.Clear()
            cboOperadora2.Items.Clear()
            cboOperadora3.Items.Clear()
            cboOperadora0.Items.Add(New ListItem("NENHUM", 0))
            cboOperadora1.Items.Add(New ListItem("NENHUM", 0))
            cboOperadora2.Items.Add(New ListItem("NENHUM", 0))
            cboOperadora3.Items.Add(New ListItem("NENHUM", 0))
            If gSubOpenDynaset(mDb, mSql, mTabRec) Then
                While mTabRec.Read
                    cboOperadora0.Items.Add(New ListItem(gFunMostra(mTabRec, "DesCart", ""), gFunMostra(mTabRec, "CodCart", 0)))
                    cboOperadora1.Items.Add(New ListItem(gFunMostra(mTabRec, "DesCart", ""), gFunMostra(mTabRec, "CodCart", 0)))
                    cboOperadora2.Items.Add(New ListItem(gFunMostra(mTabRec, "DesCart", ""), gFunMostra(mTabRec, "CodCart", 0)))
                    cboOperadora3.Items.Add(New ListItem(gFunMostra(mTabRec, "DesCart", ""), gFunMostra(mTabRec, "CodCart", 0)))
                End While
                mTabRec.Close()
            End If
            If cboOperadora0.Items.Count = 1 Then
                PnlPagCCR.Style.Add("display", "none")
            End If

            ' The connection is closed only on this branch, where it was opened.
            mDb.Close()

        End If

        ' Returning false from keypress blocks typing in txtCod, so its value can be set only by
        ' script.
        BtnEdtCli.Style.Add("display", "none")
        cmdFoto.Style.Add("display", "none")
        txtCod.Attributes.Add("onkeypress", "return false;")

        pnlSelServico.Style.Add("display", "none")
        pnlCamera.Style.Add("display", "none")
        PnlCmdConfirma.Style.Add("display", "none")

        ' Val makes any non-numeric parameter 0. gImprCart is the one that falls back to "1" when
        ' missing.
        gImprCart.Value = Val(gFunPegaParametro("gImprCart", "1"))

        ' Str puts a leading space before non-negative numbers, so 5 becomes " 5". The next two
        ' values are trimmed and have no such space.
        gParArred.Value = Str(Val(gFunPegaParametro("gParArred", "")))
        gnParDescValor.Value = Trim(Val(gFunPegaParametro("gnParDescValor", "")))
        gStandAlone.Value = Trim(Val(gFunPegaParametro("gTipInstal", "")))

        saiFuncao = True
        ' A nonzero gnParDescValor switches the discount to an amount in R$. The total-discount
        ' panel is then hidden and its box blocked for typing. Zero keeps the percent label and
        ' shows the editable panel.
        If Val(gnParDescValor.Value) <> 0 Then
            LblDesconto.InnerText = "Desc(R$)"
            PnlDescTotal.Style.Add("display", "none")
            TxtDescTotal.ReadOnly = True
            TxtDescTotal.Attributes.Add("onkeypress", "return false;")
        Else
            PnlDescTotal.Style.Add("display", "")
            LblDesconto.InnerText = "Desc(%)"
            TxtDescTotal.ReadOnly = False
        End If

        ' saiFuncao is never set to False, so every run that reaches this line returns True.
        Return saiFuncao

    End Function

    Private Sub frmAbreElradex_PreLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreLoad

    End Sub

End Class
