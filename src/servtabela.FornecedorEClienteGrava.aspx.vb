Imports System.Data.SqlClient
Imports System.Web
Partial Public Class servtabela
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Saves one supplier from query-string fields and answers with that supplier as XML. A SeqReg
    ''' of 0 inserts a new StFornec row, and any other value updates the row with that SeqReg. The
    ''' write and GravaControle run as one batch. For an insert the new key is then read back from
    ''' SysControle, and the row is reread so the reply shows what the database holds.
    ''' </summary>
    Sub FOR_Grava()

        Dim db As New SqlConnection, Sql As String
        Dim RetXML As String
        RetXML = ""
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then
            Dim rs As SqlDataReader = Nothing
            Dim SeqReg As Integer

            ' Val reads only the leading number. A missing or non-numeric SeqReg gives 0 and leads
            ' to an insert, while "12x" gives 12 and updates row 12.
            SeqReg = Val(Request.QueryString("SeqReg"))

            Sql = ""
            ' @SeqCli is declared in the same text as the EXEC GravaControle below. A T-SQL
            ' variable lives only for its batch, so all of Sql must reach the server in the single
            ' gSubExecutaSQL call.
            Sql = Sql & "DECLARE @SeqCli integer "

            Dim rsReg As String
            rsReg = ""
            ' rsReg holds one "column = value ;" entry per field, each ended by Chr(0).
            ' gFunInsertUpdate receives this list with mode 0 for the INSERT and mode 1 for the
            ' UPDATE SET clause. Text values are quoted around the gFunTrataAspa result, while
            ' getdate() entries stay unquoted so the server supplies the time.
            rsReg = rsReg & "CodCgcCpf      = '" & gFunTrataAspa(Request.QueryString("txtCodCgcCpf")) & "' ;" & Chr(0)
            rsReg = rsReg & "NomFor         = '" & gFunTrataAspa(Request.QueryString("txtNomFor")) & "' ;" & Chr(0)
            rsReg = rsReg & "RazSoc         = '" & gFunTrataAspa(Request.QueryString("txtRazSoc")) & "' ;" & Chr(0)

            rsReg = rsReg & "EndNom         = '" & gFunTrataAspa(Request.QueryString("txtEndNom")) & "' ;" & Chr(0)
            rsReg = rsReg & "EndBai         = '" & gFunTrataAspa(Request.QueryString("txtEndBai")) & "' ;" & Chr(0)
            rsReg = rsReg & "EndCid         = '" & gFunTrataAspa(Request.QueryString("txtEndCid")) & "' ;" & Chr(0)

            rsReg = rsReg & "EndUF          = '" & gFunTrataAspa(Request.QueryString("txtEndUF")) & "' ;" & Chr(0)
            rsReg = rsReg & "EndCEP         = '" & gFunTrataAspa(Request.QueryString("txtEndCEP")) & "' ;" & Chr(0)
            rsReg = rsReg & "NumTel         = '" & gFunTrataAspa(Request.QueryString("txtNumTel")) & "' ;" & Chr(0)

            rsReg = rsReg & "NumFax         = '" & gFunTrataAspa(Request.QueryString("txtNUMFAX")) & "' ;" & Chr(0)
            rsReg = rsReg & "CodInscEst     = '" & gFunTrataAspa(Request.QueryString("txtCodInscEst")) & "' ;" & Chr(0)
            rsReg = rsReg & "Contato        = '" & gFunTrataAspa(Request.QueryString("txtContato")) & "' ;" & Chr(0)

            rsReg = rsReg & "EMail          = '" & gFunTrataAspa(Request.QueryString("txtEmail")) & "' ;" & Chr(0)
            ' DtaEdt is stamped on every save. DtaAdt is added only in the insert branch, so an
            ' update keeps the original creation date.
            rsReg = rsReg & "DtaEdt         = getdate() ;" & Chr(0)

            If SeqReg = 0 Then
                rsReg = rsReg & "DtaAdt     = getdate() ;" & Chr(0)
                Sql = Sql & "INSERT INTO StFornec " & gFunInsertUpdate(rsReg, 0) & "  "
                Sql = Sql & ""
                ' @@IDENTITY is the identity last generated in this session. It is handed to
                ' GravaControle so it can be read back after the batch.
                Sql = Sql & "SELECT @SeqCli = @@IDENTITY  "
                Sql = Sql & ""
            Else
                Sql = Sql & "UPDATE StFornec SET " & gFunInsertUpdate(rsReg, 1) & "  "
                Sql = Sql & "WHERE SeqReg = " & Trim(SeqReg) & " "
                Sql = Sql & ""
                ' On update the key is already known, so @SeqCli is simply SeqReg. Both branches
                ' then end with the same GravaControle call.
                Sql = Sql & "SELECT @SeqCli = " & Trim(SeqReg) & " "
                Sql = Sql & ""
            End If

            Sql = Sql & "EXEC GravaControle @Identidade = @SeqCli  "

            ' If the batch fails, the client gets an alert built from gsErro and no XML. The
            ' connection is closed before leaving.
            If Not gSubExecutaSQL(db, Sql) Then
                Call POST_SubMostraAlerta("Erro:" & gsErro, "")
                db.Close()
                Exit Sub
            End If

            ' Only an insert needs this lookup. The SysControle row is filtered by @@SPID, so it
            ' is found only because db is the same connection that ran GravaControle. If no row
            ' comes back, SeqReg stays 0, and the reread below returns no supplier unless one has
            ' SeqReg 0.
            If SeqReg = 0 Then
                Sql = ""
                Sql = Sql & "SELECT "
                Sql = Sql & "   Identidade "
                Sql = Sql & "FROM "
                Sql = Sql & "   SysControle "
                Sql = Sql & "WHERE "
                Sql = Sql & "   SPID = @@SPID "

                If gSubOpenDynaset(db, Sql, rs) Then
                    If rs.Read Then
                        SeqReg = gFunMostra(rs, "Identidade", 0)
                    End If
                    rs.Close()
                End If
            End If

            ' The reply uses the same item_fornec element layout that FOR_Lista emits, so the page
            ' can show the saved supplier like a listed one.
            RetXML = RetXML & "<fornecedores>"

            Sql = ""
            Sql = Sql & "SELECT "
            Sql = Sql & "   F.SeqReg, "
            Sql = Sql & "   F.CodCgcCpf, "
            Sql = Sql & "   F.NomFor, "
            Sql = Sql & "   F.EndUF, "
            Sql = Sql & "   F.EndCid, "
            Sql = Sql & "   F.Contato, "
            Sql = Sql & "   F.Numtel, "
            Sql = Sql & "   F.EMail "
            Sql = Sql & "FROM "
            Sql = Sql & "   StFornec F "
            Sql = Sql & "WHERE  "
            Sql = Sql & "   F.SeqReg = " & Trim(SeqReg) & " "

            If gSubOpenDynaset(db, Sql, rs) Then
                Do While rs.Read
                    RetXML = RetXML & "<item_fornec>"
                    ' Str puts a leading space before a non-negative number, so Str(42) gives "
                    ' 42".
                    RetXML = RetXML & "<SeqReg>" & Str(gFunMostra(rs, "SeqReg", 0)) & "</SeqReg>"
                    ' The document number is stored as typed but sent through gFunFormataCGCCPF
                    ' for display.
                    RetXML = RetXML & "<CodCgcCpf>" & HttpUtility.HtmlEncode(gFunFormataCGCCPF(gFunMostra(rs, "CodCgcCpf", ""))) & "</CodCgcCpf>"
                    RetXML = RetXML & "<NomFor>" & HttpUtility.HtmlEncode(gFunMostra(rs, "NomFor", "")) & "</NomFor>"
                    RetXML = RetXML & "<EndUF>" & HttpUtility.HtmlEncode(gFunMostra(rs, "EndUF", "")) & "</EndUF>"
                    RetXML = RetXML & "<EndCid>" & HttpUtility.HtmlEncode(gFunMostra(rs, "EndCid", "")) & "</EndCid>"
                    RetXML = RetXML & "<Contato>" & HttpUtility.HtmlEncode(gFunMostra(rs, "Contato", "")) & "</Contato>"
                    RetXML = RetXML & "<Numtel>" & HttpUtility.HtmlEncode(gFunMostra(rs, "Numtel", "")) & "</Numtel>"
                    RetXML = RetXML & "<EMail>" & HttpUtility.HtmlEncode(gFunMostra(rs, "EMail", "")) & "</EMail>"
                    RetXML = RetXML & "</item_fornec>"
                Loop
                rs.Close()
            End If

            RetXML = RetXML & "</fornecedores>"

            Call POST_XML(RetXML)

            db.Close()
        Else
            ' Without a database the message and the return URL go to Session, and
            ' POST_SubMostraErro shows the error page instead of XML.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"

            Call POST_SubMostraErro()

        End If
    End Sub

    ''' <summary>
    ''' Saves one client of the current salon. It checks the document number and the name first,
    ''' then builds the field list and gives a new client a salon-prefixed CodCli. The write runs in
    ''' one batch with GravaControle, the key of an insert is recovered from SysControle, and the
    ''' saved row is returned in CLI_Lista's item_cliente layout.
    ''' </summary>
    Sub CLI_Grava()

        Dim db As New SqlConnection, Sql As String
        Dim RetXML As String
        RetXML = ""
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then
            Dim rs As SqlDataReader = Nothing
            Dim SeqReg As Integer, bNovo As Boolean
            Dim rsCodCli As String
            Dim CodCgcCpf As String, rsNomCli As String, rsReg As String

            SeqReg = Val(Request.QueryString("SeqReg"))
            rsCodCli = Request.QueryString("txtCod")

            ' The value from gFunRetornaNumero is the one that is both validated and stored in
            ' CodCgcCpf.
            CodCgcCpf = gFunRetornaNumero(Request.QueryString("txtCodCgcCpf"))
            rsNomCli = Request.QueryString("txtNomCli")

            bNovo = False

            ' An empty document skips validation. Up to 11 characters is checked as a CPF and
            ' anything longer as a CNPJ. Each failure sends an alert, closes db and stops before
            ' anything is written.
            If Trim(CodCgcCpf) <> "" Then
                If Len(Trim(CodCgcCpf)) <= 11 Then
                    If Not gFunCheckCPF(Trim(CodCgcCpf)) Then
                        ' POST_SubMostraAlerta passes the text through gFunRetHTML, so "CPF
                        ' inválido" reaches the client as "CPF invalido".
                        POST_SubMostraAlerta("CPF inválido")
                        db.Close()
                        Exit Sub
                    End If
                Else
                    If Not gFunCheckCGC(Trim(CodCgcCpf)) Then
                        Call POST_SubMostraAlerta("CNPJ inválido")
                        db.Close()
                        Exit Sub
                    End If
                End If
            End If

            ' A blank or spaces-only name is rejected. The name is trimmed before it is stored.
            If Trim(rsNomCli) = "" Then
                POST_SubMostraAlerta("Nome inválido")
                db.Close()
                Exit Sub
            End If

            If SeqReg = 0 Then
                bNovo = True
            Else
                bNovo = False
            End If

            rsReg = ""
            ' FlaProv is forced to 0 on every save. The client therefore passes CLI_Lista's
            ' COALESCE(C.FlaProv,0) = 0 filter and appears in the list.
            rsReg = rsReg & "FlaProv        = 0;" & Chr(0)
            rsReg = rsReg & "DtaEdt         = GETDATE() ;" & Chr(0)
            ' SALAO is written from gSalaoCorr in both the insert and the update.
            rsReg = rsReg & "SALAO          = '" & gSalaoCorr & "' ;" & Chr(0)

            rsReg = rsReg & "NomCli         = '" & gFunTrataAspa(Trim(rsNomCli)) & "' ;" & Chr(0)

            rsReg = rsReg & "EndUf          = '" & gFunTrataAspa(Request.QueryString("txtESTADO_txtTexto")) & "' ;" & Chr(0)
            rsReg = rsReg & "EndCid         = '" & gFunTrataAspa(Request.QueryString("txtCIDADE_txtTexto")) & "' ;" & Chr(0)
            rsReg = rsReg & "EndBai         = '" & gFunTrataAspa(Request.QueryString("txtBAIRRO_txtTexto")) & "' ;" & Chr(0)

            rsReg = rsReg & "EndLog         = '" & gFunTrataAspa(Request.QueryString("txtLOGRAD")) & "' ;" & Chr(0)
            rsReg = rsReg & "EndNom         = '" & gFunTrataAspa(Request.QueryString("txtENDERECO_txtTexto")) & "' ;" & Chr(0)
            rsReg = rsReg & "EndNum         = '" & gFunTrataAspa(Request.QueryString("txtNUMERO")) & "' ;" & Chr(0)

            rsReg = rsReg & "EMAIL          = '" & gFunTrataAspa(Request.QueryString("txtEMAIL")) & "' ;" & Chr(0)
            ' An absent checkbox gives Val("") = 0. Str writes the number unquoted, for example "
            ' 1" for a checked box. The two combo values below work the same way.
            rsReg = rsReg & "FlaEmailYes    =  " & Str(Val(Request.QueryString("chkEmail"))) & " ;" & Chr(0)

            rsReg = rsReg & "EndCEP         = '" & gFunRetornaNumero(Request.QueryString("txtCEP")) & "' ;" & Chr(0)
            rsReg = rsReg & "CodCgcCpf      = '" & CodCgcCpf & "' ;" & Chr(0)

            rsReg = rsReg & "FlaTipo1       =  " & Str(Val(Request.QueryString("cboTipo1"))) & " ;" & Chr(0)
            rsReg = rsReg & "FlaTipo2       =  " & Str(Val(Request.QueryString("cboTipo2"))) & " ;" & Chr(0)

            Dim rsEndCli As String, rsNumTEL As String

            ' The birth date arrives as dd/mm/yyyy and is stored as yyyymmdd text. For
            ' "25/12/1990", Mid(7,4) gives "1990", Mid(4,2) gives "12" and Mid(1,2) gives "25",
            ' which makes "19901225". An empty field stores null instead.
            If Request.QueryString("txtDT_NASC") <> "" Then
                rsReg = rsReg & "DtaNasc    = '" & gFunTrataAspa(Mid(Request.QueryString("txtDT_NASC"), 7, 4) & Mid(Request.QueryString("txtDT_NASC"), 4, 2) & Mid(Request.QueryString("txtDT_NASC"), 1, 2)) & "' ;" & Chr(0)
            Else
                rsReg = rsReg & "DtaNasc    = null ;" & Chr(0)
            End If

            rsReg = rsReg & "NumTel         = '" & gFunTrataAspa(Request.QueryString("txtTEL_RES")) & "' ;" & Chr(0)
            rsReg = rsReg & "TEL_COM        = '" & gFunTrataAspa(Request.QueryString("txtTEL_COM")) & "' ;" & Chr(0)
            rsReg = rsReg & "TEL_CEL        = '" & gFunTrataAspa(Request.QueryString("txtTEL_CEL")) & "' ;" & Chr(0)

            rsReg = rsReg & "PROFISSAO      = '" & gFunTrataAspa(Request.QueryString("txtPROFISSAO")) & "' ;" & Chr(0)
            rsReg = rsReg & "Obs            = '" & gFunTrataAspa(Request.QueryString("txtObs")) & "' ;" & Chr(0)

            ' A new client gets the next code of its salon. The code assumes a CodCli is the
            ' two-character gSalaoCorr followed by six digits, and takes the highest code not
            ' above the salon code plus "999999".
            If bNovo Then
                Sql = ""
                Sql = Sql & "SELECT "
                Sql = Sql & "   MAX(CodCli) AS CodCli "
                Sql = Sql & "FROM "
                Sql = Sql & "   StCliente "
                Sql = Sql & "WHERE "
                Sql = Sql & "   CodCli  <= '" & gSalaoCorr & "999999' "

                If gSubOpenDynaset(db, Sql, rs) Then
                    If rs.Read Then
                        ' If the highest code found starts with a different prefix, as when the
                        ' salon has no clients yet and a lower salon holds the maximum, numbering
                        ' starts at 000001. Otherwise the six digits are incremented: with salon
                        ' "03" and maximum "03000041", 41 + 1 formats as "000042", giving
                        ' "03000042".
                        If Mid(gFunMostra(rs, "CodCli", "00000000"), 1, 2) <> gSalaoCorr Then
                            rsCodCli = gSalaoCorr & "000001"
                        Else
                            rsCodCli = gSalaoCorr & Format(Val(Mid(gFunMostra(rs, "CodCli", "00000000"), 3, 6)) + 1, "000000")
                        End If
                    Else
                        rsCodCli = gSalaoCorr & "000001"
                    End If
                    rs.Close()
                Else
                    ' If the query cannot be opened, the code still falls back to the first number
                    ' of the salon.
                    rsCodCli = gSalaoCorr & "000001"
                End If

                rsReg = rsReg & "CodCli       = '" & rsCodCli & "' ;" & Chr(0)
                rsReg = rsReg & "DtaAdt   = GETDATE() ;" & Chr(0)

                Sql = ""
                Sql = Sql & "DECLARE @SeqCli integer "
                ' As in FOR_Grava, the DECLARE, the write and the EXEC below form one batch, so
                ' @SeqCli stays in scope.
                Sql = Sql & "INSERT INTO StCliente " & gFunInsertUpdate(rsReg, 0) & " "
                Sql = Sql & ""
                Sql = Sql & "SELECT @SeqCli = @@IDENTITY  "
            Else
                Sql = ""
                Sql = Sql & "DECLARE @SeqCli integer "
                Sql = Sql & "UPDATE "
                Sql = Sql & "   StCliente "
                Sql = Sql & "SET "
                Sql = Sql & "   " & gFunInsertUpdate(rsReg, 1) & " "
                Sql = Sql & "WHERE "
                Sql = Sql & "   SeqReg = " & Trim(SeqReg) & " "
                Sql = Sql & ""
                Sql = Sql & "SELECT @SeqCli = " & Trim(SeqReg) & " "
            End If

            Sql = Sql & "EXEC GravaControle @Identidade = @SeqCli  "

            If Not gSubExecutaSQL(db, Sql) Then
                Call POST_SubMostraAlerta("Erro:" & gsErro, "")
                db.Close()
                Exit Sub
            End If

            ' As in FOR_Grava, the key of an insert is read back from SysControle for this
            ' connection's SPID. SeqReg stays 0 if nothing is found.
            If SeqReg = 0 Then
                Sql = ""
                Sql = Sql & "SELECT "
                Sql = Sql & "   Identidade "
                Sql = Sql & "FROM "
                Sql = Sql & "   SysControle "
                Sql = Sql & "WHERE "
                Sql = Sql & "   SPID = @@SPID "

                If gSubOpenDynaset(db, Sql, rs) Then
                    If rs.Read Then
                        SeqReg = gFunMostra(rs, "Identidade", 0)
                    End If
                    rs.Close()
                End If
            End If

            ' The reply uses the item_cliente layout of CLI_Lista, without its name highlighting.
            RetXML = RetXML & "<clientes>"

            Sql = ""
            Sql = Sql & "SELECT "
            Sql = Sql & "   C.SeqReg, "
            Sql = Sql & "   C.CodCli, "
            Sql = Sql & "   C.NomCli, "
            Sql = Sql & "   C.EndLog, "
            Sql = Sql & "   C.EndNom, "
            Sql = Sql & "   C.EndNum, "
            Sql = Sql & "   C.EndBai, "
            Sql = Sql & "   C.EndCid, "
            Sql = Sql & "   C.EndUF, "
            Sql = Sql & "   C.DtaNasc, "
            Sql = Sql & "   C.Numtel, "
            Sql = Sql & "   C.TEL_COM, "
            Sql = Sql & "   C.TEL_CEL, "
            Sql = Sql & "   C.DT_CORTE, "
            Sql = Sql & "   C.DtaAdt, "
            Sql = Sql & "   C.EMail "
            Sql = Sql & "FROM "
            Sql = Sql & "   StCliente C "
            Sql = Sql & "WHERE  "
            Sql = Sql & "   C.SeqReg = " & Trim(SeqReg) & " "

            If gSubOpenDynaset(db, Sql, rs) Then
                Do While rs.Read
                    rsEndCli = ""
                    ' The address is two lines joined by <br>: street type, name and number, then
                    ' district - city - state. Only the ends are trimmed, so empty parts leave
                    ' inner separators. With only EndUF "SP" set, " -  - SP" becomes "-  - SP".
                    rsEndCli = gFunMostra(rs, "EndLog", "") + " " + gFunMostra(rs, "EndNom", "") + " " + gFunMostra(rs, "EndNum", "")
                    rsEndCli = Trim(rsEndCli) & "<br>" & Trim(gFunMostra(rs, "EndBai", "") + " - " + gFunMostra(rs, "EndCid", "") + " - " + gFunMostra(rs, "EndUF", ""))

                    RetXML = RetXML & "<item_cliente>"
                    RetXML = RetXML & "<SeqReg>" & Str(gFunMostra(rs, "SeqReg", 0)) & "</SeqReg>"
                    RetXML = RetXML & "<CodCli>" & HttpUtility.HtmlEncode(gFunMostra(rs, "CodCli", "")) & "</CodCli>"
                    RetXML = RetXML & "<NomCli>" & HttpUtility.HtmlEncode(gFunLowCaseNome(gFunMostra(rs, "NomCli", ""))) & "</NomCli>"
                    RetXML = RetXML & "<EndCli>" & HttpUtility.HtmlEncode(rsEndCli) & "</EndCli>"

                    ' A DBNull gives VarType Null, so a null date becomes an empty element and is
                    ' never passed to Format. The birth date is sent as day and month only.
                    If VarType(rs("DtaAdt")) = vbNull Then
                        RetXML = RetXML & "<DtaAdt></DtaAdt>"
                    Else
                        RetXML = RetXML & "<DtaAdt>" & HttpUtility.HtmlEncode(Format(gFunMostra(rs, "DtaAdt", ""), "dd/MM/yyyy")) & "</DtaAdt>"
                    End If

                    If VarType(rs("DT_CORTE")) = vbNull Then
                        RetXML = RetXML & "<DT_CORTE></DT_CORTE>"
                    Else
                        RetXML = RetXML & "<DT_CORTE>" & HttpUtility.HtmlEncode(Format(gFunMostra(rs, "DT_CORTE", ""), "dd/MM/yyyy")) & "</DT_CORTE>"
                    End If

                    If VarType(rs("DtaNasc")) = vbNull Then
                        RetXML = RetXML & "<DtaNasc></DtaNasc>"
                    Else
                        RetXML = RetXML & "<DtaNasc>" & HttpUtility.HtmlEncode(Format(gFunMostra(rs, "DtaNasc", ""), "dd/MM")) & "</DtaNasc>"
                    End If

                    rsNumTEL = ""
                    ' Phones are listed in the order Cel, Com, Out. Each is included only when its
                    ' stored value is not empty, goes through gFunRetorna1Fone, gets a label and
                    ' is separated from the previous one by <br>.
                    If gFunMostra(rs, "TEL_CEL", "") <> "" Then rsNumTEL = gFunRetorna1Fone(gFunMostra(rs, "TEL_CEL", "")) & "(Cel)"
                    If gFunMostra(rs, "TEL_COM", "") <> "" Then
                        If rsNumTEL <> "" Then rsNumTEL = rsNumTEL & "<br>"
                        rsNumTEL = rsNumTEL & gFunRetorna1Fone(gFunMostra(rs, "TEL_COM", "")) & "(Com)"
                    End If
                    If gFunMostra(rs, "Numtel", "") <> "" Then
                        If rsNumTEL <> "" Then rsNumTEL = rsNumTEL & "<br>"
                        rsNumTEL = rsNumTEL & gFunRetorna1Fone(gFunMostra(rs, "Numtel", "")) & "(Out)"
                    End If

                    RetXML = RetXML & "<Numtel>" & HttpUtility.HtmlEncode(rsNumTEL) & "</Numtel>"
                    RetXML = RetXML & "<EMail>" & HttpUtility.HtmlEncode(gFunMostra(rs, "EMail", "")) & "</EMail>"
                    RetXML = RetXML & "</item_cliente>"
                Loop
                rs.Close()
            End If

            RetXML = RetXML & "</clientes>"

            ' The XML is sent only after the reader has been read and closed. The connection is
            ' closed after the reply is written.
            Call POST_XML(RetXML)

            db.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"

            Call POST_SubMostraErro()

        End If
    End Sub

    ''' <summary>
    ''' Flattens text for alert messages one character at a time. Accented vowels and Ç or ç become
    ''' plain letters, and several listed codes become a space. Codes 3, 4 and any other code below
    ''' 13 are dropped, and everything else is copied. Empty input gives an empty result.
    ''' </summary>
    Function gFunRetHTML(rsTexto) As String

        Dim rsSaida As String, zz As Long

        rsSaida = ""
        For zz = 1 To Len(rsTexto)
            If InStr("ÃÂÁÀ", Mid(rsTexto, zz, 1)) > 0 Then
                rsSaida = rsSaida & "A"
            ElseIf InStr("ãáàâ", Mid(rsTexto, zz, 1)) > 0 Then
                rsSaida = rsSaida & "a"
            ElseIf InStr("ÉÈÊ", Mid(rsTexto, zz, 1)) > 0 Then
                rsSaida = rsSaida & "E"
            ElseIf InStr("éèê", Mid(rsTexto, zz, 1)) > 0 Then
                rsSaida = rsSaida & "e"
            ElseIf InStr("ÍÌÎ", Mid(rsTexto, zz, 1)) > 0 Then
                rsSaida = rsSaida & "I"
            ElseIf InStr("íìî", Mid(rsTexto, zz, 1)) > 0 Then
                rsSaida = rsSaida & "i"
            ElseIf InStr("ÓÒÔÕ", Mid(rsTexto, zz, 1)) > 0 Then
                rsSaida = rsSaida & "O"
            ElseIf InStr("óòõô", Mid(rsTexto, zz, 1)) > 0 Then
                rsSaida = rsSaida & "o"
            ElseIf InStr("ÚÙÛÜ", Mid(rsTexto, zz, 1)) > 0 Then
                rsSaida = rsSaida & "U"
            ElseIf InStr("úùûü", Mid(rsTexto, zz, 1)) > 0 Then
                rsSaida = rsSaida & "u"
            ElseIf Mid(rsTexto, zz, 1) = "Ç" Then
                rsSaida = rsSaida & "C"
            ElseIf Mid(rsTexto, zz, 1) = "ç" Then
                rsSaida = rsSaida & "c"
            ElseIf Asc(Mid(rsTexto, zz, 1)) = 124 Then
                rsSaida = rsSaida & " "
            ElseIf Asc(Mid(rsTexto, zz, 1)) = 13 Then
                rsSaida = rsSaida & " "
            ElseIf Asc(Mid(rsTexto, zz, 1)) = 10 Then
                rsSaida = rsSaida & " "
            ElseIf Asc(Mid(rsTexto, zz, 1)) = 27 Then
                rsSaida = rsSaida & " "
            ElseIf Asc(Mid(rsTexto, zz, 1)) = 3 Then
                rsSaida = rsSaida & ""
            ElseIf Asc(Mid(rsTexto, zz, 1)) = 4 Then
                rsSaida = rsSaida & ""
            ElseIf Asc(Mid(rsTexto, zz, 1)) = 126 Then
                rsSaida = rsSaida & " "
            ElseIf Asc(Mid(rsTexto, zz, 1)) < 13 Then
                rsSaida = rsSaida & ""
            Else
                rsSaida = rsSaida & Mid(rsTexto, zz, 1)
            End If
        Next zz

        For zz = 1 To Len(rsSaida)
            If (Asc(Mid(rsSaida, zz, 1)) < 48 Or Asc(Mid(rsSaida, zz, 1)) > 122) And Asc(Mid(rsSaida, zz, 1)) <> 32 And Asc(Mid(rsSaida, zz, 1)) <> 45 And Asc(Mid(rsSaida, zz, 1)) <> 46 And Asc(Mid(rsSaida, zz, 1)) <> 44 And Asc(Mid(rsSaida, zz, 1)) <> 47 And Asc(Mid(rsSaida, zz, 1)) <> 42 Then
                rsSaida = rsSaida
            End If
        Next zz

        ' Trim also removes any spaces at either end that came from replaced characters.
        gFunRetHTML = Trim(rsSaida)

    End Function

    ''' <summary>
    ''' Writes an XML error answer with erro set to 1 and the message. The response is not ended
    ''' here, so every caller in this file returns right after calling it to keep other output from
    ''' being appended.
    ''' </summary>
    Sub POST_SubMostraAlerta(ByVal vMsg As String, Optional ByVal vCtrlFocus As String = "")

        Response.ContentType = "text/xml"
        Response.ContentEncoding = System.Text.Encoding.UTF8

        Dim strRetorno As String

        strRetorno = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " ?>"
        strRetorno = strRetorno & "<xmldata>"
        strRetorno = strRetorno & "<erro>1</erro>"
        ' The message goes through gFunRetHTML before HtmlEncode, so accents are flattened first
        ' and only the remaining special characters are escaped.
        strRetorno = strRetorno & "<msgerr>" & HttpUtility.HtmlEncode(gFunRetHTML(vMsg)) & "</msgerr>"
        ' objfocus is added only when a control name is given. Every call in this file leaves it
        ' empty.
        If vCtrlFocus <> "" Then strRetorno = strRetorno & "<objfocus>" & vCtrlFocus & "</objfocus>"
        strRetorno = strRetorno & "</xmldata>"

        Response.Expires = -1
        Response.AddHeader("Pragma", "no-cache")
        Response.AddHeader("cache-control", "no-store")

        Response.Write(strRetorno)


    End Sub
End Class
