' Prepares an order-ticket page each time it loads: it makes sure a user is logged in and builds
' database connection strings from the session and app settings. It then fills the price-table,
' professional, parking, bank-account, payment-operator and instalment dropdowns from the
' database. It also copies system parameters into hidden fields for client script to read. It
' hides panels whose dropdowns end up with only their placeholder item. All of this runs from
' Page_Load through mSubIniciaControles, on the first request and on every postback.
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web

Partial Class frmElradexCom
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' There is no IsPostBack check, so every postback clears and reloads the dropdowns and resets
    ''' the panel styles.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        mSubIniciaControles()
    End Sub

    ''' <summary>
    ''' This always returns True; the result only signals that setup finished, and Page_Load ignores
    ''' it.
    ''' </summary>
    Function mSubIniciaControles() As Boolean

        ' With no user in the session, Response.Redirect sends the browser to the login page,
        ' passing this page as the destination. By default it also ends the response, so none of
        ' the setup below runs.
        If Session("gsUserID") = "" Then
            Response.Redirect("../default.aspx?urldest=" + Server.UrlEncode("_comanda\frmAbreElradex.aspx"))
        Else
            ' The encrypted user ID goes into a hidden field so client script can send it back
            ' without exposing the raw session value.
            gsCodUsuCxa.Value = Crypt(Session("gsUserID"), gWordCrypt)
        End If

        Session("Message") = "ATENÇÃO! Versão do browser incompatível com este programa. <br>Tente com Internet Explorer 10, Google Chrome ou Apple Safari"

        Dim SQLConn As SqlConnection = New SqlConnection()
        Dim mydb, gCepDB As String
        mydb = ""
        ' The session value "WinMode" selects a local attached database file with Windows
        ' authentication. Any other value is used as the SQL login, with the password also taken
        ' from the session.
        If Session("UserDB") = "WinMode" Then
            mydb = "data source=.\SQLEXPRESS;Integrated Security=SSPI;AttachDBFilename=|DataDirectory|\SalaoCabNW.mdf;User Instance=true"
        Else
            mydb = "server=" + System.Configuration.ConfigurationManager.AppSettings("ServerName").Trim + ";User ID=" + Session("UserDB") + ";Password=" + Session("Password") + ";database=" + System.Configuration.ConfigurationManager.AppSettings("DataBaseName").Trim + ""
        End If

        gCepDB = ""
        ' The postal-code database gets its own connection string from app settings. If UserID_CEP
        ' is not "WinMode" and ServerName_CEP is blank, gCepDB stays empty.
        If System.Configuration.ConfigurationManager.AppSettings("UserID_CEP").Trim = "WinMode" Then
            gCepDB = "data source=.\SQLEXPRESS;Integrated Security=SSPI;AttachDBFilename=|DataDirectory|\CEP_Data.MDF;User Instance=true"
        Else
            If System.Configuration.ConfigurationManager.AppSettings("ServerName_CEP").Trim <> "" Then
                gCepDB = "server=" + System.Configuration.ConfigurationManager.AppSettings("ServerName_CEP").Trim + ";User ID=" + System.Configuration.ConfigurationManager.AppSettings("UserID_CEP").Trim +
                         ";Password=" + Decrypt(System.Configuration.ConfigurationManager.AppSettings("Password_CEP").Trim, gWordCrypt) +
                         ";database=" + System.Configuration.ConfigurationManager.AppSettings("DataBaseName_CEP").Trim + ""
            End If
        End If
        txtNome.Connection = mydb
        txtNomePend.Connection = mydb

        ' An empty gCepDB leaves the state, city, district and street controls with no connection,
        ' so those fields cannot look anything up.
        If gCepDB <> "" Then
            txtESTADO.Connection = gCepDB
            txtCIDADE.Connection = gCepDB
            txtBAIRRO.Connection = gCepDB
            txtENDERECO.Connection = gCepDB
        Else
            txtESTADO.Connection = ""
            txtCIDADE.Connection = ""
            txtBAIRRO.Connection = ""
            txtENDERECO.Connection = ""
        End If
        ' The client handler receives the IDs of all five address fields, so a street change can
        ' fill state, city, district and postal code together.
        txtENDERECO.onChange = "txtENDERECO_change('txtESTADO', 'txtCIDADE', 'txtBAIRRO', 'txtENDERECO', 'txtCEP');"
        cboTipo1.Connection = mydb
        cboTipo2.Connection = mydb

        txtNome.onChange = "txtNome_onchange();"
        txtNomePend.onChange = "txtNomePend_onchange();"
        txtColDesc.Connection = mydb
        '--------- se for mobile hab camera 
        If Request.Browser.IsMobileDevice = True Then
            ' On mobile browsers, the accept value with a capture hint lets the upload control
            ' open the camera directly.
            uploadimage.Accept = "image/*;capture=camera"
        End If

        ' gMaxDesCxa: percentual máximo de desconto que o Caixa pode dar ao finalizar um Serviço nas Comandas sem senha

        If Val(gFunPegaParametro("gMaxDesCxa", "")) > Val(Session("PerDesMaxSer")) Then
            ' The cashier's discount limit is the larger of the system parameter and the session
            ' value; for example, a parameter of 10 and a session value of 15 give 15.
            gMaxDesCxa.Value = Val(gFunPegaParametro("gMaxDesCxa", ""))
        Else
            gMaxDesCxa.Value = Val(Session("PerDesMaxSer"))
        End If

        ' All dropdown loading happens only when the connection opens. If it fails, the Clear
        ' calls below are skipped and the dropdowns keep whatever items they already had.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), SQLConn) Then

            '-----------------------
            ' Carrega Tabela de Preços 
            ' -----------------------

            Dim TrRec As SqlDataReader = Nothing
            Dim TmpSql As String
            TmpSql = ""
            TmpSql = ""
            TmpSql = TmpSql & "SELECT "
            TmpSql = TmpSql & "   NomPre, "
            TmpSql = TmpSql & "   SeqReg, "
            TmpSql = TmpSql & "   CodPre "
            TmpSql = TmpSql & "FROM "
            TmpSql = TmpSql & "   StTipPreco "
            TmpSql = TmpSql & "ORDER BY "
            TmpSql = TmpSql & "   NomPre"
            cboTabPreco.Items.Clear()
            ' "Normal" with value 0 is always the first price table; database rows follow, ordered
            ' by name.
            cboTabPreco.Items.Add(New ListItem("Normal", CStr(0)))


            If gSubOpenDynaset(SQLConn, TmpSql, TrRec) Then
                Do While TrRec.Read()
                    cboTabPreco.Items.Add(New ListItem(gFunMostra(TrRec, "NomPre", ""), gFunMostra(TrRec, "SeqReg", 0)))
                Loop
                ' Each reader is closed before the next query reuses TrRec on the same connection.
                ' An open reader would block further commands on that connection.
                TrRec.Close()
            End If

            ' Carrega Profissionais
            TmpSql = ""
            TmpSql = TmpSql & "SELECT "
            TmpSql = TmpSql & "   HICdFunc.Abrev, "
            TmpSql = TmpSql & "   HICdFunc.Codigo "
            TmpSql = TmpSql & "FROM "
            TmpSql = TmpSql & "   HICdFunc "
            TmpSql = TmpSql & "WHERE "
            TmpSql = TmpSql & "   HICdFunc.Salao  = '" & gSalaoCorr & "' "
            TmpSql = TmpSql & "ORDER BY "
            TmpSql = TmpSql & "   HICdFunc.Abrev "
            cboProf.Items.Clear()
            cboProf.Items.Add(New ListItem("", ""))

            If gSubOpenDynaset(SQLConn, TmpSql, TrRec) Then
                Do While TrRec.Read()
                    ' Professional codes are zero-padded to three digits, so a code of 7 becomes
                    ' "007".
                    cboProf.Items.Add(New ListItem(gFunMostra(TrRec, "ABREV", ""), Format(Val(gFunMostra(TrRec, "CODIGO", 0)), "000")))
                Loop
                TrRec.Close()
            End If

            ' Combo de Estacionamento -----
            TmpSql = ""
            TmpSql = TmpSql & "SELECT "
            TmpSql = TmpSql & "  * "
            TmpSql = TmpSql & "FROM "
            TmpSql = TmpSql & "   HIEstac "
            TmpSql = TmpSql & "ORDER BY "
            TmpSql = TmpSql & "   HORA "
            cboESTAC.Items.Clear()
            ' The blank placeholder has value "00". Database rows are numbered by position in HORA
            ' order, not by a stored key, so the first row gets "01" and the second "02".
            cboESTAC.Items.Add(New ListItem("", "00"))

            If gSubOpenDynaset(SQLConn, TmpSql, TrRec) Then
                Dim Cont As Integer = 1
                Do While TrRec.Read()
                    cboESTAC.Items.Add(New ListItem(gFunMostra(TrRec, "HORA", ""), Format(Cont, "00")))
                    Cont = Cont + 1
                Loop
                TrRec.Close()
            End If

            ' A count of 1 means only the placeholder was added, so the parking panels are hidden.
            If cboESTAC.Items.Count = 1 Then
                PnlEstac.Style.Add("display", "none")
                PnlTotEstac.Style.Add("display", "none")
            End If

            ' carrega combo com contas 
            TmpSql = "SELECT * FROM dbo.FinCtaBanco WHERE COALESCE(FlaDesativo,0) = 0 "

            cboCtaDep0.Items.Clear()

            ' Only accounts whose FlaDesativo is null or 0 are listed. "NENHUM" with value 0 comes
            ' first, and the deposit panel hides when no account follows it.
            cboCtaDep0.Items.Add(New ListItem("NENHUM", CStr(0)))
            If gSubOpenDynaset(SQLConn, TmpSql, TrRec) Then
                Do While TrRec.Read()
                    cboCtaDep0.Items.Add(New ListItem(gFunMostra(TrRec, "DesCta", ""), gFunMostra(TrRec, "SeqReg", 0)))
                Loop
                TrRec.Close()
            End If
            If cboCtaDep0.Items.Count = 1 Then
                PnlPagDep.Style.Add("display", "none")
            End If


            ' carrega Lista de parcelas [Cheques]
            cboParChq.Items.Clear()
            ' Cheques can be split into 1 to 5 instalments; this list is fixed and not read from
            ' the database.
            cboParChq.Items.Add(New ListItem("1", CStr(1)))
            cboParChq.Items.Add(New ListItem("2", CStr(2)))
            cboParChq.Items.Add(New ListItem("3", CStr(3)))
            cboParChq.Items.Add(New ListItem("4", CStr(4)))
            cboParChq.Items.Add(New ListItem("5", CStr(5)))


            ' X - carrega  combos de  operacao  VISTA 
            TmpSql = "SELECT * FROM TabCartEle "

            cboOperVista0.Items.Clear()
            cboOperVista1.Items.Clear()
            cboOperVista2.Items.Clear()
            cboOperVista3.Items.Clear()

            cboOperVista0.Items.Add(New ListItem("NENHUM", CStr(0)))
            cboOperVista1.Items.Add(New ListItem("NENHUM", CStr(0)))
            cboOperVista2.Items.Add(New ListItem("NENHUM", CStr(0)))
            cboOperVista3.Items.Add(New ListItem("NENHUM", CStr(0)))

            ' One read of TabCartEle fills all four cash-operator dropdowns with identical items,
            ' so they always offer the same choices.
            If gSubOpenDynaset(SQLConn, TmpSql, TrRec) Then
                Do While TrRec.Read()
                    cboOperVista0.Items.Add(New ListItem(gFunMostra(TrRec, "DesCart", ""), gFunMostra(TrRec, "CodCart", 0)))
                    cboOperVista1.Items.Add(New ListItem(gFunMostra(TrRec, "DesCart", ""), gFunMostra(TrRec, "CodCart", 0)))
                    cboOperVista2.Items.Add(New ListItem(gFunMostra(TrRec, "DesCart", ""), gFunMostra(TrRec, "CodCart", 0)))
                    cboOperVista3.Items.Add(New ListItem(gFunMostra(TrRec, "DesCart", ""), gFunMostra(TrRec, "CodCart", 0)))
                Loop
                TrRec.Close()
            End If


            ' Only cboOperVista0 is checked, which is enough because all four lists receive the
            ' same rows.
            If cboOperVista0.Items.Count = 1 Then
                PnlPagCCD.Style.Add("display", "none")
            End If



            ' X -  Carrega combox Operadoras  Cartao na combo  
            TmpSql = "SELECT * FROM TabCartao "

            cboOperadora0.Items.Clear()
            cboOperadora1.Items.Clear()
            cboOperadora2.Items.Clear()
            cboOperadora3.Items.Clear()

            cboOperadora0.Items.Add(New ListItem("NENHUM", CStr(0)))
            cboOperadora1.Items.Add(New ListItem("NENHUM", CStr(0)))
            cboOperadora2.Items.Add(New ListItem("NENHUM", CStr(0)))
            cboOperadora3.Items.Add(New ListItem("NENHUM", CStr(0)))

            ' As above, one read of TabCartao fills the four card-operator dropdowns identically,
            ' and the panel is hidden when only "NENHUM" is present.
            If gSubOpenDynaset(SQLConn, TmpSql, TrRec) Then
                Do While TrRec.Read()
                    cboOperadora0.Items.Add(New ListItem(gFunMostra(TrRec, "DesCart", ""), gFunMostra(TrRec, "CodCart", 0)))
                    cboOperadora1.Items.Add(New ListItem(gFunMostra(TrRec, "DesCart", ""), gFunMostra(TrRec, "CodCart", 0)))
                    cboOperadora2.Items.Add(New ListItem(gFunMostra(TrRec, "DesCart", ""), gFunMostra(TrRec, "CodCart", 0)))
                    cboOperadora3.Items.Add(New ListItem(gFunMostra(TrRec, "DesCart", ""), gFunMostra(TrRec, "CodCart", 0)))
                Loop
                TrRec.Close()
            End If
            If cboOperadora0.Items.Count = 1 Then
                PnlPagCCR.Style.Add("display", "none")
            End If

            ' The connection is closed only inside this branch, after the last reader has been
            ' closed.
            SQLConn.Close()
        End If

        BtnEdtCli.Style.Add("display", "none")
        cmdFoto.Style.Add("display", "none")


        ' Returning false from onkeypress blocks typing in the code field in the browser, so its
        ' value can only be set by script.
        txtCod.Attributes.Add("onkeypress", "return false;")

        pnlSelServico.Style.Add("display", "none")

        pnlCamera.Style.Add("display", "none")
        PnlCmdConfirma.Style.Add("display", "none")


        ' gImprCart defaults to 1 when the parameter is missing; the other parameters below
        ' default to an empty string, which Val turns into 0.
        gImprCart.Value = Val(gFunPegaParametro("gImprCart", "1"))
        ' Str puts a leading space before non-negative numbers, so a rounding parameter of 5 is
        ' stored as " 5".
        gParArred.Value = Str(Val(gFunPegaParametro("gParArred", "")))
        ' Trim$ removes that leading space here, so a value of 5 is stored as "5".
        gnParDescValor.Value = Trim$(Val(gFunPegaParametro("gnParDescValor", "")))
        gStandAlone.Value = Trim$(Val(gFunPegaParametro("gTipInstal", "")))

        Dim bln As Boolean
        bln = True

        ' A nonzero gnParDescValor switches discounts to currency amounts: the label reads
        ' "Desc(R$)" and the total-discount panel is hidden and made read-only. Otherwise
        ' discounts are percentages and the total-discount field stays editable.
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


        Return bln

    End Function


End Class
